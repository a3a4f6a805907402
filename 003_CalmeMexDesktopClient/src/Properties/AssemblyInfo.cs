using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[assembly: AssemblyTitle("CalmeMex Desktop Client")]
[assembly: AssemblyDescription("Single sign-on desktop client: the vault of logins and the administration of templates and workgroups.")]
[assembly: AssemblyCompany("CalmeMex")]
[assembly: AssemblyProduct("CalmeMex Desktop Client")]
[assembly: AssemblyCopyright("Copyright © CalmeMex")]
[assembly: ComVisible(false)]
[assembly: InternalsVisibleTo("CalmeMex.Tests")]
[assembly: AssemblyVersion("1.0.*")]
