/*
 * Shows and edits sync settings: it reads quartz_schedule_min and ProductName from
 * MainConfig.exe.config beside the executing assembly. It also shows the data-generation status
 * from dashBoardDataLayer and the state of the Windows service "WebSync". The increase and
 * decrease buttons change the interval held in time and write it back: findIndex locates the
 * config line and lineChanger overwrites it. Other handlers resume data generation through the
 * data layer or stop and start the service with the static ServiceController helpers. The edit and
 * resume handlers log and swallow exceptions, so a failed step leaves the displayed values
 * unchanged.
 */
using Datalayer;
using log4net;
using MahApps.Metro.Controls;
using System;
using System.ComponentModel;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Reflection;
using System.ServiceProcess;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Forms;
using System.Windows.Input;
using System.Windows.Media.Animation;
namespace connectplusDP
{
    /// <summary>
    /// Interaction logic for Settings.xaml
    /// </summary>
    public partial class Settings : MetroWindow
    {
        private BackgroundWorker backgroundWorker2;
        private static readonly ILog log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
        dashBoardDataLayer dl;
        /// <summary>
        /// Holds the current interval as text. Both buttons parse it, change it by one and store it
        /// back, so it must hold an integer string.
        /// </summary>
        string time = "";
        public Settings()
        {
            try
            {
                InitializeComponent();
                log.Info("Initializing Setting Form..");
                this.AllowsTransparency = true;

                // Opened as a mapped file, so the values come from that file on disk and not from
                // this program's own configuration.
                var readConfig = ConfigurationManager.OpenMappedMachineConfiguration(new ConfigurationFileMap(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)+"\\MainConfig.exe.config"));

                // Only the interval is read here, despite the variable name; it fills both the
                // text box and time.
                string wcfURL = readConfig.AppSettings.Settings["quartz_schedule_min"].Value.ToString();

                string str = readConfig.AppSettings.Settings["ProductName"].Value;

                dl = new dashBoardDataLayer(str);

                log.Info("URL "+wcfURL);
                txtSyncInterval.Text = wcfURL.ToString();

                time = wcfURL.ToString();
                log.Info("Time "+time);
                txtSyncStatus.Text = "Status: "+dl.getIsDataGeneration();

                // The status is compared in upper case, so any casing of ONLINE hides the resume
                // hint and every other value shows it.
                if(dl.getIsDataGeneration().ToUpper() != "ONLINE")
                {
                    txtResumeSync.Visibility = Visibility.Visible;
                }

                // Reading Status for a service name that is not installed throws
                // InvalidOperationException. It lands in the catch below and leaves the service
                // status text unset.
                txtServiceStatus.Text = "Status: "+IsServiceRunning("WebSync");
            }
            catch(Exception ex)
            {
                log.Info(ex.Message);
            }

        }

        private void btnDetailed_Click(object sender, MouseButtonEventArgs e)
        {
            
        }
        /// <summary>
        /// Hides rather than closes, so this instance can be shown again; MainWindow.obj is cleared
        /// first.
        /// </summary>
        private void frm_Minimize(object sender, RoutedEventArgs e)
        {
            MainWindow.obj = null;
            this.Hide();
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            Rect workingArea = SystemParameters.WorkArea;
            this.Left = workingArea.Right - this.Width;
            this.Top = workingArea.Bottom - this.Height;
        }

        /// <summary>
        /// line_to_edit is one-based: findIndex returning 8 replaces arrLine[7]. The whole line is
        /// replaced with newText, so its indentation and any other content on it are lost. An
        /// out-of-range number throws, is logged, and leaves the file untouched.
        /// </summary>
        static void lineChanger(string newText, string fileName, int line_to_edit)
        {
            try
            {
                log.Info("Line Changing....");
                string[] arrLine = File.ReadAllLines(fileName);
                arrLine[line_to_edit - 1] = newText;
                File.WriteAllLines(fileName, arrLine);
            }
            catch(Exception ex)
            {
                log.Info(ex.Message);
            }
        }

        /// <summary>
        /// The timeout covers stop and start together. With 30000 ms and a stop that takes 4000 ms
        /// by Environment.TickCount, the start is given the remaining 26000 ms.
        /// </summary>
        public static void RestartService(string serviceName, int timeoutMilliseconds)
        {

            log.Info("Restarting Service...");
            ServiceController service = new ServiceController(serviceName);
            try
            {
                int millisec1 = Environment.TickCount;
                TimeSpan timeout = TimeSpan.FromMilliseconds(timeoutMilliseconds);

                log.Info("Stopping Service...");
                service.Stop();

                service.WaitForStatus(ServiceControllerStatus.Stopped, timeout);

                // count the rest of the timeout
                int millisec2 = Environment.TickCount;
                timeout = TimeSpan.FromMilliseconds(timeoutMilliseconds - (millisec2 - millisec1));
                log.Info("Starting Service...");
                service.Start();
                service.WaitForStatus(ServiceControllerStatus.Running, timeout);
            }
            catch(Exception ex)
            {
                log.Info(ex.Message);
            }
        }

        /// <summary>
        /// Issues the stop request and returns without waiting. Stopping an already stopped service
        /// throws InvalidOperationException, which is only logged.
        /// </summary>
        public static void StopService(string serviceName)
        {
            log.Info("Stopping Service..");
            ServiceController service = new ServiceController(serviceName);
            try
            {
              

                service.Stop();
              
            }
            catch (Exception ex)
            {
                log.Info(ex.Message);
            }
        }

        /// <summary>
        /// Like StopService, this only issues the request, so the service may still be starting
        /// when it returns.
        /// </summary>
        public static void StartService(string serviceName)
        {
            log.Info("Starting service...");
            ServiceController service = new ServiceController(serviceName);
            try
            {
               
                service.Start();

            }
            catch (Exception ex)
            {
                log.Info(ex.Message);
            }
        }

        /// <summary>
        /// Maps the current state to display text, and ContinuePending and PausePending fall to
        /// "Status Changing". There is no catch here, so exceptions reach the caller.
        /// </summary>
        public static string IsServiceRunning(string serviceName)
        {
            log.Info("Checking the status of Service...");
            ServiceController service = new ServiceController(serviceName);
            switch (service.Status)
            {
                case ServiceControllerStatus.Running:
                    return "Running";

                case ServiceControllerStatus.Stopped:
                    return "Stopped";

                case ServiceControllerStatus.Paused:
                    return "Paused";

                case ServiceControllerStatus.StopPending:
                    return "Stopping";

                case ServiceControllerStatus.StartPending:
                    return "Starting";

                default:
                    return "Status Changing";
            }


        }


        /// <summary>
        /// Returns the one-based number of the first line containing quartz_schedule_min anywhere
        /// in its text, the form lineChanger expects. When no line matches or the file cannot be
        /// read, it returns 1.
        /// </summary>
        private int findIndex()
        {
            try
            {
                log.Info("Find Index...");
                string[] arrLine = System.IO.File.ReadAllLines(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\MainConfig.exe.config");

                for (int i = 0; i < arrLine.Length; i++)
                {

                    if (arrLine[i].Contains("quartz_schedule_min"))
                        return i+1;
                }
            }
            catch(Exception ex)
            {
                log.Info(ex.Message);
            }
            return 1;
        }
        private void btnIncrease_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                log.Info("Increase Quartz value..");

                int index = findIndex();

                // Example: time "5" becomes "6" and the config line becomes <add
                // key="quartz_schedule_min" value="6"/>. A non-numeric time throws here, before
                // the file is written.
                time = (Convert.ToInt32(time) + 1).ToString();
                lineChanger("<add key=" + '"' + "quartz_schedule_min" + '"' + " value=" + '"' + time + '"' + "/>", Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\MainConfig.exe.config", index);
                txtSyncInterval.Text = time;
            }
            catch(Exception ex)
            {
                log.Info(ex.Message);
            }
        }

        private void btnDecrease_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                log.Info("Decrease Quartz value...");
                int index = findIndex();

                // Keeps the interval at least 1: from "2" it drops to "1", but from "1" the check
                // 0 > 0 fails and nothing changes.
                if ((Convert.ToInt32(time) - 1) > 0)
                {

                    time = (Convert.ToInt32(time) - 1).ToString();
                    lineChanger("<add key=" + '"' + "quartz_schedule_min" + '"' + " value=" + '"' + time + '"' + "/>", Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\MainConfig.exe.config", index);
                    txtSyncInterval.Text = time;
                }
            }
            catch(Exception ex)
            {
                log.Info(ex.Message);
            }
        }

        private void btnBack_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }
       
        private void GridSuspend_MouseDown(object sender, MouseButtonEventArgs e)
        {
            try
            {
                // Resume is attempted only when generation is not ONLINE. The status text is then
                // re-read, so it shows the data layer's new value.
                if (dl.getIsDataGeneration().ToUpper() != "ONLINE")
                {

                    log.Info("Updating is_suspended to 0.");
                    dl.ExecuteStartService();

                    txtSyncStatus.Text = "Status: " + dl.getIsDataGeneration();
                    txtResumeSync.Visibility = Visibility.Visible;
                }
            }
            catch(Exception ex)
            {
                log.Info(ex.Message);
            }
        }



        /// <summary>
        /// Runs on the UI thread under a wait cursor and relies on the catches inside StopService
        /// and StartService.
        /// </summary>
        private void GridRestart_MouseDown(object sender, MouseButtonEventArgs e)
        {
            Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait;

            log.Info("Restarting Service by user...");
            // StopService does not wait, so a pending stop is waited out here before
            // StartService is called.
            StopService("WebSync");
            using (ServiceController stopping = new ServiceController("WebSync"))
            {
                if (stopping.Status == ServiceControllerStatus.StopPending)
                    stopping.WaitForStatus(ServiceControllerStatus.Stopped);
            }

            
            // Shows the stopped state before the start request is sent.
            txtServiceStatus.Text = "Status: " + IsServiceRunning("WebSync");

            System.Windows.Forms.Application.DoEvents();

            StartService("WebSync");

            // Blocks the UI thread for one second to give the service time to leave StartPending;
            // the status shown may still be "Starting".
            System.Threading.Thread.Sleep(1000);
            System.Windows.Forms.Application.DoEvents();

            txtServiceStatus.Text = "Status: " + IsServiceRunning("WebSync");

            log.Info("Current service status " + IsServiceRunning("WebSync"));
            Mouse.OverrideCursor = System.Windows.Input.Cursors.Arrow;
        }
    }
}
