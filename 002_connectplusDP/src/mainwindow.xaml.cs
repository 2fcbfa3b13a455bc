/*
 * Runs the application's hidden tray window. On construction it reads product settings from
 * MainConfig.exe.config beside the assembly, trims old websync logs, builds a data layer and
 * starts a background worker that serves a localhost HTTP listener. Each request to that listener
 * raises a toast through ToastTos.exe when no matching PopUp or Activation window is held.
 * Clicking the tray icon opens the PopUp when the data layer reports activation as "Y", and the
 * Activation dialog otherwise. The static PopUpWindow and activate properties are shared with
 * those windows, and PopUp clears PopUpWindow when minimised so the next click creates a fresh
 * one.
 */
using System;
using System.Diagnostics;
using System.Net;
using System.Windows;
using Datalayer;
using System.IO;
using System.Reflection;
using System.ComponentModel;
using System.Configuration;
using System.Windows.Forms;
using log4net;
using System.Drawing;
using System.Net.NetworkInformation;
using System.Management;

namespace connectplusDP
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : Window
    {
        /// <summary>
        /// One log4net logger per declaring type, so entries are tagged with MainWindow.
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

        private NotifyIcon MyNotifyIcon;
        public static PopUp PopUpWindow { get; set; }
        public static Activation activate { get; set; }
        /// <summary>
        /// Set as the first step of the constructor, so the running window is reachable through
        /// this static property.
        /// </summary>
        public static MainWindow obj { get; set; }
        private BackgroundWorker backgroundWorker1;
        System.Net.HttpListener httplistner;
        dashBoardDataLayer dc;
        private string productPath;
        /// <summary>
        /// Set to false in the constructor when HttpListener is not supported; the worker then
        /// returns without listening.
        /// </summary>
        bool httplist_issupp = true;
        int _portNo = 8490;
        public LogShrink logShrink { get; set; }

        #region ctor
        public MainWindow()
        {
            obj = this;
            try
            {
                log.Info("Intiating MainWindow Form...");
                // Settings come from a separately mapped config file, not this executable's own
                // config. If a key is absent the indexer yields null and reading .Value throws;
                // the outer catch only logs it, so nothing after this line runs.
                Configuration config = ConfigurationManager.OpenMappedMachineConfiguration(new ConfigurationFileMap(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\" + "MainConfig.exe.config"));
                string prodName = config.AppSettings.Settings["ProductName"].Value;
                productPath = config.AppSettings.Settings["baseProductPath"].Value;
                // Log shrinking has its own try, so a failure there is logged and startup
                // continues.
                try
                {
                    logShrink = new LogShrink(productPath + "\\" + "websync" + "\\" + "log");
                    log.Info("Deleting old log files from " + productPath + "\\" + "websync" + "\\" + "log");
                    logShrink.shrinkLogFiles();
                }
                catch (Exception ex)
                {
                    log.Info("Error occured in log shrink" + ex.Message);
                }
                log.Info("Product Name " + prodName);
                dc = new dashBoardDataLayer(prodName);
                log.Info("Intializing dashboard datalayer...");
                backgroundWorker1 = new BackgroundWorker();
                backgroundWorker1.DoWork += new DoWorkEventHandler(backgroundWorker1_DoWork);
                // The listener runs on a worker thread because GetContext blocks until a request
                // arrives. It is started here, before the duplicate-process check below.
                backgroundWorker1.RunWorkerAsync(2000);
                if (HttpListener.IsSupported == false)
                {
                    httplist_issupp = false;
                    log.Error("WebBackground Worker not supported");
                }
                //check for duplicate process 
                if (Process.GetProcessesByName(Process.GetCurrentProcess().ProcessName).Length > 1)
                {
                    // More than one process with this name means another instance is running, so
                    // this one shuts down and returns before any UI is built.
                    log.Info("Shutting down the application....");
                    System.Windows.Application.Current.Shutdown();
                    return;
                }
                InitializeComponent();
                this.MyNotifyIcon = new NotifyIcon();
                // The tray icon is loaded from Resources\connect.ico next to the assembly; if that
                // file is missing, the constructor throws and the outer catch logs it.
                string icoPath = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), Path.Combine("Resources", "connect.ico"));
                MyNotifyIcon.Icon = new System.Drawing.Icon(icoPath);
                log.Info("Loaded image icon.");
                this.MyNotifyIcon.MouseClick += new MouseEventHandler(MyNotifyIcon_MouseClick);
                this.MyNotifyIcon.Visible = true;
                // The window itself stays hidden and the tray icon is the only visible entry
                // point.
                Hide();
                string isActivate = dc.isActivate();
                log.Info("Checking IsActive column is 'Y' / 'N' : " + isActivate);
                try
                {
                    // Any value other than "Y", including "N" or null, counts as not activated.
                    if (isActivate != "Y")
                    {
                        log.Info("isActive is 'N' " + isActivate);
                        if (MainWindow.activate == null)
                        {
                            // ShowDialog is modal, so the rest of the constructor waits until the
                            // Activation dialog closes.
                            System.Windows.Application.Current.Dispatcher.Invoke(() =>
                            {
                                activate = new Activation();
                                activate.ShowDialog();
                            });

                        }
                    }
                }
                catch (Exception ex)
                {
                    log.Error(ex.Message);
                }
                log.Info("Initialized MainWindow Form...");
            }
            catch (Exception ex)
            {
                log.Error(ex.Message);
            }
        }
        #endregion

        #region Controlevents
        /// <summary>
        /// Serves requests without end on the worker thread. Each request is answered with the
        /// fixed text "Testtext", then the activation flag is read again to decide whether to raise
        /// a toast.
        /// </summary>
        private void backgroundWorker1_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                if (httplist_issupp == true)
                {
                    httplistner = new HttpListener();
                    string url = "http://localhost:" + _portNo + "/";
                    log.Info("Listening at " + url);
                    httplistner.Prefixes.Add(url);
                    httplistner.Start();
                    log.Info("WEB started at " + url);
                    // GetContext blocks until the next request, so the loop does not spin. An
                    // exception from the listener itself leaves the loop and is logged by the
                    // outer catch, which ends listening for the rest of the run.
                    while (true) // continue doing this infinitely
                    {
                        HttpListenerContext context = httplistner.GetContext();
                        // The query string, for example "?msg=x" from "/?msg=x", is only logged
                        // and affects neither the response nor what follows.
                        string errormsg = context.Request.Url.Query.ToString();
                        log.Info("Error message " + errormsg);
                        HttpListenerResponse res = context.Response;
                        res.ContentType = "text/html";
                        byte[] buf = System.Text.Encoding.UTF8.GetBytes("Testtext");
                        res.OutputStream.Write(buf, 0, buf.Length);
                        context.Response.Headers.Add("headerName", "This is the headervalue");
                        // Closing the response completes the request for the caller before the
                        // activation check below runs.
                        res.Close();
                        log.Info("Request received from WEB");
                        string isActivate = dc.isActivate();
                        log.Info("Checking IsActive column is 'Y' / 'N' : " + isActivate);
                        // This inner try keeps one failing check from ending the listener loop.
                        try
                        {
                            if (isActivate == "Y")
                            {
                                log.Info("isActive is 'Y'");
                                // The toast is raised only while PopUpWindow is null, so an open
                                // popup suppresses it.
                                if (MainWindow.PopUpWindow == null)
                                {
                                    // Invoke runs the launch on the UI thread and blocks this
                                    // worker until it returns. Nothing is launched when
                                    // ToastTos.exe is absent under productPath\wns.
                                    System.Windows.Application.Current.Dispatcher.Invoke(() => {
                                        if (System.IO.File.Exists(productPath + "\\wns" + "\\" + "ToastTos.exe"))
                                        {

                                            Process.Start(productPath + "\\wns" + "\\" + "ToastTos.exe", "\"Data Sync Alert.\" \"Important Note about your websync client. Please check your dashboard for more Info.\" \"\" \"\"");
                                        }
                                    });
                                }
                            }
                            else
                            {
                                log.Info("isActive is 'N' " + isActivate);
                                // The same toast for the not-activated case, suppressed while an
                                // Activation window is held.
                                if (MainWindow.activate == null)
                                {
                                    System.Windows.Application.Current.Dispatcher.Invoke(() => {
                                        if (System.IO.File.Exists(productPath + "\\wns" + "\\" + "ToastTos.exe"))
                                        {

                                            Process.Start(productPath + "\\wns" + "\\" + "ToastTos.exe", "\"Data Sync Alert.\" \"Important Note about your websync client. Please check your dashboard for more Info.\" \"\" \"\"");
                                        }
                                    });
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            log.Error(ex.Message);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                log.Error(ex.Message);
            }
        }
        /// <summary>
        /// Chooses the dialog from the current activation flag on every click. The static instance
        /// is reused when set and created otherwise, and ShowDialog blocks until it closes.
        /// </summary>
        private void MyNotifyIcon_MouseClick(object sender, System.Windows.Forms.MouseEventArgs e)
        {

            try
            {
                if (dc.isActivate() == "Y")
                {
                    if (connectplusDP.MainWindow.PopUpWindow == null)
                    {
                        connectplusDP.MainWindow.PopUpWindow = new PopUp();
                    }
                    // A PopUp that was minimised has already cleared this property, so a fresh
                    // window is built on that click.
                    connectplusDP.MainWindow.PopUpWindow.ShowDialog();
                }
                else
                {
                    if (connectplusDP.MainWindow.activate == null)
                    {
                        connectplusDP.MainWindow.activate = new connectplusDP.Activation();
                    }
                    connectplusDP.MainWindow.activate.ShowDialog();
                }
            }
            catch (Exception ex)
            {
                log.Error(ex.Message);
            }
        }
        #endregion
    }
}
