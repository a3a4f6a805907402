namespace CalmeMex.Model.Common.Enumerations
{
    /// <summary>
    /// How the desktop client starts: with the login form, or logging on with the Windows (AD)
    /// identity, shown normally or in the notification tray.
    /// </summary>
    public enum AppStartup
    {
        ManualLogon,
        AutoLogonNormal,
        AutoLogonSystemTray
    }

    public enum LockBehaviour
    {
        RequirePassPhrase,
        LockWorkstation
    }

    /// <summary>
    /// Legacy keys derive from the pass phrase; Advanced keys are the person's own AES key.
    /// </summary>
    public enum BookmarkEncryptionType
    {
        Legacy,
        Advanced
    }

    public enum AuditAction
    {
        UserLoginAction,
        Launched,
        Edited,
        Deleted
    }

    public enum BaseRoleType
    {
        User = 1,
        CompanyAdministrator = 2,
        GlobalAdministrator = 3
    }

    public enum AdDesktopLogonType
    {
        UserPassword,
        ActiveDirectory
    }
}
