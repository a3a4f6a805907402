/*
 * Result codes for key insertion: success, window not found, or another failure.
 */
namespace CalmeMex.Windows
{
    public enum KeyInsertionResultsEnum
    {
        Ok,
        WindowNotFound,
        UnknownError
    }
}
