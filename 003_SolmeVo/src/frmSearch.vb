' A lookup dialog that fills one grid with customers, a fixed list of statuses or resources, lets
' the user filter and pick a row, and hands the pick back through the shared Search_Filter object.
' Before the form loads, the caller sets Search_Filter._Search_table_name, and frmSearch_Load uses
' it to choose a loader. Each loader binds a DataTable to grdSeaarch, applies the common look from
' Set_CommonGrdi_settings, hides the code column and puts focus in the filter row. A double click
' or Enter on a data row copies the columns named in Search_Filter into _Return_Code and
' _Return_Name and closes the form, while Escape closes it with the values reset at load.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinEditors
Public Class frmSearch
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "
    ''' <summary>
    ''' Table currently bound to the grid; the selection handlers check its row count before they
    ''' read the active row.
    ''' </summary>
    Private tbl_cat As DataTable
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
    ''' <summary>
    ''' Shows a table prepared elsewhere in Search_Filter._datatable, which must have Code and Name
    ''' columns and at least one row, since the first row is activated without a count check. It
    ''' also points the code and name return fields at those columns.
    ''' </summary>
    Public Sub Load_Resources()

        tbl_cat = Search_Filter._datatable
        grdSeaarch.DataSource = tbl_cat
        Set_CommonGrdi_settings()
        Search_Filter._Search_Code_Field = "Code"
        Search_Filter._Search_Name_Field = "Name"
        Search_Filter._Search_table_name = "Resource"
        grdSeaarch.DisplayLayout.Bands(0).Columns("Code").Hidden = True
        grdSeaarch.DisplayLayout.Bands(0).Columns("Name").Width = 350
        grdSeaarch.DisplayLayout.Bands(0).Columns("Name").CellClickAction = CellClickAction.Edit
        grdSeaarch.Rows(0).Activate()
        grdSeaarch.Rows(0).Cells(0).Activate()

        ' Focus goes to the filter cell of the second column, the visible Name column, so the user
        ' can type a filter at once.
        grdSeaarch.DisplayLayout.Rows.FilterRow.Cells(1).Activate()
        grdSeaarch.PerformAction(UltraGridAction.FirstColInGroup, False, False)
        Me.Text = "Available Resources"

    End Sub
#End Region
    ''' <summary>
    ''' Reads all customers sorted by name; the aliases Code, Name, Phone1 and Phone2 are the column
    ''' keys that SetGridLayout_Search relies on.
    ''' </summary>
    Public Sub Load_Customers()
        tbl_cat = db.GET_TABLE("SELECT " & _
                               "MCM_CUST_CODE Code," & _
                               "MCM_CUST_NAME Name," & _
                               "MCM_PHONE1 Phone1," & _
                               "MCM_PHONE2 Phone2 " & _
                               "FROM MED_CUSTOMER_MAST " & _
                               "ORDER BY MCM_CUST_NAME")
        ' With no customers the grid stays unbound, so SetGridLayout_Search, called next from
        ' frmSearch_Load, finds zero rows and closes the form.
        If tbl_cat.Rows.Count = 0 Then Exit Sub
        With grdSeaarch
            .DataSource = tbl_cat
            .Rows(0).Activate()
            .Rows(0).Cells(0).Activate()
        End With

    End Sub
    '-------------------------------------------------------------------------------
    Private Sub frmSearch_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Each time the form is activated, the active cell returns to the first column of its
        ' group.
        grdSeaarch.PerformAction(UltraGridAction.FirstColInGroup, False, False)
    End Sub
    '-------------------------------------------------------------------------------
    Private Sub frmSearch_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub
    '----------------------------------------------------------------------------
    Private Sub frmSearch_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Opens the database before any loader calls db.GET_TABLE.
        db.DB_CONNECT()
        ' Resetting the return values means a form closed without a selection reports code 0 and
        ' an empty name.
        Search_Filter._Return_Code = 0
        Search_Filter._Return_Name = ""


        ' The case labels are matched exactly, so the caller must set the table name in these
        ' upper-case forms.
        Select Case Search_Filter._Search_table_name
            Case "CUSTOMER"
                Load_Customers()
                Set_CommonGrdi_settings()
                SetGridLayout_Search()

            Case "STATUS"
                Load_Status()

            Case "RESOURCE"
                Load_Resources()

        End Select
    End Sub
    '-----------------------------------------------------------------------------
    Public Sub Load_Status()
        ' Builds a fixed five-row table in SQL instead of reading a stored table; Status and
        ' APP_Status hold the same text, one hidden as the code and one shown.
        tbl_cat = db.GET_TABLE("SELECT 'Pending' as Status, 'Pending' as APP_Status" & _
                               " UNION ALL SELECT 'Confirmed' as Status, 'Confirmed' as APP_Status" & _
                               " UNION ALL SELECT 'Check in' as Status, 'Check in' as APP_Status" & _
                               " UNION ALL SELECT 'Cancel' as Status, 'Cancel' as APP_Status" & _
                               " UNION ALL SELECT 'Completed' as Status ,'Completed' as APP_Status ")


        With grdSeaarch
            .DataSource = tbl_cat
            Set_CommonGrdi_settings()

            ' Both return fields point at Status; its text is not numeric, so Val gives 0 for
            ' _Return_Code and the chosen status arrives in _Return_Name.
            Search_Filter._Search_Code_Field = "Status"
            Search_Filter._Search_Name_Field = "Status"
            Search_Filter._Search_table_name = "STATUS"

            .DisplayLayout.Bands(0).Columns("Status").Hidden = True
            .DisplayLayout.Bands(0).Columns("APP_Status").Width = 350


            .DisplayLayout.Bands(0).Columns("APP_Status").CellClickAction = CellClickAction.Edit

            .DisplayLayout.Rows.FilterRow.Cells(1).Activate()
            .PerformAction(UltraGridAction.FirstColInGroup, False, False)

            .Rows(0).Activate()
            .Rows(0).Cells(0).Activate()

        End With

    End Sub
    '------------------------------------------------------------------------------
    Sub Set_CommonGrdi_settings()
        ' Shared styling: the grid is read-only, empty rows fill the space below the data, the
        ' last column stretches to the grid width, and columns auto-size over all rows in the
        ' band.
        With grdSeaarch
            .DisplayLayout.Scrollbars = Scrollbars.Horizontal
            .DisplayLayout.ScrollStyle = ScrollStyle.Immediate
            .DisplayLayout.ScrollBounds = ScrollBounds.ScrollToFill

            .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.False
            .DisplayLayout.EmptyRowSettings.ShowEmptyRows = True
            .DisplayLayout.EmptyRowSettings.Style = EmptyRowStyle.AlignWithDataRows
            .DisplayLayout.AutoFitStyle = AutoFitStyle.ExtendLastColumn

            .DisplayLayout.Bands(0).Override.CellAppearance.BorderAlpha = Alpha.UseAlphaLevel
            .DisplayLayout.Bands(0).Override.CellAppearance.BorderColor = Color.White
            .DisplayLayout.Bands(0).Override.RowAppearance.BorderColor = Color.White

            .DisplayLayout.BorderStyle = UIElementBorderStyle.Default
            .DisplayLayout.Override.BorderStyleHeader = UIElementBorderStyle.Solid
            .UseOsThemes = Infragistics.Win.DefaultableBoolean.False
            .DisplayLayout.Bands(0).Override.HeaderAppearance.BackColor = Color.Aqua
            .DisplayLayout.Override.HotTrackRowAppearance.BackColor = Color.WhiteSmoke
            .DisplayLayout.Override.RowSelectors = DefaultableBoolean.False
            .DisplayLayout.Override.SelectedRowAppearance.BackColor = Color.LightBlue
            .DisplayLayout.Override.SelectedRowAppearance.ForeColor = Color.Black
            .DisplayLayout.Bands(0).Override.ColumnAutoSizeMode = ColumnAutoSizeMode.AllRowsInBand
            .PerformAction(UltraGridAction.FirstColInGroup, False, False)
            .DisplayLayout.Bands(0).Override.CellAppearance.FontData.Name = "Verdana"
            .DisplayLayout.Bands(0).Override.CellAppearance.FontData.SizeInPoints = 10
            .DisplayLayout.Bands(0).Override.CellAppearance.FontData.Bold = DefaultableBoolean.False
            .DisplayLayout.Bands(0).Override.FilterCellAppearance.BorderAlpha = Alpha.Default
            .DisplayLayout.Bands(0).Override.FilterCellAppearance.BorderColor = Color.Black
            '-------------------------------------------------------
            .DisplayLayout.Override.DefaultRowHeight = 30
            '------------------------------------------------------

        End With

    End Sub
    '-------------------------------------------------------------------------------------
    Public Sub SetGridLayout_Search()
        With grdSeaarch
            ' Closing here handles an empty customer list, where the Code, Name and phone column
            ' keys would not exist to lay out.
            If .Rows.Count > 0 Then
                '------Customer
                .DisplayLayout.Bands(0).Columns("Code").Hidden = True
                .DisplayLayout.Bands(0).Columns("Name").Width = 350
                .DisplayLayout.Bands(0).Columns("Phone1").Width = 100
                .DisplayLayout.Bands(0).Columns("Phone2").Width = 80

                .DisplayLayout.Bands(0).Columns("Name").CellClickAction = CellClickAction.Edit
                .DisplayLayout.Bands(0).Columns("Phone1").CellClickAction = CellClickAction.Edit
                .DisplayLayout.Bands(0).Columns("Phone2").CellClickAction = CellClickAction.Edit

                grdSeaarch.DisplayLayout.Rows.FilterRow.Cells(1).Activate()
                grdSeaarch.PerformAction(UltraGridAction.FirstColInGroup, False, False)
            Else
                Me.Close()

            End If
        End With

    End Sub

    '_________________________________________________________
    Private Sub grdSeaarch_DoubleClickCell(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickCellEventArgs) Handles grdSeaarch.DoubleClickCell
        ' The row count guard keeps a double click on an empty grid from reading the active row.
        If tbl_cat.Rows.Count > 0 Then
            ' Val keeps the leading numeric part of the cell text, so "42" gives 42 and plain text
            ' gives 0.
            Search_Filter._Return_Code = Val(grdSeaarch.ActiveRow.Cells(Search_Filter._Search_Code_Field).Value)
            Search_Filter._Return_Name = grdSeaarch.ActiveRow.Cells(Search_Filter._Search_Name_Field).Value.ToString
            Me.Close()
        End If


    End Sub

    Private Sub grdSeaarch_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdSeaarch.KeyDown

        ' While the user types in the filter row, Down or Enter moves to the cell below, the first
        ' matching data row, and ends edit mode. Handled stops the grid's own handling of the key,
        ' and the early exit keeps this Enter from counting as a selection.
        If grdSeaarch.DisplayLayout.Rows.FilterRow.Activated Then
            Select Case e.KeyValue
                Case Keys.Down, Keys.Enter

                    grdSeaarch.PerformAction(UltraGridAction.BelowCell, False, False)
                    grdSeaarch.PerformAction(UltraGridAction.ExitEditMode, False, False)
                    e.Handled = True


            End Select
            Exit Sub
        End If


        ' Enter on a data row returns the same values as a double click.
        If tbl_cat IsNot Nothing AndAlso tbl_cat.Rows.Count > 0 And e.KeyCode = Keys.Enter Then
            Search_Filter._Return_Code = Val(grdSeaarch.ActiveRow.Cells(Search_Filter._Search_Code_Field).Value)
            Search_Filter._Return_Name = grdSeaarch.ActiveRow.Cells(Search_Filter._Search_Name_Field).Value.ToString
            Me.Close()
            Exit Sub
        End If

    End Sub

    Private Sub grdSeaarch_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdSeaarch.KeyUp

    End Sub

    Private Sub grdSeaarch_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdSeaarch.Resize
    End Sub

    Private Sub grdSeaarch_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles grdSeaarch.InitializeLayout

    End Sub

    Private Sub frmSearch_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Any resize snaps the form back to 300 pixels from the left and 100 from the top.
        Me.Top = 100
        Me.Left = 300
    End Sub


End Class
