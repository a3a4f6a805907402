/*
 * Shows the user's logins in a bookmark list and turns list clicks and toolbar buttons into
 * launching, viewing, editing, creating and deleting logins. The host MainForm supplies the
 * services, the bookmark collections and the connection state, and this form reads them on almost
 * every action. The selected login is kept in _currentBookmark, which the list pushes through
 * OnNext and which clicks and toolbar actions also overwrite. Edit, delete and the password
 * generator act on that field. Launches and auto-logins record each launched process id and its
 * BookmarkedApplication in the static SystemListener tables, and the list view size comes from a
 * saved setting.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using ComponentOwl.BetterListView;

using CalmeMex.Desktop.Client.Controls;
using CalmeMex.Desktop.Client.Handlers;
using CalmeMex.Desktop.Client.PluginInterface;
using CalmeMex.Desktop.Client.Properties;
using CalmeMex.Desktop.Client.Support;
using CalmeMex.Desktop.Service.BusinessObjects;
using CalmeMex.Model.Common.DesktopClient;
using CalmeMex.Model.Common.Enumerations;
using CalmeMex.Model.Common.Models;
using CalmeMex.Model.Common.V2Api;
using CalmeMex.Windows;
using CalmeMex.Windows.Controls;
using CalmeMex.Windows.Native.Win32;


using log4net;
using Syncfusion.Windows.Forms;
using Syncfusion.Windows.Forms.Tools;

namespace CalmeMex.Desktop.Client
{
	/// <summary>
	/// Also subscribes to its BookmarkList as an IObserver, so the list's current selection flows
	/// into _currentBookmark.
	/// </summary>
	public class MyVaultForm : NotifiableForm, IObserver<DesktopBookmark>
	{
		#region Private fields

		/// <summary>
		/// The login that edit, delete, launch and the password generator work on. It is null until
		/// the list pushes a selection or a click, create or auto-change action sets it.
		/// </summary>
		private DesktopBookmark _currentBookmark;
		private readonly MainForm _mainForm;
		private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		/// <summary>
		/// Subscription tokens keyed by the list they came from. SubscribeToBookmarkList disposes
		/// and removes any earlier entry first, so each list holds at most one subscription.
		/// </summary>
		private readonly Dictionary<object, IDisposable> _cancellations = new Dictionary<object, IDisposable>();

		/// <summary>
		/// Large tile width in pixels. With the ratio below, 216 * 296 / 666 gives a height of
		/// exactly 96, the designer's default tile size.
		/// </summary>
		private readonly int _largeTileWidth = 216;
		/// <summary>
		/// Height-to-width factor shared by every tile size. For example, a medium width of 162
		/// gives 162 * 296 / 666 = 72.
		/// </summary>
		private readonly double _tileWidthToHeightRatio = 296d / 666;
		/// <summary>
		/// Static, so every instance of the form shares this retry counter for BookmarksRefreshed.
		/// </summary>
		private static int _refreshCount;
		/// <summary>
		/// The view last chosen by SetViewSize. It is reapplied on every repopulate, so a refresh
		/// keeps the user's chosen view.
		/// </summary>
		private BetterListViewView _currentBookmarkListViewSize;


		#endregion

		#region Ctor

		/// <summary>
		/// Replaces the SystemListener process-to-bookmark table with an empty one, so entries from
		/// any earlier form are dropped. SetViewSize runs after InitializeComponent because it sets
		/// properties on bookmarkList and the display button.
		/// </summary>
		public MyVaultForm()
		{
			InitializeComponent();

			SystemListener.BookmarkUsedByProcess = new Dictionary<int, BookmarkedApplication>();

			SetWhiteLabel();
			SetViewSize();
		}

		/// <summary>
		/// This is the constructor to use in practice. Most methods dereference _mainForm, which
		/// the parameterless constructor leaves null.
		/// </summary>
		public MyVaultForm(MainForm mainForm)
			: this()
		{
			_mainForm = mainForm;
			bookmarkList.MainForm = mainForm;

			// Docking is done here rather than in the designer so the toolbar stays reachable at
			// design time, as the designer label notes.
			bookmarkList.Dock = DockStyle.Fill;
			bookmarkList.BookmarkLeftClick += BookmarkLeftClicked;
		}

		/// <summary>
		/// Set by SetupUiConnectivity and passed to both edit dialogs, so logins can be edited only
		/// with live data while online.
		/// </summary>
		public bool EditorsAreReadOnly { get; set; }

		private void SetWhiteLabel()
		{
			 
		}

		#endregion

		#region Methods

		/// <summary>
		/// Works out three flags and applies them to the toolbar. For example, offline cache false,
		/// online true and logged in true gives a writable list and an enabled Add button, with
		/// Connect hidden. With the offline cache in use, the list is read-only and Add is disabled
		/// whatever the connection state.
		/// </summary>
		public void SetupUiConnectivity(bool isOnline)
		{
			// A null BookmarkService means no user data has been loaded yet. In that case the
			// offline-cache flag is false and only isOnline decides read-only.
			bool usingOfflineCache = _mainForm.BookmarkService != null && _mainForm.BookmarkService.UserDataCache.IsOfflineCache;
			bool usingLiveDataAndConnected = !usingOfflineCache && isOnline;
			// LoginResult is read without a null check, so it must already be set when this is
			// called.
			bool loggedInToServer = _mainForm.UserContext.LoginResult.Successful;


			log.Debug(string.Format("Monitor: Online: {0} IsOfflineCache: {1} LoggedIn: {2}", isOnline, usingOfflineCache, loggedInToServer) +
				string.Format(" Cache ReadOnly: {0} Cache Valid: {1}  Never Connected: {2}", _mainForm.BookmarkService?.UserDataCache.IsReadOnly, _mainForm.BookmarkService?.UserDataCache.IsValid, _mainForm.BookmarkService == null));

			// Invoke is synchronous, so every toolbar flag is set before DoEvents lets the pending
			// repaint run.
			Invoke(new Action(() =>
			{
				bookmarkList.IsReadOnly = usingOfflineCache || !isOnline;
				EditorsAreReadOnly = usingOfflineCache || !isOnline;
				toolStripButtonAddBookmark.Enabled = usingLiveDataAndConnected && loggedInToServer;

				// Connect is shown only when a server is reachable but the user is not logged in.
				// It is always left enabled, overriding its designer default of disabled.
				toolStripButtonConnect.Visible = !loggedInToServer && isOnline;
				toolStripButtonConnect.Enabled = true;

				// The Admin button and its separator are visible for every admin, but the button
				// is enabled only with live data and a connection.
				bool isAdmin = _mainForm.UserIsAdmin;
				toolStripButtonAdmin.Visible = isAdmin;
				toolStripButtonAdmin.Enabled = isAdmin && usingLiveDataAndConnected;
				toolStripSeparatorAdmin.Visible = isAdmin;
				
			}));
			System.Windows.Forms.Application.DoEvents();
		}

		/// <summary>
		/// Does nothing until MainForm reports its data as loaded. On an exception it waits 200 ms
		/// and calls itself again, and the shared counter stops the retries after five failed
		/// attempts in total. Each returning call resets the counter to zero.
		/// </summary>
		public override void BookmarksRefreshed()
		{
			if (!_mainForm.DataIsLoaded)
			{
				return;
			}

			// Don't BeginInvoke because it's done on another thread - we want this to
			// be synchronous so the call returns when we've initialised the bookmark 		    

			try
			{
				Invoke(new Action(() =>
				{
					// Passes the bookmarks sorted by title, together with the saved view, so a
					// refresh keeps the user's view choice.
					PopulateBookmarkNavigatorGroup(this.bookmarkList, _mainForm.AllBookmarks.OrderBy(s => s.Title), _currentBookmarkListViewSize);
				}));
			}
			catch (Exception e)
			{
				log.Debug($"Exception in BookmarksRefreshed TryCount:{_refreshCount}  Exception: {e.Message} ");
				Thread.Sleep(200);
				_refreshCount++;
				if (_refreshCount < 5)
				{
					BookmarksRefreshed();
				}
			}

			_refreshCount = 0;
		}

		/// <summary>
		/// With a null or empty sequence it shows the no-logins message but still assigns the
		/// sequence to the list. Each call renews the subscription so OnNext keeps receiving the
		/// list's selection.
		/// </summary>
		private void PopulateBookmarkNavigatorGroup(BookmarkList bmList, IEnumerable<DesktopBookmark> bookmarks, BetterListViewView view)
		{
			if (bookmarks == null || !bookmarks.Any())
			{
				bmList.ShowNoLoginsMessage();
			}
			bmList.Bookmarks = bookmarks;
			bmList.View = view;
			SubscribeToBookmarkList(bmList);
		}

		/// <summary>
		/// Unsubscribing first keeps Dictionary.Add from throwing on a list that is already
		/// subscribed.
		/// </summary>
		public void SubscribeToBookmarkList(BookmarkList bmList)
		{
			UnsubscribeToBookmarkList(bmList);
			_cancellations.Add(bmList, bmList.Subscribe(this));
		}

		public void UnsubscribeToBookmarkList(BookmarkList bmList)
		{
			if (_cancellations.ContainsKey(bmList))
			{
				_cancellations[bmList].Dispose();
				_cancellations.Remove(bmList);
			}
		}

		/// <summary>
		/// Receives the bookmark the list reports as selected and makes it the target of later
		/// toolbar actions.
		/// </summary>
		public void OnNext(DesktopBookmark value)
		{
			_currentBookmark = value;
		}

		/// <summary>
		/// Refuses while the user-data cache is disabled for saving. A vault entry opens the
		/// bookmark dialog with its third argument set to true, and a desktop application whose
		/// executable is missing gets an error. Anything else becomes current and is launched.
		/// </summary>
		private void BookmarkLeftClicked(object sender, DesktopBookmark bookmark)
		{
			if (_mainForm.BookmarkService.UserDataCache.IsDisabled)
			{
				const string title = "Saving Changes";
				const string prompt = "Please wait until the application has finished saving its changes before launching a login.";
				MessageBox.Show(this, prompt, title, MessageBoxButtons.OK, MessageBoxIcon.Error);
				return;
			}

			if (bookmark.ApplicationTemplate.TemplateTypeId == DesktopApplicationTemplate.VaultEntry)
			{
				// The launch audit runs on a pool thread and is not awaited, so the dialog opens
				// without waiting for the service call.
				Task.Run(() => _mainForm.BookmarkService.AuditBookmarkAction(bookmark, AuditAction.Launched));

				using (var frm = new DesktopBookmarkDialog(bookmark, _mainForm, true))
				{
					frm.ShowDialog(this);
				}
			}
			else if (bookmark.ApplicationTemplate.TemplateTypeId == DesktopApplicationTemplate.DesktopApplication && !bookmark.ApplicationTemplate.ApplicationExistsOnPC)
			{
				const string title = "Application Not Found";
				string prompt = "The program file for this login can not be found on your computer." +
					"\r\n\r\nTried to find: " + bookmark.PathToApp +
					"\r\n\r\nYou may edit the Path to App on the login's Advanced tab to correct this.";

				MessageBox.Show(this, prompt, title, MessageBoxButtons.OK, MessageBoxIcon.Error);
				log.InfoFormat("Could not find executable {0}", bookmark.PathToApp);
			}
			else
			{
				if (_currentBookmark != bookmark)
				{
					_currentBookmark = bookmark;
				}
				LaunchBookmark();
			}
		}

		public void LaunchAutoStartBookmarks()
		{
			foreach (DesktopWorkgroup grp in _mainForm.AllGroups.Where(p => p.AutoLaunchDesktopApps))
			{
				foreach (var appToLaunch in grp.Templates)
				{
					MessageBox.Show("Auto bookmark launch disabled for now");
				}
			}
		}

		private void LaunchBookmark()
		{
			LaunchBookmark(_currentBookmark, null);
		}

		/// <summary>
		/// Marks the bookmark LaunchedByApp, which GetBookmarkToUse uses to prefer it when several
		/// logins match one process. For web templates it updates the script service, keyed by the
		/// bookmark's CommandLineArgs, before launching. SystemListener event listening is paused
		/// while the launcher runs and the resulting process id is registered.
		/// </summary>
		private void LaunchBookmark(DesktopBookmark bookmarkToLaunch, ApplicationChildAction childAction)
		{
			bookmarkToLaunch.LaunchedByApp = true;

			var bmApp = new BookmarkedApplication
			{
				Bookmark = bookmarkToLaunch
			};

			if (bookmarkToLaunch.ApplicationTemplate.IsWebTemplate)
			{
				try
				{
					MainForm.ScriptService.RemoveScriptHistoryEntry(bookmarkToLaunch.CommandLineArgs);
					MainForm.ScriptService.SetPreferredAccount(bookmarkToLaunch.CommandLineArgs, bookmarkToLaunch.UserName);
				}
				catch (Exception ex)
				{
					// A script-service failure is only logged, and the launch itself still goes
					// ahead.
					log.Error($"Uri was {bookmarkToLaunch.CommandLineArgs}", ex);
				}
			}

			SystemListener.StopListeningToEvents();

			LauncherFactory.Launch(_mainForm.BookmarkService, bmApp, childAction);

			// Uses whatever ProcessId the launcher left on bmApp.
			if (!SystemListener.RunningProcessIds.Contains(bmApp.ProcessId))
			{
				SystemListener.RunningProcessIds.Add(bmApp.ProcessId);

			}
			// An existing entry for the same process id is kept rather than replaced, so the first
			// bookmark recorded for a process stays.
			if (!SystemListener.BookmarkUsedByProcess.ContainsKey(bmApp.ProcessId))
			{
				SystemListener.BookmarkUsedByProcess.Add(bmApp.ProcessId, bmApp);
			}
			SystemListener.StartListeningToEvents();
		}

		/// <summary>
		/// Drops events with no type, no process or an exited process. An exception from HasExited
		/// is swallowed and processing continues. Only foreground-change events are passed on,
		/// marshalled synchronously to the UI thread, and handler errors are logged instead of
		/// propagating back into the hook.
		/// </summary>
		public void HookManager_WinHookEvent(object sender, Windows.Native.EventHooks.WinEventHookEventArgs e)
		{
			if (e.EventType == Windows.Native.EventHooks.WinEventHookEventType.NoEvent)
			{
				return;
			}

			var bmApp = new BookmarkedApplication
			{
				hApplicationWindow = e.hWndGainingFocus,
				hPreviousWindow = e.hWndLosingFocus,
				Process = e.Process
			};

			if (bmApp.Process == null)
			{
				return;
			}
			try
			{
				if (bmApp.Process.HasExited)
				{
					return;
				}
			}
			catch { }

			log.Debug(string.Format("Hook Fired: Process Title: {0}", e.Process.MainWindowTitle));

			if (e.EventType == Windows.Native.EventHooks.WinEventHookEventType.EVENT_SYSTEM_FOREGROUND)
			{
				Invoke(new Action(() =>
				{
					try
					{
						HandleWindowComingToForeground(bmApp, e.hWndGainingFocus);
					}
					catch (Exception ex)
					{
						log.Error("Error handling event " + e.EventType.ToString(), ex);
					}
				}));
			}
		}

		/// <summary>
		/// Currently only logs the process id, using a null-safe access on bmApp.
		/// </summary>
		private void HandleWindowComingToForeground(BookmarkedApplication bmApp, IntPtr hWndGainingFocus)
		{
			log.Debug($"Handle Window Coming to Foreground.  Process ID : {bmApp?.ProcessId}");
		}

		/// <summary>
		/// Looks up the bookmark recorded for this process and tests the window caption against
		/// each child action of that bookmark's template. The pattern is CaptionMatchRegexTemplate
		/// with WindowCaption substituted for {0}, so a template "^{0}$" and caption "Change
		/// Password" gives "^Change Password$", matched case-insensitively. A matching action is
		/// launched against this window.
		/// </summary>
		private void HandleProcessChildActions(BookmarkedApplication bmApp)
		{
			BookmarkedApplication bookmarkedApp = null;
			SystemListener.BookmarkUsedByProcess.TryGetValue(bmApp.ProcessId, out bookmarkedApp);

			// A process that was never recorded, or whose entry has no bookmark, is left alone.
			if (bookmarkedApp == null || bookmarkedApp.Bookmark == null)
			{
				return;
			}

			string windowCaption = Win32Helper.GetWindowText(bmApp.hApplicationWindow);
			foreach (ApplicationChildAction action in bookmarkedApp.Bookmark.ApplicationTemplate.ChildActions)
			{
				if (Regex.IsMatch(windowCaption, string.Format(action.CaptionMatchRegexTemplate, action.WindowCaption),
					RegexOptions.IgnoreCase))
				{
					// Only prevent rerun of the same script it may run as a child and generate interesting results
					if (bookmarkedApp.Bookmark.IsRunning)
					{
						// Returning here also skips any remaining child actions of the template.
						log.InfoFormat("Found ChildAction with caption '{0}' but ignoring as it is already running a script", windowCaption);
						return;
					}

					try
					{
						log.DebugFormat("Found ChildAction with caption {0} and injecting text", windowCaption);
						bmApp.Bookmark = bookmarkedApp.Bookmark; //we need one reference for our IObserver work to continue correctly
						// Set before launching so a second match for the same bookmark during the
						// script hits the IsRunning check above. The finally block clears it even
						// when the launch throws.
						bmApp.Bookmark.IsRunning = true;
						LauncherFactory.Launch(_mainForm.BookmarkService, bmApp, action);
						if (bmApp.Bookmark.IsModified)
						{
							// Modified data is saved only when the launcher reported no error.
							// Otherwise the user is told the changes were kept out of the saved
							// data.
							if (!bmApp.Bookmark.HadLauncherError)
							{
								_mainForm.SaveBookmarkData();
							}
							else
							{
								log.Error(
									$"Login \"{bmApp.Bookmark.Title}\" was modified during the script execution but not saved due to an execution error");
								var prompt = $"Login \"{bmApp.Bookmark.Title}\" was modified during the script execution, but there was an error running the script.  " +
											 "The changes have not been saved and you should check the application's data.";
								MessageBox.Show(this, prompt,
									"Changes Not Saved", MessageBoxButtons.OK, MessageBoxIcon.Error);
							}
						}
					}
					catch (Exception ex)
					{
						log.Error("Error executing script", ex);
					}
					finally
					{
						bmApp.Bookmark.IsRunning = false;
					}
				}
				else
				{
					log.DebugFormat("ChildAction found but window title does not match: {0} != {1}", windowCaption, action.WindowCaption);
				}
			}
		}

		/// <summary>
		/// Registers the process as known and stops if revalidation fails, which happens for a null
		/// bookmark. It then brings the window forward and records the bookmark for the process.
		/// Unlike LaunchBookmark, it overwrites an existing entry for the same process id. Finally
		/// it clears LaunchedByApp and launches the login with no child action.
		/// </summary>
		private void LoginToApp(BookmarkedApplication bmApp, IntPtr hWndGainingFocus)
		{
			// Add this process as a 'known' application that we wish to login to:
			if (!SystemListener.RunningProcessIds.Contains(bmApp.ProcessId))
			{
				SystemListener.RunningProcessIds.Add(bmApp.ProcessId);
			}
			if (!RevalidateUser(bmApp.Bookmark))
			{
				return;
			}
			Win32Helper.SetWindowAsForeground(hWndGainingFocus);

			// Store the bookmark for this process for future auto-logins:
			if (SystemListener.BookmarkUsedByProcess.ContainsKey(bmApp.ProcessId))
			{
				SystemListener.BookmarkUsedByProcess[bmApp.ProcessId] = bmApp;
			}
			else
			{
				SystemListener.BookmarkUsedByProcess.Add(bmApp.ProcessId, bmApp);
			}

			if (bmApp.Bookmark != null)
			{
				log.Debug("Bookmark !! FOUND !! for " + bmApp.Bookmark.PathToApp);
				bmApp.Bookmark.LaunchedByApp = false;
				// Casts MdiParent, so this form must be hosted as an MDI child of a MainForm here.
				NotifyUser.ShowAutoLoginBalloonTip((MainForm)MdiParent, bmApp.Bookmark);
				LauncherFactory.Launch(_mainForm.BookmarkService, bmApp, null);
			}
		}

		/// <summary>
		/// Matches bookmarks whose lower-cased PathToApp either equals processFilename or ends with
		/// the path of the process relative to this client's executable. The equality test needs
		/// processFilename already in lower case, as GetProcessFilename returns it. It returns an
		/// empty list when the bookmark list has no bookmarks.
		/// </summary>
		private List<DesktopBookmark> GetBookmarksForProcess(string processFilename)
		{
			if (bookmarkList.Bookmarks == null)
			{
				log.Debug("BookmarkList.Bookmarks is null");
				return new List<DesktopBookmark>();
			}

			FileInfo fileInfoThis = new FileInfo(System.Windows.Forms.Application.ExecutablePath);
			FileInfo fileInfoProcess = new FileInfo(processFilename);
			string relativePath = fileInfoThis.GetRelativePathTo(fileInfoProcess);
			return bookmarkList.Bookmarks?.Where<DesktopBookmark>(p =>
				!string.IsNullOrEmpty(p.PathToApp) &&
				(p.PathToApp.ToLowerInvariant().EndsWith(relativePath)
					|| p.PathToApp.ToLowerInvariant() == processFilename)
			).ToList();
		}

		/// <summary>
		/// Removes the first pending entry with the same process id from MainForm's queue and
		/// returns true if there was one. A second call for the same process returns false unless
		/// another entry with that id is still queued.
		/// </summary>
		private bool RequireForcedLoginForApp(BookmarkedApplication bmApp)
		{
			BookmarkedApplication bmAppToRemove = _mainForm.BookmarkedApplicationsToProcess?.FirstOrDefault(p => p.ProcessId == bmApp.ProcessId);

			if (bmAppToRemove != null)
			{
				_mainForm.BookmarkedApplicationsToProcess.Remove(bmAppToRemove);
			}
			bool forceLogin = (bmAppToRemove != null);
			log.Debug($"ForceLogin = {forceLogin}");
			return forceLogin;
		}

		/// <summary>
		/// Returns false, leaving the name null, when the process has exited or its main module
		/// cannot be read. On success the path is lower-cased to suit the comparisons in
		/// GetBookmarksForProcess.
		/// </summary>
		private bool GetProcessFilename(BookmarkedApplication bmApp, out string processFileName)
		{
			processFileName = null;
			try
			{
				if (bmApp.Process.HasExited)
				{
					log.Debug("Process Exited, no further checks taking place.");
					return false;
				}
				processFileName = bmApp.Process.MainModule.FileName.ToLowerInvariant();
			}
			catch (Exception ex)
			{
				// Process is likely elevated so we don't have permission to examine its filename.
				// Skip for now.
				log.Debug("Error accessing process, no further checks taking place.", ex);
				return false;
			}
			return true;
		}

		/// <summary>
		/// One candidate is used directly. Otherwise exactly one candidate with LaunchedByApp set
		/// wins. Any other case, including an empty list or two launched candidates out of three,
		/// opens the picker. Cancelling the picker shows a message and returns null.
		/// </summary>
		private DesktopBookmark GetBookmarkToUse(List<DesktopBookmark> bookmarks)
		{
			if (bookmarks.Count == 1)
			{
				return bookmarks[0];
			}

			List<DesktopBookmark> launchedBookmarks = bookmarks.Where(p => p.LaunchedByApp).ToList();

			if (launchedBookmarks.Count == 1)
			{
				return launchedBookmarks[0];
			}

			using (var picker = new BookmarkPicker(bookmarks))
			{
				if (picker.ShowDialog() != DialogResult.OK)
				{
					MessageBox.Show("Auto Login Cancelled", "User Cancellation", MessageBoxButtons.OK, MessageBoxIcon.Information);
					return null;
				}
				return picker.SelectedBookmark;
			}
		}

		/// <summary>
		/// Gives a new login the user name and password of the first other login that shares its
		/// group credential, matched on GroupPasswordId and excluding its own DataSetInstanceId.
		/// AllGroupedCredentials must hold an entry with that id, because First throws otherwise. A
		/// login with no group id is left unchanged.
		/// </summary>
		private void HandleNewGroupedPasswordBookmark()
		{
			int? groupedPasswordId = _currentBookmark.ApplicationTemplate.GroupPasswordId;
			if (groupedPasswordId == null)
			{
				return;
			}
			List<DesktopBookmark> bookmarksInGroup = _mainForm.AllBookmarks.Where(p => p.ApplicationTemplate.GroupPasswordId == groupedPasswordId && p.DataSetInstanceId != _currentBookmark.DataSetInstanceId).ToList();

			string groupPasswordName = _mainForm.AllGroupedCredentials.First(p => p.AccountTemplateGroupCredentialId == groupedPasswordId).Name;

			if (bookmarksInGroup.Count > 0)
			{
				//We should copy the grouped password to the this new bookmark
				_currentBookmark.UserName = bookmarksInGroup[0].UserName;
				_currentBookmark.Password = bookmarksInGroup[0].Password;
				log.Debug($"Updating grouped password '{groupPasswordName}' on bookmark {_currentBookmark.Title}");
			}
			else
			{
				log.Debug($"Setting grouped password '{groupPasswordName}' on bookmark {_currentBookmark.Title} ignored as it is the only bookmark in that group");
			}
		}

		/// <summary>
		/// Pushes the current login's user name and password to every login in its credential
		/// group, the current one included, so the group stays in step after an edit. The same rule
		/// as above applies to the AllGroupedCredentials lookup.
		/// </summary>
		private void HandleGroupedPasswordChange()
		{
			int? groupedPasswordId = _currentBookmark.ApplicationTemplate.GroupPasswordId;
			if (groupedPasswordId == null)
			{
				return;
			}

			//Find bookmarks using the same account and change their data
			List<DesktopBookmark> bookmarksInGroup = _mainForm.AllBookmarks.Where(p => p.ApplicationTemplate.GroupPasswordId == groupedPasswordId).ToList();

			string groupPasswordName = _mainForm.AllGroupedCredentials.First(p => p.AccountTemplateGroupCredentialId == groupedPasswordId).Name;

			foreach (DesktopBookmark bookmarkInGroup in bookmarksInGroup)
			{
				bookmarkInGroup.UserName = _currentBookmark.UserName;
				bookmarkInGroup.Password = _currentBookmark.Password;
				log.Debug($"Updating grouped password '{groupPasswordName}' on bookmark {bookmarkInGroup.Title}");
			}
		}

		/// <summary>
		/// Cancelling the template picker, or closing it with no template selected, returns before
		/// any bookmark is created.
		/// </summary>
		private void CreateAndEditBookmark()
		{
			DesktopApplicationTemplate template;

			using (var frm = new ApplicationTemplatePicker(_mainForm))
			{
				if (frm.ShowDialog(this) != DialogResult.OK)
				{
					return;
				}
				template = frm.SelectedTemplate;
				if (template == null)
				{
					return;
				}
			}

			// Order matters: group credentials are copied before the editor opens. isNew then
			// saves an untouched new login and removes a cancelled one.
			_currentBookmark = _mainForm.BookmarkService.CreateNewBookmark(template);
			HandleNewGroupedPasswordBookmark();
			EditCurrentBookmark(true);
		}

		/// <summary>
		/// Blocks deletion while the cache is saving. The confirmation defaults to No (Button2), so
		/// pressing Enter does not delete.
		/// </summary>
		private void PromptUserToDeleteBookmark(DesktopBookmark bookmark)
		{
			if (_mainForm.BookmarkService.UserDataCache.IsDisabled)
			{
				const string title = "Saving Changes";
				const string prompt = "Please wait until the application has finished saving its changes before launching a login.";
				MessageBox.Show(this, prompt, title, MessageBoxButtons.OK, MessageBoxIcon.Error);
				return;
			}
			const string caption = "Confirm Deletion";
			string prompt2 = string.Format("Are you sure that you wish to delete the login called '{0}'?", bookmark.Title);
			if (MessageBox.Show(this, prompt2, caption, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) == DialogResult.Yes)
			{
				DeleteBookmark(bookmark);
			}
		}

		/// <summary>
		/// Runs the delete on a pool thread, and Task.Run unwraps the returned task, so IsFaulted
		/// reflects a failed delete. The first continuation reports any error through BeginInvoke
		/// on the UI thread and then refreshes the list either way. The second runs after the
		/// first, whatever its outcome, and rebuilds the script dictionary from scratch out of the
		/// remaining web logins.
		/// </summary>
		private void DeleteBookmark(DesktopBookmark bookmark)
		{
			Task.Run(() => _mainForm.BookmarkService.DeleteBookmarkAsync(bookmark)).ContinueWith((task) =>
			{
				if (task.IsFaulted)
				{
					var prompt = "The login was not deleted.  The error was:\r\n\r\n" + task.Exception.GetBaseException().Message;
					BeginInvoke(new MethodInvoker(() => MessageBox.Show(this, prompt, "Error Deleting Login", MessageBoxButtons.OK, MessageBoxIcon.Error)));
				}
				// BookmarksRefreshed marshals itself onto the UI thread with Invoke, so calling it
				// from this pool thread works.
				BookmarksRefreshed();
			}).ContinueWith((task) =>
			{
				// A bit naughty as the back is calling into the GUI (MainForm), but its nessesary
				var webServiceBookmarks = _mainForm.BookmarkService.AllBookmarks.Where(x => x.ApplicationTemplate != null && x.ApplicationTemplate.IsWebTemplate).ToList();

				MainForm.ScriptService.ScriptDictionary.Clear();

				foreach (var webbookmark in webServiceBookmarks)
				{
					// Fills the {Username} and {Password} placeholders, so an expression
					// "{Username}\t{Password}" for user "ann" becomes "ann", a tab, then the
					// password. AutoTypeExpression is dereferenced directly and must not be null.
					var scriptResult = webbookmark.AutoTypeExpression.Replace("{Username}", webbookmark.UserName).Replace("{Password}", webbookmark.Password);
					MainForm.ScriptService.AddToScriptDictionary(webbookmark.CommandLineArgs, scriptResult, webbookmark.UserName);
				}

			});

		}

		/// <summary>
		/// Refuses while saving and for a null current bookmark. Saved logins (id greater than 0)
		/// get a background launch audit. A null template, a desktop application or a vault entry
		/// opens the desktop dialog, and anything else opens the web dialog. With isNew set, an
		/// untouched OK still saves and a cancel removes the new login.
		/// </summary>
		private void EditCurrentBookmark(bool isNew = false)
		{
			if (_mainForm.BookmarkService.UserDataCache.IsDisabled)
			{
				const string title = "Saving Changes";
				const string prompt = "Please wait until the application has finished saving its changes before editing a login.";
				MessageBox.Show(this, prompt, title, MessageBoxButtons.OK, MessageBoxIcon.Error);
				return;
			}

			if (!RevalidateUser(_currentBookmark))
			{
				return;
			}

			if (_currentBookmark.DataSetInstanceId > 0)
			{
				Task.Run(() => _mainForm.BookmarkService.AuditBookmarkAction(_currentBookmark, AuditAction.Launched));
			}

			var cancelled = false;

			// A null template, a desktop application or a vault entry uses the desktop dialog;
			// everything else uses the web dialog.
			if (_currentBookmark.ApplicationTemplate == null || _currentBookmark.ApplicationTemplate.TemplateTypeId == DesktopApplicationTemplate.DesktopApplication || _currentBookmark.ApplicationTemplate.TemplateTypeId == DesktopApplicationTemplate.VaultEntry)
			{
				using (var frm = new DesktopBookmarkDialog(_currentBookmark, _mainForm, EditorsAreReadOnly))
				{
					if (frm.ShowDialog(this) != DialogResult.OK)
					{
						cancelled = true;
					}
					else
					{
						if (frm.IsModified)
						{
							// The encrypted values must be compared before CopyFrom overwrites
							// them, or a credential change would never be detected and the group
							// would not be updated.
							bool isPasswordChange = _currentBookmark.EncryptedUserName != frm.Bookmark.EncryptedUserName ||
								_currentBookmark.EncryptedPassword != frm.Bookmark.EncryptedPassword;
							_currentBookmark.CopyFrom(frm.Bookmark);
							_currentBookmark.IsModified = true;
							if (isPasswordChange)
							{
								// Group propagation runs before saving, so the other logins' new
								// credentials go out in the same save.
								HandleGroupedPasswordChange();
							}
							_mainForm.SaveBookmarkData();
						}
						else
						{
							if (isNew)
							{
								_mainForm.SaveBookmarkData();
							}
						}

					}
				}
			}
			else
			{
				using (var frm = new BasicWebBookmarkDialog(_currentBookmark, _mainForm, EditorsAreReadOnly))
				{
					if (frm.ShowDialog(this) != DialogResult.OK)
					{
						cancelled = true;
					}
					else
					{
						if (frm.IsModified)
						{
							// Same order as the desktop branch: compare, copy, propagate, then
							// save.
							bool isPasswordChange = _currentBookmark.EncryptedUserName != frm.Bookmark.EncryptedUserName ||
								_currentBookmark.EncryptedPassword != frm.Bookmark.EncryptedPassword;
							_currentBookmark.CopyFrom(frm.Bookmark);
							_currentBookmark.IsModified = true;
							if (isPasswordChange)
							{
								HandleGroupedPasswordChange();
							}
							_mainForm.SaveBookmarkData();
						}
						else
						{
							if (isNew)
							{
								_mainForm.SaveBookmarkData();
							}
						}

					}
				}
			}

			// Removing a cancelled new login keeps the list free of unsaved entries, since
			// CreateNewBookmark has already added one.
			if (cancelled && isNew)
			{
				_mainForm.BookmarkService.RemoveBookmark(_currentBookmark);
			}
		}

		/// <summary>
		/// An unrecognised or missing setting falls back to Medium, and parsing ignores case.
		/// Medium is 162 x 72 and is computed before the switch, so Icons keeps those tile
		/// dimensions while switching to the small-icon view. Large is 216 x 96 and Small is 108 x
		/// 48.
		/// </summary>
		private void SetViewSize()
		{
			if (!Enum.TryParse<ViewSize>(Settings.Default.DefaultViewSetting, true, out ViewSize viewSize))
			{
				viewSize = ViewSize.Medium;
			}

			int tileWidth = (int)Math.Truncate(216 * 3 / 4d); // Medium tile
			int tileHeight = (int)Math.Truncate(tileWidth * _tileWidthToHeightRatio);
			switch (viewSize)
			{
				case ViewSize.Large:
					_currentBookmarkListViewSize = BetterListViewView.Tile;
					bookmarkList.View = _currentBookmarkListViewSize;
					tileWidth = _largeTileWidth;
					tileHeight = (int)Math.Truncate(_largeTileWidth * _tileWidthToHeightRatio);
					toolStripDropDownButtonDisplayView.Image = Resources.displayLarge;
					break;

				case ViewSize.Medium:
					_currentBookmarkListViewSize = BetterListViewView.Tile;
					bookmarkList.View = _currentBookmarkListViewSize;
					tileWidth = (int)Math.Truncate(216 * 3 / 4d); // Medium tile
					tileHeight = (int)Math.Truncate(tileWidth * _tileWidthToHeightRatio);
					toolStripDropDownButtonDisplayView.Image = Resources.displayMedium;
					break;

				case ViewSize.Small:
					_currentBookmarkListViewSize = BetterListViewView.Tile;
					bookmarkList.View = _currentBookmarkListViewSize;
					tileWidth = (int)Math.Truncate(216 * 2 / 4d); // Small tile
					tileHeight = (int)Math.Truncate(tileWidth * _tileWidthToHeightRatio);
					toolStripDropDownButtonDisplayView.Image = Resources.displaySmall;
					break;

				case ViewSize.Icons:
					_currentBookmarkListViewSize = BetterListViewView.SmallIcon;
					bookmarkList.View = _currentBookmarkListViewSize;
					toolStripDropDownButtonDisplayView.Image = Resources.displayIcons;
					break;

			}

			bookmarkList.TileSize = new Size(tileWidth, tileHeight);
		}

		/// <summary>
		/// Each view menu item saves its choice first, so the same view comes back on the next
		/// start, and then applies it at once.
		/// </summary>
		private void largeTilesToolStripMenuItem_Click(object sender, EventArgs e)
		{
			Settings.Default.DefaultViewSetting = ViewSize.Large.ToString();
			Settings.Default.Save();
			SetViewSize();
		}

		private void mediumTilesToolStripMenuItem_Click(object sender, EventArgs e)
		{
			Settings.Default.DefaultViewSetting = ViewSize.Medium.ToString();
			Settings.Default.Save();
			SetViewSize();
		}

		private void smallTilesToolStripMenuItem_Click(object sender, EventArgs e)
		{
			Settings.Default.DefaultViewSetting = ViewSize.Small.ToString();
			Settings.Default.Save();
			SetViewSize();
		}

		private void smallIconToolStripMenuItem_Click(object sender, EventArgs e)
		{
			Settings.Default.DefaultViewSetting = ViewSize.Icons.ToString();
			Settings.Default.Save();
			SetViewSize();
		}

		/// <summary>
		/// The busy dialog stays up while user data reloads and the list repopulates. If
		/// LoadUserDataAsync throws, the using block still closes the dialog and the exception goes
		/// to the caller.
		/// </summary>
		public async Task RefreshLoginsFromServer()
		{
			using (var busyDlg = new BusyDialog("Refreshing Logins..."))
			{
				busyDlg.ShowAndCentreOnApplication();
				log.Debug("Refreshing user data");
				await _mainForm.BookmarkService.LoadUserDataAsync(_mainForm.LogonService.UserContext, Settings.Default.ReadOnlyIfCacheLoad);

				log.Debug("Refresh done");
				BookmarksRefreshed();
			}
		}

		#endregion

		#region Events

		private void toolStripButtonSignalRTest_Click(object sender, EventArgs e)
		{
			using (var frm = new DtcSignalrTest())
			{
				frm.ShowDialog(this);
			}
		}

		/// <summary>
		/// async void, so an exception from StartLoginProcessAsync is not returned to any caller.
		/// </summary>
		private async void toolStripButtonConnect_Click(object sender, EventArgs e)
		{
			await _mainForm.StartLoginProcessAsync();
		}

		/// <summary>
		/// Locks the application through the MainForm instance held by SystemListener rather than
		/// _mainForm.
		/// </summary>
		private void toolStripButtonLock_Click(object sender, EventArgs e)
		{
			SystemListener.MainForm.LockApplication();
		}

		/// <summary>
		/// Errors and completion from the observed list are ignored. The new modifier hides an
		/// inherited OnError of the same signature.
		/// </summary>
		public new void OnError(Exception error)
		{
		}

		public void OnCompleted()
		{
		}

		#endregion


		/// <summary>
		/// Acts on _currentBookmark, the selection last pushed through OnNext, rather than the
		/// event argument.
		/// </summary>
		private void bookmarkList_BookmarkDelete(object sender, DesktopBookmark e)
		{
			PromptUserToDeleteBookmark(_currentBookmark);
		}

		private void bookmarkList_BookmarkEdit(object sender, DesktopBookmark e)
		{
			EditCurrentBookmark();
		}

		private void toolStripButtonAddBookmark_Click(object sender, EventArgs e)
		{
			CreateAndEditBookmark();
		}

		private void toolStripButtonEdit_Click(object sender, EventArgs e)
		{
			EditCurrentBookmark();
		}

		private void toolStripButtonSettings_Click(object sender, EventArgs e)
		{
			using (var frm = new UserSettings())
			{
				frm.ShowDialog(this);
			}
		}

		private void toolStripButtonAdmin_Click(object sender, EventArgs e)
		{
			_mainForm.OpenAdminForm();
		}

		/// <summary>
		/// Reads the current login's template without null checks, so a login must be selected
		/// first. Its password policy, if it has one, constrains the generator.
		/// </summary>
		private void toolStripButtonPassword_Click(object sender, EventArgs e)
		{
			using (var frm = new PasswordGeneratorForm())
			{
				if (_currentBookmark.ApplicationTemplate.PasswordPolicy != null)
				{
					frm.PasswordPolicy = _currentBookmark.ApplicationTemplate.PasswordPolicy;
				}
				frm.ShowDialog(this);
			}
		}

		/// <summary>
		/// Stops the SystemListener hooks when the form closes so no events reach a closed form.
		/// </summary>
		private void MyVaultForm_FormClosed(object sender, FormClosedEventArgs e)
		{
			SystemListener.StopListeningToEvents();
		}

		/// <summary>
		/// Casts ParentForm, so the form must be parented by a MainForm.
		/// </summary>
		private async void toolStripButtonLogout_Click(object sender, EventArgs e)
		{
			await((MainForm)this.ParentForm).LogoutUserAsync();
		}

		/// <summary>
		/// Makes the clicked bookmark current and opens it for editing rather than launching it.
		/// </summary>
		private void BookmarkRightClicked(object sender, DesktopBookmark bookmark)
		{
			if (_currentBookmark != bookmark)
			{
				_currentBookmark = bookmark;
			}

			EditCurrentBookmark();
		}

		/// <summary>
		/// Each matching change-password child action goes through LaunchBookmark, so every launch
		/// also registers its process with SystemListener.
		/// </summary>
		private void toolStripButtonAutoChangePasswords_Click(object sender, EventArgs e)
		{
			NotifyUser.ShowBalloonTip(_mainForm, "Auto Changing Passwords");

			// Skips bookmarks without a template or credentials. Every change-password child action
			// launches, so one bookmark can launch more than once.
			foreach (DesktopBookmark bookmark in _mainForm.AllBookmarks)
			{
				if (bookmark.ApplicationTemplate == null || !bookmark.HasCredentials)
				{
					continue;
				}
				foreach (ApplicationChildAction childAction in bookmark.ApplicationTemplate.ChildActions)
				{
					if (childAction.ChildActionTypeId == ApplicationChildAction.ChangePassword)
					{
						if (_currentBookmark != bookmark)
						{
							_currentBookmark = bookmark;
						}
						LaunchBookmark(bookmark, childAction);
					}
				}
			}

		}

		/// <summary>
		/// The only check is for null: a null bookmark fails and any other passes.
		/// </summary>
		private bool RevalidateUser(DesktopBookmark bookmark)
		{
			if (bookmark == null)
			{
				return false;
			}

			return true;
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}

			base.Dispose(disposing);
		}

		#region Component Designer generated code

		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		private RibbonPanelMergeContainer ribbonPanelMergeContainerMyVault;

		private ToolStripEx toolStripExLogout;
		/// <summary>
		/// Hidden and disabled by default; SetupUiConnectivity shows it for admins.
		/// </summary>
		private System.Windows.Forms.ToolStripButton toolStripButtonAdmin;
		private System.Windows.Forms.Label label1;
		private Syncfusion.Windows.Forms.BannerTextProvider bannerTextProvider1;
		private ToolStripSeparator toolStripSeparatorAdmin;

		/// <summary>
		/// Docked to fill at runtime by the MainForm constructor, which also hooks its left-click
		/// event.
		/// </summary>
		private BookmarkList bookmarkList;
		private ToolStripSeparator toolStripSeparator3;
		private System.Windows.Forms.ToolStripButton toolStripButtonPassword;
		/// <summary>
		/// Its image is replaced by SetViewSize to show the current view size.
		/// </summary>
		private System.Windows.Forms.ToolStripDropDownButton toolStripDropDownButtonDisplayView;
		private System.Windows.Forms.ToolStripMenuItem largeTilesToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem mediumTilesToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem smallTilesToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem smallIconToolStripMenuItem;
		private ToolStripButton toolStripButtonAddBookmark;
		private ToolStripSeparator toolStripSeparator1;
		/// <summary>
		/// Disabled by default; SetupUiConnectivity enables it and shows it only when online but
		/// not logged in.
		/// </summary>
		private ToolStripButton toolStripButtonConnect;
		private System.Windows.Forms.ToolStripButton toolStripButtonLock;
		private ToolStripButton toolStripButtonEdit;
		private ToolStripButton toolStripButtonSettings;
		private ToolStripButton toolStripButtonSignalRTest;
		private ToolStripButton toolStripButtonAutoChangePasswords;
		private ToolStripButton toolStripButtonLogout;

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MyVaultForm));
			this.ribbonPanelMergeContainerMyVault = new Syncfusion.Windows.Forms.Tools.RibbonPanelMergeContainer();
			this.toolStripExLogout = new Syncfusion.Windows.Forms.Tools.ToolStripEx();
			this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
			this.toolStripButtonAdmin = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparatorAdmin = new System.Windows.Forms.ToolStripSeparator();
			this.toolStripButtonAddBookmark = new System.Windows.Forms.ToolStripButton();
			this.toolStripDropDownButtonDisplayView = new System.Windows.Forms.ToolStripDropDownButton();
			this.largeTilesToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.mediumTilesToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.smallTilesToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.smallIconToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
			this.toolStripButtonLock = new System.Windows.Forms.ToolStripButton();
			this.toolStripButtonPassword = new System.Windows.Forms.ToolStripButton();
			this.toolStripButtonConnect = new System.Windows.Forms.ToolStripButton();
			this.toolStripButtonEdit = new System.Windows.Forms.ToolStripButton();
			this.toolStripButtonSettings = new System.Windows.Forms.ToolStripButton();
			this.toolStripButtonSignalRTest = new System.Windows.Forms.ToolStripButton();
			this.toolStripButtonAutoChangePasswords = new System.Windows.Forms.ToolStripButton();
			this.toolStripButtonLogout = new System.Windows.Forms.ToolStripButton();
			this.label1 = new System.Windows.Forms.Label();
			this.bannerTextProvider1 = new Syncfusion.Windows.Forms.BannerTextProvider(this.components);
			this.bookmarkList = new CalmeMex.Desktop.Client.Controls.BookmarkList();
			this.ribbonPanelMergeContainerMyVault.SuspendLayout();
			this.toolStripExLogout.SuspendLayout();
			this.SuspendLayout();
			// 
			// ribbonPanelMergeContainerMyVault
			// 
			this.ribbonPanelMergeContainerMyVault.Controls.Add(this.toolStripExLogout);
			this.ribbonPanelMergeContainerMyVault.Location = new System.Drawing.Point(20, 28);
			this.ribbonPanelMergeContainerMyVault.Margin = new System.Windows.Forms.Padding(6, 0, 6, 0);
			this.ribbonPanelMergeContainerMyVault.Name = "ribbonPanelMergeContainerMyVault";
			this.ribbonPanelMergeContainerMyVault.Padding = new System.Windows.Forms.Padding(0, 2, 0, 0);
			this.ribbonPanelMergeContainerMyVault.ScrollPosition = 0;
			this.ribbonPanelMergeContainerMyVault.ShowCaption = false;
			this.ribbonPanelMergeContainerMyVault.ShowLauncher = false;
			this.ribbonPanelMergeContainerMyVault.Size = new System.Drawing.Size(1488, 146);
			this.ribbonPanelMergeContainerMyVault.TabIndex = 6;
			this.ribbonPanelMergeContainerMyVault.Text = "My Vault";
			//
			// toolStripExLogout
			// 
			this.toolStripExLogout.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
			this.toolStripExLogout.Dock = System.Windows.Forms.DockStyle.None;
			this.toolStripExLogout.ForeColor = System.Drawing.Color.MidnightBlue;
			this.toolStripExLogout.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
			this.toolStripExLogout.Image = null;
			this.toolStripExLogout.ImageScalingSize = new System.Drawing.Size(24, 24);
			this.toolStripExLogout.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripSeparator1,
            this.toolStripButtonAdmin,
            this.toolStripSeparatorAdmin,
            this.toolStripButtonAddBookmark,
            this.toolStripDropDownButtonDisplayView,
            this.toolStripSeparator3,
            this.toolStripButtonLock,
            this.toolStripButtonPassword,
            this.toolStripButtonConnect,
            this.toolStripButtonEdit,
            this.toolStripButtonSettings,
            this.toolStripButtonSignalRTest,
            this.toolStripButtonAutoChangePasswords,
            this.toolStripButtonLogout});
			this.toolStripExLogout.Location = new System.Drawing.Point(0, 2);
			this.toolStripExLogout.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			this.toolStripExLogout.Name = "toolStripExLogout";
			this.toolStripExLogout.Padding = new System.Windows.Forms.Padding(0, 0, 2, 0);
			this.toolStripExLogout.Size = new System.Drawing.Size(739, 139);
			this.toolStripExLogout.TabIndex = 1;
			this.toolStripExLogout.Text = "My Vault Controls";
			// 
			// toolStripSeparator1
			// 
			this.toolStripSeparator1.Name = "toolStripSeparator1";
			this.toolStripSeparator1.Size = new System.Drawing.Size(6, 135);
			this.toolStripSeparator1.Visible = false;
			// 
			// toolStripButtonAdmin
			// 
			this.toolStripButtonAdmin.Enabled = false;
			this.toolStripButtonAdmin.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButtonAdmin.Image")));
			this.toolStripButtonAdmin.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.toolStripButtonAdmin.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripButtonAdmin.Name = "toolStripButtonAdmin";
			this.toolStripButtonAdmin.Size = new System.Drawing.Size(133, 132);
			this.toolStripButtonAdmin.Text = "Administration";
			this.toolStripButtonAdmin.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			this.toolStripButtonAdmin.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
			this.toolStripButtonAdmin.Visible = false;
			this.toolStripButtonAdmin.Click += new System.EventHandler(this.toolStripButtonAdmin_Click);
			// 
			// toolStripSeparatorAdmin
			// 
			this.toolStripSeparatorAdmin.Name = "toolStripSeparatorAdmin";
			this.toolStripSeparatorAdmin.Size = new System.Drawing.Size(6, 135);
			this.toolStripSeparatorAdmin.Visible = false;
			// 
			// toolStripButtonAddBookmark
			// 
			this.toolStripButtonAddBookmark.Image = Client.Properties.Resources.add34_32;
			this.toolStripButtonAddBookmark.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.toolStripButtonAddBookmark.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripButtonAddBookmark.Name = "toolStripButtonAddBookmark";
			this.toolStripButtonAddBookmark.Size = new System.Drawing.Size(139, 132);
			this.toolStripButtonAddBookmark.Text = "Add &New Login";
			this.toolStripButtonAddBookmark.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			this.toolStripButtonAddBookmark.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
			this.toolStripButtonAddBookmark.Click += new System.EventHandler(this.toolStripButtonAddBookmark_Click);
			// 
			// toolStripDropDownButtonDisplayView
			// 
			this.toolStripDropDownButtonDisplayView.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
			this.toolStripDropDownButtonDisplayView.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.largeTilesToolStripMenuItem,
            this.mediumTilesToolStripMenuItem,
            this.smallTilesToolStripMenuItem,
            this.smallIconToolStripMenuItem});
			this.toolStripDropDownButtonDisplayView.Image = ((System.Drawing.Image)(resources.GetObject("toolStripDropDownButtonDisplayView.Image")));
			this.toolStripDropDownButtonDisplayView.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripDropDownButtonDisplayView.Name = "toolStripDropDownButtonDisplayView";
			this.toolStripDropDownButtonDisplayView.Size = new System.Drawing.Size(88, 132);
			this.toolStripDropDownButtonDisplayView.Text = "Display";
			this.toolStripDropDownButtonDisplayView.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			this.toolStripDropDownButtonDisplayView.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
			// 
			// largeTilesToolStripMenuItem
			// 
			this.largeTilesToolStripMenuItem.Image = Client.Properties.Resources.displayLarge_16;
			this.largeTilesToolStripMenuItem.Margin = new System.Windows.Forms.Padding(0, 10, 0, 0);
			this.largeTilesToolStripMenuItem.Name = "largeTilesToolStripMenuItem";
			this.largeTilesToolStripMenuItem.Size = new System.Drawing.Size(202, 30);
			this.largeTilesToolStripMenuItem.Text = "Large Tiles";
			this.largeTilesToolStripMenuItem.Click += new System.EventHandler(this.largeTilesToolStripMenuItem_Click);
			// 
			// mediumTilesToolStripMenuItem
			// 
			this.mediumTilesToolStripMenuItem.Image = CalmeMex.Desktop.Client.Properties.Resources.displayMedium_16;
			this.mediumTilesToolStripMenuItem.Margin = new System.Windows.Forms.Padding(0, 10, 0, 0);
			this.mediumTilesToolStripMenuItem.Name = "mediumTilesToolStripMenuItem";
			this.mediumTilesToolStripMenuItem.Size = new System.Drawing.Size(202, 30);
			this.mediumTilesToolStripMenuItem.Text = "Medium Tiles";
			this.mediumTilesToolStripMenuItem.Click += new System.EventHandler(this.mediumTilesToolStripMenuItem_Click);
			// 
			// smallTilesToolStripMenuItem
			// 
			this.smallTilesToolStripMenuItem.Image = CalmeMex.Desktop.Client.Properties.Resources.displaySmall_16;
			this.smallTilesToolStripMenuItem.Margin = new System.Windows.Forms.Padding(0, 10, 0, 0);
			this.smallTilesToolStripMenuItem.Name = "smallTilesToolStripMenuItem";
			this.smallTilesToolStripMenuItem.Size = new System.Drawing.Size(202, 30);
			this.smallTilesToolStripMenuItem.Text = "Small Tiles";
			this.smallTilesToolStripMenuItem.Click += new System.EventHandler(this.smallTilesToolStripMenuItem_Click);
			// 
			// smallIconToolStripMenuItem
			// 
			this.smallIconToolStripMenuItem.Image = CalmeMex.Desktop.Client.Properties.Resources.displayIcons_16;
			this.smallIconToolStripMenuItem.Margin = new System.Windows.Forms.Padding(0, 10, 0, 0);
			this.smallIconToolStripMenuItem.Name = "smallIconToolStripMenuItem";
			this.smallIconToolStripMenuItem.Size = new System.Drawing.Size(202, 30);
			this.smallIconToolStripMenuItem.Text = "Icons";
			this.smallIconToolStripMenuItem.Click += new System.EventHandler(this.smallIconToolStripMenuItem_Click);
			// 
			// toolStripSeparator3
			// 
			this.toolStripSeparator3.Name = "toolStripSeparator3";
			this.toolStripSeparator3.Size = new System.Drawing.Size(6, 135);
			this.toolStripSeparator3.Visible = false;
			// 
			// toolStripButtonLock
			// 
			this.toolStripButtonLock.Image = CalmeMex.Desktop.Client.Properties.Resources.lock_account;
			this.toolStripButtonLock.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.toolStripButtonLock.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripButtonLock.Name = "toolStripButtonLock";
			this.toolStripButtonLock.Size = new System.Drawing.Size(52, 132);
			this.toolStripButtonLock.Text = "Lock";
			this.toolStripButtonLock.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			this.toolStripButtonLock.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
			this.toolStripButtonLock.Click += new System.EventHandler(this.toolStripButtonLock_Click);
			// 
			// toolStripButtonPassword
			// 
			this.toolStripButtonPassword.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButtonPassword.Image")));
			this.toolStripButtonPassword.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.toolStripButtonPassword.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripButtonPassword.Name = "toolStripButtonPassword";
			this.toolStripButtonPassword.Size = new System.Drawing.Size(174, 132);
			this.toolStripButtonPassword.Text = "Password Generator";
			this.toolStripButtonPassword.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			this.toolStripButtonPassword.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
			this.toolStripButtonPassword.Visible = false;
			this.toolStripButtonPassword.Click += new System.EventHandler(this.toolStripButtonPassword_Click);
			// 
			// toolStripButtonConnect
			// 
			this.toolStripButtonConnect.Enabled = false;
			this.toolStripButtonConnect.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButtonConnect.Image")));
			this.toolStripButtonConnect.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.toolStripButtonConnect.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripButtonConnect.Name = "toolStripButtonConnect";
			this.toolStripButtonConnect.Size = new System.Drawing.Size(81, 132);
			this.toolStripButtonConnect.Text = "Connect";
			this.toolStripButtonConnect.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			this.toolStripButtonConnect.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
			this.toolStripButtonConnect.ToolTipText = "Connect to the server to allow adding and editing of logins.";
			this.toolStripButtonConnect.Click += new System.EventHandler(this.toolStripButtonConnect_Click);
			// 
			// toolStripButtonEdit
			// 
			this.toolStripButtonEdit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
			this.toolStripButtonEdit.Name = "toolStripButtonEdit";
			this.toolStripButtonEdit.Size = new System.Drawing.Size(81, 132);
			this.toolStripButtonEdit.Text = "Edit Login";
			this.toolStripButtonEdit.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			this.toolStripButtonEdit.ToolTipText = "Edit the selected login.";
			this.toolStripButtonEdit.Click += new System.EventHandler(this.toolStripButtonEdit_Click);
			// 
			// toolStripButtonSettings
			// 
			this.toolStripButtonSettings.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
			this.toolStripButtonSettings.Name = "toolStripButtonSettings";
			this.toolStripButtonSettings.Size = new System.Drawing.Size(81, 132);
			this.toolStripButtonSettings.Text = "Settings";
			this.toolStripButtonSettings.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			this.toolStripButtonSettings.ToolTipText = "Change how the client starts, locks and shows your logins.";
			this.toolStripButtonSettings.Click += new System.EventHandler(this.toolStripButtonSettings_Click);
			// 
			// toolStripButtonSignalRTest
			// 
			this.toolStripButtonSignalRTest.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
			this.toolStripButtonSignalRTest.Name = "toolStripButtonSignalRTest";
			this.toolStripButtonSignalRTest.Size = new System.Drawing.Size(81, 132);
			this.toolStripButtonSignalRTest.Text = "Browser Link";
			this.toolStripButtonSignalRTest.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			this.toolStripButtonSignalRTest.ToolTipText = "Show the browser add-ons connected to the client.";
			this.toolStripButtonSignalRTest.Click += new System.EventHandler(this.toolStripButtonSignalRTest_Click);
			// 
			// toolStripButtonAutoChangePasswords
			// 
			this.toolStripButtonAutoChangePasswords.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
			this.toolStripButtonAutoChangePasswords.Name = "toolStripButtonAutoChangePasswords";
			this.toolStripButtonAutoChangePasswords.Size = new System.Drawing.Size(81, 132);
			this.toolStripButtonAutoChangePasswords.Text = "Auto Change Passwords";
			this.toolStripButtonAutoChangePasswords.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			this.toolStripButtonAutoChangePasswords.ToolTipText = "Run the change-password action of every login that has one.";
			this.toolStripButtonAutoChangePasswords.Click += new System.EventHandler(this.toolStripButtonAutoChangePasswords_Click);
			// 
			// toolStripButtonLogout
			// 
			this.toolStripButtonLogout.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
			this.toolStripButtonLogout.Name = "toolStripButtonLogout";
			this.toolStripButtonLogout.Size = new System.Drawing.Size(81, 132);
			this.toolStripButtonLogout.Text = "Logout";
			this.toolStripButtonLogout.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			this.toolStripButtonLogout.ToolTipText = "Log out and return to the login page.";
			this.toolStripButtonLogout.Click += new System.EventHandler(this.toolStripButtonLogout_Click);
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(392, 215);
			this.label1.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(372, 178);
			this.label1.TabIndex = 10;
			this.label1.Text = "Do not dock the splitter!\r\nNeed to have access to the above toolbar at design time" +
    ".\r\n\r\nConstructor docks the splitter at runtime.";
			// 
			// bookmarkList
			// 
			this.bookmarkList.Bookmarks = null;
			this.bookmarkList.DataBindColumns = false;
			this.bookmarkList.DisplayMember = "";
			this.bookmarkList.IsReadOnly = false;
			this.bookmarkList.Location = new System.Drawing.Point(68, 234);
			this.bookmarkList.MainForm = null;
			this.bookmarkList.Margin = new System.Windows.Forms.Padding(6);
			this.bookmarkList.Name = "bookmarkList";
			this.bookmarkList.SelectedBookmark = null;
			this.bookmarkList.ShowGroups = false;
			this.bookmarkList.ShowHoverTipsOnIcons = true;
			this.bookmarkList.Size = new System.Drawing.Size(284, 371);
			this.bookmarkList.TabIndex = 11;
			this.bookmarkList.TileSize = new System.Drawing.Size(216, 96);
			this.bookmarkList.View = ComponentOwl.BetterListView.BetterListViewView.Tile;
			this.bookmarkList.BookmarkEdit += new System.EventHandler<CalmeMex.Model.Common.DesktopClient.DesktopBookmark>(this.bookmarkList_BookmarkEdit);
			this.bookmarkList.BookmarkDelete += new System.EventHandler<CalmeMex.Model.Common.DesktopClient.DesktopBookmark>(this.bookmarkList_BookmarkDelete);
			// 
			// MyVaultForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 20F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(1614, 703);
			this.ControlBox = false;
			this.Controls.Add(this.bookmarkList);
			this.Controls.Add(this.ribbonPanelMergeContainerMyVault);
			this.Controls.Add(this.label1);
			this.Margin = new System.Windows.Forms.Padding(6);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "MyVaultForm";
			this.ShowInTaskbar = false;
			this.Text = "MyVaultForm";
			this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.MyVaultForm_FormClosed);
			this.ribbonPanelMergeContainerMyVault.ResumeLayout(false);
			this.ribbonPanelMergeContainerMyVault.PerformLayout();
			this.toolStripExLogout.ResumeLayout(false);
			this.toolStripExLogout.PerformLayout();
			this.ResumeLayout(false);

		}
		#endregion
	}
}
