' Loads the business working-days table into an editable grid and writes every row back when the
' user saves. Load_data fills the shared tbl_days field and sets up the grid, which edits that
' table through data binding. Save_data then reads the same table and issues one UPDATE per row.
' Cancel closes without calling Save_data, so grid edits are never written.
Option Explicit On

Imports System.Windows.forms
Imports System.Data.SqlClient
Imports SolmeVo.modcommon

Public Class frmOptions

    ''' <summary>
    ''' Shared by Load_data and Save_data. The grid is bound to it, so edits made in the grid are
    ''' what Save_data sends to the database.
    ''' </summary>
    Dim tbl_days As DataTable

    Private Sub Load_data()

        ' The CASE turns day numbers 0 to 6 into names, so tbwh_Day 3 shows as Wednesday. The raw
        ' tbwh_Day is also selected, as the last column, so Save_data can key each UPDATE on it.
        tbl_days = db.GET_TABLE("SELECT   CASE " & _
        " WHEN tbwh_Day =0 THEN 'Sunday'" & _
        " WHEN tbwh_Day =1 THEN 'Monday' " & _
        " WHEN tbwh_Day =2 THEN 'Tuesday' " & _
        " WHEN tbwh_Day =3 THEN 'Wednesday' " & _
        " WHEN tbwh_Day =4 THEN 'Thursday' " & _
        " WHEN tbwh_Day =5 THEN 'Friday' " & _
        " WHEN tbwh_Day =6 THEN 'Saturday' " & _
        " end as Day_name " & _
        " ,tbwh_Working_status [Working day]" & _
        ",tbwh_Working_start_time as [Start time] " & _
        ",tbwh_Working_end_time [End time],tbwh_Day " & _
        " FROM tblBIZworkingdays ")

        With Me.UltraGrid1
            .DataSource = tbl_days
            .DisplayLayout.Reset()
            .DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.False
            .DisplayLayout.Bands(0).Override.CellAppearance.BorderAlpha = Infragistics.Win.Alpha.Transparent
            .DisplayLayout.Bands(0).Override.CellAppearance.BorderColor = Color.White
            .DisplayLayout.Bands(0).Override.RowAppearance.BorderColor = Color.White
            .DisplayLayout.Override.HotTrackCellAppearance.BackColor = Color.LightBlue

            .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False
            .DisplayLayout.Override.SelectedRowAppearance.BackColor = Color.LightBlue
            .DisplayLayout.Override.SelectedRowAppearance.ForeColor = Color.Black
            .DisplayLayout.Override.BorderStyleHeader = Infragistics.Win.UIElementBorderStyle.None

            ' Column indexes follow the SELECT order: 0 day name, 1 status, 2 start time, 3 end
            ' time, 4 tbwh_Day.
            .DisplayLayout.Bands(0).Columns(1).Style = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox
            .DisplayLayout.Bands(0).Columns(2).Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DateTimeNonNegative
            .DisplayLayout.Bands(0).Columns(3).Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DateTimeNonNegative
            .DisplayLayout.Bands(0).Columns(4).Hidden = True

            'to desable edit mode in this column
            .DisplayLayout.Bands(0).Columns(0).CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
            .DisplayLayout.Bands(0).Override.ColumnAutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.AllRowsInBand
            .UseOsThemes = Infragistics.Win.DefaultableBoolean.False
            .DisplayLayout.Bands(0).Override.HeaderAppearance.BackColor = Color.Aqua
            'set  UltraGrid  border
            .DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
            ' This assumes the query returned at least one row, because Rows(0) is indexed
            ' directly.
            .ActiveRow = .Rows(0)
            .ActiveCell = .ActiveRow.Cells(1)
            'init active cell
            .PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.EnterEditMode)
            ' The width covers the four visible columns plus 4 pixels. The hidden column 4 is left
            ' out.
            .Width = .DisplayLayout.Bands(0).Columns(0).Width + .DisplayLayout.Bands(0).Columns(1).Width + .DisplayLayout.Bands(0).Columns(2).Width + .DisplayLayout.Bands(0).Columns(3).Width + 4
            ' The height fits about eight rows, so 20-pixel rows give 20 * 8 - 4 = 156.
            .Height = (.Rows(0).Height * 8) - 4
        End With


    End Sub
    Sub Save_data()
        Dim sSTR As String
        ' Every row is updated, whether or not it changed.
        For Each drow As DataRow In tbl_days.Rows
            ' Single quotes in the time text are doubled before it is placed inside quoted SQL
            ' literals. The status value is inserted unquoted.
            sSTR = "UPDATE tblBIZworkingdays set tbwh_Working_status = " & drow("Working day").ToString & _
            ", tbwh_Working_start_time ='" & drow("Start time").ToString.Replace("'", "''") & "',tbwh_Working_end_time ='" & drow("end time").ToString.Replace("'", "''") & _
            "' WHERE tbwh_Day =" & drow("tbwh_Day").ToString
            db.Execute_statement(sSTR)
        Next
    End Sub
    Private Sub frmOptions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Load_data()
    End Sub

    Private Sub ubSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ubSave.Click
        ' Saving must finish before Close, because the data in tbl_days belongs to this form.
        Save_data()
        Close()
    End Sub

    Private Sub ubCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ubCancel.Click
        ' Closing here skips Save_data, so any grid edits stay unsaved.
        Close()
    End Sub

    Private Sub UltraGrid1_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles UltraGrid1.InitializeLayout

    End Sub
End Class
