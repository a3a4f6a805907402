/*
 * Runs the main window of the desktop client: an MDI shell whose only toolbar is a ribbon, plus a
 * tray icon and a status bar. The constructor registers the form and shared services with
 * SystemListener, disables the ribbon and starts BhoSignalrServer. Load then either hides the
 * window to the tray or restores its saved bounds, starts a ConnectionMonitor and runs the login
 * flow. A successful login opens the admin and vault child forms, loads bookmark data through
 * BookmarkService and tells every NotifiableForm child that the data changed. Work that runs off
 * the UI thread touches controls only through Invoke or BeginInvoke.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Security.Principal;
using System.Threading.Tasks;
using System.Windows.Forms;
using log4net;
using CalmeMex.ActiveDirectory;
using CalmeMex.Desktop.Client.Controls;
using CalmeMex.Desktop.Client.Handlers;
using CalmeMex.Desktop.Client.PluginInterface;
using CalmeMex.Desktop.Client.Properties;
using CalmeMex.Desktop.Client.Support;
using CalmeMex.Desktop.Client.WebScriptStore;
using CalmeMex.Desktop.Service;
using CalmeMex.Desktop.Service.BusinessObjects;
using CalmeMex.Desktop.Service.ServiceProvider;
using CalmeMex.Model.Common;
using CalmeMex.Model.Common.DesktopClient;
using CalmeMex.Model.Common.Enumerations;
using CalmeMex.Model.Common.Extensions;
using CalmeMex.Model.Common.Ldap;
using CalmeMex.Model.Common.Utility;
using CalmeMex.Model.Common.V2Api;
using CalmeMex.Windows;
using CalmeMex.Windows.Controls;
using CalmeMex.Windows.Native;
using CalmeMex.Windows.Native.Monitors;
using CalmeMex.Windows.Native.Win32;
using Syncfusion.Windows.Forms;
using Syncfusion.Windows.Forms.Tools;

#pragma warning disable 4014

namespace CalmeMex.Desktop.Client
{
    public partial class MainForm : RibbonForm
    {
        public SystemMonitor _systemMonitor;
        /// <summary>
        /// Built from the configured ApplicationIdentifier; its WM_SHOW_THIS_APP value is the one
        /// window message that WndProc answers by forcing this window into view.
        /// </summary>
        private readonly SingleAppRunHelper _singleAppRunHelper = new SingleAppRunHelper(Settings.Default.ApplicationIdentifier);
        /// <summary>
        /// Starts at -1 so that the first skin click moves it to 0, the first entry of _styles.
        /// </summary>
        private int _currentStyle = -1;
        private readonly Array _styles = Enum.GetValues(typeof (Styling.FormVisualStyle));

        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        private readonly Timer _instrumentationTimer = new Timer();
        /// <summary>
        /// Created once, in MainForm_Load; the null check there keeps a second Load from creating
        /// another monitor and a second handler. It is stopped in MainForm_FormClosing.
        /// </summary>
        private ConnectionMonitor _monitor;
        /// <summary>
        /// Set to true only by the tray's exit item and read by TryCloseFormShouldCancel; it is
        /// reset to false when the user answers No, so the next window close minimises again.
        /// </summary>
        private bool _closeCalledFromNotificationMenu;
        /// <summary>
        /// Shared by SaveBookmarkData and DeleteApplicationTemplate; each call replaces it with a
        /// new dialog, and Dispose releases whichever one is held last.
        /// </summary>
        private BusyDialog _busyDialog;

        public MainForm()
        {
            // Must come first: the lines below overwrite the panel texts and the tray text that
            // the designer code sets.
            InitializeComponent();

            statusBarAdvPanelFeedback.Text = "Connecting to remote server...";
            statusBarAdvPanelConnectionState.Text = "Logged Off";

            // Registered before anything else runs, because later code reaches this form through
            // SystemListener.MainForm, as UserLoggedInSuccessfullyAsync does.
            SystemListener.MainForm = this;
            // ScriptService is static, so each MainForm replaces the single shared instance;
            // RefreshWebScriptDictionary refills its dictionary after every load or save.
            ScriptService = new WebScriptService {MainForm = this};
            // Must exist before SystemListener_BookmarkRequiresLogin adds to it or OpenLoginForm
            // reads its first item.
            BookmarkedApplicationsToProcess = new List<BookmarkedApplication>();
            // UserContext only forwards to LogonService.UserContext, so every later read of
            // UserContext needs this instance.
            LogonService = new LogonService();

            notifyIcon1.Icon = Icon;
            // The ribbon panel stays collapsed until ShowLoginStatus expands it after login;
            // LogoutUserAsync collapses it again.
            ribbonControlAdv.MinimizePanel = true;

            SetWhiteLabelText();
            notifyIcon1.Text = "CalmeMex\r\nLeft Click Show / Hide\r\nRight Click for Options";

            // The ribbon stays disabled until a login path calls EnableAllControls(true).
            EnableAllControls(false);

            Styling.StyleHelper.ApplyVisualStyle(this, Styling.FormVisualStyle.Office2010Blue);
            SystemListener.BookmarkRequiresLogin += SystemListener_BookmarkRequiresLogin;
            
            // A failure to start BhoSignalrServer is logged and shown to the user, but
            // construction carries on, so the client still runs without it.
            try
            {
              BhoSignalrServer.StartServer();
            }
            catch (Exception ex)
            {
              log.Error("Error starting BHO Server", ex);
              MessageBox.Show(this, "Error starting BHO Server, see log.", "Startup Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Order matters: the window is hidden or placed first, the monitor is started and awaited,
        /// and only then does login begin, so the login flow runs after StartAsync has completed.
        /// </summary>
        private async void MainForm_Load(object sender, EventArgs e)
        {
            if (Settings.Default.StartupType == AppStartup.AutoLogonSystemTray)
            {
                // At a tray start the window is not minimised, so ShowHideWindow takes its
                // minimise branch and MainForm_Resize then hides the window, leaving only the tray
                // icon.
                ShowHideWindow();
            }
            else
            {
                RestoreFormLocation();
            }

            if (_monitor == null)
            {
                _monitor = new ConnectionMonitor();
                _monitor.ConnectionStateChanged += MonitorOnConnectionStateChanged;
                await _monitor.StartAsync();
            }
            await StartLoginProcessAsync();
        }

        /// <summary>
        /// The handler may be raised off the UI thread. Online is stored before Invoke so that
        /// SetupUiConnectivity, which reads SystemListener.Online, sees the new value; the vault
        /// and admin forms are null until a login opens them, which the null-conditional calls
        /// skip.
        /// </summary>
        private void MonitorOnConnectionStateChanged(object sender, ConnectionStateChangedEventArgs connectionStateChangedEventArgs)
        {
            SystemListener.Online = connectionStateChangedEventArgs.Online;
            Invoke(new Action(() =>
            {
                SetupUiConnectivity();
                SystemListener.VaultForm?.SetupUiConnectivity(connectionStateChangedEventArgs.Online);
                SystemListener.AdminForm?.SetupUiConnectivity(connectionStateChangedEventArgs.Online);
            }));
        }

        /// <summary>
        /// Works from three flags. With an attempted but failed login (UserName set, Successful
        /// false), going from offline to online gives online=true, loggedIn=false, attempted=true,
        /// and a login retry is posted. If no login was ever tried, UserName is null and nothing is
        /// retried.
        /// </summary>
        public void SetupUiConnectivity()
        {
            var online = SystemListener.Online;
            var loginAttempted = UserContext.LoginResult.UserName != null;
            var loggedInToServer = UserContext.LoginResult.Successful;
            // The flag is copied into LoginResult so that HasWebConnectivity and ShowLoginStatus
            // see the same state.
            UserContext.LoginResult.HasWebConnectivity = online;

            // Invoke waits until the UI thread has updated the panel and menu item; when the
            // caller is already on the UI thread it runs straight away.
            Invoke(new Action(() =>
            {
                statusBarAdvPanelOnline.Text = online ? "Online" : "Offline";
                refreshFromServerToolStripMenuItem.Enabled = loggedInToServer && online;
            }));

            // Login is retried only when a previous attempt failed and the connection has come
            // back. It is posted to the UI thread, which owns the forms, so the handler returns at
            // once.
            if (!loggedInToServer && online && loginAttempted)
            {
                log.Info("Starting login process from online monitor event handler");
                BeginInvoke(new Action(() => StartLoginProcessAsync()));
            }
        }

        private DateTime AssemblyBuildDate()
        {
            var assembly = Assembly.GetExecutingAssembly();
            var version = assembly.GetName().Version;
            DateTime buildDate;
            var baseDate = System.DateTime.Parse("01/01/2000");
            
            baseDate = baseDate.AddDays(version.Build);
            buildDate = baseDate.AddSeconds(version.Revision * 2);

            if (TimeZone.IsDaylightSavingTime(buildDate, TimeZone.CurrentTimeZone.GetDaylightChanges(buildDate.Year)))
            {
                buildDate = buildDate.AddHours(1);
            }

            // Sanity check and file write time fallback
            if (buildDate > DateTime.Now || version.Build < 730 || version.Revision == 0)
            {
                buildDate = AssemblyLastWriteTime(assembly);
            }

            return buildDate;
        }

        private DateTime AssemblyLastWriteTime(Assembly a)
        {
            try
            {
                if (a.Location == null || a.Location == "")
                {
                    return DateTime.MaxValue;
                }

                return File.GetLastWriteTime(a.Location);
            }
            catch (Exception)
            {
                return DateTime.MaxValue;
            }
        }

         protected override void WndProc(ref Message m)
         {
                                                  // Checked before the base call so that every
                                                  // message, this one included, still reaches the
                                                  // default handling.
                                                  if(m.Msg == _singleAppRunHelper.WM_SHOW_THIS_APP)
            {
                ShowHideWindow(true);
            }

            base.WndProc (ref m);
         }

        /// <summary>
        /// Toggles the window. A minimised window, or any window when forceShow is true, is shown
        /// in the Normal state; otherwise the window is minimised and MainForm_Resize hides it.
        /// BeginInvoke posts the work to the UI thread, so callers on any thread return at once.
        /// </summary>
        private void ShowHideWindow(bool forceShow = false)
         {
             BeginInvoke(new MethodInvoker(() =>
             {
                 if (forceShow || WindowState == FormWindowState.Minimized)
                 {
                     Show();
                     WindowState = FormWindowState.Normal;

                     // A tray start that has already logged in opens the vault UI without fetching
                     // again, because the data was loaded while hidden; a UI already open stays.
                     if (Settings.Default.StartupType == AppStartup.AutoLogonSystemTray
                         && UserContext.LoginResult.Successful && SystemListener.VaultForm == null)
                     {
                         UserLoggedInSuccessfullyAsync(false).ContinueWith(task => log.Error("Opening the vault after a tray logon failed", task.Exception),
                             TaskContinuationOptions.OnlyOnFaulted);
                     }
                 }
                 else
                 {
                     WindowState = FormWindowState.Minimized;
                 }

                 // Setting TopMost to true and then back to its old value raises the window above
                 // others without leaving it topmost.
                 bool top = TopMost;
                 TopMost = true;
                 TopMost = top;
                 Application.DoEvents();
             }));
         }

        /// <summary>
        /// Shared by Load, the connectivity retry and logout. Both auto-logon start types go
        /// through DoAutoLoginAsync and any other type opens the login form. The lock check runs
        /// after either path, whether or not login succeeded, so a lock saved in settings is
        /// applied again on the next start.
        /// </summary>
        public async Task StartLoginProcessAsync()
        {
            if (Settings.Default.StartupType == AppStartup.AutoLogonSystemTray ||
                Settings.Default.StartupType == AppStartup.AutoLogonNormal)
            {
                await DoAutoLoginAsync();
            }
            else
            {
                OpenLoginForm();
            }

            if (Settings.Default.AppIsLocked)
            {
                LockApplication();
            }
        }

        private async Task DoAutoLoginAsync()
        {
            // Auto logon runs only for a domain user when SkipADLogin is false; any other case
            // falls to the branch that records a failed result and opens the login form.
            if (!Settings.Default.SkipADLogin && DesktopAdFuncs.UserIsDomainUser())
            {
                log.Debug("Starting AD Logon");
                statusBarAdvPanelFeedback.Text = "Logging in...";

                LogonService.Provider = new AdLogonProvider();
                // BookmarkService is created here, before the logon, because
                // LoginUserBehindSplashScreenAsync uses it for the audit call. When no provider is
                // found, ValidateBookmarkService exits the application and the method returns.
                BookmarkService = new BookmarkService(UserContext, Settings.Default.BookmarkProviderType,
                    Settings.Default.ReadOnlyIfCacheLoad);
                if (!ValidateBookmarkService())
                {
                    return;
                }

                await LoginUserBehindSplashScreenAsync();
                // Lets pending UI messages run after the splash screen has been disposed, before
                // the data load starts.
                Application.DoEvents();

                if (UserContext.LoginResult.Successful)
                {
                    log.DebugFormat("Login Ok Has Pass Phrase: {0}  Has Private key: {1}, Has PersonAesKey: {2}",
                        UserContext.LoginResult.User.HasPassPhraseSet, UserContext.LoginResult.User.HasPrivateKey,
                        UserContext.HasClearPersonAesKey);
                    log.Debug("Instantiating Bookmark Provider of type: " + Settings.Default.BookmarkProviderType);
                    await UserLoggedInSuccessfullyAsync(true);
                }
                else
                {
                    var msg = "Login Failure: " + UserContext.LoginResult.Result;
                    log.Error(msg);

                    // if not online but user is cached
                    if((UserContext?.LoginResult != null) && !UserContext.LoginResult.HasWebConnectivity 
                        && UserContext.LoginResult.UserName != null)
                    {
                      await UserLoggedInSuccessfullyAsync(true);
                      statusBarAdvPanelFeedback.Text = BookmarkService.UserDataCache.MessageToUser;
                    }
                    else
                    {
                      statusBarAdvPanelFeedback.Text = msg;
                      OpenStartupErrorForm();
                      if (Settings.Default.StartupType == AppStartup.AutoLogonSystemTray)
                      {
                        ShowHideWindow();  // show the form if it was running in the system tray
                      }
                    }
                }
            }
            else
            {
                // The failure is written into LoginResult so that the status bar and the login
                // form can show the reason.
                UserContext.LoginResult.Successful = false;
                UserContext.LoginResult.ResultStatus = -1;
                UserContext.LoginResult.Result = string.Format("Auto Logon configured but user {0} is not an AD domain user.",
                    WindowsIdentity.GetCurrent().Name);
                log.InfoFormat(UserContext.LoginResult.Result);

                if (Settings.Default.StartupType == AppStartup.AutoLogonSystemTray)
                {
                    ShowHideWindow();  // show the form if it was running in the system tray
                }

                statusBarAdvPanelFeedback.Text = UserContext.LoginResult.Result;

                OpenLoginForm();
            }
        }


        /// <summary>
        /// The splash screen is created on the UI thread through Invoke, which completes before the
        /// try block starts. It is shown only when the window is not minimised, so a tray start
        /// stays hidden, and the finally block disposes it even when the logon throws.
        /// </summary>
        private async Task LoginUserBehindSplashScreenAsync()
        {
            SplashScreen splashScreen = null;
            Invoke(new Action(() =>
            {
                splashScreen = new SplashScreen(Settings.Default.WhiteLabelName);
                if (WindowState != FormWindowState.Minimized)
                {
                    splashScreen.StartPosition = FormStartPosition.CenterScreen;
                    splashScreen.Show(this);
                    Application.DoEvents();
                }
            }));

            try
            {
                LogonService.UserContext.LogonType = AdDesktopLogonType.UserPassword;
                LogonService.UserContext.ServiceUri = Settings.Default.MimevelServiceURI;

                await LogonService.LogonAsync(SystemListener.Online);

                log.Debug("After logon service call Result: " + UserContext.LoginResult.Result);

                // A business name from the logon replaces the stored white label and is saved, so
                // a name "X" gives "X Single Sign On" in titles on this and later runs.
                if (!String.IsNullOrWhiteSpace(UserContext.LoginResult3?.BusinessName))
                {
                    Settings.Default.WhiteLabelName = UserContext.LoginResult3.BusinessName
                                                      + " Single Sign On";
                    Settings.Default.Save();

                    SetWhiteLabelText();
                }

                // Background logon audit, fire and forget...
                const string message = "Desktop Client Login";
                // The audit call is not awaited; its result is never waited for by the login flow.
                BookmarkService.AuditLoginActionAsync(UserContext, AuditAction.UserLoginAction, message).Forget();

                // The static encryption helper is given this user's keys after every logon and
                // before any bookmark is loaded; both directions start at Advanced, and
                // FetchUserVaultAsync may switch decryption to Legacy for an upgrade.
                BookmarkEncryptionHelper.PartySaltByteArray = UserContext.PartySaltByteArray;
                BookmarkEncryptionHelper.PassPhraseText = UserContext.PassPhraseText;
                BookmarkEncryptionHelper.PersonAesKeyBase64 = UserContext.PersonAesKeyBase64;
                BookmarkEncryptionHelper.DecryptUsing = BookmarkEncryptionType.Advanced;
                BookmarkEncryptionHelper.EncryptUsing = BookmarkEncryptionType.Advanced;

                // Tell user we have logged on...
                if (Settings.Default.StartupType == AppStartup.AutoLogonSystemTray
                    && UserContext.LoginResult.Successful)
                {
                    var text = $"Logged in to {Settings.Default.WhiteLabelName}";
                    NotifyUser.ShowBalloonTip(this, text);
                }
            }
            finally
            {
                Invoke(new Action(() => splashScreen.Dispose()));
            }
        }

        private void SetWhiteLabelText()
        {
            Text = Settings.Default.WhiteLabelName + " Desktop Client " +
                   Assembly.GetExecutingAssembly().GetName().Version;
            desktopClientToolStripMenuItem.Text = Settings.Default.WhiteLabelName;
            aboutToolStripMenuItem.Text = "About " + Settings.Default.WhiteLabelName;
            exitDesktopClientToolStripMenuItem.Text = "Exit " + Settings.Default.WhiteLabelName;
        }

        private async Task ValidatePassPhraseAsync()
        {
            if (UserContext.HasServerPassPhraseSet)
            {
                if (!UserContext.HasPassPhrase)
                {
                    log.ErrorFormat("User does not have a pass phrase when they should");
                    statusBarAdvPanelFeedback.Text = "Startup Error";

                    UserContext.LoginResult.Result = "Startup Error";
                    UserContext.LoginResult.Comments.Clear();
                    UserContext.LoginResult.Comments.Add("Error retrieving your system pass phrase.");
                    UserContext.LoginResult.Comments.Add("Please contact your administrators.");

                    OpenStartupErrorForm();
                    if (Settings.Default.StartupType == AppStartup.AutoLogonSystemTray)
                    {
                        ShowHideWindow();  // show the form if it was running in the system tray
                    }
                }
            }
            else
            {
                log.Debug("User does not have a pass phrase");

                NotifyUser.ShowBalloonTip(this, "Initialising your secure logon account step 1 of 2...");
                var response = await LogonService.InitialiseUserPassPhraseAsync();
                if (!response.Successful)
                {
                    log.ErrorFormat("Error setting user's pass phrase: {0}", response.ToString());
                    statusBarAdvPanelFeedback.Text = "Account Initialisation Error";

                    UserContext.LoginResult.Result = "Account Initialisation Error";
                    UserContext.LoginResult.Comments.Clear();
                    UserContext.LoginResult.Comments.Add("Error setting your system pass phrase.");
                    UserContext.LoginResult.Comments.Add("Please contact your administrators.");

                    OpenStartupErrorForm();
                    if (Settings.Default.StartupType == AppStartup.AutoLogonSystemTray)
                    {
                        ShowHideWindow();  // show the form if it was running in the system tray
                    }
                }
            }
        }

        /// <summary>
        /// Brings the window up, queues the application and opens the login form, which takes the
        /// first queued entry as the bookmark it processes.
        /// </summary>
        private void SystemListener_BookmarkRequiresLogin(BookmarkedApplication bookmarkedApplication)
        {
            Show();
            WindowState = FormWindowState.Normal;
            BookmarkedApplicationsToProcess.Add(bookmarkedApplication);
            OpenLoginForm();
        }

        private void backStageButtonExit_Click(object sender, EventArgs e)
        {
            Close();  // calls the FormClosing event handler
        }

        private void toolStripButtonSkin_Click(object sender, EventArgs e)
        {
            // Cycles through the visual styles: from -1 the first click gives 0, and after the
            // last index the counter wraps back to 0.
            _currentStyle++;
            if(_currentStyle == _styles.Length)
            {
                _currentStyle = 0;
            }

            Styling.StyleHelper.ApplyVisualStyle(this, (Styling.FormVisualStyle)_currentStyle);
            statusBarAdvPanelFeedback.Text = "Is " + ((Styling.FormVisualStyle)_currentStyle);
        }

        /// <summary>
        /// Clicking the window close button gives UserClosing, so with the flag unset
        /// TryCloseFormShouldCancel saves the bounds, minimises and cancels. Application.Exit gives
        /// ApplicationExitCall, which skips the check and goes straight to cleanup.
        /// </summary>
        private void MainForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // The window close button never exits the application. It minimises to the tray unless
            // the exit menu item set the flag first, or the application is ending.
            e.Cancel = e.CloseReason != CloseReason.ApplicationExitCall && TryCloseFormShouldCancel();
            if (e.Cancel)
            {
                return;
            }

            try
            {
                // Each shutdown step has its own try block, so a failure while stopping the
                // monitor does not keep the tray icon or the BHO server from being stopped.
                if (_monitor != null)
                {
                    _monitor.Stop();
                }
            }
            catch (Exception ex)
            {
                log.Info("Error stopping connection monitor", ex);
            }
            // Hides the tray icon so it is removed when the process ends.
            notifyIcon1.Visible = false;
            try
            {
                BhoSignalrServer.StopServer();
            }
            catch (Exception ex)
            {
                log.Info("Error stopping BHO SignalR server", ex);
            }
        }

        /// <summary>
        /// Returns true when the close must be cancelled. Without the exit flag it minimises to the
        /// tray; with it, the user must confirm, and No is the default button.
        /// </summary>
        private bool TryCloseFormShouldCancel()
        {
            if (!_closeCalledFromNotificationMenu)
            {
                SaveFormLocation();
                ShowHideWindow();
                NotifyUser.ShowBalloonTip(this, Settings.Default.WhiteLabelName + " minimised to notification tray.");
                return true;
            }

            string caption = "Confirm Application Closing";
            string txt = "Do you wish to close " + Settings.Default.WhiteLabelName + "?";
            if (MessageBox.Show(this, txt, caption, MessageBoxButtons.YesNo,
                MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) == DialogResult.No)
            {
                _closeCalledFromNotificationMenu = false;
                return true;
            }

            return false;
        }

        /// <summary>
        /// Only a window that is not minimised has its bounds saved, so a minimised position is
        /// never stored; the values are written to settings at once.
        /// </summary>
        private void SaveFormLocation()
        {
            if (WindowState != FormWindowState.Minimized)
            {
                Settings.Default.HasSavedSizeLocation = true;
                Settings.Default.SavedLocation = Location;
                Settings.Default.SavedSize = Size;
                Settings.Default.Save();
            }
        }

        /// <summary>
        /// Applies only when bounds were saved. A saved X below -100 counts as off screen, so for
        /// example X = -500 falls back to the Windows default location while any X of -100 or more
        /// restores the saved location and size.
        /// </summary>
        private void RestoreFormLocation()
        {
            if (Settings.Default.HasSavedSizeLocation)
            {
              if (Settings.Default.SavedLocation.X < -100)  // if off screen location
              {
                StartPosition = FormStartPosition.WindowsDefaultLocation;
              }
              else
              {
                StartPosition = FormStartPosition.Manual;
                Location = Settings.Default.SavedLocation;
                Size = Settings.Default.SavedSize;
              }
            }
        }

        private async void toolStripButtonLogout_Click(object sender, EventArgs e)
        {
            await LogoutUserAsync();
        }

        private void MainForm_Resize(object sender, EventArgs e)
        {
            // Minimising hides the window so that only the tray icon remains; any other resize
            // tells the child forms to refresh.
            if (WindowState == FormWindowState.Minimized)
            {
                Hide();
            }
            else
            {
                NotifyChildrenOnDataChange();
            }

        }

        /// <summary>
        /// The menu item is hidden in the designer; when used, it relaunches the auto-start
        /// bookmarks only after a successful login.
        /// </summary>
        private void dEMORerunStartupAppsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (UserContext.LoginResult.Successful)
            {
                SystemListener.VaultForm.LaunchAutoStartBookmarks();
            }
        }

        private void aboutToolStripMenuItem_Click(object sender, EventArgs e)
        {
            using(var aboutBox = new AboutBox())
            {
                aboutBox.ShowDialog(this);
            }
        }

        private void exitDesktopClientToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // The flag must be set before Close, because FormClosing reads it to choose between
            // minimising and asking for confirmation.
            _closeCalledFromNotificationMenu = true;

            if (WindowState != FormWindowState.Minimized)
            {
                SaveFormLocation();
            }
            Close();  // calls the FormClosing event handler
        }

        private void showHideToolStripMenuItem_Click(object sender, EventArgs e)
        {
            ShowHideWindow();
        }

        // Properties

        public static WebScriptService ScriptService { get; private set; }
        public static ConnectionMonitor ConnectionMonitor { get; private set; }
        /// <summary>
        /// Set by DoAutoLoginAsync; the bookmark, group, credential and template properties below
        /// forward to it, so it must be set before any of them is read.
        /// </summary>
        public BookmarkService BookmarkService { get; set; }
        /// <summary>
        /// Static, and replaced in FetchUserVaultAsync only while the client has web connectivity.
        /// </summary>
        public static MimevelWorkflowService WorkflowService { get; set; }
        public LogonService LogonService { get; set; }

        public BindingList<DesktopBookmark> AllBookmarks
        {
            get { return BookmarkService.AllBookmarks; }
            set { BookmarkService.AllBookmarks = value; }
        }

        public List<DesktopWorkgroup> AllGroups
        {
            get { return BookmarkService.AllGroups; }
            set { BookmarkService.AllGroups = value; }
        }

        public BindingList<GroupCredential> AllGroupedCredentials
        {
            get { return BookmarkService.AllGroupedCredentials; }
            set { BookmarkService.AllGroupedCredentials = value; }
        }

        public BindingList<DesktopApplicationTemplate> AllTemplates
        {
            get { return BookmarkService.AllTemplates; }
            set { BookmarkService.AllTemplates = value; }
        }

        /// <summary>
        /// Both flags come from the bookmark service's data cache, which LoadUserDataAsync fills.
        /// </summary>
        public bool DataIsLoaded => BookmarkService.UserDataCache.IsValid;
        public bool DataIsFromCache => BookmarkService.UserDataCache.IsOfflineCache;

        /// <summary>
        /// Reports true while there is no login result yet, and the stored connectivity flag after
        /// that.
        /// </summary>
        public bool HasWebConnectivity
        {
            get
            {
                if (UserContext?.LoginResult == null)
                {
                    return true;
                }

                return UserContext.LoginResult.HasWebConnectivity;
            }
        }

        public DesktopUserContext UserContext => LogonService.UserContext;

        public NotifyIcon NotifyIcon => notifyIcon1;

        #region Create, Load, Save UI objects

        public List<BookmarkedApplication> BookmarkedApplicationsToProcess { get; set; }

        /// <summary>
        /// True when the user holds either the company or the global administrator role; any null
        /// in the chain gives false.
        /// </summary>
        public bool UserIsAdmin => UserContext?.LoginResult?.User != null 
                                    && (UserContext.LoginResult.User.HasRole((int) BaseRoleType.CompanyAdministrator) 
                                        || UserContext.LoginResult.User.HasRole((int) BaseRoleType.GlobalAdministrator));
        #endregion

        #region Data Cache / Data Access Methods

        /// <summary>
        /// On a missing provider it shows the error, logs it as fatal and asks the application to
        /// exit, returning false so callers stop.
        /// </summary>
        public bool ValidateBookmarkService()
        {
            if (!BookmarkService.HasProvider)
            {
                string caption = "Error in Configuration";
                string txt = string.Format("The application cannot continue due to a misconfiguration.\r\n\r\nTechnical Details: Could not find Bookmark Service Provider {0}",
                    Settings.Default.BookmarkProviderType);
                MessageBox.Show(this, txt, caption, MessageBoxButtons.OK, MessageBoxIcon.Error);
                log.Fatal(txt);
                Application.Exit();
                return false;
            }
            return true;
        }


        public void SetMarqueeActive(bool active)
        {

        }

        public void SaveBookmarkData()
        {
            // The upgrade flag only chooses the status and dialog text; the save itself is the
            // same in both cases.
            if (UserContext.EncryptionUpgradeRequired)
            {
                statusBarAdvPanelFeedback.Text = "Saving upgraded data...";
                _busyDialog = new BusyDialog("Upgrading Bookmarks...");
            }
            else
            {
                statusBarAdvPanelFeedback.Text = "Saving changes...";
                _busyDialog = new BusyDialog("Saving changes...");
            }
            
            // The dialog is shown before the save starts, and it is closed later from the
            // continuation through BeginInvoke.
            _busyDialog.ShowAndCentreOnApplication();

            // The continuation runs on the thread pool. Only BeginInvoke touches the dialog and
            // status bar. The script dictionary is rebuilt whether or not the save succeeded, and a
            // faulted save is reported as a failed one.
            Task.Run(() => BookmarkService.SaveBookmarkDataAsync()).ContinueWith(responseTask =>
            {
                RefreshWebScriptDictionary();
                var response = responseTask.IsFaulted
                    ? new ApiBaseResponse { Successful = false, Result = responseTask.Exception.GetBaseException().Message }
                    : responseTask.Result;
                if (!response.Successful)
                {
                    const string caption = "Error Saving Data";
                    string txt = "There was an error saving your data to the repository.  The error was:\r\n\r\n" +
                                 response.Result;
                    BeginInvoke(new MethodInvoker(() =>
                    {
                        _busyDialog.Close();
                        statusBarAdvPanelFeedback.Text = caption;
                        MessageBox.Show(this, txt, caption, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }));
                    
                    return;
                }

                // Runs on the pool thread; NotifyChildrenOnDataChange marshals each child call
                // with Invoke.
                NotifyChildrenOnDataChange();

                BeginInvoke(new MethodInvoker(() =>
                {
                    _busyDialog.Close();
                    statusBarAdvPanelFeedback.Text = "Save Successful";
                }));
            });
        }

        /// <summary>
        /// Same pattern as SaveBookmarkData, but the template is deleted through the service and
        /// the dialog is disposed as well as closed on both outcomes.
        /// </summary>
        public void DeleteApplicationTemplate(DesktopApplicationTemplate template)
        {
            statusBarAdvPanelFeedback.Text = "Saving changes...";
            _busyDialog = new BusyDialog("Saving changes...");
            _busyDialog.ShowAndCentreOnApplication();

            Task.Run(() => BookmarkService.DeleteTemplateAsync(template)).ContinueWith(responseTask =>
            {
                RefreshWebScriptDictionary();
                var response = responseTask.IsFaulted
                    ? new ApiBaseResponse { Successful = false, Result = responseTask.Exception.GetBaseException().Message }
                    : responseTask.Result;
                if (!response.Successful)
                {
                    const string caption = "Error Saving Data";
                    string txt = "There was an error saving your data to the repository.  The error was:\r\n\r\n" +
                                 response.Result;
                    BeginInvoke(new MethodInvoker(() =>
                    {
                        _busyDialog.Close();
                        _busyDialog.Dispose();
                        statusBarAdvPanelFeedback.Text = caption;
                        MessageBox.Show(this, txt, caption, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }));
                    
                    return;
                }

                NotifyChildrenOnDataChange();

                BeginInvoke(new MethodInvoker(() =>
                {
                    _busyDialog.Close();
                    _busyDialog.Dispose();
                    statusBarAdvPanelFeedback.Text = "Save Successful";
                }));
            });
        }

        /// <summary>
        /// The menu item is enabled only when logged in and online, as set in SetupUiConnectivity;
        /// without an open vault form it does nothing.
        /// </summary>
        private async void refreshFromServerToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (SystemListener.VaultForm != null)
            {
                await SystemListener.VaultForm.RefreshLoginsFromServer();
            }
        }

        private void StartInstrumentation()
        {
            _instrumentationTimer.Tick += InstrumentationTimer_Tick;
            _instrumentationTimer.Interval = 10000;  // 10 seconds
            _instrumentationTimer.Start();
        }

        private void InstrumentationTimer_Tick(object sender, EventArgs e)
        {
            Task.Run(() => { return; }); // fire and forget
        }


        #endregion

        public void LockApplication()
        {
            // With RequirePassPhrase, the locked state is saved before the dialog is shown so that
            // a restart during the lock locks again through StartLoginProcessAsync. The unlock
            // dialog is shown again until it returns OK, and each instance is disposed. Any other
            // setting locks the workstation instead.
            if (Settings.Default.LockButtonBehaviour == LockBehaviour.RequirePassPhrase)
            {
                bool unlock = false;
                Settings.Default.AppIsLocked = true;
                Settings.Default.Save();

                while (!unlock)
                {
                    using (UnlockDtc unlockDtc = new UnlockDtc())
                    {
                        DialogResult dialogResult = unlockDtc.ShowDialog(this);
                        if (dialogResult == DialogResult.OK)
                        {
                            unlock = true;
                            Settings.Default.AppIsLocked = false;
                            Settings.Default.Save();
                        }
                    }
                }
            }
            else
            {
                Win32Helper.LockWorkStation();
            }
        }

        private void usersDetailsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            using (AdUserDetails aud = new AdUserDetails())
            {
                aud.ShowDialog(this);
            }
        }

        /// <summary>
        /// A left click toggles the window; the right click menu comes from the ContextMenuStrip
        /// set in the designer.
        /// </summary>
        private void notifyIcon1_MouseClick(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                ShowHideWindow();
            }
        }

        #region Logout and Login Code

        /// <summary>
        /// Called with fetchData true by the login paths, which open the forms and load data, and
        /// with false when a tray start that logged in while hidden is first shown, which opens the
        /// forms only. Both paths then update connectivity, start SystemListener events on the UI
        /// thread and refresh the children.
        /// </summary>
        public async Task UserLoggedInSuccessfullyAsync(bool fetchData)
        {
            Invoke(new Action(ShowLoginStatus));
            if (fetchData)
            {
                await LoadDataOpenMdiBeforeDataAsync();
            }
            else
            {
                // When data has not been loaded because the logon was done while app was
                // closed - we open the forms manually here
                log.Debug("Fetch Data calls skipped, opening UI only");
                EnableAllControls(true);
                if (UserIsAdmin)
                {
                    OpenAdminForm();
                }

                OpenMyVaultForm();
            }

            SystemListener.MainForm.SetupUiConnectivity();
            SystemListener.VaultForm?.SetupUiConnectivity(UserContext.LoginResult.HasWebConnectivity);

            Invoke(new Action(() => SystemListener.StartListeningToEvents()));

            NotifyChildrenOnDataChange();

            // Its a race with capabilities reload process... so wait briefly before launching the bookmarks.
            foreach (BookmarkedApplication ba in BookmarkedApplicationsToProcess)
            {
                Win32Helper.SetWindowAsForeground(ba.hApplicationWindow);
                await Task.Delay(500);
            }

            // VaultForm is set by OpenMyVaultForm on both branches above, so it exists at this
            // point.
            SystemListener.VaultForm.LaunchAutoStartBookmarks();
        }

        /// <summary>
        /// Both connectivity and success are needed for the logged-in text, so a login that fell
        /// back to cached data while offline shows "Not Logged In".
        /// </summary>
        private void ShowLoginStatus()
        {
            ribbonControlAdv.MinimizePanel = false;
            if (UserContext.LoginResult.HasWebConnectivity && UserContext.LoginResult.Successful)
            {
                statusBarAdvPanelFeedback.Text = "Logged In";
                statusBarAdvPanelConnectionState.Text = "User: " + UserContext.LoginResult.User.Name;
                return;
            }

            statusBarAdvPanelFeedback.Text = "Not Logged In";
            statusBarAdvPanelConnectionState.Text = "Cannot connect to server";
        }

        /// <summary>
        /// The admin form opens first and the vault form last, so the vault form ends up in front;
        /// the ribbon is enabled only after the vault data has been fetched.
        /// </summary>
        private async Task LoadDataOpenMdiBeforeDataAsync()
        {
            if (UserIsAdmin)
            {
                OpenAdminForm();
            }

            OpenMyVaultForm();
            Application.DoEvents();

            await FetchUserVaultAsync();

            EnableAllControls(true);
        }

        /// <summary>
        /// Stops the event listening, closes every child form and drops its reference so the next
        /// login builds new forms, resets the title to the bare label, then runs the login flow
        /// again.
        /// </summary>
        public async Task LogoutUserAsync()
        {
            ribbonControlAdv.MinimizePanel = true;

            SystemListener.StopListeningToEvents();

            CloseAllForms();
            EnableAllControls(false);
            Text = $"{Settings.Default.WhiteLabelName}";

            await StartLoginProcessAsync();
        }

        private void EnableAllControls(bool isEnabled)
        {
            // Callers on other threads are sent back to the UI thread, because only that thread
            // may change the ribbon.
            if (InvokeRequired)
            {
                Invoke(new Action(() => EnableAllControls(isEnabled)));
                return;
            }

            ribbonControlAdv.Enabled = isEnabled;
        }

        #endregion

        private async Task FetchUserVaultAsync()
        {
            log.Debug("Fetching user's vault data");
            // When an upgrade is required and possible, data is decrypted with Legacy and
            // re-encrypted with Advanced; when it is not possible, the error is logged and loading
            // carries on with the helper settings made at logon.
            if (UserContext.EncryptionUpgradeRequired)
            {
                log.Debug("Encryption of bookmarks needsd to be upgraded");
                if (UserContext.EncryptionUpgradePossible)
                {
                    BookmarkEncryptionHelper.DecryptUsing = BookmarkEncryptionType.Legacy;
                    BookmarkEncryptionHelper.EncryptUsing = BookmarkEncryptionType.Advanced;
                }
                else
                {
                    log.Error("Bookmark encryption upgrade cannot be carried out");
                }
            }

            await BookmarkService.LoadUserDataAsync(UserContext, Settings.Default.ReadOnlyIfCacheLoad);
            // Workflow models and instances, and the encryption upgrade, need a connection;
            // offline loads stop after the bookmark data.
            if (UserContext.LoginResult.HasWebConnectivity)
            {
                WorkflowService = new MimevelWorkflowService(UserContext, Settings.Default.WorkflowProvider);
                await WorkflowService.LoadWorkflowModelsAsync(new List<int> { WorkflowModel.NewApplicationTemplate }, true);
                await WorkflowService.LoadUserWorkflowInstancesAsync();

                // upgrade if required and allowed
                if (UserContext.EncryptionUpgradeRequired)
                {
                    foreach (var bookmark in AllBookmarks)
                    {
                        // Re-encrypts each bookmark's key and marks it modified so that the save
                        // writes every bookmark in the new form.
                        bookmark.EncryptionHelper.SetEncryptedBookmarkKey(bookmark.BookmarkKey);
                        bookmark.IsModified = true;
                    }

                    // Called while EncryptionUpgradeRequired is still true, so its dialog reads
                    // "Upgrading Bookmarks..."; it returns without waiting for the save, and the
                    // two lines below run straight after.
                    SaveBookmarkData();
                    BookmarkEncryptionHelper.DecryptUsing = BookmarkEncryptionType.Advanced;
                    UserContext.EncryptionUpgradeRequired = false;
                    log.Debug("Bookmark encryption updated");
                }
            }

            RefreshWebScriptDictionary();

            // The cache message replaces the status text whenever the data failed to load or came
            // from the offline cache.
            if (!DataIsLoaded || DataIsFromCache)
            {
                statusBarAdvPanelFeedback.Text = BookmarkService.UserDataCache.MessageToUser;
            }
        }

        /// <summary>
        /// Rebuilds the shared script dictionary from scratch, so removed bookmarks drop out. Only
        /// bookmarks with a web template count. An AutoTypeExpression of
        /// "user={Username};pw={Password}" for user "ann" gives "user=ann;pw=" followed by that
        /// bookmark's password.
        /// </summary>
        public void RefreshWebScriptDictionary()
        {
            var bookmarks = BookmarkService.AllBookmarks.Where(x => x.ApplicationTemplate != null && x.ApplicationTemplate.IsWebTemplate).ToList();
            ScriptService.ScriptDictionary.Clear();
            foreach (var bookmark in bookmarks)
            {
                string scriptStatement = bookmark.AutoTypeExpression.Replace("{Username}", bookmark.UserName)
                       .Replace("{Password}", bookmark.Password);
                ScriptService.AddToScriptDictionary(bookmark.CommandLineArgs, scriptStatement, bookmark.UserName);
            }
        }

        #region Open MDI Child Frames

        private StartupErrorForm _startupErrorForm;

        /// <summary>
        /// The error form is created once and reused until CloseAllForms clears the reference.
        /// </summary>
        private void OpenStartupErrorForm()
        {
            if (_startupErrorForm == null)
            {
                _startupErrorForm = new StartupErrorForm(this);
            }

            OpenChildForm(_startupErrorForm);
        }

        /// <summary>
        /// Runs on the UI thread through Invoke, creates the vault form only when SystemListener
        /// holds none, and stores it there so other forms and handlers reach the same instance.
        /// </summary>
        public void OpenMyVaultForm()
        {
            Invoke(new Action(() =>
            {
                if (SystemListener.VaultForm == null)
                {
                    SystemListener.VaultForm = new MyVaultForm(this);
                }
                OpenChildForm(SystemListener.VaultForm);
            }));
        }

        public void OpenAdminForm()
        {
            Invoke(new Action(() =>
            {
                if (SystemListener.AdminForm == null)
                {
                    SystemListener.AdminForm = new AdminForm(this);
                }
                OpenChildForm(SystemListener.AdminForm);
            }));
        }

        private LoginForm _loginForm;

        /// <summary>
        /// The login form is reused while its reference is held; its bookmark is the first queued
        /// application, or null when the queue is empty.
        /// </summary>
        private void OpenLoginForm()
        {
            if (_loginForm == null)
            {
                _loginForm = new LoginForm(this);
            }

            OpenChildForm(_loginForm);
            _loginForm.BookmarkToProcess = BookmarkedApplicationsToProcess.FirstOrDefault();
        }


        /// <summary>
        /// Turns any form into a borderless child that fills the MDI area, raises it, and calls
        /// Show only when it is not already visible, so reopening an existing form only brings it
        /// forward.
        /// </summary>
        private void OpenChildForm(Form form)
        {
            form.Text = "";
            form.FormBorderStyle = FormBorderStyle.None;
            form.MdiParent = this;
            form.Dock = DockStyle.Fill;
            form.BringToFront();
            if (!form.Visible)
            {
                form.Show();
            }
        }

        private void CloseAllForms()
        {
            // Closing a shown child form disposes it, so the references below are cleared to make
            // the Open methods create new forms.
            foreach (Form f in MdiChildren)
            {
                f.Close();
            }

            SystemListener.AdminForm = null;
            _loginForm = null;
            _startupErrorForm = null;
            SystemListener.VaultForm = null;
        }
        
        /// <summary>
        /// May be called from a pool thread: MdiChildren is read on the calling thread and each
        /// NotifiableForm is refreshed on the UI thread through Invoke; other children are skipped.
        /// </summary>
        public void NotifyChildrenOnDataChange()
        {
            foreach (Form f in MdiChildren)
            {
                if (f is NotifiableForm nf)
                {
                    Invoke(new Action(() => { nf.BookmarksRefreshed(); }));
                }
            }
        }

    #endregion

        protected override void Dispose(bool disposing)
        {
            // The container holds the tray icon and its context menu, which the designer created
            // with it; the busy dialog is outside it and is disposed separately.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }

                if (_busyDialog != null)
                {
                    _busyDialog.Dispose();
                }
            }

            base.Dispose(disposing);
        }
    }
}
