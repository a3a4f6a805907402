/*
 * Carries the online/offline flag when the client's connection state changes.
 */
namespace CalmeMex.Desktop.Client.Handlers
{
  public class ConnectionStateChangedEventArgs
  {
    public bool Online { get; set; }
  }
}
