/*
 * A plain container for a directory user's details. DesktopAdFuncs.GetCurrentUserDetails fills it
 * from the current Windows principal.
 */
using System.Collections.Generic;

namespace CalmeMex.Model.Common.Ldap
{
    /// <summary>
    /// A directory user's details.
    /// </summary>
    public class LdapUser
    {
        public string Domain { get; set; }
        public string DomainController { get; set; }
        public string SamAccountName { get; set; }
        public string UserPrincipalName { get; set; }
        public string DisplayName { get; set; }
        public string GivenName { get; set; }
        public string Surname { get; set; }
        public string EmailAddress { get; set; }
        public string Telephone { get; set; }
        public string Description { get; set; }
        /// <summary>
        /// Group names only, never null on a new instance. DesktopAdFuncs replaces the list with
        /// the account's group names.
        /// </summary>
        public List<string> Groups { get; set; } = new List<string>();
    }
}
