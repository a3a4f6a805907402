/*
 * Logs a user on through the configured provider and fills the shared user context, falling back
 * to the offline store when the server gives no answer. LogonAsync resets the result and session
 * token and tries the server when asked to. A successful answer is stored with the provider's
 * offline proof and then applied, while a refusal ends there. With no answer, a cached response is
 * applied only if the provider accepts it. Apply turns a response into context state, and
 * InitialiseUserPassPhraseAsync relies on the salt and session token a logon leaves behind.
 */
using System;
using System.Reflection;
using System.Security.Cryptography;
using System.Threading.Tasks;
using CalmeMex.Desktop.Service.ServiceProvider;
using CalmeMex.Model.Common.Utility;
using CalmeMex.Model.Common.V2Api;
using log4net;

namespace CalmeMex.Desktop.Service
{
    /// <summary>
    /// Logs the user on through the Provider and fills the UserContext; without the server, a user
    /// who logged on here before is let in from the offline cache.
    /// </summary>
    public class LogonService
    {
        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Created once and never replaced, so anything holding a reference to it sees the state
        /// each logon writes.
        /// </summary>
        public DesktopUserContext UserContext { get; } = new DesktopUserContext();

        /// <summary>
        /// Must be set before LogonAsync, which reads AccountName from it; the offline cache file
        /// is keyed by that account name.
        /// </summary>
        public ILogonProvider Provider { get; set; }

        public async Task LogonAsync(bool online)
        {
            var result = UserContext.LoginResult;
            // The same LoginResult object is reused across logons, so comments from an earlier
            // attempt are cleared first.
            result.Comments.Clear();
            result.UserName = Provider.AccountName;
            // Cleared before the attempt so a failed or offline logon keeps no token from an
            // earlier one; only a successful server answer sets it again.
            UserContext.SessionToken = null;
            LogonResponse response = null;
            if (online)
            {
                // Any failure of the request, such as a timeout or a non-success HTTP status
                // thrown by the client, leaves response null, which the code below treats as no
                // connection.
                try
                {
                    response = await Provider.LogonAsync(new MimevelServiceClient(UserContext.ServiceUri)).ConfigureAwait(false);
                }
                catch (Exception e)
                {
                    log.Warn("Logon request failed", e);
                }
            }
            // Connectivity means an answer arrived, even a refusal; with online false it is always
            // false.
            result.HasWebConnectivity = response != null;

            if (response != null)
            {
                result.Successful = response.Successful;
                result.Result = response.Result;
                // 0 marks success and 1 a refusal by the server, while -1 below marks no answer.
                result.ResultStatus = response.Successful ? 0 : 1;
                if (response.Successful)
                {
                    // The proof is taken from this logon and stored in the cached copy so a later
                    // offline logon can be compared against it.
                    response.OfflinePasswordHash = Provider.OfflineProof(response);
                    OfflineStore.Write(Provider.AccountName, "logon", response);
                    Apply(response);
                    UserContext.SessionToken = response.Token;
                }
                // A refused logon returns here without trying the cache, so offline entry happens
                // only when the server did not answer.
                return;
            }

            result.Successful = false;
            result.ResultStatus = -1;
            var cached = OfflineStore.Read<LogonResponse>(Provider.AccountName, "logon");
            // The provider judges the cached logon; UserPasswordLogonProvider requires the stored
            // hash to equal one derived again from the password just entered.
            if (cached != null && Provider.AcceptsOffline(cached))
            {
                Apply(cached);
                // Successful stays false and ResultStatus stays -1 even though the cached logon
                // was applied.
                result.Result = "Cannot connect to the server; logged on from this computer's cache.";
            }
            else
            {
                // No cached logon for this user: nothing to fall back on.
                result.UserName = null;
                result.Result = "Cannot connect to the server, and this user has not logged on here before.";
            }
        }

        /// <summary>
        /// Overwrites the context from a server or cached response. The person's key is cleared
        /// first and set only if decryption succeeds. A CryptographicException is logged and leaves
        /// the key null, while other errors, such as a salt that is not Base64, propagate.
        /// </summary>
        private void Apply(LogonResponse response)
        {
            UserContext.LoginResult.User = new ApiUser
            {
                Name = response.DisplayName ?? response.UserName,
                Roles = response.Roles,
                HasPassPhraseSet = !string.IsNullOrEmpty(response.PassPhraseText),
                HasPrivateKey = response.HasPrivateKey
            };
            UserContext.LoginResult3 = new LoginResult3 { Successful = true, BusinessName = response.BusinessName };
            UserContext.LogonType = Provider.LogonType;
            UserContext.PassPhraseText = response.PassPhraseText;
            UserContext.HasServerPassPhraseSet = !string.IsNullOrEmpty(response.PassPhraseText);
            UserContext.PartySaltByteArray = string.IsNullOrEmpty(response.PartySalt) ? null : Convert.FromBase64String(response.PartySalt);
            UserContext.PersonAesKeyBase64 = null;
            if (UserContext.HasPassPhrase && UserContext.PartySaltByteArray != null && !string.IsNullOrEmpty(response.EncryptedPersonAesKey))
            {
                try
                {
                    var key = AesEncryption.DeriveKey(response.PassPhraseText, UserContext.PartySaltByteArray);
                    UserContext.PersonAesKeyBase64 = Convert.ToBase64String(AesEncryption.Decrypt(Convert.FromBase64String(response.EncryptedPersonAesKey), key));
                }
                catch (CryptographicException e)
                {
                    log.Error("The person's key could not be decrypted", e);
                }
            }
            // Set on every apply, so any level other than "Legacy", including null, clears the
            // flag.
            UserContext.EncryptionUpgradeRequired = response.EncryptionLevel == "Legacy";
        }

        /// <summary>
        /// Gives a user without one a pass phrase and a person's key, kept on the server.
        /// </summary>
        public async Task<ApiBaseResponse> InitialiseUserPassPhraseAsync()
        {
            try
            {
                // The first 24 characters of a random key in Base64 become the pass phrase; the
                // person's key is a separate random key that reaches the server only in encrypted
                // form.
                var passPhrase = Convert.ToBase64String(AesEncryption.NewKey()).Substring(0, 24);
                var personKey = AesEncryption.NewKey();
                // It is encrypted with the key derived from the new pass phrase and the salt from
                // the last logon, the same derivation Apply uses to decrypt it.
                var encryptedKey = Convert.ToBase64String(AesEncryption.Encrypt(personKey, AesEncryption.DeriveKey(passPhrase, UserContext.PartySaltByteArray)));
                var client = new MimevelServiceClient(UserContext.ServiceUri, UserContext.SessionToken);
                var response = await client.PostAsync<ApiBaseResponse>("passphrase", new { PassPhraseText = passPhrase, EncryptedPersonAesKey = encryptedKey }).ConfigureAwait(false);
                // The context changes only after the server accepts, so a refusal leaves the
                // previous pass phrase state in place.
                if (response.Successful)
                {
                    UserContext.PassPhraseText = passPhrase;
                    UserContext.HasServerPassPhraseSet = true;
                    UserContext.PersonAesKeyBase64 = Convert.ToBase64String(personKey);
                }
                return response;
            }
            catch (Exception e)
            {
                // Any exception, whether HTTP or cryptographic, is returned as an unsuccessful
                // response carrying its message instead of being thrown.
                return new ApiBaseResponse { Successful = false, Result = e.Message };
            }
        }
    }
}
