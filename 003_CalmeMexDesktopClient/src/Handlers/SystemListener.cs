/*
 * Holds static, process-wide state for the desktop client and manages its subscription to native
 * OS window-hook events. StartListeningToEvents records the ids of all processes running at that
 * moment and then attaches the vault form's handler. StopListeningToEvents detaches that handler.
 * VaultForm must be assigned before either call, and both throw if it is null. The other forms,
 * the online flag, the bookmark-per-process map and the foreground window queue are shared static
 * state that other code reads and sets.
 */
using System;
using CalmeMex.Desktop.Service.BusinessObjects;
using System.Collections.Generic;
using System.Diagnostics;
using System.Reflection;
using CalmeMex.Windows.Native.EventHooks;
using C5;
using log4net;

namespace CalmeMex.Desktop.Client.Handlers
{
    public static class SystemListener
  {
        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// This class only adds to the set, so ids of processes that have since exited stay in it.
        /// </summary>
        public static readonly System.Collections.Generic.HashSet<int> RunningProcessIds = new System.Collections.Generic.HashSet<int>();
    private static int? _ownProcessId;
    /// <summary>
    /// Created once with a capacity of 10 and exposed only through the ForegroundWindows getter.
    /// </summary>
    private static CircularQueue<BookmarkedApplication> _foregroundWindows = new CircularQueue<BookmarkedApplication>(10);


        public static MyVaultForm VaultForm { get; set; }
        public static AdminForm AdminForm { get; set; }
        public static MainForm MainForm { get; set; }
        public static bool Online { get; set; }

        public static event BookmarkedApplicationNotification BookmarkRequiresLogin;
    public static Dictionary<int, BookmarkedApplication> BookmarkUsedByProcess { get; set; }

    public static void StartListeningToEvents()
    {
      if (VaultForm == null)
        throw new ArgumentNullException("VaultForm must be set");

      // Takes a snapshot of processes at listen time, so anything started afterwards is not in
      // RunningProcessIds.
      foreach (var process in Process.GetProcesses())
      {
        RunningProcessIds.Add(process.Id);
      }

      // VaultForm must be set before this, since its handler is what gets attached to the OS hook
      // events. Each logon starts listening, so a second one (online after offline) replaces the first.
      HookManager.OnWinHookEvent -= VaultForm.HookManager_WinHookEvent;
      HookManager.OnWinHookEvent += VaultForm.HookManager_WinHookEvent;
      log.Debug("Started listening to OS events");
    }

    public static CircularQueue<BookmarkedApplication> ForegroundWindows
    {
      get { return _foregroundWindows; }
    }

    public static int OwnProcessId
    {
      get
      {
        // The current process id is fetched lazily on first access and then cached, since it never
        // changes while the process runs.
        if (!_ownProcessId.HasValue)
        {
          _ownProcessId = Process.GetCurrentProcess().Id;
        }
        return _ownProcessId.Value;
      }
    }

    public static void StopListeningToEvents()
    {
      if (VaultForm == null)
        throw new ArgumentNullException("VaultForm must be set");
      HookManager.OnWinHookEvent -= VaultForm.HookManager_WinHookEvent;
      log.Debug("Stopped listening to OS events");
    }
  }
}
