/*
 * Runs page scripts inside Internet Explorer as a COM-registered browser helper object. When a
 * document finishes loading, it stores the URL and document. It then asks a local desktop client,
 * over a SignalR connection, for a script for that URL. The client replies through the hub's
 * RunScript callback, which parses the text into a DtcWebScript and passes it, with the stored
 * browser and document, to DtcScriptRunner. The outcome is logged back over the same connection.
 * RunScript reads the _document and _url that OnDocumentComplete last set, and static register and
 * unregister methods maintain the HKLM key the browser reads to load the object.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.Win32;
using CalmeMex.Windows.Scripting.Web;

namespace CalmeMex.Desktop.BHO
{
    [ComVisible(true)]
    [Guid("063AB0B1-B74C-4848-9391-915E2448A50D")]
    [ClassInterface(ClassInterfaceType.None)]
    public partial class BHO: IObjectWithSite 
    {
        [DllImport("ieframe.dll", CharSet = CharSet.Unicode, SetLastError = true)]
        public static extern int IEGetWriteableFolderPath(ref Guid clsidFolderID, ref string lppwstrPath);

        /// <summary>
        /// Registry path under HKEY_LOCAL_MACHINE in which each helper object is a subkey named by
        /// its braced CLSID; both RegisterBHO and UnregisterBHO use it.
        /// </summary>
        public static readonly string BHOKEYNAME = @"Software\Microsoft\Windows\CurrentVersion\Explorer\Browser Helper Objects";
        private SHDocVw.WebBrowser _webBrowser;
        private mshtml.HTMLDocument _document;

        /// <summary>
        /// Stamped after each RunScript that does not throw. For example, if a script ran at
        /// 10:00:00.4 and a load completes at 10:00:01.2, the 0.8 second gap is under one second,
        /// so only a warning is logged and no script is requested.
        /// </summary>
        private DateTime _lastScriptRun = DateTime.MinValue;

        private SignalRClient _signalR;

        private const int NavOpenNewForegroundTab = 65536;

        /// <summary>
        /// Each completed load first replaces the SignalR client when it is missing or reports
        /// Disconnected, so every load retries the connection; that constructor blocks while it
        /// probes ports.
        /// </summary>
        public void OnDocumentComplete(object pDisp, ref object URL)
        {
            try
            {
                if (_signalR == null || _signalR.Disconnected)
                {
                    _signalR = new SignalRClient(this);
                    _signalR.Log("Reinitialised _signalR", "INFO");
                }

                // Blank and placeholder loads return before anything is stored, so _url and
                // _document keep the values from the last real page.
                if (URL.ToString() == "about:blank" || URL.ToString() == "javascript:false")
                {
                    _signalR.Log($"Url is {URL}, exiting OnDocumentComplete", "DEBUG");
                    return;
                }

                string strUrl = String.Empty;
                try
                {
                    strUrl = URL.ToString();
                    _url = strUrl;
                }
                catch (Exception ex)
                {
                    _signalR.Log($"error setting sUrl: {ex.Message}", "ERROR");
                }

                try
                {
                    // A document that is not an HTMLDocument makes the cast throw; this is logged,
                    // and _document keeps its previous value because the assignment never happens.
                    _document = (mshtml.HTMLDocument)_webBrowser.Document;
                    _signalR.Log($"_document url is {_document.url}", "INFO");
                }
                catch (Exception ex)
                {
                    _signalR.Log(ex.Message, "ERROR");
                }

                var textMessage = "Document Complete for URL " + strUrl;
                try
                {
                    _signalR.Log(textMessage, "INFO");
                }
                catch (Exception ex)
                {
                    MessageBox.Show("error sending text message", ex.Message);
                }
                try
                {
                    // Compared with the last script run so that loads completing within one second
                    // of it do not request another script.
                    if (DateTime.Now.Subtract(_lastScriptRun) < TimeSpan.FromSeconds(1))
                    {
                        _signalR.Log($"Script for {_url} on client id: {_signalR.ClientId} last run less than a second ago", "WARN");
                    }
                    else
                    {
                        _signalR.Log($"Requesting script for {_url} on client id: {_signalR.ClientId}", "DEBUG");
                        _signalR.TryGetScript(strUrl);
                    }
                }
                catch (Exception ex)
                {
                    MessageBox.Show(ex.Message);
                }
            }
            catch (NullReferenceException)
            {
                var errorMessage = string.Empty;
                if (_signalR == null)
                {
                    errorMessage += "_signalR is null\n";
                }
                if (_document == null)
                {
                    errorMessage += "_document is null\n";
                }
                if (pDisp == null)
                {
                    errorMessage += "pDisp is null\n";
                }
                if (URL == null)
                {
                    errorMessage += "URL is null";
                }

                _signalR?.Log(errorMessage, "INFO");
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        private string _url;

        /// <summary>
        /// Parses pushed script text and runs it against the browser and document saved by the last
        /// completed load. A null document only draws a warning; the failure then surfaces through
        /// the runner's status or the catch below.
        /// </summary>
        public void RunScript(string script)
        {
            _signalR.Log($"Received script for {_url} current document url is {_document?.url}", "INFO");
            if (_document == null)
            {
                _signalR.Log("_document is null", "WARN");
            }

            try
            {
                var scriptToRun = new DtcWebScript();
                scriptToRun.Parse(script);
                var runner = new DtcScriptRunner(_webBrowser, _document, scriptToRun);
                runner.Run();
                switch (runner.Status)
                {
                    case DtcRunnerStatus.FinishedOk:
                        _signalR.Log("Script ran Ok", "INFO");
                        break;
                    case DtcRunnerStatus.FinishedError:
                        _signalR.Log("Finished with Error", "WARN");
                        _signalR.Log(runner.ErrorMessage, "WARN");
                        _signalR.Log(runner.CommandWithError.ToString(), "WARN");
                        break;
                    default:
                        _signalR.Log("Finished with unexpected status " + runner.Status, "ERROR");
                        break;
                }

                // Reached whenever parsing and running did not throw, including runs that finished
                // with an error status, so a failed command still suppresses script requests for
                // the next second.
                _lastScriptRun = DateTime.Now;
            }
            catch (Exception ex)
            {
                var logMessage = $"Exception running BHO script: {ex.Message}\r\n{ex.StackTrace}";
                var errmsg =
                    $"There was an error running a script against this web page.\r\n\r\nThe error message is '{ex.Message}', full details in the log file.";
                _signalR.Log(logMessage, "ERROR");
                MessageBox.Show(errmsg, "Error Running SSO Script", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Called during COM registration of this type and writes under HKLM, so it needs
        /// administrative rights. Existing keys are reopened, so registering again is harmless. The
        /// NoExplorer DWORD of 1 keeps Windows Explorer from loading the object.
        /// </summary>
        [ComRegisterFunction]
        public static void RegisterBHO(Type type)
        {
            var registryKey = Registry.LocalMachine.OpenSubKey(BHOKEYNAME, true) ??
                              Registry.LocalMachine.CreateSubKey(BHOKEYNAME);

            var guid = type.GUID.ToString("B");
            var ourKey = registryKey.OpenSubKey(guid, true) ?? registryKey.CreateSubKey(guid);

            ourKey.SetValue("NoExplorer", 1, RegistryValueKind.DWord);
            registryKey.Close();
            ourKey.Close();
        }

        /// <summary>
        /// Removes only this type's CLSID subkey; with throwOnMissingSubKey false and the null
        /// checks, nothing happens when the parent key or the subkey is absent.
        /// </summary>
        [ComUnregisterFunction]
        public static void UnregisterBHO(Type type)
        {
            var registryKey = Registry.LocalMachine.OpenSubKey(BHOKEYNAME, true);
            var guid = type.GUID.ToString("B");

            registryKey?.DeleteSubKey(guid, false);
            registryKey?.Close();
        }

        // ReSharper disable once UnusedMember.Global
        // ReSharper disable once UnusedParameter.Global
        public int GetSite(ref Guid guid, out IntPtr ppvSite)
        {
            if (_signalR == null)
            {
                _signalR = new SignalRClient(this);
            }

            // The site is obtained by querying the browser's IUnknown for the requested interface.
            // The temporary IUnknown reference is released here, and the reference returned in
            // ppvSite belongs to the caller.
            var punk = Marshal.GetIUnknownForObject(_webBrowser);
            var hresult = Marshal.QueryInterface(punk, ref guid, out ppvSite);
            Marshal.Release(punk);

            return hresult;
        }

        // ReSharper disable once UnusedMember.Local
        // ReSharper disable once UnusedParameter.Local
        private void _webBrowser_BeforeNavigate2(object pDisp, ref object URL, ref object Flags, ref object TargetFrameName, ref object PostData, ref object Headers, ref bool Cancel)
        {
            // Forwards each navigation URL to the desktop client before the navigation starts;
            // _signalR is used with no null check, so a client must already exist.
            _signalR.Log($"BeforeNavigate2 called for {URL}", "DEBUG");
            _signalR.RunDesktopScript(URL.ToString());
        }
    }
}
