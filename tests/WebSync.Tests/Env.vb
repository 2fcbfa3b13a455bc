Imports System.Data.SqlClient
Imports System.IO
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' One RPOS7 install for every test: the part's localdata.ini (GFTSERVER on the web stand-in) where HKCU\Software\Evvevo\RPOS7PATH
' points, and the part's T-SQL in the SQL stand-in, run twice: RPOS7 (base) and RPOS7ACC, a second synced database.
Friend Module Env
    Friend Web As WebStandIn
    Friend Sql As SqlStandIn
    Friend ReadOnly Install As String = Path.Combine(Path.GetTempPath(), "websync_" & Guid.NewGuid().ToString("N"))

    Friend Sub Init()
        If Sql IsNot Nothing Then Return
        Sql = New SqlStandIn()
        Web = New WebStandIn()
        Directory.CreateDirectory(Install)
        Dim part = Path.Combine(Repo.Root(), "001_WebSync")
        Dim script = File.ReadAllText(Path.Combine(part, "sql", "WebSync.sql"))
        For Each db In {"RPOS7", "RPOS7ACC"}
            File.WriteAllText(Path.Combine(Install, "script.sql"), script.Replace("RPOS7", db))
            Sql.RunScript(Path.Combine(Install, "script.sql"))
        Next
        Exec("INSERT INTO CONNECT_DB_LIST (DB_NAME, DB_TYPE, IS_DYNAMIC, IS_SYNC) VALUES ('RPOS7ACC', 'acc', 0, 1)")
        File.WriteAllText(Path.Combine(Install, "localdata.ini"), File.ReadAllText(Path.Combine(part, "localdata.ini")).Replace("http://127.0.0.1:8080", Web.BaseUrl))
        Using k = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Evvevo")
            k.SetValue("RPOS7PATH", Install)
            k.Flush()
        End Using
        ' As for the program (README): its fixed *.qa-portal.example hosts reach the web stand-in through http_proxy.
        Environment.SetEnvironmentVariable("http_proxy", Web.BaseUrl)
        modApplicationPropertyInit_dotNet.InitApplicationPrep("RPOS7")
    End Sub

    ''' <summary>
    ''' The state customerInfo leaves on a licensed machine (here the licence component refuses): without the add-on row it
    ''' returns before asking the component and keeps this state. Each key is its own account on the web stand-in.
    ''' </summary>
    Friend Sub BehindLicenceCheck(key As String)
        Init()
        Exec("DELETE FROM MED_ADDON_LIC_MAST")
        customerId = "C1001" : OrderNo = "RAD-1001" : skewcode = CStr(Scalar("SELECT MSM_PROD_CODE FROM MED_SHOP_MAST"))
        BaseproductVersion = "7.0.0.RC12" : api_token = key : apiKey = key
        versionInfo = "{""moduleVersion"":[{""name"":""db"",""version"":""7.0.12""},{""name"":""app"",""version"":""7.0.0.RC12""}]}"
        ' INIT_LAST_SYNC only connects: the ini, the server paths, MainDB, the customer and the database list.
        Assert.Equal(0, Connector("INIT_LAST_SYNC"))
    End Sub

    Friend Function Connector(ParamArray args As String()) As Integer
        Return New clsInit().InitPoSConnector({"WebSync.exe", "RPOS7"}.Concat(args).ToArray()).Key
    End Function

    Friend Sub Exec(sql As String)
        Using c As New SqlConnection(Env.Sql.ConnectionString("RPOS7"))
            c.Open()
            Call New SqlCommand(sql, c).ExecuteNonQuery()
        End Using
    End Sub

    Friend Function Scalar(sql As String) As Object
        Using c As New SqlConnection(Env.Sql.ConnectionString("RPOS7"))
            c.Open()
            Return New SqlCommand(sql, c).ExecuteScalar()
        End Using
    End Function
End Module

''' <summary>Ends the stand-ins and removes the install after the last test.</summary>
Public NotInheritable Class Installed
    Implements IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose
        Web?.Dispose()
        Sql?.Dispose()
        If Directory.Exists(Install) Then Directory.Delete(Install, True)
    End Sub
End Class
