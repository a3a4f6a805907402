namespace CalmeMex.Desktop.Client
{
    /// <summary>
    /// The size of the vault's tiles, kept in the setting DefaultViewSetting.
    /// </summary>
    public enum ViewSize
    {
        Large,
        Medium,
        Small,
        Icons
    }
}
