using System;
using System.Diagnostics;
using CalmeMex.Model.Common.DesktopClient;

namespace CalmeMex.Desktop.Service.BusinessObjects
{
    public delegate void BookmarkedApplicationNotification(BookmarkedApplication bookmarkedApplication);

    /// <summary>
    /// A launched or watched program's window and process, and the login used for it.
    /// </summary>
    public class BookmarkedApplication
    {
        public DesktopBookmark Bookmark { get; set; }
        public IntPtr hApplicationWindow { get; set; }
        public IntPtr hPreviousWindow { get; set; }
        public Process Process { get; set; }
        public int ProcessId { get; set; }
    }
}
