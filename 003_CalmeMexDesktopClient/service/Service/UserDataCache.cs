namespace CalmeMex.Desktop.Service
{
    /// <summary>
    /// The state of the loaded user data.
    /// </summary>
    public class UserDataCache
    {
        public string MessageToUser { get; set; } = "No data loaded.";

        /// <summary>
        /// Data has been loaded, from the server or from the offline cache.
        /// </summary>
        public bool IsValid { get; set; }
        public bool IsOfflineCache { get; set; }

        /// <summary>
        /// Offline data loaded read-only, so nothing may be edited.
        /// </summary>
        public bool IsReadOnly { get; set; }

        /// <summary>
        /// A save is running; launching, editing and deleting wait for it.
        /// </summary>
        public bool IsDisabled { get; set; }
    }
}
