/*
 * Shows the tray status popup. Its constructor reads the product name from MainConfig.exe.config
 * and loads server info, customer id and last-sync details from the data layer; it then fills in
 * the last error, the unsynced-day count, server reachability and the version. A background worker
 * refreshes the last error on the UI thread every ten seconds until the popup is minimised, which
 * also clears MainWindow.PopUpWindow. Other handlers restart the WebSync service, open the log
 * file or folder, and open the vendor site or the customer's server URL. They also open Settings
 * or DetailPopup modally, setting the static flag to "LastSync" or "History" before a DetailPopup
 * is created.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.Linq;
using System.Net;
using System.Windows;
using Datalayer;
using System.Reflection;
using System.IO;
using System.ComponentModel;
using System.Configuration;
using MahApps.Metro;
using MahApps.Metro.Controls;
using System.Windows.Controls;
using System.Windows.Media.Imaging;
using System.Runtime.InteropServices;
using System.ServiceProcess;
using log4net;

namespace connectplusDP
{
    /// <summary>
    /// Interaction logic for PopUp.xaml
    /// </summary>
    public partial class PopUp : MetroWindow
    {
        #region variables
        /// <summary>
        /// Result of the last-sync query; only row 0 is read, with the date in column 0 and the
        /// status code in column 1.
        /// </summary>
        DataTable LastSyncInfo;
        private static readonly ILog log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
        dashBoardDataLayer dl;
        Configuration config;
        string serverpath, env, productname, custId;
        /// <summary>
        /// Static field set to "LastSync" or "History" right before a DetailPopup is created; it
        /// keeps its last value until the next assignment.
        /// </summary>
        public static string flag = "";
        BackgroundWorker backgroundWorker1;
        private string _LastSyncDate;
        private string _LastSyncSts;

        [DllImport("wininet.dll", EntryPoint = "InternetGetConnectedState", SetLastError = true)]
        private static extern bool InternetGetConnectedState(out int lpdwFlags, int dwReserved);
        #endregion

        #region CtorLoad
        public PopUp()
        {
            try
            {
                log.Info("Initializing Popup Form.");
                string configpath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\" + "MainConfig.exe.config";
                log.Info(configpath);
                Configuration config = ConfigurationManager.OpenMappedMachineConfiguration(new ConfigurationFileMap(configpath));
                productname = config.AppSettings.Settings["ProductName"].Value;
                log.Info("Product name " + productname);
                dl = new dashBoardDataLayer(productname);
                log.Info("Intializing dashboard layer connection...");
                serverinfo sinfo = dl.getServerInfo();
                serverpath = sinfo.upgradeURL;
                env = sinfo.env;
                string prodname = config.AppSettings.Settings["ProductName"].Value;
                custId = dl.getCustId();
                // The literal is lowercased before Replace, so only the token "##custid##" is
                // replaced and an uppercase token stays as it is. The result is the URL that
                // isInternetOn opens.
                serverpath = serverpath.Replace("##CUSTID##".ToLower(), custId);
                LastSyncInfo = dl.getLastSyncdetails();
                log.Info("Fetched lastsync details...");
                // With a null or empty table, both properties keep their null defaults.
                if (LastSyncInfo != null && LastSyncInfo.Rows.Count > 0)
                {
                    LastSyncDate = LastSyncInfo.Rows[0][0].ToString();
                    log.Info("Last Sync Date" + LastSyncDate);
                    LastSyncStatus = LastSyncInfo.Rows[0][1].ToString();
                    log.Info("Last Sync Status " + LastSyncStatus);
                }
                // Controls exist only after InitializeComponent, so lastErrorStatus and the writes
                // to txtdaysLeft and the others must come after it.
                InitializeComponent();
                lastErrorStatus();
                string totalNotSync = dl.getLastSyncDateLeft();
                log.Info("No of days Unsynced.. " + totalNotSync);
                // The count arrives as text and any value other than "0" shows the notice; for
                // example "5" gives " 5 days old data not synced. ".
                if (totalNotSync != "0")
                {
                    txtdaysLeft.Text = " " + totalNotSync + " days old data not synced. ";
                    txtdaysLeft.Visibility = Visibility.Visible;
                    txtday.Visibility = Visibility.Visible;
                }
                this.AllowsTransparency = true;
                backgroundWorker1 = new BackgroundWorker();
                // Cancellation must be enabled for the CancelAsync call in frm_Minimize to be
                // accepted.
                backgroundWorker1.WorkerSupportsCancellation = true;
                backgroundWorker1.DoWork += new DoWorkEventHandler(backgroundWorker1_DoWork);
                backgroundWorker1.RunWorkerAsync(2000);
                // Runs synchronously in the constructor, so opening the popup waits until the
                // server request succeeds or fails.
                checkBox1.IsChecked = isInternetOn();
                // Gives that element this window as its data context, whose LastSyncDate and
                // LastSyncStatus were set above.
                des_LstSncDt.DataContext = this;
                // Uses the major and minor product version of the executing assembly; for example,
                // product version 3.2.x shows as "v3.2".
                txtVersion.Text = string.Format("v{0}.{1}", FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).ProductMajorPart,
              FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).ProductMinorPart);

            }
            catch (Exception ex)
            {
                log.Error(ex.Message);
            }

        }
        #endregion

        #region Properties
        /// <summary>
        /// Plain backing-field properties that raise no change notification, so later assignments
        /// do not reach bindings that already exist.
        /// </summary>
        public string LastSyncDate { get { return _LastSyncDate; } set { _LastSyncDate = value; } }

        /// <summary>
        /// Maps the stored code to a label: "S" gives "Success", "F" gives "Failed", and any other
        /// value, including empty or null, gives "Pending".
        /// </summary>
        public string LastSyncStatus { get { return _LastSyncSts; } set {
                if (value == "S")
                    _LastSyncSts = "Success";
                else if (value == "F")
                    _LastSyncSts = "Failed";
                else
                    _LastSyncSts = "Pending" ;
            } }
        #endregion
        #region Control Events
        /// <summary>
        /// lastErrorStatus touches controls, so each pass is marshalled to the UI thread. Because
        /// of the ten-second sleep, a cancel can take up to that long to be noticed.
        /// </summary>
        private void backgroundWorker1_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                // The loop runs until cancellation is requested when the popup is minimised.
                while (!backgroundWorker1.CancellationPending)
                {
                    System.Windows.Application.Current.Dispatcher.Invoke(() =>
                    {
                        lastErrorStatus();
                    });
                    System.Threading.Thread.Sleep(10000);

                }

            }
            catch (Exception ex)
            {
                log.Error(ex.Message);
            }
        }
        #endregion
        #region Functions
        //checking internet connection

        private bool isInternetOn()
        {
            try
            {
                // The server counts as reachable when the upgrade URL opens. A 404 reply also
                // returns true, since the host still answered, while any other failure, such as a
                // name lookup or connection error, returns false.
                using (var client = new WebClient())
                {
                    using (var stream = client.OpenRead(serverpath))
                    {
                        return true;
                    }
                }
            }
            catch (Exception ex)
            {
                if (ex.ToString().Contains("(404) Not Found"))
                    return true;
                else
                    return false;

            }
        }
        //this method binds last error to the notificationdetail pagee
        private void lastErrorStatus()
        {
            DataTable table = new DataTable();
            log.Info("Fetching Last Error");
            string errormsg = "";
            string errortype = "";
            // Rows are applied in turn, so the last row of the table decides what is shown. A null
            // table shows the all-good message, while an empty one leaves the previous text and
            // icon in place.
            table = dl.getLastError();
            log.Info("Fetched Last Error.");
            if (table != null)
            {
                foreach (DataRow row in table.Rows)
                {
                    if (row["Title"].ToString() != null)
                    {
                        txtTitle.Text = row["Title"].ToString();
                    }
                    // Messages under 128 characters are shown whole with "...." appended, and
                    // longer ones keep their first 126 characters. For example, a 200-character
                    // message has 74 removed and becomes 126 characters plus "....". Lengths 126
                    // and 127 take the first branch.
                    if ((row["Message"].ToString()).Count() < 128)
                    {
                        errormsg = row["Message"].ToString() + "....";
                        log.Info("Error message " + errormsg);
                    }
                    else
                    {
                        errormsg = (row["Message"].ToString()).Remove(126, (row["Message"].ToString()).Count() - 126);
                        errormsg = errormsg + "....";
                        log.Info("Error Message " + errormsg);
                    }
                    txtLastError.Text = errormsg;
                    // Comparisons use the upper-cased column value; anything matching neither
                    // literal, including an empty value, gets the syncing icon.
                    if (row["Error"].ToString().ToUpper() == "ERROR")
                    {
                        errortype = "ERROR";
                        log.Info("Type " + errortype);
                        imgStatus.Source = new BitmapImage(new Uri("/Resources/cloudError.png", UriKind.Relative));
                    }
                    else if (row["Error"].ToString().ToUpper() == "WARINING")
                    {
                        errortype = "WARNING";
                        log.Info("Type " + errortype);
                        imgStatus.Source = new BitmapImage(new Uri("/Resources/cloudWarning.png", UriKind.Relative));
                    }
                    else
                    {
                        errortype = "SYNCING";
                        log.Info("Type " + errortype);
                        imgStatus.Source = new BitmapImage(new Uri("/Resources/cloudSync.png", UriKind.Relative));
                    }
                }
            }
            else
            {
                txtLastError.Text = "All of your data looks good.";
            }
        }
        //this method is the first loading screen method
        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            // Places the window flush with the bottom-right corner of the work area, which
            // excludes the taskbar; for example, a right edge of 1920 and a width of 400 give Left
            // 1520.
            var workingArea = SystemParameters.WorkArea;
            this.Left = workingArea.Right - this.Width;
            this.Top = workingArea.Bottom - this.Height;

        }
        //screen for the url where sync happens
        private void Connectplus_MouseDown_1(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            try
            {
                // Opens the vendor site in the default browser, then hides the popup.
                Process.Start("http://www.vendor.example/");
                this.Hide();
            }
            catch (Exception ex)
            {
                log.Error(ex.Message);
            }
        }
        //minimise the main dashabord
        private void frm_Minimize(object sender, RoutedEventArgs e)
        {
            // Clearing the shared reference lets the next tray click build a new PopUp and lets
            // the listener's toast fire again. The window is only hidden, not closed.
            MainWindow.PopUpWindow = null;
            if (backgroundWorker1 != null)
                backgroundWorker1.CancelAsync();
            this.Hide();
        }
        //restarting the service
        private void TrubleShoot_MouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            log.Info("Starting service..");
            // Acts on the Windows service named WebSync; any failure to query or control it is
            // caught and logged below.
            ServiceController sc = new ServiceController("WebSync");
            // Stopping is waited out in full; starting gets what remains of one second. For
            // example, if stopping takes 300 ms, starting gets 700 ms.
            TimeSpan timeout = TimeSpan.FromMilliseconds(1000);
            try
            {
                // Other states, such as StartPending or StopPending, match no case, so nothing
                // happens and no message appears.
                switch (sc.Status)
                {
                    case ServiceControllerStatus.Running:
                        {
                            int millisec1 = Environment.TickCount;
                            sc.Stop();
                            // There is no timeout here, so the wait lasts until the service
                            // reports Stopped.
                            sc.WaitForStatus(ServiceControllerStatus.Stopped);
                            int millisec2 = Environment.TickCount;

                            timeout = TimeSpan.FromMilliseconds(1000 - (millisec2 - millisec1));

                            sc.Start();
                            // If Running is not reached within the timeout, WaitForStatus throws,
                            // so the success message is skipped and the error is only logged.
                            sc.WaitForStatus(ServiceControllerStatus.Running, timeout);
                            System.Windows.MessageBox.Show("WebSync service restarted successfully!");
                            break;
                        }
                    case ServiceControllerStatus.Stopped:
                        {
                            sc.Start();
                            sc.WaitForStatus(ServiceControllerStatus.Running, timeout);
                            System.Windows.MessageBox.Show("WebSync service started successfully!");
                            break;
                        }
                    // A paused service is sent Start, the same call as for a stopped one.
                    case ServiceControllerStatus.Paused:
                        {
                            sc.Start();
                            sc.WaitForStatus(ServiceControllerStatus.Running, timeout);
                            System.Windows.MessageBox.Show("WebSync service started successfully!");
                            break;
                        }
                }
            }
            catch (Exception ex)
            {
                log.Error(ex.Message);
            }
        }
        //opening the error logs
        private void LogInfo_MouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            log.Info("Opening Log File...");
            try
            {
                Configuration config;
                config = ConfigurationManager.OpenMappedMachineConfiguration(new ConfigurationFileMap(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\" + "MainConfig.exe.config"));

                // The configuration is read again on every click instead of being taken from the
                // constructor.
                string baseProductPath = config.AppSettings.Settings["baseProductPath"].Value;

                ProcessStartInfo startInfo = new ProcessStartInfo(baseProductPath + "\\" + "websync" + "\\" + "log" + "\\" + "websync_log.txt");
                startInfo.WindowStyle = ProcessWindowStyle.Maximized;
                // Shell execution opens the log file in the program associated with its file type.
                startInfo.UseShellExecute = true;
                Process.Start(startInfo);
                this.Hide();
            }
            catch (Exception ex)
            {
                log.Error(ex.Message);
            }
        }
        //opening the settings window
        private void btnDetailed_Click(object sender, RoutedEventArgs e)
        {
            // Hides the popup, opens Settings modally, then shows the popup again once Settings
            // closes.
            this.Hide();
            Settings st = new Settings();
            st.ShowDialog();
            this.Show();
        }

        //sync details screen uses mouse event for 'last sync'
        private void btnDetailed_Click(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            try
            {
                // Set before DetailPopup is constructed, so the flag is already in place when the
                // new window starts.
                flag = "LastSync";
                log.Info("Initiating Detailed Popup Form...");
                DetailPopup dp = new DetailPopup();
                this.Hide();
                dp.ShowDialog();
                this.Show();
            }
            catch (Exception ex)
            {
                log.Info(ex.Message);
            }
        }
        //sync details screen uses mouse event for 'history link
        private void History_MouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            try
            {
                flag = "History";
                DetailPopup dp = new DetailPopup();
                // Unlike the other openers, this calls HideOverlayAsync instead of Hide, without
                // awaiting it, before the modal dialog opens.
                this.HideOverlayAsync();
                dp.ShowDialog();
                this.Show();
            }
            catch (Exception ex)
            {
                log.Info(ex.Message);
            }
        }
        //opening error log folder
        private void logInfo_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                log.Info("Login initiating...");
                Configuration config;
                config = ConfigurationManager.OpenMappedMachineConfiguration(new ConfigurationFileMap(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\" + "MainConfig.exe.config"));
                string baseProductPath = config.AppSettings.Settings["baseProductPath"].Value;

                // Opens the log folder itself through the shell rather than a single file.
                Process.Start(baseProductPath + "\\" + "websync" + "\\" + "log");
                this.Hide();
            }
            catch (Exception ex)
            {
                log.Error(ex.Message);
            }
        }
        /// <summary>
        /// Produces 18 digits: year (4); month, day, hour, minute and second (2 each); and four
        /// fractional-second digits, in whatever time zone the given value carries.
        /// </summary>
        public static string GetTimestamp(DateTime value)
        {
            return value.ToString("yyyyMMddHHmmssffff");
        }

        /// <summary>
        /// Same flow as the RoutedEventArgs btnDetailed_Click: hide, show Settings modally, then
        /// show again.
        /// </summary>
        private void btnLogin_Click(object sender, RoutedEventArgs e)
        {
            this.Hide();
            Settings st = new Settings();
            st.ShowDialog();
            this.Show();
        }

        private void Btnlogin_Click_1(object sender, RoutedEventArgs e)
        {
            try
            {
                this.Hide();
                log.Info("Login Intiating to open the customer id in browser window.");
                // Server info is fetched again here. The whole URL is upper-cased before the
                // uppercase ##CUSTID## token is replaced, so the customer id keeps its own casing
                // while the rest of the URL is in upper case.
                Process.Start(dl.getServerInfo().upgradeURL.ToUpper().Replace("##CUSTID##", custId));
            }
            catch (Exception ex)
            {
                log.Info(ex.Message);
            }
        }
        #endregion
    }
}
