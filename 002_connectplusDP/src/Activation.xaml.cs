/*
 * Runs a list of database and environment prerequisite checks for the configured product, shows
 * each result as a row in a status list, and activates cloud sync when every check passes. The
 * check button builds checkUpList and the showdetailsList rows at matching indexes, then runs
 * ParseCheckList off the UI thread. Each check method finishes by calling showVisiblity or
 * HideVisiblity for its row index, and each pass adds one entry to stsChk. When stsChk reaches the
 * size of checkUpList, the prerequisite status is posted to the server and btnActivate_Click
 * enables add-on 706, calls the provisioning endpoint, and sets the sync service to start
 * automatically and starts it. Retry reruns only the rows not marked as passed; the failure flags,
 * the error lists and the shared server path live in fields used across these methods.
 */
using Datalayer;
using log4net;
using Microsoft.Win32;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Management;
using System.Net;
using System.Net.Http;
using System.Reflection;
using System.ServiceProcess;
using System.Text;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Xml;

namespace connectplusDP {
    public partial class Activation : MahApps.Metro.Controls.MetroWindow {
        /// <summary>
        /// One logger for the class, named after the declaring type and shared by the static and
        /// instance methods.
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        /// <summary>
        /// Set in Btninfo_Click to "Consistency", "DBCheckUp", "Extra" or "Primary" just before a
        /// ValidationDetail dialog opens; it is static, so the value outlives this window instance.
        /// </summary>
        public static string caller = "";
        /// <summary>
        /// Replaced on each DbCheckUp run with the result of the consistency check; any entry fails
        /// that check, and a non-empty list makes the info button pick "Consistency" over
        /// "DBCheckUp".
        /// </summary>
        public static List<string> listDBConsistencyErrorString = new List<string>();
        /// <summary>
        /// Set by failing DBKeyCheck and ExtraColumnCheck runs and cleared at the start of
        /// ParseCheckList and of a retry; when true after a failed run, the window shows the
        /// "database needs correction" message.
        /// </summary>
        private bool isDBCorrectionRequired = false;

        public string Retry {
            get;
            set;
        }

        public string strHQ_NT_VSS_ins_sts {
            get;
            set;
        }

        private string productName;
        private string productPath;
        private DataTable checkDg;
        /// <summary>
        /// Windows service name used by the WMI start-mode calls and by StartService after
        /// provisioning succeeds.
        /// </summary>
        private string ServiceName = "WebSync";
        private List<Datalayer.dblist> dbList;
        /// <summary>
        /// Rebuilt by each ExtraColumnCheck that gets a non-empty response, one entry per reported
        /// dtl element.
        /// </summary>
        public static List<ValidationError> listVE;
        /// <summary>
        /// Recreated at the start of each DBKeyCheck and filled by ValidationErrorUtil, so it holds
        /// only the key errors from the latest key check.
        /// </summary>
        public static List<DBKeyValidation> dbKeyErrors;
        /// <summary>
        /// Recreated on each DbCheckUp run; it gets one entry per state row that has errors for a
        /// listed database.
        /// </summary>
        public static List<DBCheckUpDetails> dbCheckUpDetailsList;
        /// <summary>
        /// One row per check, in the same order as checkUpList; the check methods address rows by
        /// that index, while the list control only ever gets sorted copies.
        /// </summary>
        private List<ShowDetails> showdetailsList;
        private dashBoardDataLayer dc;
        private dblistDataLayer objdblist;
        private PostIssuesToSAM post;
        private string gftserverpath = "";

        /// <summary>
        /// Check names in run order. The same index selects the row in showdetailsList, so the two
        /// lists must be built together.
        /// </summary>
        private List<string> checkUpList = new List<string>();
        /// <summary>
        /// Gets one "S" per passed check from HideVisiblity; comparing its count with
        /// checkUpList.Count is how success of the whole run is decided.
        /// </summary>
        private List<string> stsChk = new List<string>();

        /// <summary>
        /// The constructor loads the product settings, opens the data layers and the database list,
        /// and leaves only the start button visible until a run begins.
        /// </summary>
        public Activation() {
            this.InitializeComponent();
            log.Info("Activation Form Loaded");
            checkDg = new DataTable();
            // Settings come from MainConfig.exe.config beside the running assembly, not from this
            // program's own config file; a missing ProductName or baseProductPath key makes the
            // following lines throw, because the indexer then returns null.
            System.Configuration.Configuration config = ConfigurationManager.OpenMappedMachineConfiguration(new ConfigurationFileMap(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\MainConfig.exe.config"));
            productName = config.AppSettings.Settings["ProductName"].Value;
            productPath = config.AppSettings.Settings["baseProductPath"].Value;
            log.Info("Product Name " + productName);
            log.Info("Product Path " + productPath);
            dbList = new List<dblist>();
            dc = new dashBoardDataLayer(productName);
            log.Info("Established datalayer connection with " + productName);
            objdblist = new dblistDataLayer(productName);
            // The database list is read once here and reused by every check and by retries, so
            // databases added later are not seen until the window is created again.
            dbList = objdblist.getdblist();
            // Error reports from every check go through this poster, which gets the base database
            // name and the product.
            post = new PostIssuesToSAM(this.objdblist.basedbName, productName);
            btnActivateShow.Visibility = Visibility.Visible;
            dgstatus.Visibility = Visibility.Hidden;
            btnActivate.Visibility = Visibility.Hidden;
            AllowsTransparency = true;
            // Pumps pending window messages so the form can draw before the slower work that
            // follows.
            System.Windows.Forms.Application.DoEvents();
            log.Info("Activation Form Initalized");
            txtVersion.Text = string.Format("v{0}.{1}", System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).ProductMajorPart, System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).ProductMinorPart);
        }

        /// <summary>
        /// Lets the checks start without a click: when the first argument after the executable path
        /// is exactly "startvalidation", the check handler is called directly.
        /// </summary>
        private void AfterLoading(object sender, EventArgs e) {
            try {
                string[] args = System.Environment.GetCommandLineArgs();

                if(args.Length > 1) {
                    // args[0] is the executable path, and the parts are joined with no separator,
                    // so the logged text runs together.
                    log.Info(string.Format("Command line arguments : {0}", string.Join("", args)));
                    if(args[1].Equals("startvalidation")) {
                        this.btnActivateShow_Click(new object(), new RoutedEventArgs());
                    }
                }
            }
            catch(Exception f) {
                log.Error(f.Message, f);
            }
        }

        /// <summary>
        /// Builds the check list for this product, runs every check on a worker thread, then either
        /// moves straight on to activation or reports the failures. It is async void, so its
        /// exceptions are handled only by its own catch block.
        /// </summary>
        private async void btnActivateShow_Click(object sender, RoutedEventArgs e) {
            try {
                Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait;
                log.Info("Starting for Analyzing....");
                // Swaps the start button for the status list before any rows exist, so the user
                // sees the grid while the rows are built.
                showVisibleGrid();
                System.Windows.Forms.Application.DoEvents();
                showdetailsList = new List<ShowDetails>();
                // Rough time estimates shown in each row's description, added in step with
                // checkUpList so that index i of both lists describes the same check.
                List<string> db_Size = new List<string>();
                checkUpList.Add("DB CheckUp");
                db_Size.Add("1 (Min)");
                checkUpList.Add("Extra Column Validation");
                db_Size.Add("4 (Min)");
                checkUpList.Add("DB Key Validation");
                db_Size.Add("4 (Min)");
                checkUpList.Add("SQL Version Validation");
                db_Size.Add("4 (Min)");

                // The product name decides which mobile-number check goes in; "DE6" in any case
                // gets the user check, every other product the admin check.
                if(productName.ToUpper() == "DE6") {
                    checkUpList.Add("User Mobile No Check");
                    db_Size.Add("10 (Sec)");
                }
                else {
                    checkUpList.Add("Admin Mobile No Check");
                    db_Size.Add("10 (Sec)");
                }

                checkUpList.Add("Web-reporter availability");
                db_Size.Add("10 (Sec)");
                checkUpList.Add("Chain Environment check");
                db_Size.Add("10 (Sec)");

                // Only "DE6" gets the extra Trac availability row, so the list has eight checks
                // for that product and seven for any other.
                if(productName.ToUpper() == "DE6") {
                    checkUpList.Add("DE Trac Availablity");
                    db_Size.Add("10 (Sec)");
                }

                // Each row starts with an empty status, a visible progress ring and a hidden info
                // button; status, Error and info are filled in later by the check methods.
                for(int i = 0; i < checkUpList.Count; i++) {
                    ShowDetails showdetails = new ShowDetails {
                        name = checkUpList[i],
                        status = "",
                        info = "Hidden",
                        desc = "Approx " + db_Size[i],
                        showRing = "Visible"
                    };
                    showdetailsList.Add(showdetails);
                }

                // Sorting by status puts rows with an empty status first, then "Failure", then
                // "Success"; this only orders the copy shown on screen, not showdetailsList.
                dgstatus.ItemsSource = showdetailsList.OrderBy(o => o.status).ToList();
                log.Info("Assinging ItemSource for listbox.");
                System.Windows.Forms.Application.DoEvents();
                // ParseCheckList contains no await, so it runs to the end inside this delegate,
                // and the await resumes only after every check has finished; the checks reach the
                // UI through Dispatcher.Invoke in the row update methods.
                await Task.Run(delegate {
                    ParseCheckList();
                });

                // All checks passed when each row added its "S"; for example 7 passes for the 7
                // checks of a product that is not "DE6".
                if(stsChk.Count == checkUpList.Count) {
                    log.Info("Three checkup's completed successfully..");
                    btnActivate.IsEnabled = true;
                    System.Windows.Forms.Application.DoEvents();
                    postPreRequisiteStatus("Success", showdetailsList);
                    // The success status is posted first, then activation starts directly, without
                    // a second click.
                    btnActivate_Click(sender, new RoutedEventArgs());
                }
                else {
                    // Only key and extra-column failures set this flag, so failures of other kinds
                    // reach the status post without showing the correction message.
                    if(isDBCorrectionRequired) {
                        MessageBox.Show(this, "Thank you for trying GoSecure. Unfortunately your database needs correction before uploading to cloud. Complaint registered. Our team will get back to you shortly.", "GoSecure", MessageBoxButton.OK, MessageBoxImage.Asterisk, MessageBoxResult.None, MessageBoxOptions.None);
                    }
                    postPreRequisiteStatus("Failure", showdetailsList);
                    log.Info("Checkup FAILED." + isDBCorrectionRequired.ToString());
                    System.Windows.Forms.Application.DoEvents();

                    // Exactly one failed check with the mobile check as the failing row means the
                    // user can fix it alone, so the help message opens on its own; with 7 checks
                    // and 6 passes, for example, the difference is 1.
                    if(checkUpList.Count - stsChk.Count == 1) { //Admin user mobile number shows only when other checkups are success and admin is error.
                        try {
                            // Error is "True" only for rows marked failed by showVisiblity; if no
                            // mobile row is found, the null from FirstOrDefault throws and the
                            // catch below only logs it.
                            if(showdetailsList.Where(a => a.name.Equals("Admin Mobile No Check") || a.name.Equals("User Mobile No Check")).FirstOrDefault().Error.Equals("True")) {
                                showMobileNumberMessage();
                            }
                        }
                        catch(Exception ex) {
                            log.Error(ex.Message, ex);
                        }
                    }
                }
                Mouse.OverrideCursor = System.Windows.Input.Cursors.Arrow;
            }
            catch(Exception ex) {
                post.postError(ex.Message, "CRASH", "HIGH", "PENDING DEVELOPER");
                log.Info(ex.Message);
            }
        }

        /// <summary>
        /// Opens the help message for the product's mobile-number check; the heading, text and help
        /// link depend on the lower-cased product name, and a name that matches no case shows
        /// nothing.
        /// </summary>
        private void showMobileNumberMessage() {
            switch(productName.ToLower()) {
                case "rpos6":
                case "rpos":
                case "rpos6.5":
                    showDefaultMessageBox("Admin Mobile number validation", "Admin User Mobile Number is Invalid, Please Update it in Security Manager and proceed. For More information,"
                        + System.Environment.NewLine + System.Environment.NewLine
                        + "Refer the help video", "https://help.example/admin-mobile-number", "https://help.example/admin-mobile-number");
                    break;

                case "rpos7":
                    showDefaultMessageBox("Admin Mobile number validation", "Admin User Mobile Number is Invalid, Please Update it in Security Manager and proceed. For More information,"
                        + System.Environment.NewLine + System.Environment.NewLine
                        + "Refer the help video", "http://help.example/admin-mobile-number-v7", "http://help.example/admin-mobile-number-v7");
                    break;

                case "de":
                case "de6":
                    showDefaultMessageBox("SUPERUSER Mobile number validation", "SUPERUSER Mobile Number is Invalid, Please Update it in Security Manager and proceed. For More information,"
                        + System.Environment.NewLine + System.Environment.NewLine
                        + "Refer the help video", "http://help.example/superuser-mobile-number", "http://help.example/superuser-mobile-number");
                    break;
            }
        }

        /// <summary>
        /// Opens a modal message window, using the link-taking constructor only when a url is
        /// given; an error while building or showing the window is logged, not thrown.
        /// </summary>
        private void showDefaultMessageBox(string Heading, string Content, string url = "", string urlMeta = "") {
            DefaultMessageWindow obj = null;
            try {
                if(string.IsNullOrEmpty(url)) {
                    obj = new DefaultMessageWindow(Heading, Content);
                }
                else {
                    obj = new DefaultMessageWindow(Heading, Content, url, urlMeta);
                }

                obj.ShowDialog();
            }
            catch(Exception ex) {
                log.Error(ex.Message, ex);
            }
            finally {
                if(obj != null)
                    obj = null;
            }
        }

        /// <summary>
        /// Runs each check in checkUpList order, passing the loop index so each check updates its
        /// own row. It runs on a worker thread, so the check methods must not touch controls
        /// directly.
        /// </summary>
        private async void ParseCheckList() {
            isDBCorrectionRequired = false;
            // Names are matched exactly; a name that matches no branch is skipped, adds nothing to
            // stsChk, and so makes the run count as failed.
            for(int i = 0; i < checkUpList.Count; i++) {
                if(checkUpList[i].ToString() == "DB CheckUp") {
                    DbCheckUp(i, "");
                }
                else if(checkUpList[i].ToString() == "DB Key Validation") {
                    DBKeyCheck(i, "");
                }
                else if(checkUpList[i].ToString() == "Extra Column Validation") {
                    ExtraColumnCheck(i, "");
                }
                else if(checkUpList[i].ToString() == "SQL Version Validation") {
                    SqlVersionCheck(i, "");
                }
                else if(checkUpList[i] == "Admin Mobile No Check" || checkUpList[i] == "User Mobile No Check") {
                    AdminContactcheck(i, "");
                }
                else if(checkUpList[i] == "Web-reporter availability") {
                    WrInstalledSt(i, "");
                }
                else if(checkUpList[i] == "Chain Environment check") {
                    IsHQenvCheck(i, "");
                }
                else if(checkUpList[i] == "DE Trac Availablity") {
                    DETracAvailablity(i, "");
                }
            }
        }

        /// <summary>
        /// Passes when the data layer finds Trac data for the base database. An exception is
        /// swallowed without updating the row, which then stays pending and adds nothing to stsChk.
        /// </summary>
        private void DETracAvailablity(int i, string v) {
            try {
                if(dc.checkTracAvailablity(this.objdblist.basedbName)) {
                    HideVisiblity(i);
                }
                else {
                    showVisiblity(i);
                }
            }
            catch(Exception) {
            }
        }

        /// <summary>
        /// Checks that the SQL service is running, that the base database has no consistency
        /// errors, and that every listed database is online, writable and in multi-user mode.
        /// isDont collects any failure, and the loop keeps going after one so that details for
        /// every bad database are recorded.
        /// </summary>
        private void DbCheckUp(int i, string errorCase) {
            try {
                log.Info("DB CheckUp..");
                bool isDont = false;
                // The service state and the consistency result are both needed for the
                // per-database loop to run; either one failing skips it and fails the check.
                bool isSqlServiceRunning = dc.isSqlServiceRunning();
                log.Info("SQL Running: " + isSqlServiceRunning.ToString());
                log.Info("Db consistency check started ");
                dbCheckUpDetailsList = new List<DBCheckUpDetails>();
                // The result is stored in the static list, so the info button can open the
                // consistency details later.
                listDBConsistencyErrorString = dc.DBConsitencyCheck(this.objdblist.basedbName);
                log.Info("Db consistency check error count " + listDBConsistencyErrorString.Count);
                foreach(string eq in listDBConsistencyErrorString)
                    log.Info("Db consistency check error " + eq);
                if(isSqlServiceRunning && listDBConsistencyErrorString.Count == 0) {
                    for(int j = 0; j < dbList.Count; j++) {
                        DBCheckUpDetails objDetails = new DBCheckUpDetails();
                        objDetails.dbname = dbList[j].DBName.ToUpper();
                        // A null state is treated the same as any state other than "ONLINE"
                        // (compared case-insensitively); both fail the check and the loop moves on
                        // to the detailed query.
                        string connectionSt = dc.CheckOnline(dbList[j].DBName);
                        log.Info(dbList[j].DBName + " Online Status " + connectionSt);
                        if(connectionSt == null) {
                            log.Info(dbList[j] + " is not  Online.");
                            isDont = true;
                        }
                        else if(connectionSt.ToUpper() != "ONLINE") {
                            log.Info(dbList[j] + " is not  Online.");
                            isDont = true;
                        }

                        log.Info("Getting more information");
                        // The state query can return null, which is treated as offline; each
                        // returned row is tested on four columns.
                        DataTable dr = dc.IsDbOnline(dbList[j].DBName);
                        DataRow[] rw = dr?.Select();
                        if(rw != null) {
                            foreach(DataRow ss in rw) {
                                // A row passes only when user_access is "0", is_read_only is
                                // "False", state_desc is "ONLINE" and user_access_desc is
                                // "MULTI_USER"; any other value marks this database's details as
                                // failed.
                                if(ss["user_access"].ToString() != "0") {
                                    objDetails.isError = true;
                                    log.Info(dbList[j].DBName + " USER Access Mode ");
                                    isDont = true;
                                }
                                if(ss["is_read_only"].ToString() != "False") {
                                    objDetails.isError = true;
                                    log.Info(dbList[j].DBName + " Read Only Mode  ");
                                    isDont = true;
                                }
                                if(ss["state_desc"].ToString() != "ONLINE") {
                                    objDetails.isError = true;
                                    log.Info(dbList[j].DBName + " state  " + ss["state_desc"].ToString());
                                    isDont = true;
                                }
                                if(ss["user_access_desc"].ToString() != "MULTI_USER") {
                                    objDetails.isError = true;
                                    log.Info(dbList[j].DBName + " Single User Mode. ");
                                    isDont = true;
                                }
                                // The details object is created once per database and added after
                                // each row that has isError set.
                                if(objDetails.isError) {
                                    objDetails.readOnly = ss["is_read_only"].ToString();
                                    objDetails.status = ss["state_desc"].ToString();
                                    objDetails.user = ss["user_access_desc"].ToString();
                                    dbCheckUpDetailsList.Add(objDetails);
                                }
                            }
                        }
                        else {
                            log.Info(dbList[j] + " is not  Online.");
                            isDont = true;
                        }
                    }

                }
                else {
                    log.Info("Sql is Not running...");
                    isDont = true;
                }
                // Success only when nothing set isDont; a failure is also posted as an issue
                // before the row is marked failed.
                if(!isDont) {
                    HideVisiblity(i);
                }
                else {
                    log.Info("DB Checkup Failure.");
                    post.postError("DB Checkup Failure", "CRASH", "HIGH", "PENDING CUSTOMER");
                    showVisiblity(i);
                }
            }
            catch(Exception ex) {
                post.postError(ex.Message, "CRASH", "HIGH", "PENDING DEVELOPER");
                showVisiblity(i);
            }
        }

        /// <summary>
        /// The "stop" argument breaks the loop between this method and DoRepairIndex. DoRepairIndex
        /// calls back with "stop" after a successful repair, and that call returns true without
        /// repairing again. A first call returns the result that DoRepairIndex returns.
        /// If the first repair attempt throws, it is tried once more
        /// from the catch block.
        /// </summary>
        private bool DBIndexCheck(string errorCase) {
            try {
                log.Info("SP ENABLE ADDON started.");
                if(errorCase != "stop") {
                    return DoRepairIndex();
                }
                return true;
            }
            catch(Exception) {
                if(errorCase != "stop") {
                    return DoRepairIndex();
                }
                else {
                    log.Info("Index check failed..");
                    post.postError("Index check failed", "CRASH", "HIGH", "PENDING DEVELOPER");
                    return false;
                }
            }
        }

        /// <summary>
        /// Runs the duplicate primary key procedure on the base database, and the duplicate primary
        /// key and missing foreign key procedures on each Trac database. ps, pt and fs hold the
        /// results, and once one of them is "Failure" it stays that way.
        /// </summary>
        private void DBKeyCheck(int i, string errorCase) {
            string ps = "";
            string pt = "";
            string fs = "";
            // Reset before the try so that ValidationErrorUtil, which can run in the catch, always
            // has a list to add to.
            dbKeyErrors = new List<DBKeyValidation>();
            try {
                log.Info("Starting exectuting storedProcedure...");
                log.Info("Primary Key Validation for " + this.objdblist.basedbName);
                ps = dc.executeStoredProcedure("Check_for_Duplicate_primarykey", this.objdblist.basedbName);
                // A null result counts the same as an explicit "Failure".
                if(ps == "Failure" || ps == null) {
                    ps = "Failure";
                    showdetailsList[i].status = "Failure";
                }
                log.Info(" Check_for_Duplicate_primarykey for basedb " + ps);
                // With no Trac database, pt and fs stay empty, which is not "Failure", so the base
                // database result alone decides the check.
                for(int j = 0; j < dbList.Count; j++) {
                    if(dbList[j].DBType.ToLower() == "trac") {
                        log.Info("Primary Key Validation for " + dbList[j].DBName.ToString());
                        string stsTac = "";
                        stsTac = dc.executeStoredProcedure("Check_for_Duplicate_primarykey", dbList[j].DBName.ToString());
                        if(stsTac == "Failure" || stsTac == null) {
                            pt = "Failure";
                            showdetailsList[i].status = "Failure";
                        }
                        else {
                            // Keeps a failure once recorded: if the first Trac database fails and
                            // the second returns another value, pt stays "Failure".
                            if(pt != "Failure")
                                pt = stsTac;
                        }
                        log.Info(" Check_for_Duplicate_primarykey for trac " + pt);
                        log.Info("Foreign Key Validation for " + dbList[j].DBName.ToString());
                        stsTac = "";
                        stsTac = dc.executeStoredProcedure("Check_for_Missing_Forignkey", dbList[j].DBName.ToString());
                        if(stsTac == "Failure" || stsTac == null) {
                            fs = "Failure";
                            showdetailsList[i].status = "Failure";
                        }
                        else {
                            if(fs != "Failure")
                                fs = stsTac;
                        }
                        log.Info(" Check_for_Missing_Forignkey for trac " + fs);
                    }
                    else {
                        log.Info(" No trac db found in dblist .");
                    }
                }
                // All three results must be something other than "Failure"; any failure marks the
                // database as needing correction and loads the error details into the row's
                // description.
                if(ps != "Failure" && pt != "Failure" && fs != "Failure") {
                    HideVisiblity(i);
                    log.Info("Primary Key validation success..");

                }
                else {
                    if(!isDBCorrectionRequired)
                        isDBCorrectionRequired = true;
                    showVisiblity(i);
                    showdetailsList[i].ErrorDescription = ValidationErrorUtil();
                    log.Info("Primary Key validation Failed " + showdetailsList[i].status);

                }
            }
            catch(Exception ex) {
                // An exception is handled like a failed validation, including the correction flag
                // and the detail lookup.
                if(!isDBCorrectionRequired)
                    isDBCorrectionRequired = true;
                showVisiblity(i);
                showdetailsList[i].ErrorDescription = ValidationErrorUtil();
                log.Info("Primary key validation failure.. " + ex.Message);
            }
        }

        /// <summary>
        /// Fails the row when the data layer reports an unsupported SQL Server version.
        /// </summary>
        private void SqlVersionCheck(int i, string errorcase) {
            log.Info("Sql version Check..");
            bool sqlVersionornot = true;
            try {
                sqlVersionornot = dc.sqlVersionCheck();
                log.Info("Sql version status " + sqlVersionornot.ToString());
                if(sqlVersionornot == false) {
                    showdetailsList[i].status = "Failure";
                    showVisiblity(i);
                }
                else {
                    HideVisiblity(i);
                }
            }
            catch(Exception ec) {
                log.Info("Sql version Check " + ec.Message);
            }
        }

        /// <summary>
        /// Passes when the data layer's mobile-number check returns "SUCCESS" in any case; an
        /// exception is only logged and leaves the row unchanged.
        /// </summary>
        private void AdminContactcheck(int i, string errorCase) {
            try {
                log.Info("Admin Contact Check");
                if(dc.getAdminContactCheck().ToUpper() == "SUCCESS") {
                    HideVisiblity(i);
                }
                else {
                    showVisiblity(i);
                }
            }
            catch(Exception ex) {
                log.Info(ex.ToString());
            }
        }

        /// <summary>
        /// Passes when the installation state returns "SUCCESS" in any case; if not, the row's info
        /// button offers the installer through invokeWebreporterDownload.
        /// </summary>
        private void WrInstalledSt(int i, string errorCase) {
            try {
                log.Info("webreporter availablility ");
                if(dc.getWebreporterInstallationState().ToUpper() == "SUCCESS") {
                    HideVisiblity(i);
                }
                else {
                    showVisiblity(i);
                }
            }
            catch(Exception ex)
            {
                log.Info(ex.ToString());
            }
        }

        /// <summary>
        /// Fails when any of the VSS, HQ or NetTrade environments is detected, and stores the name
        /// of the last one found for the info message.
        /// </summary>
        private void IsHQenvCheck(int i, string errorCase) {
            try {
                log.Info("Chain Environment check");
                Dictionary<string, int> hqVss = new Dictionary<string, int>();
                hqVss = dc.get_hq_vss_install_st();
                bool isNT = false;
                bool isHq = false;
                bool isVss = false;
                // Only keys "ISVSS" and "ISHQE" with value 1 count; if both are set, the
                // enumeration order of the dictionary decides which label stays.
                foreach(KeyValuePair<string, int> pair in hqVss) {
                    if(pair.Key == "ISVSS" && pair.Value == 1) { isVss = true; strHQ_NT_VSS_ins_sts = "VSS"; }
                    else if(pair.Key == "ISHQE" && pair.Value == 1) { isHq = true; strHQ_NT_VSS_ins_sts = "HQ"; }
                }
                // The NetTrade query runs only when HQ was not found, and it overwrites a "VSS"
                // label; with ISVSS=1 and NetTrade found, the message names NetTrade.
                if(!isHq) {
                    isNT = dc.isNTEnviroinment(this.objdblist.basedbName);
                    if(isNT) strHQ_NT_VSS_ins_sts = "NetTrade";
                }
                if(isHq || isNT || isVss) {
                    log.Info("Chain Environment check failed.");
                    log.Info("Hq status " + isHq.ToString());
                    log.Info("NT status " + isNT.ToString());
                    log.Info("Vss status " + isVss.ToString());
                    showVisiblity(i);
                }
                else {
                    HideVisiblity(i);
                }
            }
            catch(Exception ex) {
                log.Info(ex.ToString());
            }
        }

        /// <summary>
        /// Asks the data layer for extra-column differences across the listed databases; an empty
        /// response means no differences, and any other response fails the row.
        /// </summary>
        private void ExtraColumnCheck(int i, string errorCase) {
            try {
                log.Info("Extra Column Validation..");
                string resultResponse = dc.CreateAccObject(productName, productPath, dbList);
                log.Info("Extra column validation : Accounts Dll Response " + resultResponse);
                if(resultResponse == "") {
                    HideVisiblity(i);
                }
                else {
                    showVisiblity(i);
                    listVE = new List<ValidationError>();

                    // A response starting with "<" is read as XML; anything else, including null,
                    // goes to the error branch below, which reports the raw response.
                    if(!string.IsNullOrEmpty(resultResponse) && resultResponse.TrimStart().StartsWith("<")) {
                        XmlDocument xmldoc = new XmlDocument();
                        xmldoc.LoadXml(resultResponse);
                        // Each dtl element is expected to hold the database, table and column
                        // names as its first three child nodes, read by position and not by name.
                        XmlNodeList validDtls = xmldoc.GetElementsByTagName("dtl");
                        log.Info("Getting string to xml node with tag name dtl");
                        StringBuilder erroSt = new StringBuilder();
                        foreach(XmlNode errorDetails in validDtls) {

                            ValidationError validationEr = new ValidationError();
                            validationEr.dbName = errorDetails.ChildNodes.Item(0).InnerText.ToString();
                            log.Info("Mismatch dbName " + validationEr.dbName);
                            erroSt.AppendLine("Mismatch dbName " + validationEr.dbName);
                            validationEr.tableName = errorDetails.ChildNodes.Item(1).InnerText.ToString();
                            log.Info("Mismatch tableName " + validationEr.tableName);
                            erroSt.AppendLine("Mismatch tableName " + validationEr.tableName);
                            validationEr.columnName = errorDetails.ChildNodes.Item(2).InnerText.ToString();
                            log.Info("Mismatch columnname " + validationEr.columnName);
                            erroSt.AppendLine("Mismatch columnname " + validationEr.columnName);

                            listVE.Add(validationEr);
                        }

                        // An XML response with no dtl elements leaves the text empty, so the row
                        // fails without setting the correction flag or posting an issue.
                        if(erroSt.ToString() != "") {
                            if(!isDBCorrectionRequired)
                                isDBCorrectionRequired = true;
                            showdetailsList[i].ErrorDescription = erroSt.ToString();
                            post.postError("Extra Column Validation failed " + System.Environment.NewLine + erroSt.ToString(), "CRASH", "HIGH", "PENDING DEVELOPER");
                        }
                    }
                    else {
                        if(!isDBCorrectionRequired)
                            isDBCorrectionRequired = true;
                        post.postError("Extra Column Validation failed " + System.Environment.NewLine + "Accounts DLL response is not a valid one: " + resultResponse, "CRASH", "HIGH", "PENDING DEVELOPER");
                        // This message box is shown from the worker thread that runs the checks,
                        // apart from the dispatcher-based row updates.
                        MessageBox.Show("Extra Column Validation failed. Please check the log file for more detail.", "Error", MessageBoxButton.OK, MessageBoxImage.Error);
                        log.Error("Not a valid xml..");
                    }
                }
            }
            catch(Exception ex) {
                log.Info(ex.Message);
                post.postError(ex.Message, "CRASH", "HIGH", "PENDING DEVELOPER");
            }
        }

        /// <summary>
        /// Collects the names of the Trac databases, matched case-insensitively, from the list held
        /// by the dblist data layer.
        /// </summary>
        private List<string> getTracList() {
            List<string> list = new List<string>();
            foreach(dblist elem in objdblist.dbList) {
                if(elem.DBType.ToUpper() == "TRAC")
                    list.Add(elem.DBName);
            }
            return list;
        }

        /// <summary>
        /// Reads the key validation errors for the Trac databases and the base database, adds each
        /// to dbKeyErrors, and returns them as one text. Rows are appended with no separator, so
        /// two rows give "T1 - C1 - R1T2 - C2 - R2".
        /// </summary>
        public string ValidationErrorUtil() {
            DataTable validationError = new DataTable();
            StringBuilder sb = new StringBuilder();
            sb.Clear();
            try {
                List<string> tDbName = getTracList();
                validationError = dc.getDBValidationErrors(tDbName, this.objdblist.basedbName);
                if(validationError != null) {
                    log.Info("Pk validation error details");
                    foreach(DataRow dataRow in validationError.Rows) {

                        DBKeyValidation dbKeyError = new DBKeyValidation();
                        dbKeyError.tableName = dataRow["TABLENAME"].ToString();
                        dbKeyError.columnName = dataRow["COLUMNNAME"].ToString();
                        dbKeyError.remarks = dataRow["REMARKS"].ToString();
                        dbKeyErrors.Add(dbKeyError);

                        sb.Append(dataRow["TABLENAME"].ToString() + " - " + dataRow["COLUMNNAME"].ToString() +
                        " - " + dataRow["REMARKS"].ToString());
                    }
                }
                // Also runs when nothing was found, logging an empty line; on an exception the
                // text built so far is still returned.
                log.Error(sb.ToString());
                return sb.ToString();
            }
            catch(Exception ex) {
                log.Error(ex.Message, ex);
                log.Error(sb.ToString());
                return sb.ToString();
            }
        }

        /// <summary>
        /// Switches the window from the start button to the status list with its column borders and
        /// the activate button.
        /// </summary>
        public void showVisibleGrid() {
            dgstatus.Visibility = Visibility.Visible;
            btnActivateShow.Visibility = Visibility.Hidden;
            brdName.Visibility = Visibility.Visible;
            brdSts.Visibility = Visibility.Visible;
            brdInfo.Visibility = Visibility.Visible;
            btnActivate.Visibility = Visibility.Visible;
        }

        /// <summary>
        /// Marks row i as failed and shows its info button and the retry button. Dispatcher.Invoke
        /// runs the update on the UI thread and waits for it, so the worker thread and retry calls
        /// can both use it.
        /// </summary>
        public void showVisiblity(int i) {
            Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Render, (Action)delegate {
                // Clearing and then assigning a fresh sorted list makes the list control rebuild
                // its rows from the changed objects.
                dgstatus.ItemsSource = null;
                showdetailsList[i].status = "Failure";
                showdetailsList[i].showRing = "Hidden";
                btnRetry.Visibility = Visibility.Visible;
                showdetailsList[i].Error = "True";
                showdetailsList[i].info = "Visible";
                dgstatus.ItemsSource = showdetailsList.OrderBy(o => o.status).ToList();
            });
        }

        /// <summary>
        /// Marks row i as passed and adds one "S" to stsChk; nothing checks whether the row had
        /// passed before, so every call counts.
        /// </summary>
        public void HideVisiblity(int i) {
            Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Render, (Action)delegate {
                dgstatus.ItemsSource = null;
                showdetailsList[i].status = "Success";
                showdetailsList[i].info = "Hidden";
                showdetailsList[i].showRing = "Hidden";
                showdetailsList[i].Error = "False";
                dgstatus.ItemsSource = showdetailsList.OrderBy(o => o.status).ToList();
                stsChk.Add("S");
            });
        }

        /// <summary>
        /// Opens the details or advice for the row whose info button was clicked.
        /// </summary>
        private void Btninfo_Click(object sender, RoutedEventArgs e) {
            try {
                Button curButton = sender as Button;
                // The button's DataContext is the row object, so its index in the sorted Items
                // gives back that same row.
                int ind = dgstatus.Items.IndexOf(curButton.DataContext);
                ShowDetails cur = (ShowDetails)(dgstatus.Items.GetItemAt(ind));
                switch(cur.name) {
                    case "DB CheckUp":
                        if(cur.info.ToUpper() == "VISIBLE") {
                            log.Info("Intialize form Validation..");
                            // Consistency errors take priority: the details dialog opens in
                            // "Consistency" mode whenever the last run found any.
                            if(listDBConsistencyErrorString.Count > 0) {
                                caller = "Consistency";
                            }
                            else {
                                caller = "DBCheckUp";
                            }
                            ValidationDetail validationscreen = new ValidationDetail();
                            validationscreen.ShowDialog();
                        }
                        break;

                    case "Extra Column Validation":
                        if(cur.info.ToUpper() == "VISIBLE") {
                            log.Info("Intialize form Validation..");
                            caller = "Extra";
                            ValidationDetail validationsc = new ValidationDetail();
                            validationsc.ShowDialog();
                        }
                        break;

                    case "SQL Version Validation":
                        MessageBox.Show(this, "SQL Server 2008 and above version are minimum requirements for the EvveVo Datalocler.", "GoSecure", MessageBoxButton.OK, MessageBoxImage.Warning);
                        break;

                    case "DE Trac Availablity":
                        MessageBox.Show(this, "Some of the company does not have Trac db. ", "GoSecure", MessageBoxButton.OK, MessageBoxImage.Warning);
                        break;

                    case "DB Key Validation":
                        if(cur.info.ToUpper() == "VISIBLE") {
                            caller = "Primary";
                            log.Info("Intialize form Validation..");
                            ValidationDetail validationscreen = new ValidationDetail();
                            validationscreen.ShowDialog();
                        }
                        break;

                    case "Admin Mobile No Check":
                    case "User Mobile No Check":
                        showMobileNumberMessage();
                        break;

                    case "Web-reporter availability":
                        invokeWebreporterDownload();
                        break;

                    case "Chain Environment check":
                        // The environment label comes from the last IsHQenvCheck; a non-breaking
                        // space separates it from the preceding word.
                        MessageBox.Show(this, "Sorry!. As of now Data locker feature is not available for\u00A0" + strHQ_NT_VSS_ins_sts + " enviornment. ", "GoSecure", MessageBoxButton.OK, MessageBoxImage.Warning);
                        break;
                }
            }
            catch(Exception ex) {
                post.postError(ex.Message, "CRASH", "HIGH", "PENDING DEVELOPER");
                log.Info(ex.Message);
            }
        }

        /// <summary>
        /// Starts the auto update tool under productPath with the web reporter as the product to
        /// install; the database name argument depends on the product family, and an unmatched
        /// product does nothing.
        /// </summary>
        private void invokeWebreporterDownload() {
            switch(productName.ToLower()) {
                case "rpos6":
                case "rpos":
                case "rpos6.5":
                    // With product "rpos7" the tool gets the argument text
                    // "RPOS7,RPOS7,<version>,web_reporter,803".
                    callAutoUpdateTool(Path.Combine(productPath, "SOLBENIAAutoUpdateTool.exe"), productName.ToUpper(), "Medishopdb", dc.getVersion(productName), "web_reporter", "803");
                    break;

                case "rpos7":
                    callAutoUpdateTool(Path.Combine(productPath, "SOLBENIAAutoUpdateTool.exe"), productName.ToUpper(), "RPOS7", dc.getVersion(productName), "web_reporter", "803");
                    break;

                case "de":
                case "de6":
                    callAutoUpdateTool(Path.Combine(productPath, "SOLBENIAAutoUpdateTool.exe"), productName.ToUpper(), "Alrelin", dc.getVersion(productName), "web_reporter", "803");
                    break;
            }
        }

        /// <summary>
        /// Starts the tool only if the file exists; the path is quoted so spaces in it survive, and
        /// the five values are passed as one comma-separated argument.
        /// </summary>
        private void callAutoUpdateTool(string path, string productName, string dbName, string version, string insProduct, string insPCode) {
            if(File.Exists(path)) {
                Process.Start("\"" + path + "\"", "" + productName + "," + dbName + "," + version + "," + insProduct + "," + insPCode + "");
            }
            else
                log.Info(String.Format("File not found : {0}", path));
        }

        private bool DoRepairIndex() {
            try {
                Dictionary<string, string> ProcParamList = new Dictionary<string, string>();
                Dictionary<string, string> ProcReturnList = new Dictionary<string, string>();
                ProcParamList.Add("@ADDON_CODE", "706");
                ProcParamList.Add("@ENABLESTATE", "1");
                ProcReturnList.Add("@RESULT", "");
                var r = dc.doRepairIndex("SP_ENABLE_ADDON", ProcParamList, ProcReturnList);
                // DBIndexCheck("stop") returns at once without another repair, and this method
                // returns true regardless of what it returns.
                if(r.ToString().ToUpper().Contains("SUCCESS")) {
                    DBIndexCheck("stop");
                }
                else
                    return false;
            }
            catch(Exception exp) {
                post.postError(exp.Message, "CRASH", "HIGH", "PENDING DEVELOPER");
                return false;
            }
            return true;
        }

        /// <summary>
        /// Reruns the failed or unfinished checks on the UI thread, then either activates or
        /// reports the failures again.
        /// </summary>
        private void btnRetry_Click(object sender, RoutedEventArgs e) {
            // The static dopost flag is cleared before the rerun.
            PostIssuesToSAM.dopost = false;

            try {
                isDBCorrectionRequired = false;
                Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait;
                int i = 0;
                // i follows showdetailsList order, which is the same as checkUpList order because
                // only copies are ever sorted. Only rows not marked Error "False" are run again. Passes
                // already in stsChk stay counted, so the total can reach checkUpList.Count.
                foreach(ShowDetails checkitem in showdetailsList) {
                    if(checkitem.Error != "False") {
                        if(checkitem.name == "DB CheckUp") {
                            DbCheckUp(i, "");
                        }
                        else if(checkitem.name == "DB Key Validation") {
                            DBKeyCheck(i, "");
                        }
                        else if(checkitem.name == "Extra Column Validation") {
                            ExtraColumnCheck(i, "");
                        }
                        else if(checkitem.name == "SQL Version Validation") {
                            SqlVersionCheck(i, "");
                        }
                        else if(checkitem.name == "Admin Mobile No Check" || checkitem.name == "User Mobile No Check") {
                            AdminContactcheck(i, "");
                        }
                        else if(checkitem.name == "Web-reporter availability") {
                            WrInstalledSt(i, "");
                        }
                        else if(checkitem.name == "Chain Environment check") {
                            IsHQenvCheck(i, "");
                        }
                        else if(checkitem.name == "DE Trac Availablity") {
                            DETracAvailablity(i, "");
                        }
                    }
                    i = i + 1;
                }
                // The count includes passes from earlier runs; with 7 checks, 5 earlier passes and
                // 2 rows passing now, it reaches 7.
                if(stsChk.Count == checkUpList.Count) {
                    log.Info("Five checkup's completed successfully..");
                    btnRetry.Visibility = Visibility.Hidden;
                    btnActivate.IsEnabled = true;
                    System.Windows.Forms.Application.DoEvents();
                    // In this path activation runs before the success status is posted, the
                    // reverse of the first run.
                    this.btnActivate_Click(sender, new RoutedEventArgs());
                    postPreRequisiteStatus("Success", showdetailsList);
                }
                else {
                    if(isDBCorrectionRequired) {
                        MessageBox.Show(this, "Thank you for trying GoSecure. Unfortunately your database needs correction before uploading to cloud. Complaint registered. Our team will get back to you shortly.", "GoSecure", MessageBoxButton.OK, MessageBoxImage.Asterisk, MessageBoxResult.None, MessageBoxOptions.None);
                    }
                    log.Info("Checkup FAILED." + isDBCorrectionRequired.ToString());
                    log.Info("Checkup FAILED.");
                    postPreRequisiteStatus("Failure", showdetailsList);
                    btnRetry.Visibility = Visibility.Visible;
                    System.Windows.Forms.Application.DoEvents();
                }
                Mouse.OverrideCursor = System.Windows.Input.Cursors.Arrow;
            }
            catch(Exception ex) {
                post.postError(ex.Message, "CRASH", "HIGH", "PENDING DEVELOPER");
            }
        }

        /// <summary>
        /// Enables the index add-on first and goes on to cloud provisioning only if that succeeds;
        /// whatever happens, the button, cursor and wait text are reset at the end.
        /// </summary>
        private void btnActivate_Click(object sender, RoutedEventArgs e) {
            try {
                this.btnActivate.IsEnabled = false;
                System.Windows.Forms.Application.DoEvents();
                this.btnActivate.Content = "DB Index running.";
                // A false result skips all of provisioning and goes straight to the reset lines
                // below.
                bool retv = DBIndexCheck("");
                this.btnActivate.Content = "DB Index completed.";
                if(retv) {
                    log.Info("Activate ConnectPlus Button Clicked for cloud Provisioning.");
                    Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait;
                    txtSyncWait.Visibility = Visibility.Visible;
                    System.Windows.Forms.Application.DoEvents();

                    var client = new HttpClient();
                    // The request body fields are idendity, productVersion, apiToken and
                    // customerId, named exactly as the server reads them.
                    dynamic json = new JObject();
                    json.idendity = dc.getIdentity();
                    json.productVersion = dc.getVersion(productName);
                    json.apiToken = dc.getConnectplusToken();
                    json.customerId = dc.getCustId();

                    log.Info("Identity " + dc.getIdentity());
                    log.Info("ProductVersion " + dc.getVersion(productName));
                    log.Info("APIToken received");
                    log.Info("Customer Id " + dc.getCustId());

                    gftserverpath = dc.getServerPath();
                    // The server path is read fresh from the data layer for each request and
                    // stored in the shared field.
                    String URI = gftserverpath + "/connectplus/provision.php";
                    log.Info("URL: " + URI);

                    String _postBody = json.ToString();

                    JsonConvert.SerializeObject(_postBody);
                    StringContent queryString = new StringContent(_postBody, Encoding.UTF8, "application/json");
                    log.Info("String Content : " + queryString);

                    KeyValuePair<HttpResponseMessage, StreamReader> result = postRequest(URI, queryString);
                    // A null Key means postRequest already reported a connection failure; a
                    // non-success HTTP status falls through with no message to the user.
                    if(result.Key != null) {
                        if(result.Key.IsSuccessStatusCode) {
                            JObject res = JObject.Parse(result.Value.ReadToEnd());

                            dynamic sta = res.SelectToken("status");
                            string Status = sta.ToString();

                            dynamic msg = res.SelectToken("message");
                            string Message = msg.ToString();

                            log.Info("Sam reponse Status: " + Status);
                            log.Info("Sam response msg: " + Message);

                            // The status field of the response is compared case-insensitively;
                            // anything other than "SUCCESS" shows the status and message and
                            // enables the button again.
                            if(Status.ToString().ToUpper() == "SUCCESS") {
                                log.Info("Updating is_Active column to 'Y'");
                                dc.ExecuteStartDashBoard();
                                log.Info("Updated is_active column to 'Y'");

                                // A failure to set the service to automatic still counts as
                                // activated; it only changes the message shown and posts a
                                // "servicefailure" status.
                                if(!EnableWebsyncService()) {
                                    MessageBox.Show(this, "Your GoSecure Activation completed Successfully.But due to your environment the data generation service not able to enable automatically. We have posted this issue with us and our technical team will get back to you to help the same", "GoSecure", MessageBoxButton.OK, MessageBoxImage.Asterisk, MessageBoxResult.None, MessageBoxOptions.None);
                                    postPreRequisiteStatus("servicefailure", showdetailsList);
                                }
                                else {
                                    MessageBox.Show(this, "Congratulations!. Your GoSecure is now active and your sync will start shortly!", "GoSecure", MessageBoxButton.OK, MessageBoxImage.Asterisk, MessageBoxResult.None, MessageBoxOptions.None);
                                }
                                log.Info("Changed service startup type to Automatic.");
                                // The service is started and the success is written to the
                                // database whether or not the start mode change worked.
                                StartService(ServiceName);
                                dc.ExecuteSuccessUpdate(productName);
                                log.Info("Started service..");
                                PopUp alert = new PopUp();
                                alert.Show();
                                // After Close, the reset lines below still run on this window
                                // before the handler returns.
                                this.Close();
                            }
                            else {
                                log.Info("SAM Response : " + Status + " " + Message);
                                btnActivate.IsEnabled = true;
                                MessageBox.Show(this, "SAM Response. Provisioning is not done properly. Please check the " + Status + " status. Message: " + Message, "GoSecure", MessageBoxButton.OK, MessageBoxImage.Warning, MessageBoxResult.None, MessageBoxOptions.None);
                            }
                        }
                    }
                }
                this.btnActivate.IsEnabled = true;
                this.btnActivate.Content = "Start Data Sync";
                txtSyncWait.Visibility = Visibility.Hidden;
                Mouse.OverrideCursor = System.Windows.Input.Cursors.Arrow;
                System.Windows.Forms.Application.DoEvents();
                log.Info("Exiting After Activation.");
            }
            catch(Exception ex) {
                this.btnActivate.IsEnabled = true;
                this.btnActivate.Content = "Start Data Sync";
                txtSyncWait.Visibility = Visibility.Hidden;
                Mouse.OverrideCursor = System.Windows.Input.Cursors.Arrow;
                post.postError(ex.Message, "CRASH", "HIGH", "PENDING DEVELOPER");
            }
        }

        /// <summary>
        /// Posts the overall check result with a support array to the precheck endpoint. "failure"
        /// adds one entry per row with Error "True", "servicefailure" adds a single service entry,
        /// and any other value sends an empty array.
        /// </summary>
        private void postPreRequisiteStatus(string precheckStatus, List<ShowDetails> _checkList) {
            var client = new HttpClient();
            JObject json = null;
            json = new JObject();
            JArray objSupport = new JArray();
            // The rows are read from showdetailsList, not from the _checkList parameter.
            if(precheckStatus.ToLower() == "failure") {
                foreach(ShowDetails item in showdetailsList) {
                    if(item.Error == "True") {
                        String errorDesc = item.status;
                        // The row's error description replaces its status text unless it is the
                        // empty string.
                        if(item.ErrorDescription != "") {
                            errorDesc = item.ErrorDescription;
                        }
                        JObject objErrorDetails = new JObject(
                            new JProperty("supportId", item.supportId),
                            new JProperty("failureType", item.name),
                            new JProperty("failureDesc", errorDesc));

                        objSupport.Add(objErrorDetails);
                    }
                }
            }
            else if(precheckStatus.ToLower() == "servicefailure") {
                JObject objWeSyncServiceError = new JObject(
                new JProperty("supportId", 0),
                new JProperty("failureType", "Websync Service Not configured as Auto"),
                new JProperty("failureDesc", ""));
                objSupport.Add(objWeSyncServiceError);
                // The server gets "failure" in this case, with the service entry explaining it.
                precheckStatus = "failure";
            }
            string identity = dc.getIdentity();
            json["identity"] = identity;
            // The identity is sent both as plain text and as the MD5 value from the data layer.
            json["eIdentity"] = dc.getMD5(identity);
            json["productCode"] = "706";
            json["precheckStatus"] = precheckStatus;
            json["support"] = objSupport;

            gftserverpath = dc.getServerPath();
            String URI = gftserverpath + "/precheck_status_update.php";

            log.Info("URL: " + URI);

            String _postBody = json.ToString();

            JsonConvert.SerializeObject(_postBody);
            StringContent queryString = new StringContent(_postBody, Encoding.UTF8, "application/json");
            log.Info("String Content : " + queryString);
            KeyValuePair<HttpResponseMessage, StreamReader> result;
            // postRequest catches its own errors and returns null parts, so the try below only
            // covers reading the reply.
            result = postRequest(URI, queryString);
            try {
                if(result.Key != null) {
                    if(result.Key.IsSuccessStatusCode) {
                        JObject res = JObject.Parse(result.Value.ReadToEnd());

                        dynamic msg = res.SelectToken("message");
                        string Message = msg.ToString();

                        log.Info("Sam response msg: " + Message);
                    }
                    else {
                        log.Info("Sam response msg: " + result.Key.ToString());
                    }
                }
            }
            catch(Exception ex) {
                log.Info("Sam response msg: " + ex.ToString());
            }
        }

        /// <summary>
        /// Minimize only hides the window; it stays open and keeps its state.
        /// </summary>
        private void frm_Minimize(object sender, RoutedEventArgs e) {
            Hide();
        }

        ////For Getting and Setting StartupType
        public string StartupType {
            // Reads and changes the service start mode through WMI's Win32_Service class; the
            // setter accepts only Automatic, Manual or Disabled and throws for any other value.
            get {
                if(ServiceName != null) {
                    ManagementObject service = new ManagementObject(new ManagementPath("Win32_Service.Name='" + this.ServiceName + "'"));
                    //Get Start Mode
                    String mode = service["StartMode"].ToString();
                    return mode;
                }
                return null;
            }
            set {
                if(value != "Automatic" && value != "Manual" && value != "Disabled")
                    throw new Exception(@"The valid values are Automatic, Manual or Disabled");
                if(ServiceName != null) {
                    ManagementObject service = new ManagementObject(new ManagementPath("Win32_Service.Name='" + this.ServiceName + "'"));
                    //Change Start Mode
                    object[] mParms = { value };
                    service.InvokeMethod("ChangeStartMode", mParms);
                }
            }
        }

        /// <summary>
        /// Sets the service start mode to Automatic through WMI and returns false only when that
        /// throws; the value returned by ChangeStartMode is not read.
        /// </summary>
        private bool EnableWebsyncService() {
            try {
                if(ServiceName != null) {
                    log.Info("websync service enabling as auto");
                    ManagementObject service = new ManagementObject(new ManagementPath("Win32_Service.Name='" + this.ServiceName + "'"));
                    //Change Start Mode
                    object[] mParms = { "Automatic" };
                    service.InvokeMethod("ChangeStartMode", mParms);
                    log.Info("websync service enabled");
                    return true;
                }
                return true;
            }
            catch(Exception ex) {
                log.Error(ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Starts the named Windows service; errors such as a missing service or one that cannot
        /// start are only logged.
        /// </summary>
        public static void StartService(string serviceName) {
            ServiceController sc = new ServiceController(serviceName);
            try {
                log.Info("Starting service.. " + serviceName);
                sc.Start();
            }
            catch(Exception ex) {
                log.Info(ex.Message);
            }
        }

        /// <summary>
        /// Puts the window in the bottom-right corner of the desktop work area; with a work area
        /// ending at 1920 by 1040 and a 400 by 300 window, Left is 1520 and Top is 740.
        /// </summary>
        private void Window_Loaded(object sender, RoutedEventArgs e) {
            System.Windows.Rect desktopWorkingArea = SystemParameters.WorkArea;

            // Determine our final resting co-ordinates taking into account the SystemParameters.WorkArea
            this.Left = desktopWorkingArea.Right - this.Width;
            this.Top = desktopWorkingArea.Bottom - this.Height;
        }

        /// <summary>
        /// Posts the content and returns the response with a UTF-8 reader over its body; on any
        /// failure it shows a connection message and returns a pair of nulls, which the callers
        /// test through Key.
        /// </summary>
        public static KeyValuePair<HttpResponseMessage, StreamReader> postRequest(string URI, HttpContent content) {
            var body = string.Empty;
            try {
                using(HttpClient hClient = new HttpClient()) {
                    // 150000 ms gives a 150 second limit for the whole request.
                    hClient.Timeout = TimeSpan.FromMilliseconds(150000);
                    // Sends the body at once instead of waiting for a 100-continue reply from the
                    // server.
                    hClient.DefaultRequestHeaders.ExpectContinue = false;
                    // Blocking on Result wraps failures in AggregateException, which is not a
                    // WebException, so the general catch below handles them.
                    var response = hClient.PostAsync(URI, content).Result;
                    dynamic stream = new StreamReader(response.Content.ReadAsStreamAsync().Result, Encoding.UTF8);
                    return new KeyValuePair<HttpResponseMessage, StreamReader>(response, stream);
                };
            }
            catch(WebException ex) {
                MessageBox.Show("Cannot Connect to Server! Please check your Internet Connection", "Error", MessageBoxButton.OK, MessageBoxImage.Error);
                log.Error("Cannot Connect to Server! Please check your Internet Connection" + ex.Message);
                return new KeyValuePair<HttpResponseMessage, StreamReader>(null, null);
            }
            catch(Exception ex) {
                MessageBox.Show("Cannot Connect to Server! Please check your Internet Connection", "Error", MessageBoxButton.OK, MessageBoxImage.Error);
                log.Error("Cannot Connect to Server! Please check your Internet Connection" + ex.Message);
                return new KeyValuePair<HttpResponseMessage, StreamReader>(null, null);
            }
        }
    }
}
