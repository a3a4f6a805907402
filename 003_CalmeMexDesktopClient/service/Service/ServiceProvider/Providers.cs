using System;
using System.Collections.Generic;
using System.Security.Cryptography;
using System.Text;
using System.Threading.Tasks;
using CalmeMex.Model.Common.DesktopClient;
using CalmeMex.Model.Common.Enumerations;
using CalmeMex.Model.Common.V2Api;

namespace CalmeMex.Desktop.Service.ServiceProvider
{
    /// <summary>
    /// A way of logging on to the server.
    /// </summary>
    public interface ILogonProvider
    {
        /// <summary>
        /// The account logged on with; the offline cache is kept under it.
        /// </summary>
        string AccountName { get; }

        AdDesktopLogonType LogonType { get; }

        Task<LogonResponse> LogonAsync(MimevelServiceClient client);

        /// <summary>
        /// What the offline cache keeps to let this logon in again without the server.
        /// </summary>
        string OfflineProof(LogonResponse response);

        bool AcceptsOffline(LogonResponse cached);
    }

    /// <summary>
    /// Logs on with a user name and password.
    /// </summary>
    public class UserPasswordLogonProvider : ILogonProvider
    {
        private readonly string _password;

        public UserPasswordLogonProvider(string userName, string password)
        {
            AccountName = userName;
            _password = password;
        }

        public string AccountName { get; }

        public AdDesktopLogonType LogonType => AdDesktopLogonType.UserPassword;

        public Task<LogonResponse> LogonAsync(MimevelServiceClient client)
        {
            return client.PostAsync<LogonResponse>("logon", new { UserName = AccountName, Password = _password });
        }

        public string OfflineProof(LogonResponse response)
        {
            using (var derive = new Rfc2898DeriveBytes(Encoding.UTF8.GetBytes(_password), Encoding.UTF8.GetBytes(AccountName.ToLowerInvariant() + "/offline"), 10000))
            {
                return Convert.ToBase64String(derive.GetBytes(32));
            }
        }

        public bool AcceptsOffline(LogonResponse cached)
        {
            return cached.OfflinePasswordHash != null && cached.OfflinePasswordHash == OfflineProof(cached);
        }
    }

    /// <summary>
    /// Where the logins of a user are kept.
    /// </summary>
    public interface IBookmarkProvider
    {
        Task<UserData> LoadAsync();

        /// <summary>
        /// Saves the templates, then the logins; the answer holds the id of each in the order sent.
        /// </summary>
        Task<SaveResult> SaveAsync(List<DesktopApplicationTemplate> templates, List<DesktopBookmark> bookmarks, BookmarkEncryptionType encryption);

        Task<ApiBaseResponse> DeleteBookmarkAsync(int dataSetInstanceId);

        Task<ApiBaseResponse> DeleteTemplateAsync(int dataSetInstanceTemplateId);

        Task AuditAsync(AuditAction action, string message, int? dataSetInstanceId);
    }

    public class SaveResult : ApiBaseResponse
    {
        public List<int> TemplateIds { get; set; } = new List<int>();
        public List<int> BookmarkIds { get; set; } = new List<int>();
    }

    /// <summary>
    /// The providers by the names that the setting BookmarkProviderType may hold.
    /// </summary>
    public static class BookmarkProviders
    {
        private static readonly Dictionary<string, Func<DesktopUserContext, IBookmarkProvider>> _providers =
            new Dictionary<string, Func<DesktopUserContext, IBookmarkProvider>>(StringComparer.OrdinalIgnoreCase)
            {
                { "MimevelServer", context => new MimevelBookmarkProvider(context) }
            };

        public static IBookmarkProvider Create(string name, DesktopUserContext context)
        {
            return name != null && _providers.TryGetValue(name, out var create) ? create(context) : null;
        }
    }

    /// <summary>
    /// Keeps the logins on the server at the session's service URI.
    /// </summary>
    public class MimevelBookmarkProvider : IBookmarkProvider
    {
        private readonly DesktopUserContext _context;

        public MimevelBookmarkProvider(DesktopUserContext context)
        {
            _context = context;
        }

        private MimevelServiceClient Client => new MimevelServiceClient(_context.ServiceUri, _context.SessionToken);

        public Task<UserData> LoadAsync()
        {
            return Client.GetAsync<UserData>("userdata");
        }

        public Task<SaveResult> SaveAsync(List<DesktopApplicationTemplate> templates, List<DesktopBookmark> bookmarks, BookmarkEncryptionType encryption)
        {
            return Client.PostAsync<SaveResult>("userdata/save", new { Templates = templates, Bookmarks = bookmarks, EncryptionLevel = encryption.ToString() });
        }

        public Task<ApiBaseResponse> DeleteBookmarkAsync(int dataSetInstanceId)
        {
            return Client.PostAsync<ApiBaseResponse>("bookmarks/delete", new { DataSetInstanceId = dataSetInstanceId });
        }

        public Task<ApiBaseResponse> DeleteTemplateAsync(int dataSetInstanceTemplateId)
        {
            return Client.PostAsync<ApiBaseResponse>("templates/delete", new { DataSetInstanceTemplateId = dataSetInstanceTemplateId });
        }

        public Task AuditAsync(AuditAction action, string message, int? dataSetInstanceId)
        {
            return Client.PostAsync<ApiBaseResponse>("audit", new { Action = action.ToString(), Message = message, DataSetInstanceId = dataSetInstanceId });
        }
    }
}
