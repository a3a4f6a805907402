/*
 * Starts the desktop client. It loads logging settings from the application config, sets up
 * Windows Forms rendering, and runs the main window only in the first instance for the configured
 * application identifier. A later start signals that instance and exits.
 */
using System;
using System.Reflection;
using System.Windows.Forms;
using CalmeMex.Desktop.Client.Properties;
using CalmeMex.Desktop.Client.Support;
using log4net;
using log4net.Config;

namespace CalmeMex.Desktop.Client
{
    public static class Program
    {
        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Windows Forms needs a single-threaded apartment for its UI thread.
        /// </summary>
        [STAThread]
        public static void Main()
        {
            // Must come before the first log call, or the start-up message goes to an unconfigured
            // logger.
            XmlConfigurator.Configure();
            log.Info("Starting " + Assembly.GetExecutingAssembly().GetName().FullName);
            Application.EnableVisualStyles();
            // Must run before any window is created, so it stays ahead of the instance check.
            Application.SetCompatibleTextRenderingDefault(false);

            // A second start hands over to the running client, which shows itself.
            using (var singleApp = new SingleAppRunHelper(Settings.Default.ApplicationIdentifier))
            {
                if (!singleApp.ClaimFirstInstance())
                {
                    log.Info("Already running; asking the running client to show itself");
                    singleApp.ShowFirstInstance();
                    return;
                }
                // Blocks until the main window closes, so the instance claim lasts the whole run.
                Application.Run(new MainForm());
            }
        }
    }
}
