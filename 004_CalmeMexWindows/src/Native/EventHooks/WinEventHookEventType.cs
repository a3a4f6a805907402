namespace CalmeMex.Windows.Native.EventHooks
{
    /// <summary>
    /// The WinEvent constants that the hook reports; NoEvent stands for any other event.
    /// </summary>
    public enum WinEventHookEventType : uint
    {
        NoEvent = 0,
        EVENT_SYSTEM_FOREGROUND = 3
    }
}
