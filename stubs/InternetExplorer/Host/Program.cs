// Stand-in for Internet Explorer (iexplore.exe), which does not exist here. It plays IE's part for
// the add-on and no more: it loads the page into the browser stand-in, creates the add-on and calls
// SetSite, raises BeforeNavigate2 and DocumentComplete, gives the add-on a few seconds to receive
// and run a script, follows the navigations it is asked for, prints the page's form fields and what
// was clicked and navigated, and exits.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using CalmeMex.Desktop.BHO;
using SHDocVw;

namespace InternetExplorer
{
    public static class Program
    {
        [STAThread]
        public static int Main(string[] args)
        {
            if (args.Length == 0)
            {
                Console.Error.WriteLine("usage: iexplore <url or file> [--wait seconds]");
                return 2;
            }
            var url = args[0].Contains("://") ? args[0] : new Uri(Path.GetFullPath(args[0])).AbsoluteUri;
            var waitIndex = Array.IndexOf(args, "--wait");
            var wait = TimeSpan.FromSeconds(waitIndex >= 0 && waitIndex + 1 < args.Length ? double.Parse(args[waitIndex + 1]) : 5);

            var browser = new WebBrowser();
            var addOn = new BHO();
            addOn.SetSite(browser);
            var navigations = new List<NavigationRequest>();
            var clicks = new List<string>();
            browser.Load(url, null);
            var deadline = DateTime.Now + wait;
            while (DateTime.Now < deadline)
            {
                if (browser.NavigationRequests.TryTake(out var request, 250))
                {
                    navigations.Add(request);
                    clicks.AddRange(((mshtml.HTMLDocument)browser.Document).Clicks);
                    browser.Load(request.Url, request.Headers);
                }
            }

            var document = (mshtml.HTMLDocument)browser.Document;
            Console.WriteLine("Page: " + document.url);
            foreach (var field in document.FormFields())
            {
                Console.WriteLine("Field: " + field);
            }
            foreach (var click in clicks.Concat(document.Clicks))
            {
                Console.WriteLine("Click: " + click);
            }
            foreach (var navigation in navigations)
            {
                Console.WriteLine("Navigation: " + navigation.Url + (navigation.Headers == null ? string.Empty : " [" + navigation.Headers + "]"));
            }
            addOn.SetSite(null);
            return 0;
        }
    }
}
