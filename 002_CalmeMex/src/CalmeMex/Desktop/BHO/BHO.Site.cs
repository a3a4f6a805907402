using SHDocVw;

namespace CalmeMex.Desktop.BHO
{
    public partial class BHO
    {
        /// <summary>
        /// Internet Explorer hands the add-on its browser when a window opens, and null when it
        /// closes.
        /// </summary>
        public int SetSite(object site)
        {
            if (site != null)
            {
                _webBrowser = (WebBrowser)site;
                // BeforeNavigate2 fires before the first DocumentComplete and needs the client. The
                // handlers are method groups, so they take the browser's own handler types.
                if (_signalR == null)
                {
                    _signalR = new SignalRClient(this);
                }
                _webBrowser.DocumentComplete += OnDocumentComplete;
                _webBrowser.BeforeNavigate2 += _webBrowser_BeforeNavigate2;
            }
            else if (_webBrowser != null)
            {
                _webBrowser.DocumentComplete -= OnDocumentComplete;
                _webBrowser.BeforeNavigate2 -= _webBrowser_BeforeNavigate2;
                _signalR?.DisconnectMe();
                _webBrowser = null;
            }

            return 0;
        }
    }
}
