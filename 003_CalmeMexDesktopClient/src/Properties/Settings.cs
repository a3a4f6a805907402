/*
 * Holds the client's configuration through ApplicationSettingsBase. Properties without a setter
 * are application-scoped and read from the application config. The others are user-scoped, can be
 * changed at run time and are written per user when Save is called. One synchronized instance,
 * Default, is shared by every caller.
 */
using System.Configuration;
using System.Drawing;
using CalmeMex.Model.Common.Enumerations;

namespace CalmeMex.Desktop.Client.Properties
{
    /// <summary>
    /// The client's settings; user-scoped ones are saved per user.
    /// </summary>
    internal sealed class Settings : ApplicationSettingsBase
    {
        /// <summary>
        /// Synchronized returns a thread-safe wrapper, so reads and writes through Default may come
        /// from any thread.
        /// </summary>
        public static Settings Default { get; } = (Settings)Synchronized(new Settings());

        /// <summary>
        /// Mono saves a user setting that still holds its default as an empty value, so each one
        /// is assigned its own value before a save.
        /// </summary>
        public Settings()
        {
            // SettingsSaving is raised by Save before any value is written.
            SettingsSaving += (sender, e) =>
            {
                foreach (SettingsProperty property in Properties)
                {
                    // Application-scoped settings are skipped, since they are read-only through
                    // this class and not saved per user.
                    if (property.Attributes[typeof(UserScopedSettingAttribute)] != null)
                    {
                        // Assigning the value just read clears its uses-default flag and marks it
                        // changed, so the provider writes it out.
                        this[property.Name] = this[property.Name];
                    }
                }
            };
        }

        /// <summary>
        /// Program passes this to SingleAppRunHelper, so clients with different identifiers do not
        /// detect each other as already running.
        /// </summary>
        [ApplicationScopedSetting, DefaultSettingValue("CalmeMex.Desktop.Client.9F4C2A17")]
        public string ApplicationIdentifier => (string)this[nameof(ApplicationIdentifier)];

        /// <summary>
        /// Enum defaults are parsed by member name, so the text must match an AppStartup member
        /// exactly.
        /// </summary>
        [UserScopedSetting, DefaultSettingValue("ManualLogon")]
        public AppStartup StartupType
        {
            get => (AppStartup)this[nameof(StartupType)];
            set => this[nameof(StartupType)] = value;
        }

        [UserScopedSetting, DefaultSettingValue("False")]
        public bool AppIsLocked
        {
            get => (bool)this[nameof(AppIsLocked)];
            set => this[nameof(AppIsLocked)] = value;
        }

        /// <summary>
        /// The user whom the lock in force was set for.
        /// </summary>
        [UserScopedSetting, DefaultSettingValue("")]
        public string LockedUserName
        {
            // Empty until UnlockDtc records a user who has a pass phrase. It is read back to find
            // that user's stored logon.
            get => (string)this[nameof(LockedUserName)];
            set => this[nameof(LockedUserName)] = value;
        }

        [UserScopedSetting, DefaultSettingValue("False")]
        public bool SkipADLogin
        {
            get => (bool)this[nameof(SkipADLogin)];
            set => this[nameof(SkipADLogin)] = value;
        }

        [ApplicationScopedSetting, DefaultSettingValue("MimevelServer")]
        public string BookmarkProviderType => (string)this[nameof(BookmarkProviderType)];

        [ApplicationScopedSetting, DefaultSettingValue("True")]
        public bool ReadOnlyIfCacheLoad => (bool)this[nameof(ReadOnlyIfCacheLoad)];

        [UserScopedSetting, DefaultSettingValue("CalmeMex")]
        public string WhiteLabelName
        {
            get => (string)this[nameof(WhiteLabelName)];
            set => this[nameof(WhiteLabelName)] = value;
        }

        /// <summary>
        /// ConnectionMonitor builds a new MimevelServiceClient from this address for every check.
        /// </summary>
        [ApplicationScopedSetting, DefaultSettingValue("http://localhost:42100/")]
        public string MimevelServiceURI => (string)this[nameof(MimevelServiceURI)];

        [UserScopedSetting, DefaultSettingValue("False")]
        public bool HasSavedSizeLocation
        {
            get => (bool)this[nameof(HasSavedSizeLocation)];
            set => this[nameof(HasSavedSizeLocation)] = value;
        }

        /// <summary>
        /// Point and Size defaults are parsed by their type converters from "x, y" and "width,
        /// height" text.
        /// </summary>
        [UserScopedSetting, DefaultSettingValue("0, 0")]
        public Point SavedLocation
        {
            get => (Point)this[nameof(SavedLocation)];
            set => this[nameof(SavedLocation)] = value;
        }

        [UserScopedSetting, DefaultSettingValue("1150, 900")]
        public Size SavedSize
        {
            get => (Size)this[nameof(SavedSize)];
            set => this[nameof(SavedSize)] = value;
        }

        [UserScopedSetting, DefaultSettingValue("RequirePassPhrase")]
        public LockBehaviour LockButtonBehaviour
        {
            get => (LockBehaviour)this[nameof(LockButtonBehaviour)];
            set => this[nameof(LockButtonBehaviour)] = value;
        }

        [ApplicationScopedSetting, DefaultSettingValue("MimevelServer")]
        public string WorkflowProvider => (string)this[nameof(WorkflowProvider)];

        /// <summary>
        /// Stored as plain text rather than an enum, so an unknown value is kept as given instead
        /// of failing to parse.
        /// </summary>
        [UserScopedSetting, DefaultSettingValue("Medium")]
        public string DefaultViewSetting
        {
            get => (string)this[nameof(DefaultViewSetting)];
            set => this[nameof(DefaultViewSetting)] = value;
        }

        [ApplicationScopedSetting, DefaultSettingValue("True")]
        public bool EnableWorkgroups => (bool)this[nameof(EnableWorkgroups)];
    }
}
