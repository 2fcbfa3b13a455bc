/*
 * Checks that frmUpdate.CreateLOV turns each column's SQL into a drop-down value list on the
 * form's grid. The test creates a database, writes an ini file and a registry path pointing at it,
 * and runs the program's startup calls. It then sets the vertical and connection globals. Next it
 * fills the form's hash tables with each column's query, id and name columns, default item and
 * parent attribute. CreateLOV is run for STATE before CITY, because CITY's query takes its parent
 * value from STATE's finished list.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using Infragistics.Win;
using Infragistics.Win.UltraWinGrid;
using Microsoft.Win32;
using post_data_layer;
using TestSupport;
using TORREVAN;
using Xunit;

// frmUpdate.CreateLOV against the SQL Server stand-in; modcommon.Con is 013's classConnection, set up as the programs start.
public class CreateLovTests : IDisposable
{
    /// <summary>
    /// Each test instance gets its own server, released in Dispose.
    /// </summary>
    readonly SqlStandIn sql = new SqlStandIn(needBrowser: false);
    /// <summary>
    /// A unique folder per run holds localdata.ini and is deleted recursively in Dispose.
    /// </summary>
    readonly string dir = Path.Combine(Path.GetTempPath(), "torrevan_" + Guid.NewGuid().ToString("N"));

    public void Dispose() { sql.Dispose(); Directory.Delete(dir, true); }

    [Fact]
    public void CreateLOV_FillsEachColumnListFromItsSqlWithVerticalAndParentValue()
    {
        using (var c = new SqlConnection(sql.ConnectionString()))
        {
            c.Open();
            new SqlCommand("CREATE DATABASE TRV", c).ExecuteNonQuery();
            c.ChangeDatabase("TRV");
            // With vertical 7, only KA survives in STATES, and only Mysore and Bangalore match
            // both VERT=7 and STATE='KA'; Chennai fails the state and Hubli the vertical.
            new SqlCommand("CREATE TABLE STATES (CODE nvarchar(5), NAME nvarchar(50), VERT int);" +
                "INSERT INTO STATES VALUES ('KA', 'Karnataka', 7), ('TN', 'Tamil Nadu', 8);" +
                "CREATE TABLE CITIES (ID int, NAME nvarchar(50), STATE nvarchar(5), VERT int);" +
                "INSERT INTO CITIES VALUES (1, 'Mysore', 'KA', 7), (2, 'Bangalore', 'KA', 7), (3, 'Chennai', 'TN', 7), (4, 'Hubli', 'KA', 8)", c).ExecuteNonQuery();
        }
        Directory.CreateDirectory(dir);
        // Every setting goes through fnencrypt, and datasourcename uses SQL Server's host,port
        // form to reach this server's port.
        File.WriteAllText(Path.Combine(dir, "localdata.ini"), "[LOCAL]\r\nusername=" + ModEncrypt.fnencrypt("sa", "") + "\r\npwassword=" + ModEncrypt.fnencrypt("pw", "") +
            "\r\ndatasourcename=" + ModEncrypt.fnencrypt("127.0.0.1," + sql.Port, "") + "\r\nsqltype=" + ModEncrypt.fnencrypt("sql", "") + "\r\n");
        // RPOS7PATH under the current user's key names the folder holding localdata.ini, so it is
        // set before the "RPOS7" startup calls.
        Registry.CurrentUser.CreateSubKey(@"Software\Evvevo").SetValue("RPOS7PATH", dir);
        modApplicationPropertyInit_dotNet.InitApplicationPrep("RPOS7");
        Assert.True(common_connection.initializeConnectionObject("RPOS7"));
        // A failure shows the program's message box; closing it lets the test fail instead of waiting forever.
        var shut = new System.Windows.Forms.Timer { Interval = 3000, Enabled = true };
        // OpenForms is copied with ToList first, because closing a form removes it from that
        // collection during the loop.
        shut.Tick += (s, e) => { foreach (var f in System.Windows.Forms.Application.OpenForms.Cast<System.Windows.Forms.Form>().ToList()) f.Close(); };
        modcommon.VertID = 7;
        modcommon.Con = new classConnection("TRV");

        var rows = new DataTable();
        rows.Columns.Add("STATE");
        rows.Columns.Add("CITY", typeof(int));
        // Binding a table with STATE and CITY gives Bands[0] the two columns the asserts read.
        using (var form = new frmUpdate { grdData = new UltraGrid { DataSource = rows } })
        {
            // A query ending in "=" gets the vertical and an order by the name column.
            form.hshSQL["STATE"] = "select CODE, NAME from STATES where VERT=";
            form.hshListID["STATE"] = "CODE"; form.hshListName["STATE"] = "NAME";
            form.ColName = "STATE";
            form.CreateLOV("STATE");
            // <<VERTICALID>>, and <<1>>: the first value of attribute 1's column list, quoted as TEXT.
            form.hshSQL["CITY"] = "select ID, NAME from CITIES where VERT=<<VERTICALID>> and STATE=<<1>>";
            form.hshListID["CITY"] = "ID"; form.hshListName["CITY"] = "NAME";
            form.hshDefID["CITY"] = 0; form.hshDefName["CITY"] = "(none)";
            form.hshAttribPk[1] = "STATE"; form.hshDtype["STATE"] = "text";
            form.ColName = "CITY";
            form.CreateLOV("CITY");

            var cols = form.grdData.DisplayLayout.Bands[0].Columns;
            Assert.Equal(ColumnStyle.DropDownList, cols["CITY"].Style);
            Assert.Equal(new[] { "KA Karnataka" }, ((ValueList)cols["STATE"].ValueList).ValueListItems.Select(i => i.DataValue + " " + i.DisplayText));
            // The default item comes first, followed by the two KA cities at vertical 7.
            Assert.Equal(new[] { "0 (none)", "2 Bangalore", "1 Mysore" }, ((ValueList)cols["CITY"].ValueList).ValueListItems.Select(i => i.DataValue + " " + i.DisplayText));
        }
    }
}
