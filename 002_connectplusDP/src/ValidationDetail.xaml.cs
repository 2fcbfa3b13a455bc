/*
 * Shows one list of validation results in dgDetailedStatus, chosen by the static
 * Activation.caller: extra-column errors, database key errors, consistency messages or database
 * checkup details. For "Extra" and "Primary" an empty error list is replaced by a single
 * ConsistencyCheck row pointing to the log file. Each list shown is also written to the log.
 * Consistency strings are wrapped into ConsistencyCheck rows so the grid has objects to bind. A
 * caller value that matches none of the cases leaves the grid unbound.
 */
using MahApps.Metro.Controls;
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using log4net;
namespace connectplusDP
{
    /// <summary>
    /// Interaction logic for ValidationDetail.xaml
    /// </summary>
    public partial class ValidationDetail : MetroWindow
    {
        private static readonly ILog log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
        public ValidationDetail()
        {
            try
            {
                InitializeComponent();
                log.Info("Intializing ValidationDetail Form.");
                
                if (Activation.caller == "Extra")
                {
                    // An empty list here is treated as a failure of the validation itself, not as
                    // a pass, so the grid shows a message instead of no rows.
                    if (Activation.listVE.Count > 0)
                    {
                        
                        dgDetailedStatus.ItemsSource = Activation.listVE;
                        log.Info("---------Validation Error--------");
                        log.Info("ColumnName ---- DbName ---- TableName");
                        foreach (ValidationError v in Activation.listVE)
                        {
                            log.Info(v.columnName + " - " + v.dbName + " - " + v.tableName + " - ");
                        }
                    }
                    else
                    {
                        List<ConsistencyCheck> listCc = new List<ConsistencyCheck>();
                        ConsistencyCheck cc = new ConsistencyCheck();
                        cc.reason = "Extra Column Validation failed. Please check the log file for more detail.";
                        listCc.Add(cc);
                        dgDetailedStatus.ItemsSource = listCc;
                    }
                }
                else if (Activation.caller == "Primary")
                {
                    // Same fallback as the "Extra" case: with no key errors the grid shows one
                    // message row.
                    if (Activation.dbKeyErrors.Count > 0)
                    {
                        
                        dgDetailedStatus.ItemsSource = Activation.dbKeyErrors;

                        log.Info("---------Validation Error--------");
                        log.Info("Table Name --- DBName ---- ColumnValue");
                        foreach (DBKeyValidation v in Activation.dbKeyErrors)
                        {
                            log.Info(v.tableName + " - " + v.columnName + " - " + v.remarks);
                        }
                    }
                    else
                    {
                        List<ConsistencyCheck> listCc = new List<ConsistencyCheck>();
                        ConsistencyCheck cc = new ConsistencyCheck();
                        cc.reason = "DB Key Validation failed. Please check the log file for more detail.";
                        listCc.Add(cc);
                        dgDetailedStatus.ItemsSource = listCc;
                    }
                }
                else if (Activation.caller == "Consistency")
                {
                   // Each message becomes one row. An empty list gives an empty grid, with no
                   // fallback row as in the first two cases.
                   List<ConsistencyCheck> listCc = new List<ConsistencyCheck>();
                    foreach (string s in Activation.listDBConsistencyErrorString)
                    {
                        log.Info(s);
                        ConsistencyCheck cc = new ConsistencyCheck();
                        cc.reason = s;
                        listCc.Add(cc);
                    }
                    dgDetailedStatus.ItemsSource = listCc;

                   log.Info("---------DB Consistency Error--------");

                }
                else if (Activation.caller == "DBCheckUp")
                {
                    // Bound without a fallback row, so an empty checkup list shows an empty grid.
                    List<DBCheckUpDetails> dbcheckupdetailList = Activation.dbCheckUpDetailsList;
                    dgDetailedStatus.ItemsSource = dbcheckupdetailList;

                    log.Info("---------DB Checkup Validation Error--------");
                    log.Info("DB Name --- Read only ---- state -- User access ");
                    foreach (DBCheckUpDetails dbc in Activation.dbCheckUpDetailsList)
                    {
                        log.Info(dbc.dbname + " - " + dbc.readOnly + " - " + dbc.status + " - " + dbc.user);
                    }
                }
            }
            catch(Exception ex)
            {
                log.Info(ex.Message);
            }
        }

        /// <summary>
        /// Hides instead of closing, after clearing MainWindow.obj.
        /// </summary>
        private void frm_Minimize(object sender, RoutedEventArgs e)
        {
            MainWindow.obj = null;
            this.Hide();
        }

        /// <summary>
        /// Widths assume at least three columns in every mode but Consistency, which uses one wide
        /// column. When the bound rows expose fewer columns, the indexer throws and the catch logs
        /// it, keeping the widths already set.
        /// </summary>
        private void dg_Loaded(object sender, RoutedEventArgs e)
        {
            try
            {
                if (Activation.caller != "Consistency")
                {
                    dgDetailedStatus.Columns[0].Width = 350;
                    dgDetailedStatus.Columns[1].Width = 100;
                    dgDetailedStatus.Columns[2].Width = 100;
                }
                else
                {
                    dgDetailedStatus.Columns[0].Width = 600;
                }
            }
            catch(Exception ex)
            {
                log.Info(ex.Message);
            }
        }
    }
}
