''' <summary>
''' The connection of this part (013's classConnection) and the names the adapter and its export form share
''' (clsSQLExcelAdapter.vb imports them from here).
''' </summary>
Friend Class classConnection
    Inherits post_data_layer.classConnection

    Public Shared OrgQryStr, ExcelfileName, ExcelSheetName, tempSheetName As String
    Public Shared dbname, compileShortName, baseProdName, delimiter, ExportType As String
    Public Shared conobj As classConnection
    ''' <summary>Set by frmMain when the export fails.</summary>
    Public Shared errorflg As Boolean
    ''' <summary>The outcome of the last ExecuteQry, which the adapter reads after each call.</summary>
    Public Shared errflg As Boolean
    Public Shared errdesc As String

    Public Sub New(ByVal db As String)
        MyBase.New(db)
    End Sub

    ''' <summary>013's ExecuteQry (which logs the failure), reporting it in errflg/errdesc instead of throwing.</summary>
    Public Shadows Sub ExecuteQry(ByVal strQry As String, Optional boolClosecon As Boolean = True, Optional ByRef trans As Object = Nothing, Optional commandTimeout As Integer = 30)
        errflg = False
        errdesc = ""
        Try
            MyBase.ExecuteQry(strQry, boolClosecon, trans, commandTimeout)
        Catch ex As Exception
            errflg = True
            errdesc = ex.Message
        End Try
    End Sub
End Class
