Imports System.Text
Imports System.IO
Imports log4net
Imports System.Data.OleDb
Imports System.Data.SqlClient

''' <summary>
''' Connection settings are kept in private module fields, which initializeConnectionObject fills
''' from localdata.ini. It must run before getConnection or getConnectionString. Otherwise the
''' fields are Nothing: getConnection then throws inside its Try and returns False, and
''' getConnectionString builds strings with empty parts.
''' </summary>
Public Module common_connection

    ''' <summary>
    ''' Set by initializeConnectionObject. getLocalData and setLocalData both read and write this
    ''' file.
    ''' </summary>
    Private iniPath As String
    Private sql_username, sql_password, sql_datasource_name As String
    Private sql_type, installation_type As String
    Private connection_string As String
    Private Declare Auto Function GetPrivateProfileString Lib "kernel32" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    Private Declare Unicode Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringW" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    Private Client_datasource_name As String

    ' Function to get database connection object
    Function getConnection(ByVal dbName As String, ByRef con As Object, Optional ByVal offline As Boolean = False) As Boolean
        ' con is late-bound, so it can receive either an OLE DB or a SqlClient connection. The
        ' function returns True only after Open succeeds.
        getConnection = False

        Try
            Dim iName As String
            ' offline selects the client data source. It matters only on the SqlClient branch,
            ' because the localdb string ignores iName.
            If offline = True Then
                iName = Client_datasource_name
            Else
                iName = sql_datasource_name
            End If

            ' If Open throws, con still holds the unopened connection while the function returns
            ' False.
            con = Nothing

            If sql_type.ToLower = "localdb" Then
                con = New OleDb.OleDbConnection
                con.connectionString = "Provider=SQLNCLI11;Data Source=(localdb)\mygft;Initial Catalog=" & dbName & ";Integrated Security=SSPI"
            Else
                con = New SqlConnection
                ' The 180 is in seconds and limits only connection establishment.
                con.connectionstring = "User id=" & sql_username & ";password=" & sql_password & ";Initial Catalog=" & dbName & ";connect timeout=180;data source=" & iName & ""
            End If

            If con IsNot Nothing Then
                con.open()
            End If

            getConnection = True
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "common_connection", "getConnection", True)
            getConnection = False
        End Try
    End Function


    ''' <summary>
    ''' env is trimmed and upper-cased, so " vb.net " matches "VB.NET" and gets a SqlClient-style
    ''' string. "VB" gets an OLE DB string that includes a provider. Any other value returns a
    ''' message text instead of a connection string.
    ''' </summary>
    Function getConnectionString(ByVal DB_name As String, Optional ByVal env As String = "VB") As String
        getConnectionString = ""
        Try
            If Trim(UCase(env)) = "VB.NET" Then
                getConnectionString = "User ID=" & sql_username & "; Password=" & sql_password & ";Initial Catalog=" & DB_name & ";Data Source=" & sql_datasource_name & ""
            ElseIf Trim(UCase(env)) = "VB" Then
                If LCase(sql_type) = "localdb" Then
                    getConnectionString = "Provider=SQLNCLI11;Data Source=(localdb)\mygft;Integrated Security=SSPI;Initial Catalog=" & DB_name
                Else
                    getConnectionString = "Provider=sqloledb.1;Persist Security Info=true; User id=" & sql_username & ";password=" & sql_password & ";Initial Catalog=" & DB_name & ";data source=" & sql_datasource_name & ""
                End If
            Else
                getConnectionString = "environment variable is not valid"
            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message, Reflection.MethodBase.GetCurrentMethod.Name, "doNet_Common_connection.vb", "E", False)
            getConnectionString = ""
        End Try

    End Function
    Public Function initializeConnectionObject(Optional ByVal pname As String = "") As Boolean
        iniPath = Config.AppSettings.Settings("baseProductPath").Value & "\localdata.ini"

        If File.Exists(iniPath) Then
            ' When dsenabled is "1", the credentials come from the ds_ keys and are decoded
            ' through the COM object. Otherwise they are decoded with fndecript's default key.
            If readIniValue(iniPath, "LOCAL", "dsenabled") = "1" Then
                Dim blowfish As String = getBlowFishValue("D", "testttt")
                sql_username = getBlowFishValue("D", readIniValue(iniPath, "LOCAL", "ds_username"))
                sql_password = getBlowFishValue("D", readIniValue(iniPath, "LOCAL", "ds_password"))
            Else
                sql_username = fndecript(readIniValue(iniPath, "LOCAL", "username"))
                ' readIniValue redirects the key "password" to "pwassword", so this line reads
                ' that key instead.
                sql_password = fndecript(readIniValue(iniPath, "LOCAL", "password"))
            End If
            ' These four values are always decoded with fndecript's default key, whichever
            ' credential branch ran.
            sql_datasource_name = fndecript(readIniValue(iniPath, "LOCAL", "datasourcename"))
            sql_type = fndecript(readIniValue(iniPath, "LOCAL", "sqltype"))
            installation_type = fndecript(readIniValue(iniPath, "LOCAL", "instype"))
            Client_datasource_name = fndecript(readIniValue(iniPath, "LOCAL", "clientdatasourcename"))
            initializeConnectionObject = True
        Else
            WriteErrorLog("Product license information not available!", Reflection.MethodBase.GetCurrentMethod.Name, "doNet_Common_connection.vb", "E", False)
            initializeConnectionObject = False
        End If
    End Function

    ''' <summary>
    ''' Returns the raw INI text without decoding it. It relies on iniPath having been set by
    ''' initializeConnectionObject.
    ''' </summary>
    Function getLocalData(ByVal key As String, Optional ByVal section As String = "LOCAL") As Object
        Try
            getLocalData = readIniValue(iniPath, section, key)
        Catch ex As Exception
            WriteErrorLog(ex.Message, Reflection.MethodBase.GetCurrentMethod.Name, "doNet_Common_connection.vb", "E", False)
            getLocalData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads into a buffer of at least 255 characters. A missing key returns the empty default, and
    ''' the value is trimmed of surrounding spaces.
    ''' </summary>
    Private Function readIniValue(ByVal iniPath As String, ByVal section As String, ByVal key As String) As String
        Dim lpsbuff As StringBuilder = New StringBuilder
        lpsbuff.Append(Space(255))
        Dim intret As Integer
        intret = lpsbuff.Capacity
        ' The key match is case-insensitive, so "Password" and "PASSWORD" are redirected too.
        If key.ToUpper() = "PASSWORD" Then
            key = "pwassword"
        End If
        GetPrivateProfileString(section, key, "", lpsbuff, intret, iniPath)
        Return Trim(Left(lpsbuff.ToString, intret))
    End Function

    ''' <summary>
    ''' The API returns nonzero on success, which converts to True. The value is written as given,
    ''' without encryption.
    ''' </summary>
    Function setLocalData(ByVal key As String, ByVal value As String, Optional ByVal section As String = "LOCAL") As Boolean
        setLocalData = WritePrivateProfileString(section, key, value, iniPath)
    End Function

    ''' <summary>
    ''' The new name is used by getConnection (when not offline) and by getConnectionString until
    ''' initializeConnectionObject runs again.
    ''' </summary>
    Public Sub OverrideDatasourceName(insname As String)
        sql_datasource_name = insname
    End Sub

    ''' <summary>
    ''' Creates the COM object by its ProgID for every call. "D" decrypts and "E" encrypts. Any
    ''' other encType, or any exception (which the empty Catch swallows), returns Nothing.
    ''' </summary>
    Private Function getBlowFishValue(encType As String, encStr As String, Optional ByVal keyTag As String = "") As String

        Try
            Dim obj = Nothing
            obj = CreateObject("Ray_SubscribSOLBENIA.clsLicence")
            If encType = "E" Then
                getBlowFishValue = obj.EncryptStrToBlowFish(encStr, keyTag)
            ElseIf encType = "D" Then
                getBlowFishValue = obj.DecryptBlowFishToString(encStr, keyTag)
            End If
            obj = Nothing

        Catch ex As Exception

        End Try


    End Function

End Module
