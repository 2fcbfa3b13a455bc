' Keeps one database connection in DB_LIB and runs queries, statements and transactions through
' it. The connection string takes its server from a "data source=" piece of the process command
' line, or else from DBServerName. DB_CONNECT must run before any other method, since all of them
' go through DB_LIB. Begin_Tran, Commit_Tran and Rollback_Tran share BeginTran_on, so only one
' transaction is open at a time.
Imports Microsoft.Win32
Imports System.Data.SqlClient.SqlConnection
Imports System.Data.SqlClient

Public Class clsData
    Dim DBServerName As String = ".\SOLBENIA"
    Dim DBName As String = "RPOS7"
    Dim DBPwd As String = "YOUR_DB_PASSWORD"
    Dim DBUid As String = "sa"
    Dim DBProvider As String = "SQLCLIENT"
    Dim DSNName As String
    Dim DB_LIB As Evvevo.Data.RayADO = Nothing
    Dim ConString As String
    Dim BeginTran_on As Boolean = False

    Sub DB_CONNECT()
        ConString = GetConnString()
        ' Closes any earlier connection before the wrapper is replaced, so calling DB_CONNECT
        ' again does not leave the old one open.
        If DB_LIB IsNot Nothing Then DB_LIB.Disconnect()
        DB_LIB = Evvevo.Data.RayADO.GetSqlClientWrapper()
        DB_LIB.ConnectionString = ConString
        DB_LIB.Connect()

    End Sub

    Sub DB_DISCONNECT()
        DB_LIB.Disconnect()
    End Sub

    Function GET_DATASET(ByVal SQL As String) As DataSet
        Dim DS As New DataSet
        DS = DB_LIB.GetDataSet(SQL)
        Return DS
    End Function

    Function GET_TABLE(ByVal SQL As String) As DataTable
        Dim DS As New DataSet, DT As New DataTable
        DS = DB_LIB.GetDataSet(SQL)
        ' Only the first result table is kept; any further result sets from the same SQL are
        ' dropped.
        DT = DS.Tables(0)
        Return DT
    End Function

    Function Get_Value_From_Table(ByVal SQL As String) As String
        Dim DS As New DataSet, DT As New DataTable
        DS = DB_LIB.GetDataSet(SQL)
        DT = DS.Tables(0)
        ' An empty result gives "", and a NULL first cell also gives "" through ToString.
        If DT.Rows.Count > 0 Then
            Return DT.Rows(0)(0).ToString
        End If
        Return ""
    End Function

    Function GetConnString() As String
        Dim IsStrPresent As Integer, StrServerName As String
        '-- SET UP CONNECTION
        'Retrieving the server part of the command line
        PrintConnection = Command()
        ' Check to see if the string exists.

        IsStrPresent = InStr(PrintConnection, "data source=", CompareMethod.Text)
        StrServerName = ""
        If IsStrPresent > 0 Then
            ' For the command line "x data source=SRV1;y", IsStrPresent is 3 and EndPos is 19, so
            ' Mid takes 16 characters, "data source=SRV1". The match ignores case.
            Dim EndPos As Integer = InStr(IsStrPresent, PrintConnection, ";")
            ' With no semicolon after the piece, it runs to the end of the command line.
            If EndPos = 0 Then EndPos = Len(PrintConnection) + 1
            StrServerName = Mid(PrintConnection, IsStrPresent, Val(EndPos - IsStrPresent))
        Else
            StrServerName = "data source=" & DBServerName
        End If

        ' The server piece goes last. When the command line has no "data source=", the default
        ' server name is used.
        Return "user id=" & DBUid & ";password=" & DBPwd & ";initial catalog=" & DBName & ";" & StrServerName
    End Function

    Private Sub Read_ServerName()
        Dim RegKey As RegistryKey
        RegKey = Registry.CurrentUser.OpenSubKey("AlreLinRPOS7", False)
        DBServerName = RegKey.GetValue("DBSOURCE", "localhost\SOLBENIA")
        RegKey.Close()
    End Sub

    Sub Execute_statement(ByVal Sql As String)
        DB_LIB.ExecuteNonQuery(Sql)
    End Sub

    Sub Begin_Tran()
        ' A second Begin_Tran while one is open does nothing, so transactions never nest.
        If BeginTran_on Then Exit Sub

        DB_LIB.BeginTransaction()
        BeginTran_on = True
    End Sub

    Sub Commit_Tran()
        If Me.BeginTran_on Then
            ' The flag is cleared before the commit call, so it is already false even if the
            ' commit throws.
            Me.BeginTran_on = False
            DB_LIB.CommitTransaction()
        End If
    End Sub

    Sub Rollback_Tran()
        If Me.BeginTran_on Then
            Me.BeginTran_on = False
            DB_LIB.RollbackTransaction()
        End If
    End Sub

    Function GET_READ_ONLY_DATA(ByVal SQL As String) As SqlDataReader
        Return CType(DB_LIB.ExecuteReader(SQL), SqlDataReader)
    End Function

    Function get_identity() As Long
        Dim d As Long
        Dim rs As SqlDataReader
        ' Reads @@IDENTITY on the same connection, giving the last identity value inserted in that
        ' session, and d stays 0 if no row comes back.
        rs = GET_READ_ONLY_DATA("SELECT @@IDENTITY")
        While rs.Read
            d = rs.Item(0)
        End While
        rs.Close()
        Return d
    End Function
End Class
