using System;
using System.Data;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace TORREVAN {
    public partial class frmUpdate : System.Windows.Forms.Form {

        public void CreateLOV(string colindex)
        {
            System.Data.DataTable ldt;
            int liIndex;
            string lsTable;
            int liStartIndex;
            int liEndIndex;
            string lsListID;
            string lsListName;
            string lsAttribID;
            Infragistics.Win.ValueListItem item;
            Infragistics.Win.ValueList objVL;
            Infragistics.Win.ValueListItem objVLI;
            Infragistics.Win.ValueListItem objVLI1;
            Exception ldterror;
            try
            {
                grdData.DisplayLayout.ValueLists.Add("Lov" + ColName);

                Infragistics.Win.UltraWinGrid.UltraGridBand band = grdData.DisplayLayout.Bands[0];
                band.Columns[colindex].Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList;
                band.Columns[colindex].ValueList = grdData.DisplayLayout.ValueLists["Lov" + ColName];
                band = null;

                Infragistics.Win.ValueListItemsCollection objValueListItem;

                objValueListItem = grdData.DisplayLayout.ValueLists["Lov" + ColName].ValueListItems;

                lsTable = Strings.Trim(Convert.ToString(hshSQL[ColName]));
                lsListID = Strings.Trim(Convert.ToString(hshListID[ColName]));
                lsListName = Strings.Trim(Convert.ToString(hshListName[ColName]));

                if (lsTable.Contains("<<") | lsTable.Contains(">>"))
                {
                    if (lsTable.Contains("<<VERTICALID>>"))
                        lsTable = lsTable.Replace("<<VERTICALID>>", Convert.ToString(modcommon.VertID)).ToString();

                    if (lsTable.Contains("<<"))
                    {
                        liIndex = Strings.InStr(lsTable, "<<");
                        liEndIndex = Strings.InStr(lsTable, ">>");
                        liStartIndex = Convert.ToInt32(lsTable.Substring(liIndex + 1, liEndIndex - liIndex - 2));
                        lsAttribID = Convert.ToString(hshAttribPk[(object)liStartIndex]);

                        objVL = (Infragistics.Win.ValueList)grdData.DisplayLayout.Bands[0].Columns[lsAttribID].ValueList;
                        objVLI = objVL.ValueListItems[0];
                        if (Conversions.ToString(hshDtype[hshAttribPk[(object)liStartIndex]]).ToString().ToUpper() == "TEXT")
                        {
                            lsTable = Strings.Replace(lsTable, "<<" + Strings.Trim(Convert.ToString(liStartIndex)) + ">>", "'" + Convert.ToString(objVLI.DataValue).Replace("'", "''") + "'", 1, -1, Constants.vbBinaryCompare);
                        }
                        else
                        {
                            lsTable = Strings.Replace(lsTable, "<<" + Strings.Trim(Convert.ToString(liStartIndex)) + ">>", Conversions.ToString(objVLI.DataValue), 1, -1, Constants.vbBinaryCompare);
                        }
                    }
                }
                else if (lsTable.EndsWith("="))
                {
                    lsTable = lsTable + modcommon.VertID + " order by " + lsListName;
                }

                if (lsTable == "")
                    return;

                ldt = modcommon.Con.GetDataTable(lsTable, modcommon.TransactionObj);

                foreach (DataRow ldr in ldt.Rows)
                {
                    objVLI1 = new Infragistics.Win.ValueListItem();
                    objVLI1.DataValue = ldr[lsListID];
                    objVLI1.DisplayText = Convert.ToString(ldr[lsListName]);
                    objValueListItem.Add(objVLI1);
                }

                objValueListItem.ValueList.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending;

                item = new Infragistics.Win.ValueListItem();
                if (Convert.ToString(hshDefName[ColName]) != "")
                {
                    item.DataValue = hshDefID[ColName];
                    item.DisplayText = Convert.ToString(hshDefName[ColName]);
                    objValueListItem.Add(item);
                }
                objValueListItem = null;
            }
            catch (Exception _exception)
            {
                ldterror = _exception;
                Interaction.MsgBox("Attribute settings failed" + "\r\n" + "Column Name : " + ColName, MsgBoxStyle.Critical, modcommon.AppTitle);
                ErrorHandler.WriteErrorLog(ldterror.Message, true, "frmUpdate", "Create_LOV", false);
            }
        }
    }
}
