// Stand-in for Active Directory, a sign-in service that is not here, as the members of
// System.DirectoryServices.AccountManagement that CalmeMex.ActiveDirectory calls (Mono lacks that
// assembly). The domain is a small directory file named by the environment variable
// CALMEMEX_AD_DIRECTORY:
//   <directory domain="CALMEMEX" server="dc1.calmemex.local">
//     <user samAccountName="alice" displayName="Alice Smith" givenName="Alice" surname="Smith"
//           emailAddress="alice@calmemex.local" telephone="0123" description="Sales"><group>Sales</group></user>
//   </directory>
// The current user is a domain user when the file lists the operating system's user name;
// otherwise the user is a local machine account.
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace System.DirectoryServices.AccountManagement
{
    public enum ContextType
    {
        Machine,
        Domain,
        ApplicationDirectory
    }

    public class PrincipalContext : IDisposable
    {
        public PrincipalContext(ContextType contextType, string name = null, string connectedServer = null)
        {
            ContextType = contextType;
            Name = name ?? Environment.MachineName;
            ConnectedServer = connectedServer ?? Environment.MachineName;
        }

        public ContextType ContextType { get; }
        public string Name { get; }
        public string ConnectedServer { get; }

        public void Dispose()
        {
        }
    }

    public abstract class Principal : IDisposable
    {
        public PrincipalContext Context { get; protected set; }
        public ContextType ContextType => Context.ContextType;
        public string SamAccountName { get; protected set; }
        public string Name { get; protected set; }
        public string DisplayName { get; protected set; }
        public string Description { get; protected set; }
        public string UserPrincipalName { get; protected set; }

        public void Dispose()
        {
        }
    }

    public class GroupPrincipal : Principal
    {
        internal GroupPrincipal(PrincipalContext context, string name)
        {
            Context = context;
            Name = SamAccountName = DisplayName = name;
        }
    }

    public class UserPrincipal : Principal
    {
        private readonly List<string> _groups = new List<string>();

        private UserPrincipal()
        {
        }

        public string GivenName { get; private set; }
        public string Surname { get; private set; }
        public string EmailAddress { get; private set; }
        public string VoiceTelephoneNumber { get; private set; }

        /// <summary>
        /// The user this process runs as.
        /// </summary>
        public static UserPrincipal Current
        {
            get
            {
                var userName = Environment.UserName;
                var file = Environment.GetEnvironmentVariable("CALMEMEX_AD_DIRECTORY");
                var directory = !string.IsNullOrEmpty(file) && File.Exists(file) ? XDocument.Load(file).Root : null;
                var entry = directory?.Elements("user").FirstOrDefault(u => string.Equals((string)u.Attribute("samAccountName"), userName, StringComparison.OrdinalIgnoreCase));
                if (entry == null)
                {
                    return new UserPrincipal { Context = new PrincipalContext(ContextType.Machine), SamAccountName = userName, Name = userName };
                }
                var domain = (string)directory.Attribute("domain");
                var principal = new UserPrincipal
                {
                    Context = new PrincipalContext(ContextType.Domain, domain, (string)directory.Attribute("server")),
                    SamAccountName = (string)entry.Attribute("samAccountName"),
                    Name = (string)entry.Attribute("displayName"),
                    DisplayName = (string)entry.Attribute("displayName"),
                    GivenName = (string)entry.Attribute("givenName"),
                    Surname = (string)entry.Attribute("surname"),
                    EmailAddress = (string)entry.Attribute("emailAddress"),
                    VoiceTelephoneNumber = (string)entry.Attribute("telephone"),
                    Description = (string)entry.Attribute("description"),
                    UserPrincipalName = $"{entry.Attribute("samAccountName")?.Value}@{domain?.ToLowerInvariant()}"
                };
                principal._groups.AddRange(entry.Elements("group").Select(g => g.Value));
                return principal;
            }
        }

        public IEnumerable<Principal> GetGroups()
        {
            return _groups.Select(g => new GroupPrincipal(Context, g));
        }
    }
}
