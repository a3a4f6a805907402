using CalmeMex.Model.Common.Enumerations;
using CalmeMex.Model.Common.V2Api;

namespace CalmeMex.Desktop.Service
{
    /// <summary>
    /// The logged-on session: the logon's result and the user's key material.
    /// </summary>
    public class DesktopUserContext
    {
        public LoginResult LoginResult { get; set; } = new LoginResult();
        public LoginResult3 LoginResult3 { get; set; }
        public AdDesktopLogonType LogonType { get; set; }
        public string ServiceUri { get; set; }

        /// <summary>
        /// The server's session token; null while not logged on to the server.
        /// </summary>
        public string SessionToken { get; set; }

        public byte[] PartySaltByteArray { get; set; }
        public string PassPhraseText { get; set; }
        public string PersonAesKeyBase64 { get; set; }
        public bool HasServerPassPhraseSet { get; set; }
        public bool HasPassPhrase => !string.IsNullOrEmpty(PassPhraseText);
        public bool HasClearPersonAesKey => !string.IsNullOrEmpty(PersonAesKeyBase64);

        /// <summary>
        /// The user's logins are still encrypted with the Legacy scheme.
        /// </summary>
        public bool EncryptionUpgradeRequired { get; set; }
        public bool EncryptionUpgradePossible => HasClearPersonAesKey && HasPassPhrase && PartySaltByteArray != null;
    }
}
