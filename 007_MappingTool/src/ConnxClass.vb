' Opens and holds one shared OleDb connection and runs SQL text against it, handing back a live
' reader, a single value, a filled DataTable or an affected-row count. ConnectToMIT must run
' first, because every other method uses the module-level con. GetDataTable closes the connection
' after each call. GetValueFromTbl and insertDataIntoTable reopen it when it is not open, but
' getDataFromTable does not. Failures go through WriteLog, which appends to a text file beside the
' executable.
Imports System.Data.OleDb
Public Module ConnxClass
    Dim strProvider As String
    Public con As OleDbConnection
    Dim dr As OleDbDataReader
    Public Sub ConnectToMIT(constring As String)
        strProvider = constring
        ' If the open fails, the error is logged and the whole process exits with code 0, so
        ' callers never get back a half-open connection.
        Try
            con = New OleDbConnection(strProvider)
            con.Open()
        Catch ex As Exception
            MsgBox("Could not load database!", MsgBoxStyle.Critical)
            WriteLog("E", "Could not load database ray_migration" + vbNewLine + ex.Message, "ConnxClass", "Constructor")
            Environment.Exit(0)
        End Try

    End Sub
    ''' <summary>
    ''' The reader is returned still open and its owner is the caller, who must close it; it also
    ''' needs con to be open already.
    ''' </summary>
    Public Function getDataFromTable(sql As String) As OleDbDataReader
        Try
            Dim cmd As New OleDbCommand(sql, con)
            cmd.CommandType = CommandType.Text
            dr = cmd.ExecuteReader()

            If Not dr Is Nothing Then
                Return dr
            End If
        Catch ex As Exception
            WriteLog("E", ex.Message, "ConnxClass", "getDataFromTable")
            MsgBox(ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns column 0 of the first row as text. It returns "" when there are no rows, when that
    ''' value is DBNull, or when an error occurs.
    ''' </summary>
    Public Function GetValueFromTbl(sql As String) As String
        Try
            If con.State <> ConnectionState.Open Then
                con.Open()
            End If
            Dim cmd As New OleDbCommand(sql, con)

            cmd.CommandType = CommandType.Text

            dr = cmd.ExecuteReader()
            ' Using disposes the reader even though the loop returns on its first row.
            Using dr
                Do While dr.Read
                    Return dr.Item(0).ToString()
                Loop
            End Using
        Catch ex As Exception
            WriteLog("E", ex.Message, "ConnxClass", "GetValueFromTbl")
            MsgBox(ex.Message)
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' When Conn is omitted the shared con is used, and it is closed once the rows are loaded, so
    ''' later callers must reopen it.
    ''' </summary>
    Public Function GetDataTable(strQry As String, Optional Conn As OleDbConnection = Nothing) As DataTable
        Dim cmd As OleDbCommand
        Dim dtr As OleDbDataReader
        Dim dt As DataTable

        Try
            If Conn Is Nothing Then Conn = con
            If Conn.State = ConnectionState.Closed Then Conn.Open()
            cmd = New OleDbCommand(strQry, Conn)
            dtr = cmd.ExecuteReader()
            dt = New DataTable
            dt.Load(dtr)
            GetDataTable = dt
            Conn.Close()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            WriteLog("E", ex.Message, "clsConnection", "GetDataTable Function")
            End
            GetDataTable = Nothing
            Conn.Close()
        Finally
            cmd = Nothing
            dt = Nothing
            dtr = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns ExecuteNonQuery's row count, or -1 when the command throws; callers such as the
    ''' relation delete treat only a result above 0 as success.
    ''' </summary>
    Public Function insertDataIntoTable(sql As String) As Integer
        Try
            If con.State <> ConnectionState.Open Then
                con.Open()
            End If
            Using cmd As New OleDbCommand(sql, con)
                Return cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            WriteLog("E", ex.Message, "ConnxClass", "insertDataIntoTable")
            Return -1
        End Try

    End Function
    ''' <summary>
    ''' con is set to Nothing whether or not Close succeeds, so ConnectToMIT must run again before
    ''' any further query.
    ''' </summary>
    Public Function closeCon() As Boolean
        Try
            con.Close()
            Return True
        Catch ex As Exception
            WriteLog("I", ex.Message, "ConnxClass", "closeCon")
            Return False
        Finally
            con = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Type "I" writes a timestamp and the bare message; any other type writes a dashed block
    ''' naming the form or class and the procedure. The file is opened in append mode each time.
    ''' </summary>
    Public Sub WriteLog(type As String, Msg As String, Optional FormName As String = "", Optional ProcedureName As String = "")
        Dim str As String = ""
        Dim sw As New System.IO.StreamWriter(My.Application.Info.DirectoryPath + "\MappingTool_log.txt", True)
        If type = "I" Then
            ' hh with tt gives a 12-hour clock with an AM/PM marker.
            sw.WriteLine(Now.ToString("dd/MM/yyy hh:mm:ss tt"))
            sw.WriteLine("***" & Msg)
            sw.WriteLine()
        Else
            sw.WriteLine("----------------------------------------------------")
            sw.WriteLine(Now.ToString("dd/MM/yyy hh:mm:ss tt"))
            str = "Form \ Class Name :" & FormName & vbNewLine & _
                    "Procedure Name :" & ProcedureName & vbNewLine & _
                    "Error message  :" & Msg
            sw.WriteLine(str)
            sw.WriteLine("----------------------------------------------------")
        End If

        sw.Close()
    End Sub

End Module
