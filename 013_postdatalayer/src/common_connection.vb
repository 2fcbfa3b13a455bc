'********************************************************************************
'*Name of the Class       :   common_connection                                      
'*Type                    :   Module
'*Version Number          :   1.0            
'*Objective of the DC     :   Connection String based on implementation
'*Created Date            :   23 dec 2013
'*Change History          :
'*< Date of Change > - < Changed By > - < Reason >
'**********************************************************************************

Imports System.Text
Imports Microsoft.Win32
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Cryptography
Imports System.Data
Imports System.Data.OleDb
Imports System.Reflection
Imports System.Runtime.InteropServices


Public Module common_connection

    Private iniPath, sql_username, sql_password, sql_datasource_name, sql_type, installation_type, connection_string, Client_datasource_name As String

    ''' -------------------------------------------------------------------------------
    ''' Declare GetPrivateProfileString Function (kernel32.dll)
    Private Declare Auto Function GetPrivateProfileString Lib "kernel32" ( _
                    ByVal lpAppName As String, _
                    ByVal lpKeyName As String, _
                    ByVal lpDefault As String, _
                    ByVal lpReturnedString As StringBuilder, _
                    ByVal nSize As Integer, _
                    ByVal lpFileName As String) _
                    As Integer


    ''' -------------------------------------------------------------------------------
    ''' Declare WritePrivateProfileString Function (kernel32.dll)
    Private Declare Unicode Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringW" ( _
                    ByVal lpApplicationName As String, _
                    ByVal lpKeyName As String, _
                    ByVal lpString As String, _
                    ByVal lpFileName As String) _
                    As Integer


    ''' <summary>
    ''' Get Connection instance
    ''' </summary>
    ''' <param name="dbName"></param>
    ''' <param name="con"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getConnection(ByVal dbName As String, ByRef con As Object, Optional ByVal offline As Boolean = False, Optional ByVal ApplicationName As String = "") As Boolean

        Try

            Dim pdatasource_name As String
            If offline = True Then
                pdatasource_name = Client_datasource_name
            Else
                pdatasource_name = sql_datasource_name
            End If

            con = Nothing

            If sql_type.ToLower = "localdb" Then
                con = New OleDbConnection
                con.connectionString = "Provider=SQLNCLI11;Data Source=(localdb)\mygft;Initial Catalog=" & dbName & ";Integrated Security=SSPI"
            Else
                con = New SqlConnection

                If ApplicationName = "" Then
                    con.connectionstring = "User id=" & sql_username & ";password=" & sql_password & ";Initial Catalog=" & dbName & ";data source=" & pdatasource_name & ""
                Else
                    con.connectionstring = "User id=" & sql_username & ";password=" & sql_password & ";Initial Catalog=" & dbName & ";data source=" & pdatasource_name & ";Application Name=" & ApplicationName & ""
                End If

            End If

            If Not con Is Nothing Then
                con.open()
            End If

            getConnection = True
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "common_connection", "getConnection", True)
            getConnection = False
        End Try
    End Function


    Public Function getConnectionString(ByVal DB_name As String, Optional ByVal env As String = "VB") As String

        Dim connstr As String

        Try
            If Trim(UCase(env)) = "VB.NET" Then

                If LCase(sql_type) = "localdb" Then
                    connstr = "Data Source=(localdb)\mygft;Integrated Security=SSPI;Initial Catalog=" & DB_name
                Else
                    connstr = "User ID=" & sql_username & "; Password=" & sql_password & ";Initial Catalog=" & DB_name & ";Data Source=" & sql_datasource_name & ""
                End If

            ElseIf Trim(UCase(env)) = "VB" Then

                If LCase(sql_type) = "localdb" Then
                    connstr = "Provider=SQLNCLI11;Data Source=(localdb)\mygft;Integrated Security=SSPI;Initial Catalog=" & DB_name
                Else
                    connstr = "Provider=sqloledb.1;Persist Security Info=true; User id=" & sql_username & ";password=" & sql_password & ";Initial Catalog=" & DB_name & ";data source=" & sql_datasource_name & ""
                End If
            Else
                connstr = "environment variable is not valid"
            End If

            getConnectionString = connstr
        Catch ex As Exception
            MsgBox(ex.Message)
            getConnectionString = ""
        End Try

    End Function

    Public Function initializeConnectionObject(Optional ByVal pname As String = "") As Boolean

        Dim regkey As RegistryKey

        Dim cmpname As String

        If (objAP.isMarketingPartner() Or objAP.IsDealerShipProgram) Then
            cmpname = Trim(FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).CompanyName)
        Else
            cmpname = "Evvevo"
        End If

        If pname = "" Then
            iniPath = My.Application.Info.DirectoryPath + "\localdata.ini"
        Else
            If Trim(UCase(pname)) = "RPOS7" Then
                regkey = Registry.CurrentUser.OpenSubKey("Software\" & cmpname, True)

                If Not regkey Is Nothing Then
                    iniPath = regkey.GetValue("RPOS7PATH") & "\localdata.ini"
                End If
            ElseIf Trim(UCase(pname)) = "RPOS6" Or Trim(UCase(pname)) = "RPOS6.5" Then
                regkey = Registry.CurrentUser.OpenSubKey("Software\" & cmpname, True)

                If Not regkey Is Nothing Then
                    iniPath = regkey.GetValue("RPOSPATH") & "\localdata.ini"
                End If
            ElseIf Trim(UCase(pname)) = "NT" Then
                regkey = Registry.CurrentUser.OpenSubKey("Software\" & "Evvevo", True)

                If Not regkey Is Nothing Then
                    iniPath = regkey.GetValue("NTPATH") & "\localdata.ini"
                End If
            ElseIf Trim(UCase(pname)) = "DE" Or Trim(UCase(pname)) = "DE6" Then
                regkey = Registry.CurrentUser.OpenSubKey("Software\" & "Evvevo", True)

                If Not regkey Is Nothing Then
                    iniPath = regkey.GetValue("DEPATH") & "\localdata.ini"
                End If
            End If
        End If

        If Not regkey Is Nothing Then
            regkey.Close()
        End If

        If File.Exists(iniPath) Then

            If readIniValue(iniPath, "LOCAL", "dsenabled") = "1" Then
                getBlowFishValue("D", "testttt")
                sql_username = getBlowFishValue("D", readIniValue(iniPath, "LOCAL", "ds_username"))
                sql_password = getBlowFishValue("D", readIniValue(iniPath, "LOCAL", "ds_password"))
            Else
                sql_username = fndecript(readIniValue(iniPath, "LOCAL", "username"))
                sql_password = fndecript(readIniValue(iniPath, "LOCAL", "password"))
            End If

            sql_datasource_name = fndecript(readIniValue(iniPath, "LOCAL", "datasourcename"))
            sql_type = fndecript(readIniValue(iniPath, "LOCAL", "sqltype"))
            installation_type = fndecript(readIniValue(iniPath, "LOCAL", "instype"))
            Client_datasource_name = fndecript(readIniValue(iniPath, "LOCAL", "clientdatasourcename"))

            initializeConnectionObject = True

        Else
            MsgBox("Product license information not available!")
            initializeConnectionObject = False
        End If

    End Function

    ''' <summary>
    ''' Get data from ini
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="section"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getLocalData(ByVal key As String, Optional ByVal section As String = "LOCAL") As Object
        Try
            getLocalData = readIniValue(iniPath, section, key)
        Catch ex As Exception
            MsgBox(ex.Message)
            getLocalData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Routine to read data from an .ini file
    ''' </summary>
    ''' <param name="iniPath">Full path to .ini to read data from</param>
    ''' <param name="section">Section to read data from</param>
    ''' <param name="key">Key name for which value will be retrieved</param>
    ''' <returns>Value for an .ini file's key in specified section</returns>
    ''' <remarks></remarks>
    Public Function readIniValue(ByVal iniPath As String, ByVal section As String, ByVal key As String) As String

        ' String builder to collect data returned by function.
        Dim sb As StringBuilder = New StringBuilder(255)
        ' Provide string filler
        sb.Append(Space(255))
        ' Determine length of string returned by function
        Dim nSize As Integer = sb.Capacity

        If key.ToUpper = "PASSWORD" Then
            key = "pwassword"
        End If

        ' Call function to read data into string builder
        GetPrivateProfileString(section, key, "", sb, nSize, iniPath)
        ' Return value from ini file for given key and section
        readIniValue = Trim(Left$(sb.ToString, nSize))

    End Function
    ''' <summary>
    ''' Routine to write values to an .ini file
    ''' </summary>
    ''' <param name="iniPath">Full path of .ini file to write to</param>
    ''' <param name="section">Section to write data to</param>
    ''' <param name="key">Key name whose value is to be written</param>
    ''' <param name="value">Value to be written for specified key</param>
    ''' <remarks></remarks>
    Public Function writeIniValue(ByVal iniPath As String, ByVal section As String, ByVal key As String, ByVal value As String) As String
        ' Call function to write data to file
        WritePrivateProfileString(section, key, value, iniPath)
    End Function
    ''' -------------------------------------------------------------------------------
    ''' <summary> 
    ''' Routine to write values to an .ini file
    ''' </summary>
    ''' <param name="key">Key name whose value is to be written</param>
    ''' <param name="value">Value to be written for specified key</param>
    ''' <param name="section">Section to write data to (optional)</param>
    ''' <remarks></remarks>
    Public Function setLocalData(ByVal key As String, ByVal value As String, Optional ByVal section As String = "LOCAL") As Boolean

        setLocalData = WritePrivateProfileString(section, key, value, iniPath)

    End Function

    ''' <summary>
    ''' Changes Datasource name as passed as parameters.
    ''' </summary>
    ''' <param name="insname"></param>
    ''' <remarks></remarks>
    Public Sub OverrideDatasourceName(ByVal insname As String)

        sql_datasource_name = insname

    End Sub

    ''' <summary>
    ''' Change Blowfish values
    ''' </summary>
    ''' <param name="encType"></param>
    ''' <param name="encStr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getBlowFishValue(ByVal encType As String, ByVal encStr As String) As String

        Try

            Dim objLicense As Object
            objLicense = Nothing

            objLicense = CreateObject("Ray_SubscribSOLBENIA.clsLicence")
            If encType = "E" Then
                getBlowFishValue = objLicense.EncryptStrToBlowFish(encStr)
            ElseIf encType = "D" Then
                getBlowFishValue = objLicense.DecryptBlowFishToString(encStr)
            End If

            objLicense = Nothing
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmSetupWizard", "getBlowFishValue", False)
        End Try
    End Function

End Module
