/*
 * Builds a popup that lists records from dashBoardDataLayer, choosing the query by the static
 * PopUp.flag: "LastSync" loads the last-ten-errors table and "History" loads the history table
 * into dgstatus. When the flag is "History", picking a row swaps dgstatus for dgHistory, filled
 * with that row's part files, and btnBack swaps them back. Each data step logs and swallows its
 * own exceptions, so a failure leaves the grids empty or unchanged and the window stays open.
 */
using Datalayer;
using log4net;
using MahApps.Metro.Controls;
using MahApps.Metro.Controls.Dialogs;
using System;
using System.Configuration;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media.Animation;
using System.Windows.Threading;

namespace connectplusDP
{
    /// <summary>
    /// Interaction logic for DetailPopup.xaml
    /// </summary>
    public partial class DetailPopup : MetroWindow
    {
        private static readonly ILog log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
        /// <summary>
        /// Stays an empty table when the flag matches neither case, so the grid then shows no rows.
        /// </summary>
        DataTable dt = new DataTable();
        string productname;
        dashBoardDataLayer dl;

        public DetailPopup()
        {
            try
            {

                InitializeComponent();

                log.Info("Intializing Detailed Popup Form");
                // MainConfig.exe.config is opened as a mapped file from the folder of the
                // executing assembly. When ProductName is absent, reading .Value throws and the
                // catch below leaves the window without data.
                Configuration readconfig = ConfigurationManager.OpenMappedMachineConfiguration(new ConfigurationFileMap(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\MainConfig.exe.config"));
                productname = readconfig.AppSettings.Settings["ProductName"].Value;

                log.Info("Product Name " + productname);
                dl = new dashBoardDataLayer(productname);

                log.Info("Intializing dashboard layer connection.");
                if (PopUp.flag == "LastSync")
                {

                    dt = dl.getLastTenError();
                    log.Info("-----------LastTenError----------");
                    foreach (DataRow dr in dt.Rows)
                    {
                        log.Info(dr["Id"].ToString() + " - " + dr["Last Date"].ToString() + " - " + dr["Message"].ToString() + " - " + dr["MessageType"].ToString());
                    }
                    log.Info("Fetched last 10 errors");
                }
                else if (PopUp.flag == "History")
                {

                    dt = dl.getHistory();

                    log.Info("-----------LastTenHistory----------");
                    foreach (DataRow dr in dt.Rows)
                    {
                        log.Info(dr["Id"].ToString() + " - " + dr["Last Date"].ToString() + " - " + dr["FileName"].ToString());
                    }
                    log.Info("Fetched History..");
                }
                // Items can still be cleared here only because ItemsSource is not yet set.
                dgstatus.Items.Clear();
                dgstatus.ItemsSource = dt.DefaultView;

                System.Windows.Forms.Application.DoEvents();
                log.Info("Initialized DetailedPopup Form");
            }
            catch (Exception ex)
            {
                log.Info(ex.Message);
            }

        }



        /// <summary>
        /// Example: a work area ending at 1920 by 1040 and a 400 by 300 window give Left 1520 and
        /// Top 740. The window then sits in the bottom-right corner of the area WorkArea leaves
        /// free.
        /// </summary>
        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            Rect workingArea = SystemParameters.WorkArea;
            this.Left = workingArea.Right - this.Width;
            this.Top = workingArea.Bottom - this.Height;
        }

        private void LogInfo_MouseDown(object sender, MouseButtonEventArgs e)
        {
        }

        /// <summary>
        /// Despite the handler name, the window is closed, and a closed WPF window cannot be shown
        /// again.
        /// </summary>
        private void frm_Minimize(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        private void dgstatus_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            try
            {
                if (PopUp.flag == "History")
                {
                    
                    log.Info("Popup flag History");
                    btnBack.Visibility = Visibility.Visible;

                    string id = "";
                    // Uses the first selected row, and a cleared selection makes this index fail
                    // into the catch. Lookup by column name falls back to a case-insensitive
                    // match, so "id" finds the "Id" column logged in the constructor.
                    id = ((DataRowView)dgstatus.SelectedItems[0])["id"].ToString();
                    DataTable dt1 = new DataTable();

                    dt1 = dl.getLastSyncPartFiles(Convert.ToInt32(id));

                    dgHistory.Visibility = Visibility.Visible;
                    // ItemsSource must be cleared first, because Items.Clear throws while an
                    // ItemsSource is bound.
                    dgHistory.ClearValue(DataGrid.ItemsSourceProperty);
                    dgHistory.Items.Clear();

                    dgHistory.ItemsSource = dt1.DefaultView;

                    // dgHistory takes the place of the title and the main grid until btnBack_Click
                    // restores them.
                    txtTitle.Visibility = Visibility.Hidden;
                    dgstatus.Visibility = Visibility.Hidden;

                    System.Windows.Forms.Application.DoEvents();
                    log.Info("Loaded History datagtable in view..");
                }

            }
            catch (Exception ex)
            {
                log.Info(ex.Message);
            }
        }

        /// <summary>
        /// Column indices are fixed, so a grid with fewer columns throws and keeps its default
        /// widths.
        /// </summary>
        private void dg_Loaded(object sender, RoutedEventArgs e)
        {
            try
            {
                log.Info("Setting column width for datagrid..");
                if (PopUp.flag == "LastSync")
                {
                    dgstatus.Columns[2].Width = 412;
                }

                if (PopUp.flag == "History")
                {
                    dgHistory.Columns[1].Width = 50;
                }


            }
            catch (Exception ex)
            {
                log.Info(ex.Message);
            }
        }


        /// <summary>
        /// Restores the list view without reloading; dgHistory keeps its rows until the next
        /// selection replaces them.
        /// </summary>
        private void btnBack_Click(object sender, RoutedEventArgs e)
        {
            try {
                log.Info("Back button clicked from History to Detailed.");
                btnBack.Visibility = Visibility.Hidden;
                dgstatus.Visibility = Visibility.Visible;
                dgHistory.Visibility = Visibility.Hidden;
                txtTitle.Visibility = Visibility.Visible;
                System.Windows.Forms.Application.DoEvents();
            }
            catch(Exception ex)
            {
                log.Info(ex.Message);
            }
        }
    }
}
