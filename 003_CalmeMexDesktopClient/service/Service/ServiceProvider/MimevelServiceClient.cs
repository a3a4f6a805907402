/*
 * Talks to the server with JSON over HTTP and keeps per-user data on disk for offline use.
 * GetAsync and PostAsync build requests against the base URI and hand them to SendAsync. SendAsync
 * adds the session token header when one was given, throws on a non-success status and otherwise
 * deserialises the body. All clients share one static HttpClient and its timeout. OfflineStore
 * serialises values to JSON, encrypts them for the current Windows user and files them by user
 * name and kind under one folder.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Http;
using System.Security.Cryptography;
using System.Text;
using System.Threading.Tasks;
using CalmeMex.Model.Common.DesktopClient;
using Newtonsoft.Json;

namespace CalmeMex.Desktop.Service.ServiceProvider
{
    /// <summary>
    /// The server's logon answer.
    /// </summary>
    public class LogonResponse
    {
        public bool Successful { get; set; }
        public string Result { get; set; }
        public string Token { get; set; }
        public string UserName { get; set; }
        public string DisplayName { get; set; }
        public List<int> Roles { get; set; } = new List<int>();
        public string BusinessName { get; set; }
        public string PassPhraseText { get; set; }
        public string PartySalt { get; set; }

        /// <summary>
        /// The person's AES key, encrypted with the key derived from the pass phrase and salt.
        /// </summary>
        public string EncryptedPersonAesKey { get; set; }
        public string EncryptionLevel { get; set; }
        public bool HasPrivateKey { get; set; }

        /// <summary>
        /// Kept in the offline cache only: a hash of the password the user logged on with.
        /// </summary>
        public string OfflinePasswordHash { get; set; }
    }

    /// <summary>
    /// A user's vault as the server sends it.
    /// </summary>
    public class UserData
    {
        public List<DesktopBookmark> Bookmarks { get; set; } = new List<DesktopBookmark>();
        public List<DesktopApplicationTemplate> Templates { get; set; } = new List<DesktopApplicationTemplate>();
        public List<DesktopWorkgroup> Workgroups { get; set; } = new List<DesktopWorkgroup>();
        public List<GroupCredential> GroupCredentials { get; set; } = new List<GroupCredential>();
    }

    /// <summary>
    /// JSON over HTTP to the server at the service URI, with the session token once logged on.
    /// </summary>
    public class MimevelServiceClient
    {
        /// <summary>
        /// Shared by every instance so that connections are reused; a request running past 15
        /// seconds fails with an exception from SendAsync, or yields false from PingAsync.
        /// </summary>
        private static readonly HttpClient _http = new HttpClient { Timeout = TimeSpan.FromSeconds(15) };
        private readonly string _baseUri;
        private readonly string _token;

        public MimevelServiceClient(string serviceUri, string token = null)
        {
            // Normalises the URI to exactly one trailing slash so paths join cleanly: "svc",
            // "svc/" and "svc//" all become "svc/", and a null URI becomes "/".
            _baseUri = (serviceUri ?? string.Empty).TrimEnd('/') + "/";
            _token = token;
        }

        public async Task<T> GetAsync<T>(string path)
        {
            return await SendAsync<T>(new HttpRequestMessage(HttpMethod.Get, _baseUri + path)).ConfigureAwait(false);
        }

        public async Task<T> PostAsync<T>(string path, object body)
        {
            var request = new HttpRequestMessage(HttpMethod.Post, _baseUri + path)
            {
                Content = new StringContent(JsonConvert.SerializeObject(body), Encoding.UTF8, "application/json")
            };
            return await SendAsync<T>(request).ConfigureAwait(false);
        }

        private async Task<T> SendAsync<T>(HttpRequestMessage request)
        {
            // Requests made before logon carry no token header.
            if (_token != null)
            {
                request.Headers.Add("X-Session-Token", _token);
            }
            using (var response = await _http.SendAsync(request).ConfigureAwait(false))
            {
                // The body is read before the status check so a failure's text goes into the
                // exception message, e.g. "401 Unauthorized: ...".
                var text = await response.Content.ReadAsStringAsync().ConfigureAwait(false);
                if (!response.IsSuccessStatusCode)
                {
                    throw new HttpRequestException($"{(int)response.StatusCode} {response.ReasonPhrase}: {text}");
                }
                return JsonConvert.DeserializeObject<T>(text);
            }
        }

        /// <summary>
        /// True when the server answers at all.
        /// </summary>
        public async Task<bool> PingAsync()
        {
            try
            {
                // Uses the shared client directly and sends no token, so it tests reachability
                // only; a status outside 2xx counts as no answer.
                using (var response = await _http.GetAsync(_baseUri + "ping").ConfigureAwait(false))
                {
                    return response.IsSuccessStatusCode;
                }
            }
            catch (Exception)
            {
                // Timeouts and connection failures return false instead of throwing.
                return false;
            }
        }
    }

    /// <summary>
    /// What a user's last logon and vault leave on this computer for offline use, protected for the
    /// current operating system user.
    /// </summary>
    public static class OfflineStore
    {
        /// <summary>
        /// Settable, and every read and write uses the value current at the time of the call.
        /// </summary>
        public static string Folder { get; set; } = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "CalmeMex");

        /// <summary>
        /// Lower-cases the user name, turns each character that is not a letter or digit into an
        /// underscore and adds the kind as the extension; e.g. "Admin.User" and "logon" give
        /// "admin_user.logon", so "a.b" and "a_b" share one file.
        /// </summary>
        private static string FileOf(string userName, string kind)
        {
            var name = new StringBuilder();
            foreach (var c in userName.ToLowerInvariant())
            {
                name.Append(char.IsLetterOrDigit(c) ? c : '_');
            }
            return Path.Combine(Folder, name + "." + kind);
        }

        public static void Write<T>(string userName, string kind, T value)
        {
            Directory.CreateDirectory(Folder);
            var bytes = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(value));
            // Encrypted for the current Windows user with no extra entropy, so it reads back only
            // under that user; an existing file is overwritten.
            File.WriteAllBytes(FileOf(userName, kind), ProtectedData.Protect(bytes, null, DataProtectionScope.CurrentUser));
        }

        public static T Read<T>(string userName, string kind) where T : class
        {
            var file = FileOf(userName, kind);
            // A missing file means nothing was cached, but a file that cannot be decrypted, such
            // as one written under another Windows user, throws from Unprotect instead.
            if (!File.Exists(file))
            {
                return null;
            }
            var bytes = ProtectedData.Unprotect(File.ReadAllBytes(file), null, DataProtectionScope.CurrentUser);
            return JsonConvert.DeserializeObject<T>(Encoding.UTF8.GetString(bytes));
        }

        public static DateTime? WrittenAt(string userName, string kind)
        {
            var file = FileOf(userName, kind);
            // The file's local last-write time, which is the last Write for that user and kind, or
            // null when no file exists.
            return File.Exists(file) ? File.GetLastWriteTime(file) : (DateTime?)null;
        }
    }
}
