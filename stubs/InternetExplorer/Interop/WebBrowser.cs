// Stand-in for Internet Explorer's browser object (SHDocVw), which does not exist here: a browser
// that loads a page from a file or an http://localhost address into the mshtml stand-in and raises
// BeforeNavigate2 and DocumentComplete as Internet Explorer does.
using System.Collections.Concurrent;
using System.IO;
using System.Net;
using System.Runtime.InteropServices;

// The type library whose types an add-on may embed (its DWebBrowserEvents2 handler types).
[assembly: ImportedFromTypeLib("SHDocVw")]
[assembly: Guid("eab22ac0-30c1-11cf-a7eb-0000c05bae0b")]

namespace SHDocVw
{
    public delegate void DWebBrowserEvents2_DocumentCompleteEventHandler(object pDisp, ref object URL);

    public delegate void DWebBrowserEvents2_BeforeNavigate2EventHandler(object pDisp, ref object URL, ref object Flags, ref object TargetFrameName, ref object PostData, ref object Headers, ref bool Cancel);

    public interface IWebBrowser2
    {
        object Document { get; }
        string LocationURL { get; }
        void Navigate(string URL, object Flags = null, object TargetFrameName = null, object PostData = null, object Headers = null);
    }

    public class NavigationRequest
    {
        public NavigationRequest(string url, string headers)
        {
            Url = url;
            Headers = headers;
        }

        public string Url { get; }
        public string Headers { get; }
    }

    public class WebBrowser : IWebBrowser2
    {
        public event DWebBrowserEvents2_DocumentCompleteEventHandler DocumentComplete;
        public event DWebBrowserEvents2_BeforeNavigate2EventHandler BeforeNavigate2;

        public object Document { get; private set; }

        public string LocationURL { get; private set; }

        /// <summary>
        /// Navigations asked for through <see cref="Navigate" />, which the browser's host loads.
        /// </summary>
        public BlockingCollection<NavigationRequest> NavigationRequests { get; } = new BlockingCollection<NavigationRequest>();

        public void Navigate(string URL, object Flags = null, object TargetFrameName = null, object PostData = null, object Headers = null)
        {
            NavigationRequests.Add(new NavigationRequest(URL, Headers as string));
        }

        /// <summary>
        /// Loads a page: BeforeNavigate2 (which may cancel it), then the page is read with the extra
        /// headers ("Name: value" lines) and DocumentComplete is raised.
        /// </summary>
        public bool Load(string url, string headers)
        {
            object urlObject = url, flags = 0, target = "_self", postData = null, headersObject = headers;
            var cancel = false;
            BeforeNavigate2?.Invoke(this, ref urlObject, ref flags, ref target, ref postData, ref headersObject, ref cancel);
            if (cancel)
            {
                return false;
            }
            Document = new mshtml.HTMLDocument(Read(url, headers), url);
            LocationURL = url;
            DocumentComplete?.Invoke(this, ref urlObject);
            return true;
        }

        private static string Read(string url, string headers)
        {
            if (!url.StartsWith("http://") && !url.StartsWith("https://"))
            {
                return File.ReadAllText(url.StartsWith("file://") ? new System.Uri(url).LocalPath : url);
            }
            using (var client = new WebClient())
            {
                foreach (var line in (headers ?? string.Empty).Split(new[] { "\r\n", "\n" }, System.StringSplitOptions.RemoveEmptyEntries))
                {
                    var colon = line.IndexOf(':');
                    client.Headers[line.Substring(0, colon).Trim()] = line.Substring(colon + 1).Trim();
                }
                try
                {
                    return client.DownloadString(url);
                }
                catch (WebException e) when (e.Response != null)
                {
                    // As a browser does, an error status shows the page that came with it.
                    using (var reader = new StreamReader(e.Response.GetResponseStream()))
                    {
                        return reader.ReadToEnd();
                    }
                }
            }
        }
    }
}
