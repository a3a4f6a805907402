/*
 * The shapes of the server's replies: a success flag with an optional message, plus, after a
 * logon, the user, their roles and whether the server could be reached. ToString turns a reply
 * into text for showing to the user.
 */
using System.Collections.Generic;
using System.Linq;

namespace CalmeMex.Model.Common.V2Api
{
    public class ApiBaseResponse
    {
        public bool Successful { get; set; }
        public string Result { get; set; }

        public override string ToString()
        {
            // For example, a failure with Result "Timeout" gives "Failed: Timeout", and a success
            // with no Result gives "Successful".
            return (Successful ? "Successful" : "Failed") + (string.IsNullOrEmpty(Result) ? string.Empty : ": " + Result);
        }
    }

    public class ApiUser
    {
        public string Name { get; set; }
        public List<int> Roles { get; set; } = new List<int>();
        public bool HasPassPhraseSet { get; set; }
        public bool HasPrivateKey { get; set; }

        public bool HasRole(int role)
        {
            // An exact test for the role number in the Roles list.
            return Roles.Contains(role);
        }
    }

    /// <summary>
    /// The outcome of a logon. UserName is null until a logon has been tried.
    /// </summary>
    public class LoginResult : ApiBaseResponse
    {
        public string UserName { get; set; }
        public bool HasWebConnectivity { get; set; }
        public int ResultStatus { get; set; }
        public List<string> Comments { get; set; } = new List<string>();
        public ApiUser User { get; set; }

        public override string ToString()
        {
            // Each comment goes on its own line after the base text.
            return base.ToString() + string.Concat(Comments.Select(c => "\r\n" + c));
        }
    }

    /// <summary>
    /// The business that the user belongs to.
    /// </summary>
    public class LoginResult3 : ApiBaseResponse
    {
        public string BusinessName { get; set; }
    }
}
