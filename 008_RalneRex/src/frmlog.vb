' Shows the backup history kept in BackupLog.xml in an Infragistics grid and lets the user open a
' backup folder in Explorer. On load, each child of the BACKUPLOG root becomes a DataRow, listed
' last entry first. The status columns are recomputed from the folders on disk instead of being
' read from the file. The layout handler formats the date column and styles the primary path
' column, and every handler sends its exceptions to ADB.log through ErrorLogger instead of showing
' them.
Imports System.IO
Imports System.Xml
Imports Infragistics.Win.UltraWinGrid
Public Class frmlog
    Dim backupQuery As String

    Private Sub frmlog_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            Select Case e.KeyCode
                Case Keys.Escape
                    ' Escape closes and disposes the form; other keys are ignored.
                    Me.Close()
                    Me.Dispose()
            End Select
        Catch ex As Exception
            Call ErrorLogger("KeyDown", ex.Message, "ADB.log")
        End Try
    End Sub

    Private Sub frmlog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If FileIO.FileSystem.FileExists(AppPath & "\BackupLog.xml") = False Then
                CreateNewLogFile()
            End If

            ' Existence is checked again because CreateNewLogFile may still leave no file, in
            ' which case the else branch reports it.
            If FileIO.FileSystem.FileExists(AppPath & "\BackupLog.xml") = True Then
                Dim xmldoc As New XmlDocument()
                Dim xmlnode As XmlNodeList
                Dim i As Integer
                Dim size As Integer
                Dim blnFound As Boolean = False

                ' A zero line count means an empty file, and XmlDocument.Load throws on an empty
                ' document, so CreateNewLogFile is called before loading.
                size = File.ReadAllLines(AppPath & "\BackupLog.xml").Length

                If size = 0 Then
                    CreateNewLogFile()
                End If

                xmldoc.Load(AppPath & "\BackupLog.xml")

                Dim dt As New DataTable()
                dt.Columns.Add("Backup Type")
                ' Only this column is typed as DateTime, so the grid can format it as a date; all
                ' other columns hold strings.
                dt.Columns.Add("CreatedDate", GetType(System.DateTime))
                dt.Columns.Add("End Time")
                dt.Columns.Add("Primary Backup Path")
                dt.Columns.Add("Primary Backup Path Status")
                dt.Columns.Add("Secondary Backup Path")
                dt.Columns.Add("Secondary Backup Path Status")
                dt.Columns.Add("Start Time")

                xmlnode = xmldoc.SelectNodes("/BACKUPLOG")

                ' Walking the children backwards puts the last entry in the file in the first grid
                ' row.
                For i = xmlnode(0).ChildNodes.Count - 1 To 0 Step -1
                    Dim xn As XmlNode = xmlnode(0).ChildNodes(i)

                    Dim dr As DataRow
                    dr = dt.NewRow
                    ' Child positions are fixed: 0 date, 1 type, 2 start, 3 end, 4 primary path, 5
                    ' secondary path, 6 primary status, 7 secondary status. An entry with fewer
                    ' than eight children yields Nothing here and throws, which aborts the whole
                    ' load and leaves the grid unbound.
                    dr(0) = xn.ChildNodes(1).InnerText
                    ' The date must be day/month/four-digit year, and the "/" follows the current
                    ' culture's separator; any other form throws and stops the load.
                    dr(1) = Date.ParseExact(xn.ChildNodes(0).InnerText, "dd/MM/yyyy", Nothing)
                    dr(2) = xn.ChildNodes(3).InnerText
                    dr(3) = xn.ChildNodes(4).InnerText
                    dr(4) = xn.ChildNodes(6).InnerText
                    dr(5) = xn.ChildNodes(5).InnerText
                    dr(6) = xn.ChildNodes(7).InnerText
                    dr(7) = xn.ChildNodes(2).InnerText

                    ' The stored status is overwritten: an empty path gives NA, and a missing
                    ' folder gives Expired. A folder with fewer than three top-level files is also
                    ' Expired, so two files means Expired and three means Available.
                    If xn.ChildNodes(4).InnerText <> "" Then
                        If FileIO.FileSystem.DirectoryExists(xn.ChildNodes(4).InnerText) = True Then
                            Dim objNoofFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = _
                               FileIO.FileSystem.GetFiles(xn.ChildNodes(4).InnerText, _
                               Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, "*.*")


                            If objNoofFiles.Count >= 3 Then
                                dr(4) = "Available"
                            Else
                                dr(4) = "Expired"
                            End If
                        Else
                            dr(4) = "Expired"
                        End If
                    Else
                        dr(4) = "NA"
                    End If

                    ' The same rule applies to the secondary path, with the result written to
                    ' column 6.
                    If xn.ChildNodes(5).InnerText <> "" Then
                        If FileIO.FileSystem.DirectoryExists(xn.ChildNodes(5).InnerText) = True Then
                            Dim objNoofFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = _
                               FileIO.FileSystem.GetFiles(xn.ChildNodes(5).InnerText, _
                               Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, "*.*")

                            If objNoofFiles.Count >= 3 Then
                                dr(6) = "Available"
                            Else
                                dr(6) = "Expired"
                            End If
                        Else
                            dr(6) = "Expired"
                        End If
                    Else
                        dr(6) = "NA"
                    End If

                    dt.Rows.Add(dr)
                Next

                GrdLog.DataSource = dt
            Else
                MsgBox("Cant find log file", MsgBoxStyle.Critical, "SQL AUTO BACKUP")
            End If
        Catch ex As Exception
            Call ErrorLogger("Load", ex.Message, "ADB.log")
        End Try
    End Sub

    Private Sub GrdLog_ClickCell(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.ClickCellEventArgs) Handles GrdLog.ClickCell
        Try
            Dim str As String = e.Cell.Value.ToString()

            ' A path opens only when the status in the same row is Available, so Expired or NA
            ' folders are never passed to Explorer.
            If e.Cell.Column.ToString = "Primary Backup Path" Then
                If e.Cell.Row.GetCellValue("Primary Backup Path Status").ToString() = "Available" Then
                    Process.Start("explorer.exe", str)
                End If
            End If

            If e.Cell.Column.ToString = "Secondary Backup Path" Then
                If e.Cell.Row.GetCellValue("Secondary Backup Path Status").ToString() = "Available" Then
                    Process.Start("explorer.exe", str)
                End If
            End If
        Catch ex As Exception
            Call ErrorLogger("ClickCell", ex.Message, "ADB.log")
        End Try
    End Sub

    Private Sub GrdLog_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles GrdLog.InitializeLayout
        Try
            Call FormatGridLayout(GrdLog, True, False, True)
            ' Column indexes follow the order of the Columns.Add calls in Load: 1 is CreatedDate
            ' and 3 is Primary Backup Path, so reordering those calls shifts this styling.
            GrdLog.DisplayLayout.Bands(0).Columns(1).Style = ColumnStyle.Date
            GrdLog.DisplayLayout.Bands(0).Columns(1).Format = "dd/MM/yyyy"
            e.Layout.Bands(0).Columns(3).CellAppearance.ForeColor = Color.Blue
            e.Layout.Bands(0).Columns(3).CellAppearance.FontData.Underline = Infragistics.Win.DefaultableBoolean.True
        Catch ex As Exception
            Call ErrorLogger("InititalizeLayout", ex.Message, "ADB.log")
        End Try
    End Sub
End Class
