/*
 * Runs the test server stub in-process for a single test. A unique temp folder holds the server's
 * data file and the client's offline cache, and binding a listener to port 0 picks a free loopback
 * port. The constructor starts the server. Start and Stop can be called again to simulate an
 * outage, or to make the server read edited data. LogonAsync and LoadAsync drive the real client
 * services against the stub. OfflineStore.Folder, the BookmarkEncryptionHelper keys and the AD
 * environment variable are all process-wide, so every fixture alive at the same time shares them.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Threading.Tasks;
using CalmeMex.Desktop.Service;
using CalmeMex.Desktop.Service.ServiceProvider;
using CalmeMex.Model.Common;
using CalmeMex.Model.Common.Enumerations;
using Newtonsoft.Json.Linq;

namespace CalmeMex.Tests
{
    /// <summary>
    /// The server stand-in on a free loopback port with a fresh copy of the seed, and a private
    /// offline cache folder.
    /// </summary>
    public sealed class ServerFixture : IDisposable
    {
        /// <summary>
        /// Replaced by each Start call, so Stop always acts on the most recently started server.
        /// </summary>
        private CalmeMexServer.Server _server;

        public ServerFixture()
        {
            // The "N" format gives 32 hex digits without dashes, so each fixture gets its own
            // folder name.
            Folder = Path.Combine(Path.GetTempPath(), "calmemex-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Folder);
            OfflineStore.Folder = Path.Combine(Folder, "cache");
            // Port 0 lets the operating system choose a free port. The listener is stopped again
            // so the server can bind that port itself.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            Port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            Start();
        }

        public string Folder { get; }
        public int Port { get; }
        public string Uri => $"http://localhost:{Port}/";
        public string DataFile => Path.Combine(Folder, "data.json");

        public void Start()
        {
            var seed = Path.Combine(TestPrograms.Root, "stubs", "CalmeMexServer", "seed.json");
            // The server is given the per-fixture data file path together with the seed that comes
            // with the stub.
            _server = new CalmeMexServer.Server(DataFile, seed, Port);
            _server.Start();
            // Start runs on the calling thread, and Serve then loops on a background thread, which
            // does not keep the test process alive.
            new Thread(_server.Serve) { IsBackground = true }.Start();
        }

        public void Stop()
        {
            // The data file stays in the folder, so a later Start serves the same data, including
            // any saved changes.
            _server.Stop();
        }

        /// <summary>
        /// Logs on as MainForm does and sets the encryption keys from the session.
        /// </summary>
        public async Task<LogonService> LogonAsync(ILogonProvider provider, bool online = true)
        {
            // Logs on with the given provider against this fixture's URI. Afterwards it copies the
            // session's salt, pass phrase and person key into the static BookmarkEncryptionHelper,
            // with Advanced encryption both ways. This copy happens after every logon, including
            // failed and offline ones, so the keys always belong to the latest session.
            var logon = new LogonService { Provider = provider };
            logon.UserContext.ServiceUri = Uri;
            await logon.LogonAsync(online);
            var context = logon.UserContext;
            BookmarkEncryptionHelper.PartySaltByteArray = context.PartySaltByteArray;
            BookmarkEncryptionHelper.PassPhraseText = context.PassPhraseText;
            BookmarkEncryptionHelper.PersonAesKeyBase64 = context.PersonAesKeyBase64;
            BookmarkEncryptionHelper.DecryptUsing = BookmarkEncryptionType.Advanced;
            BookmarkEncryptionHelper.EncryptUsing = BookmarkEncryptionType.Advanced;
            return logon;
        }

        public async Task<BookmarkService> LoadAsync(DesktopUserContext context)
        {
            // Each call creates a new BookmarkService and loads the user's data, so a repeated
            // call reads the server's current state.
            var service = new BookmarkService(context, "MimevelServer", true);
            await service.LoadUserDataAsync(context, true);
            return service;
        }

        /// <summary>
        /// Makes the operating system user the seed's alice as a domain account, through the
        /// Active Directory stand-in's directory file, with further edits of the stored data.
        /// </summary>
        public void TrustDomainAccountOfAlice(Action<JObject> edit = null)
        {
            // Writes a directory file naming the current operating system user, and points
            // CALMEMEX_AD_DIRECTORY at it. The file sits inside Folder, so Dispose removes it
            // together with the rest.
            var directory = Path.Combine(Folder, "directory.xml");
            File.WriteAllText(directory, $"<directory domain='CALMEMEX' server='dc1'><user samAccountName='{Environment.UserName}' displayName='Alice Smith' /></directory>");
            Environment.SetEnvironmentVariable("CALMEMEX_AD_DIRECTORY", directory);
            var data = JObject.Parse(File.ReadAllText(DataFile));
            // Edits the second entry in the seed's Users array, linking it to the current user in
            // the CALMEMEX domain. Any further edits are applied before the file is written back.
            data["Users"][1]["AdAccount"] = @"CALMEMEX\" + Environment.UserName;
            edit?.Invoke(data);
            File.WriteAllText(DataFile, data.ToString());
            // The server is restarted so that it reads the edited data file.
            Stop();
            Start();
        }

        public void Dispose()
        {
            // Clears the environment variable before the folder holding the directory file is
            // deleted. Stop runs before the recursive delete, so the server no longer uses the
            // data file.
            Environment.SetEnvironmentVariable("CALMEMEX_AD_DIRECTORY", null);
            Stop();
            Directory.Delete(Folder, true);
        }
    }
}
