/*
 * Plain data holders for database check results and progress display; none of them contain logic
 * beyond their constructors.
 */
using System.Windows;
using System.Windows.Controls;
using MahApps.Metro.Controls;

namespace connectplusDP
{
    public class ValidationError
    {
        public string dbName {get; set;}
        public string tableName { get; set; }
        public string columnName { get; set; }

        /// <summary>
        /// Starts all fields as empty strings so readers need not check for null; ConsistencyCheck,
        /// ShowDetails and DBCheckUpDetails leave their strings null until set.
        /// </summary>
        public ValidationError()
        {
            dbName = "";
            tableName = "";
            columnName = "";
        }
    }

    public class ConsistencyCheck
    {
       public string reason {get; set;}

        public ConsistencyCheck() {

        }
    }


    public class DBKeyValidation
    {
        public string tableName { get; set; }
        public string columnName { get; set; }
        public string remarks { get; set; }

        public DBKeyValidation()
        {
            tableName = "";
            columnName = "";
            remarks = "";
        }
    }

    /// <summary>
    /// Every member, including showRing and approxMins, is a string, so callers turn values such as
    /// counts or flags into text before setting them.
    /// </summary>
    public class ShowDetails {
        public string name { get; set; }
        public string status { get; set; }
        public string info { get; set; }
        public string desc { get; set; }
        public string showRing { get; set; }
        public string Error { get; set; }

        public string approxMins { get; set; }

        public string supportId { get; set; }

        public string ErrorDescription { get; set; }

        public ShowDetails()
        {

        }
    }

    /// <summary>
    /// isError is the only non-string member and defaults to false.
    /// </summary>
    public class DBCheckUpDetails {
        public string dbname { get; set; }
        public string readOnly { get; set; }
        public string status { get; set; }
        public string user { get; set; }
        public bool isError { get; set; }

        public DBCheckUpDetails() { }
    }
}
