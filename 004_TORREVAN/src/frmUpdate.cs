// The form's own half and designer are not in the repository: only the members CreateLOV reads.
using System.Collections;

namespace TORREVAN {
    public partial class frmUpdate {
        public Infragistics.Win.UltraWinGrid.UltraGrid grdData;
        public string ColName;
        public Hashtable hshSQL = new Hashtable(), hshListID = new Hashtable(), hshListName = new Hashtable(),
            hshAttribPk = new Hashtable(), hshDtype = new Hashtable(), hshDefName = new Hashtable(), hshDefID = new Hashtable();
    }

    /// <summary>The program's common module (not in the repository): what CreateLOV reads.</summary>
    public static class modcommon {
        public static int VertID;
        public static classConnection Con;
        public static object TransactionObj;
        public static string AppTitle;
    }
}
