namespace CalmeMex.Windows.Native.Monitors
{
    /// <summary>
    /// Monitors the system for the desktop client, which only declares a field of this type.
    /// </summary>
    public class SystemMonitor
    {
    }
}
