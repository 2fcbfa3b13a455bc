' Shows a checkbox grid bound to a shared Search_Filter table and hands the codes of the checked
' rows back through Search_Filter. On Load the return values are cleared. When the requested table
' name is "ASSEMBLY", Load_Resources binds and styles the grid before focus moves to the filter
' row. The key handlers move focus between the filter row and the data rows and toggle the Chk
' cell, with blnEnterLeftFilterRow carrying state from KeyDown to KeyUp. OK collects the checked
' codes into Search_Filter._Return_Name and closes the form.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid

Public Class frmmultiSelect
    Dim tbl_cat As DataTable
    ''' <summary>
    ''' KeyDown sets this when Enter moves focus out of the filter row, so that KeyUp for the same
    ''' Enter press is ignored instead of toggling the Chk cell of the row just reached.
    ''' </summary>
    Dim blnEnterLeftFilterRow As Boolean

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Search_Filter._datatable must hold Chk, Code and Description columns, because each is looked
    ''' up by name below. DataSource is set before Set_CommonGrdi_settings because that routine
    ''' reaches the Description column. Rows(0) is activated at the end, so the table needs at least
    ''' one row.
    ''' </summary>
    Public Sub Load_Resources()
        With grdSeaarch
            tbl_cat = Search_Filter._datatable
            .DataSource = tbl_cat
            Set_CommonGrdi_settings()
            Search_Filter._Search_Code_Field = "Code"
            Search_Filter._Search_Name_Field = "Description"
            Search_Filter._Search_table_name = "Resource"
            Search_Filter._Return_Name = ""
            Search_Filter._Return_Code = 0

            .DisplayLayout.Bands(0).Columns("Chk").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox
            .DisplayLayout.Bands(0).Columns("Chk").Header.CheckBoxVisibility = HeaderCheckBoxVisibility.Always
            .DisplayLayout.Bands(0).Columns("Code").Hidden = True
            .DisplayLayout.Bands(0).Columns("Description").Width = 350
            .DisplayLayout.Bands(0).Columns("Chk").Width = 25
            .DisplayLayout.Bands(0).Columns("Description").CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText

            .Rows(0).Activate()
            .Rows(0).Cells(0).Activate()
        End With
    End Sub
    ''' <summary>
    ''' Each time the form is activated, focus returns to the first row of the visible block.
    ''' </summary>
    Private Sub frmMultiselect_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        grdSeaarch.PerformAction(UltraWinGrid.UltraGridAction.FirstRowInBlock, False, False)
    End Sub
    ''' <summary>
    ''' Escape closes without running UnloadMe, so _Return_Name keeps the empty value set in Load.
    ''' </summary>
    Private Sub frmMultiselect_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If Not e.KeyCode = Keys.Escape Then Exit Sub
        Me.Close()
    End Sub

    Private Sub frmMultiselect_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        db.DB_CONNECT()

        Search_Filter._Return_Code = 0
        Search_Filter._Return_Name = ""


        ' Only the "ASSEMBLY" name loads and styles the grid here.
        Select Case Search_Filter._Search_table_name
            Case "ASSEMBLY"
                Call Load_Resources()
        End Select
        With grdSeaarch
            .Rows.FilterRow.Cells(1).Activate()
            .PerformAction(UltraWinGrid.UltraGridAction.FirstRowInBlock, False, False)
        End With

    End Sub
    ''' <summary>
    ''' Applies the shared look: horizontal scrolling only, empty rows filling the grid, white cell
    ''' borders, 10 point Verdana and a row height of 30.
    ''' </summary>
    Sub Set_CommonGrdi_settings()
        With grdSeaarch
            .DisplayLayout.Scrollbars = Infragistics.Win.UltraWinGrid.Scrollbars.Horizontal
            .DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
            .DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
            .DisplayLayout.EmptyRowSettings.ShowEmptyRows = True
            .DisplayLayout.EmptyRowSettings.Style = Infragistics.Win.UltraWinGrid.EmptyRowStyle.AlignWithDataRows
            .DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn
            .DisplayLayout.Bands(0).Override.CellAppearance.BorderAlpha = Infragistics.Win.Alpha.UseAlphaLevel
            .DisplayLayout.Bands(0).Override.CellAppearance.BorderColor = Color.White
            .DisplayLayout.Bands(0).Override.RowAppearance.BorderColor = Color.White
            .DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Default
            .DisplayLayout.Override.BorderStyleHeader = Infragistics.Win.UIElementBorderStyle.Solid
            .UseOsThemes = Infragistics.Win.DefaultableBoolean.False
            .DisplayLayout.Bands(0).Override.HeaderAppearance.BackColor = Color.Aqua
            .DisplayLayout.Override.HotTrackRowAppearance.BackColor = Color.WhiteSmoke
            .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False
            .DisplayLayout.Override.SelectedRowAppearance.BackColor = Color.LightBlue
            .DisplayLayout.Override.SelectedRowAppearance.ForeColor = Color.Black
            .DisplayLayout.Bands(0).Override.ColumnAutoSizeMode = ColumnAutoSizeMode.AllRowsInBand
            .PerformAction(UltraWinGrid.UltraGridAction.FirstRowInBlock, False, False)
            .DisplayLayout.Bands(0).Override.CellAppearance.FontData.Name = "Verdana"
            .DisplayLayout.Bands(0).Override.CellAppearance.FontData.SizeInPoints = 10
            .DisplayLayout.Bands(0).Override.CellAppearance.FontData.Bold = DefaultableBoolean.False
            .DisplayLayout.Bands(0).Override.FilterCellAppearance.BorderAlpha = Infragistics.Win.Alpha.Default
            .DisplayLayout.Bands(0).Override.FilterCellAppearance.BorderColor = Color.Black
            .DisplayLayout.Override.DefaultRowHeight = 30
            .DisplayLayout.Bands(0).Columns("Description").Header.CheckBoxVisibility = HeaderCheckBoxVisibility.WhenUsingCheckEditor
        End With
    End Sub

    Private Sub grdSeaarch_DoubleClickCell(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickCellEventArgs) Handles grdSeaarch.DoubleClickCell

    End Sub

    ''' <summary>
    ''' While the filter row is active, Down or Enter turns the filter row off and moves to the cell
    ''' below. Marking the event handled stops the grid from also processing the key.
    ''' </summary>
    Private Sub grdSeaarch_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdSeaarch.KeyDown
        With grdSeaarch
            If .Rows.FilterRow.Activated Then
                Select Case e.KeyValue
                    Case Keys.Down, Keys.Enter
                        .PerformAction(UltraWinGrid.UltraGridAction.ToggleFilterRowOff)
                        .PerformAction(UltraWinGrid.UltraGridAction.BelowFromCell)
                        e.Handled = True
                        blnEnterLeftFilterRow = (e.KeyCode = Keys.Enter)
                    Case Else

                End Select
            End If
        End With
    End Sub

    ''' <summary>
    ''' Runs after KeyDown. For example, Enter in the filter row sets the flag in KeyDown, so here
    ''' the flag is only cleared. A second Enter on a data row then toggles Chk.
    ''' </summary>
    Private Sub grdSeaarch_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdSeaarch.KeyUp
        If e.KeyCode = Keys.Enter AndAlso blnEnterLeftFilterRow Then
            blnEnterLeftFilterRow = False
            Exit Sub
        End If
        With grdSeaarch
            ' If the filter row is still active after the key, the first data row is activated
            ' directly.
            If (e.KeyCode = Keys.Down Or e.KeyCode = Keys.Enter) And .Rows.FilterRow.Activated Then
                e.SuppressKeyPress = True
                .Rows.FilterRow.Activate()
                .Rows(0).Cells(1).Activate()
                .Rows(0).Activate()
            ElseIf e.KeyCode = Keys.Space Or e.KeyCode = Keys.Enter Then
                ' Flips Chk between 1 and 0, and any value other than 1 becomes 1.
                .ActiveRow.Cells("Chk").Value = IIf(.ActiveRow.Cells("Chk").Value = 1, 0, 1)
            End If
        End With
    End Sub

    Private Sub grdSeaarch_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdSeaarch.Resize

    End Sub

    Private Sub grdSeaarch_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles grdSeaarch.InitializeLayout

    End Sub

    ''' <summary>
    ''' Any resize puts the form back at Left 300, Top 100.
    ''' </summary>
    Private Sub frmMultiselect_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Me.Top = 100
        Me.Left = 300

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        UnloadMe()
    End Sub
    ''' <summary>
    ''' Appends Val of each checked row's Code to _Return_Name, with commas between entries, so
    ''' checked codes 4 and 9 give "4,9". The comma is skipped only while the string is still empty,
    ''' which relies on Load having cleared it.
    ''' </summary>
    Public Sub UnloadMe()
        For Each mrow As UltraWinGrid.UltraGridRow In grdSeaarch.Rows
            If Val(mrow.Cells("Chk").Value) = 1 Then
                Search_Filter._Return_Name = Search_Filter._Return_Name & IIf(Search_Filter._Return_Name = "", "", ",") & Val(mrow.Cells("Code").Value)
            End If
        Next
        Me.Close()
    End Sub

End Class
