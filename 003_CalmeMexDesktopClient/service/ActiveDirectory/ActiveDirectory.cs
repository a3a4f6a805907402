/*
 * Reads the Windows account this process runs under through UserPrincipal.Current and uses it for
 * a logon that needs no typed password. DesktopAdFuncs says whether the account belongs to a
 * domain, formats its name, and copies its directory details into an LdapUser. AdLogonProvider
 * reads the name once, when it is constructed, and posts it to the server's logon/ad endpoint. For
 * offline use the same name serves as the proof, and it is also the value that a cached response
 * is compared against.
 */
using System;
using System.DirectoryServices.AccountManagement;
using System.Linq;
using System.Threading.Tasks;
using CalmeMex.Desktop.Service.ServiceProvider;
using CalmeMex.Model.Common.Enumerations;
using CalmeMex.Model.Common.Ldap;

namespace CalmeMex.ActiveDirectory
{
    public static class DesktopAdFuncs
    {
        /// <summary>
        /// True when this process runs as an Active Directory domain account.
        /// </summary>
        public static bool UserIsDomainUser()
        {
            // Any failure while reading the current principal counts as "not a domain user"
            // instead of throwing.
            try
            {
                using (var user = UserPrincipal.Current)
                {
                    return user.ContextType == ContextType.Domain;
                }
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// The domain account as DOMAIN\account.
        /// </summary>
        public static string CurrentAccountName()
        {
            using (var user = UserPrincipal.Current)
            {
                // For example, context name CORP and account jdoe give CORP\jdoe, while a local
                // account gives just jdoe. Unlike UserIsDomainUser, this method does not catch
                // failures.
                return user.ContextType == ContextType.Domain ? $@"{user.Context.Name}\{user.SamAccountName}" : user.SamAccountName;
            }
        }

        /// <summary>
        /// Domain and DomainController stay null for non-domain accounts. Groups lists the names of
        /// the account's groups. Exceptions from the principal or GetGroups reach the caller.
        /// </summary>
        public static LdapUser GetCurrentUserDetails()
        {
            using (var user = UserPrincipal.Current)
            {
                return new LdapUser
                {
                    Domain = user.ContextType == ContextType.Domain ? user.Context.Name : null,
                    DomainController = user.ContextType == ContextType.Domain ? user.Context.ConnectedServer : null,
                    SamAccountName = user.SamAccountName,
                    UserPrincipalName = user.UserPrincipalName,
                    DisplayName = user.DisplayName,
                    GivenName = user.GivenName,
                    Surname = user.Surname,
                    EmailAddress = user.EmailAddress,
                    Telephone = user.VoiceTelephoneNumber,
                    Description = user.Description,
                    Groups = user.GetGroups().Select(g => g.Name).ToList()
                };
            }
        }
    }

    /// <summary>
    /// Logs on silently as the Windows domain account that the server trusts.
    /// </summary>
    public class AdLogonProvider : ILogonProvider
    {
        /// <summary>
        /// This is evaluated once per instance, at construction, so the provider keeps the name of
        /// the account that created it. Construction throws if the principal cannot be read.
        /// </summary>
        public string AccountName { get; } = DesktopAdFuncs.CurrentAccountName();

        public AdDesktopLogonType LogonType => AdDesktopLogonType.ActiveDirectory;

        public Task<LogonResponse> LogonAsync(MimevelServiceClient client)
        {
            return client.PostAsync<LogonResponse>("logon/ad", new { Account = AccountName });
        }

        /// <summary>
        /// The offline proof is just the account name, the same value LogonAsync sends.
        /// </summary>
        public string OfflineProof(LogonResponse response)
        {
            return AccountName;
        }

        public bool AcceptsOffline(LogonResponse cached)
        {
            // This compares the cached OfflinePasswordHash with the account name using an ordinal
            // comparison that ignores case. So corp\JDOE and CORP\jdoe both match.
            return string.Equals(cached.OfflinePasswordHash, AccountName, StringComparison.OrdinalIgnoreCase);
        }
    }
}
