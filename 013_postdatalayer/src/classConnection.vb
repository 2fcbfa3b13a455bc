' Wraps one late-bound database connection for running SQL text, scalar queries, stored procedures
' and readers against either an OLE DB or a SQL Server provider. Setting DB, which the constructor
' does, passes SQLCONN to common_connection.getConnection, and the other methods all work on that
' same connection object. Most command methods decrypt the stored "sqltype" setting and build an
' OleDb command when it reads "localdb" and a SqlClient command otherwise, opening the connection
' first if it is closed. Callers needing atomic work take an object from BeginTransaction, pass it
' as trans to later calls, and finish with CommitTransaction or RollbackTransaction.
Imports System.Runtime.InteropServices
Imports WebSync.ModSyncFunctions
Imports WebSync.ModConstants
Imports WebSync.Main
Imports WebSync.ModgenericFnalities
Imports PostToCRM.modGenericFunctions
Imports log4net
Imports System.Diagnostics
Public Class classConnection
    Declare Function GetExitCodeProcess Lib "kernel32" (ByVal hProcess As Long, ByVal lpExitCode As Long) As Long
    Private Const PROCESS_QUERY_INFORMATION = &H400
    ''' <summary>
    ''' Typed as Object so that calls bind at run time; it must be the connection kind matching the
    ''' command provider chosen from the sqltype setting, since each command is created on it.
    ''' </summary>
    Public SQLCONN As Object
    Private _dbName As String
    Private Shared ReadOnly log As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Sub New(DBNAME As String)
        Me.DB = DBNAME
    End Sub
    ''' <summary>
    ''' Returns the first column of the first row, or Nothing for an empty result. On error inside a
    ''' transaction the exception is rethrown; otherwise the connection is closed and Nothing is
    ''' returned.
    ''' </summary>
    Public Function GetValueFromTbl(ByVal strQry As String, Optional ByVal boolClosecon As Boolean = True, Optional ByRef trans As Object = Nothing, Optional ByVal commandTimeout As Integer = 30) As Object
        Dim Value As Object = Nothing
        Dim SQLCMD As Object
        Try


            If SQLCONN.State = ConnectionState.[Closed] Then
                SQLCONN.Open()
            End If
            If ModEncrypt.fndecript(CStr(common_connection.getLocalData("sqltype", "LOCAL")), "ENCRYPTION_KEY_PLACEHOLDER").ToString().ToLower() = "localdb" Then
                SQLCMD = New OleDb.OleDbCommand(strQry, SQLCONN)
            Else
                SQLCMD = New SqlClient.SqlCommand(strQry, SQLCONN)
            End If

            If Not trans Is Nothing Then
                SQLCMD.transaction = trans
            End If
            SQLCMD.CommandTimeout = commandTimeout
            Value = SQLCMD.ExecuteScalar
            ' Closing the connection while a transaction is pending would end it before the caller
            ' commits, so with trans the connection is left open.
            If trans Is Nothing Then
                If boolClosecon Then SQLCONN.Close()
            End If
        Catch ex As Exception
            log.Warn(strQry)
            log.Error(ex.Message)
            If Not trans Is Nothing Then
                Throw ex
            Else
                SQLCONN.Close()
            End If
        Finally
            SQLCMD = Nothing
        End Try
        Return Value
    End Function


    ''' <summary>
    ''' Runs a statement with no result set; every failure is logged, written to the error log and
    ''' rethrown, and the connection is left in whatever state the failure reached.
    ''' </summary>
    Public Sub ExecuteQry(ByVal strQry As String, Optional ByVal boolClosecon As Boolean = True, Optional ByRef trans As Object = Nothing, Optional ByVal commandTimeout As Integer = 30)
        Try
            If SQLCONN.State = ConnectionState.[Closed] Then
                SQLCONN.Open()
            End If
            Dim SQLCMD As Object
            If ModEncrypt.fndecript(CStr(common_connection.getLocalData("sqltype", "LOCAL")), "ENCRYPTION_KEY_PLACEHOLDER").ToString().ToLower() = "localdb" Then
                SQLCMD = New OleDb.OleDbCommand(strQry, SQLCONN)
            Else
                SQLCMD = New SqlClient.SqlCommand(strQry, SQLCONN)
            End If
            SQLCMD.CommandTimeout = commandTimeout
            If Not trans Is Nothing Then
                SQLCMD.transaction = trans
            End If
            SQLCMD.ExecuteNonQuery()
            If trans Is Nothing Then
                If boolClosecon Then SQLCONN.Close()
            End If
        Catch ex As SqlClient.SqlException
            log.Warn(strQry)
            log.Error(ex.Message)
            WriteErrorLog(ex.Message, True, "ModCommon", "ExecuteQry", False)
            Throw ex
        Catch ex As Exception
            log.Warn(strQry)
            log.Error(ex.Message)
            WriteErrorLog(ex.Message, True, "ModCommon", "ExecuteQry", False)
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Adds each entry of param as an input parameter. Only the keys of output matter on entry:
    ''' each becomes a string output parameter of up to 200 characters, and its value is replaced
    ''' with the returned value after execution. The connection is not closed here.
    ''' </summary>
    Public Sub ExecuteStoredProcedure(ByVal Spname As String, ByVal param As Dictionary(Of String, String), Optional ByRef output As Dictionary(Of String, String) = Nothing, Optional ByVal commandTimeout As Integer = 1000000)
        Try
            If SQLCONN.State = ConnectionState.[Closed] Then
                SQLCONN.Open()
            End If
            Dim SQLCMD As Object
            If ModEncrypt.fndecript(CStr(common_connection.getLocalData("sqltype", "LOCAL")), "ENCRYPTION_KEY_PLACEHOLDER").ToString().ToLower() = "localdb" Then
                SQLCMD = New OleDb.OleDbCommand()
                SQLCMD.Connection = SQLCONN
            Else
                SQLCMD = New SqlClient.SqlCommand()
                SQLCMD.Connection = SQLCONN
            End If
            ' This timeout is in seconds; by default it is far longer than the 30 used elsewhere.
            SQLCMD.CommandTimeout = commandTimeout
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = Spname
            For Each kp As KeyValuePair(Of String, String) In param
                SQLCMD.Parameters.AddWithValue(kp.Key, kp.Value)
            Next

            Dim count As Integer = If(output Is Nothing, 0, output.Count)

            If (count) Then
                For Each kp As KeyValuePair(Of String, String) In output
                    Dim paramOutput As Object = SQLCMD.CreateParameter()
                    paramOutput.ParameterName = kp.Key
                    paramOutput.DbType = DbType.String
                    paramOutput.Size = 200
                    paramOutput.Direction = ParameterDirection.Output
                    SQLCMD.Parameters.Add(paramOutput)
                Next
            End If
            SQLCMD.ExecuteNonQuery()
            If (count) Then
                ' The keys are copied first so that the dictionary is not enumerated while its
                ' values are being replaced.
                Dim keys As List(Of String) = New List(Of String)(output.Keys)
                ' Output parameters were added after all inputs and in key order, so they start at
                ' index param.Count; with two inputs and output keys "a" and "b", "a" is read from
                ' index 2 and "b" from index 3.
                Dim index As Integer = param.Count
                For Each key As String In keys
                    output(key) = SQLCMD.Parameters.Item(index).value
                    index += 1
                Next
            End If

        Catch ex As SqlClient.SqlException
            log.Warn("Sp name" + Spname)
            log.Error(ex.Message)
            WriteErrorLog(ex.Message, True, "dotnet_clsconnection", "ExecuteStoredProcedure", False)
            Throw ex
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "dotnet_clsconnection", "ExecuteStoredProcedure", False)


            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Runs a statement with the provider's default timeout and no transaction. Failures are logged
    ''' and the connection closed, but the exception is not passed on, so the call returns normally
    ''' either way.
    ''' </summary>
    Public Sub ExecuteQryUHE(ByVal strQry As String, Optional ByVal boolClosecon As Boolean = True)
        Try
            If SQLCONN.State = ConnectionState.[Closed] Then
                SQLCONN.Open()
            End If
            Dim SQLCMD As Object
            If ModEncrypt.fndecript(CStr(common_connection.getLocalData("sqltype", "LOCAL")), "ENCRYPTION_KEY_PLACEHOLDER").ToString().ToLower() = "localdb" Then
                SQLCMD = New OleDb.OleDbCommand(strQry, SQLCONN)
            Else
                SQLCMD = New SqlClient.SqlCommand(strQry, SQLCONN)
            End If
            SQLCMD.ExecuteNonQuery()
            If boolClosecon Then SQLCONN.Close()
        Catch ex As Exception
            log.Warn(strQry)
            log.Error(ex.Message)
            SQLCONN.Close()
            WriteErrorLog(ex.Message, True, "ModCommon", "ExecuteQry", False)
        End Try
    End Sub

    ''' <summary>
    ''' Wraps the table from GetDataTable in a view; if that fails, the connection is closed when
    ''' open and Nothing is returned.
    ''' </summary>
    Public Function GetDataView(ByVal strQry As String) As DataView
        Try
            Return New DataView(GetDataTable(strQry))
        Catch ex As Exception
            GetDataView = Nothing
            If SQLCONN.state = ConnectionState.Open Then SQLCONN.Close()
            WriteErrorLog(ex.Message, True, "ModCommon", "GetDataTable", False)
        End Try
    End Function
    ''' <summary>
    ''' Fills a new DataTable through a data adapter of the chosen provider. Because the connection
    ''' is opened before Fill, the adapter leaves it open afterwards; on failure the query is
    ''' logged, the connection closed and Nothing returned.
    ''' </summary>
    Public Function GetDataTable(ByVal strQry As String, Optional ByVal trans As Object = Nothing) As DataTable
        Try
            Dim DataAdapter As Object
            Dim SQLCMD As Object
            If ModEncrypt.fndecript(CStr(common_connection.getLocalData("sqltype", "LOCAL")), "ENCRYPTION_KEY_PLACEHOLDER").ToString().ToLower() = "localdb" Then
                If SQLCONN.State = ConnectionState.[Closed] Then
                    SQLCONN.Open()
                End If
                SQLCMD = New OleDb.OleDbCommand(strQry, SQLCONN)
                DataAdapter = New OleDb.OleDbDataAdapter()
            Else
                If SQLCONN.State = ConnectionState.[Closed] Then
                    SQLCONN.Open()
                End If
                SQLCMD = New SqlClient.SqlCommand(strQry, SQLCONN)
                DataAdapter = New SQLCLIENT.SQLDATAADAPTER()
            End If

            If Not trans Is Nothing Then
                SQLCMD.transaction = trans
            End If
            Dim dt As New DataTable
            DataAdapter.SelectCommand = SQLCMD
            DataAdapter.Fill(dt)
            Return dt
        Catch ex As Exception
            log.Warn(strQry)
            log.Error(ex.Message)
            GetDataTable = Nothing
            SQLCONN.Close()
        End Try
    End Function

    ''' <summary>
    ''' Uses SqlClient whatever the sqltype setting says, so SQLCONN must be a SQL Server connection
    ''' here. The connection stays open for the returned reader, which the caller must close; on
    ''' failure Nothing is returned and the message comes back through errRes.
    ''' </summary>
    Public Function GetDatareader(ByVal strQry As String, Optional ByVal trans As Object = Nothing, Optional commandTimeout As Integer = 30, Optional ByRef errRes As String = "") As SqlClient.SqlDataReader
        Try
            If SQLCONN.State = ConnectionState.[Closed] Then
                SQLCONN.Open()
            End If
            Dim SQLCMD As Object
            SQLCMD = New SqlClient.SqlCommand(strQry, SQLCONN)
            If Not trans Is Nothing Then
                SQLCMD.transaction = trans
            End If
            SQLCMD.CommandTimeout = commandTimeout
            Return SQLCMD.ExecuteReader()
        Catch ex As Exception
            log.Warn(strQry)
            log.Error(ex.Message)
            errRes = ex.Message
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Waits for the process to exit and returns True, or with a TimeOutValue in milliseconds
    ''' returns whether it exited in time. Returns False when the file does not exist.
    ''' </summary>
    Public Function ShellAndWait(ByVal ExeFullPath As String, Optional ByVal TimeOutValue As Long = Nothing) As Boolean
        Try
            If System.IO.File.Exists(ExeFullPath) Then
                Dim psi As ProcessStartInfo = New ProcessStartInfo(ExeFullPath)
                psi.WindowStyle = ProcessWindowStyle.Hidden
                Using P As Process = Process.Start(psi)
                    ' The process is only waited for, not stopped: with TimeOutValue 5000, a
                    ' process still running after 5 seconds gives False and keeps running after
                    ' its handle is released.
                    If TimeOutValue > 0 Then Return P.WaitForExit(CInt(Math.Min(TimeOutValue, Integer.MaxValue)))
                    P.WaitForExit()
                End Using
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Puts a comma after each first-column value, so rows 1, 2 and 3 give "1,2,3,"; a null value
    ''' adds an empty entry, and no rows or a failed query give an empty string.
    ''' </summary>
    Public Function QryArrValues(ByVal Qry As String) As String
        QryArrValues = ""
        Dim dt As DataTable = GetDataTable(Qry)
        If dt Is Nothing Then Exit Function
        With dt
            For i As Integer = 0 To .Rows.Count - 1
                QryArrValues &= Convert.ToString(.Rows(i).Item(0)) & ","
            Next
        End With
    End Function
    ''' <summary>
    ''' Commands run on this connection while the transaction is pending must be given the returned
    ''' object as trans, as SqlClient rejects commands on such a connection that lack it.
    ''' </summary>
    Public Function BeginTransaction() As Object
        If SQLCONN.state = ConnectionState.Closed Then SQLCONN.open()
        Return SQLCONN.begintransaction
    End Function
    Function closeConnection() As Object
        If SQLCONN.state = ConnectionState.Open Then SQLCONN.close()
    End Function
    Public Sub CommitTransaction(ByRef TransactionObj As Object)
        TransactionObj.commit
    End Sub
    Public Sub RollbackTransaction(ByRef TransactionObj As Object)
        TransactionObj.rollback()
    End Sub
    ''' <summary>
    ''' Returns an empty command of the provider chosen from sqltype, already tied to SQLCONN; the
    ''' caller sets its text and parameters and must open the connection if it is closed.
    ''' </summary>
    Function getCommand() As Object
        Dim cmd As Object
        If ModEncrypt.fndecript(CStr(common_connection.getLocalData("sqltype", "LOCAL")), "ENCRYPTION_KEY_PLACEHOLDER").ToString().ToLower() = "localdb" Then
            cmd = New OleDb.OleDbCommand()
        Else
            cmd = New SQLCLIENT.SQLCOMMAND()
        End If
        cmd.Connection = SQLCONN
        Return cmd
    End Function

    Public Property DB() As String
        Set(vNewValue As String)
            ' Reconnection happens only when the name actually changes, so assigning the same name
            ' again keeps the current connection.
            If vNewValue <> DB Then
                _dbName = vNewValue
                common_connection.getConnection(DB, SQLCONN, False)
            End If
        End Set
        Get
            Return _dbName
        End Get
    End Property
End Class
