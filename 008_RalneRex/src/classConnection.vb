' Wraps one SQL Server connection, opened in the constructor for the named database, and runs SQL
' text through it to get scalars, non-queries and DataTables. Each query method reopens the
' connection when it finds it closed, so a failed open in the constructor or an earlier close is
' recovered on the next call. GetValueFromTbl, ExecuteQry and GetDataTable loop on SqlException
' for as long as handleSqlException returns True, while ExecuteQryUHE tries only once. Failures
' are written to ADB.log through ErrorLogger, and ShellAndWait runs an external program alongside
' the data calls.
Imports System.Data.SqlClient

Public Class classConnection
    Friend conn As SqlClient.SqlConnection
#Region "API Declarations"
    Public Declare Function GetExitCodeProcess Lib "kernel32" (ByVal hProcess As Long, ByVal lpExitCode As Long) As Long
    Const PROCESS_QUERY_INFORMATION = &H400
#End Region
    ''' <summary>
    ''' Only a SqlException from the open is caught and logged. conn is still assigned, so the
    ''' instance survives in the Closed state and later calls try to open it again.
    ''' </summary>
    Sub New(ByVal databaseName As String)
        Try
            conn = New SqlConnection
            conn.ConnectionString = common_connection.getConnectionString(databaseName, "VB.NET")
            conn.Open()
        Catch ex As SqlException
            ErrorLogger("classConnection constructor", ex.Message, "ADB.log")
        End Try

    End Sub

    ''' <summary>
    ''' Returns the first column of the first row, or Nothing when the query yields no rows. With
    ''' boolClosecon False the connection stays open for the next call. A retry after a SqlException
    ''' repeats the whole open, execute and close step.
    ''' </summary>
    Public Function GetValueFromTbl(ByVal strQry As String, Optional ByVal boolClosecon As Boolean = True) As Object
        ' Because this Static local sits in an instance method, the retry counter persists per
        ' instance across calls. It is handed to handleSqlException on each SQL failure and reset
        ' to 0 only when retrying is given up.
        Static cnt As Integer = 0
        Dim sqlcmd As SqlCommand
        Dim objvalReturned As Object
        objvalReturned = Nothing
        Do
            Try
                If conn.State = ConnectionState.Closed Then
                    conn.Open()
                End If
                sqlcmd = New SqlCommand(strQry, conn)
                objvalReturned = sqlcmd.ExecuteScalar()
                If boolClosecon = True Then
                    conn.Close()
                End If
                Exit Do
            Catch exSqlException As SqlException
                If handleSqlException(exSqlException, cnt) Then
                    Continue Do
                Else
                    ErrorLogger("GetValueFromTbl", exSqlException.Message & vbNewLine & strQry, "ADB.log")
                    cnt = 0
                    Throw exSqlException
                End If
            Catch exc As Exception
                ErrorLogger("GetValueFromTbl", exc.Message & vbNewLine & strQry, "ADB.log")
                Throw exc
            Finally
                sqlcmd = Nothing
            End Try
        Loop
        Return objvalReturned
    End Function

    ''' <summary>
    ''' Uses the same retry loop as GetValueFromTbl, but a non-SQL exception also resets the counter
    ''' before it is rethrown.
    ''' </summary>
    Public Sub ExecuteQry(ByVal strQry As String, Optional ByVal boolClosecon As Boolean = True)
        Static cnt As Integer = 0
        Dim sqlcmd As New SqlCommand
        Do
            Try
                If conn.State = ConnectionState.Closed Then
                    conn.Open()
                End If
                sqlcmd = New SqlCommand(strQry, conn)
                sqlcmd.ExecuteNonQuery()
                If boolClosecon = True Then
                    conn.Close()
                End If
                Exit Do
            Catch exSqlException As SqlException
                If handleSqlException(exSqlException, cnt) Then Continue Do
                ErrorLogger("ExecuteQry", exSqlException.Message & vbNewLine & strQry, "ADB.log")
                cnt = 0
                Throw exSqlException
            Catch exc As Exception
                cnt = 0
                ErrorLogger("ExecuteQry", exc.Message & vbNewLine & strQry, "ADB.log")
                Throw exc
            Finally
                sqlcmd = Nothing
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Runs the statement once with no retry loop, so any SqlException goes straight to the log and
    ''' then to the caller.
    ''' </summary>
    Public Sub ExecuteQryUHE(ByVal strQry As String, Optional ByVal boolClosecon As Boolean = True)
        Dim sqlcmd As SqlCommand
        Try
            If conn.State = ConnectionState.Closed Then
                conn.Open()
            End If
            sqlcmd = New SqlCommand(strQry, conn)
            sqlcmd.ExecuteNonQuery()
            If boolClosecon = True Then
                conn.Close()
            End If
        Catch exc As Exception
            ErrorLogger("ExecuteQryUHE", exc.Message & vbNewLine & strQry, "ADB.log")
            Throw exc
        Finally
            sqlcmd = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Wraps GetDataTable's result in a DataView, so the retries and the connection close come from
    ''' that method.
    ''' </summary>
    Public Function GetDataView(ByVal strQry As String, Optional ByVal Conn As SqlConnection = Nothing) As DataView
        Try
            Return New DataView(GetDataTable(strQry))
        Catch exc As Exception
            ErrorLogger("GetDataView", exc.Message, "ADB.log")
            Throw exc
        End Try
    End Function

    ''' <summary>
    ''' Loads the full result into a DataTable and closes the connection before returning, whatever
    ''' state the connection was in before. Unlike the other query methods, it has no option to keep
    ''' the connection open.
    ''' </summary>
    Public Function GetDataTable(ByVal strQry As String) As DataTable
        Static cnt As Integer = 0
        Do
            Try
                If conn.State = ConnectionState.Closed Then
                    conn.Open()
                End If

                Using sqlcmd As New SqlCommand(strQry, conn)
                    Using sdr As SqlDataReader = sqlcmd.ExecuteReader()
                        Dim dt As New DataTable
                        dt.Load(sdr)
                        conn.Close()
                        Return dt
                    End Using
                End Using
            Catch exSqlException As SqlException
                If handleSqlException(exSqlException, cnt) Then
                    Continue Do
                Else
                    ErrorLogger("GetDatatable", exSqlException.Message & vbNewLine & strQry, "ADB.log")
                    cnt = 0
                    Throw exSqlException
                End If
            Catch exc As Exception
                ErrorLogger("GetDataTable", exc.Message & vbNewLine & strQry, "ADB.log")
                Throw exc
            End Try
        Loop
    End Function

    Public Sub Disconnect()
        Try
            If conn.State <> ConnectionState.Open Then
                conn.Close()
            End If
        Catch exc As Exception
            ErrorLogger("Disconnect", exc.Message, "ADB.log")
            Throw exc
        Finally
            conn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when the file does not exist or no process was started, because the return
    ''' value is then never assigned. A timeout such as 5000 waits up to five seconds and returns
    ''' False if the program is still running. Values above Integer.MaxValue are clamped to it.
    ''' </summary>
    Public Function ShellAndWait(ByVal ExeFullPath As String, Optional ByVal TimeOutValue As Long = 0) As Boolean

        Try
            If System.IO.File.Exists(ExeFullPath) Then
                ' A path that does not exist is skipped without error. The call waits for the
                ' hidden process to exit, or for TimeOutValue milliseconds when one is given.
                Dim startinfo As New System.Diagnostics.ProcessStartInfo(ExeFullPath)
                startinfo.WindowStyle = ProcessWindowStyle.Hidden
                Using proc As System.Diagnostics.Process = System.Diagnostics.Process.Start(startinfo)
                    If proc IsNot Nothing Then
                        If TimeOutValue > 0 Then
                            ShellAndWait = proc.WaitForExit(CInt(Math.Min(TimeOutValue, Integer.MaxValue)))
                        Else
                            proc.WaitForExit()
                            ShellAndWait = True
                        End If
                    End If
                End Using
            End If
        Catch ex As Exception
            ErrorLogger("ShellAndWait", ex.Message, "ADB.log")
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Joins the first column of every row as text, with a comma after each, so rows A and B give
    ''' "A,B," and an empty result gives an empty string. DBNull becomes an empty item through
    ''' Convert.ToString.
    ''' </summary>
    Public Function QryArrValues(ByVal Qry As String) As String
        Try
            Dim RetVal As String
            RetVal = ""

            Dim dtTmp As DataTable
            dtTmp = GetDataTable(Qry)

            Dim i As Integer

            For i = 0 To dtTmp.Rows.Count - 1
                RetVal = RetVal & Convert.ToString(dtTmp.Rows(i).Item(0)) & ","
            Next

            Return RetVal
        Catch ex As Exception
            ' The exception is logged and not rethrown, so the function then returns Nothing.
            ErrorLogger("QryArrValues", ex.Message, "ADB.log")
        End Try
    End Function


End Class
