Imports System.Data.SqlClient
Public Class frmTicket

#Region "Form Variables"

    ''' <summary>
    ''' Cart rows live here, and grdCart is bound to this table. SetGridLayout_Cart replaces the
    ''' table each time it runs, with a new empty table or the rows of an edited ticket.
    ''' Addto_Service_2_Cart appends to whichever table is current.
    ''' </summary>
    Dim tbl_cart As DataTable
    ''' <summary>
    ''' Holds "WALKIN", "MEMBER" or "" once ClearAddress or Clear_Screen has run.
    ''' lblName_TextChanged, get_Ledgerbalance and Save_Ticket branch on it, so set it before
    ''' changing lblName.Text.
    ''' </summary>
    Dim Selected_Customer_Is As String = "WALKIN"
    ''' <summary>
    ''' Zero means a new ticket is being built. cmdEdit_Click sets it to the loaded ticket id, and
    ''' Clear_Screen resets it to 0. While it is above zero, Save_Ticket updates that header and
    ''' rebuilds its details, and Find_Resource ignores that ticket's own appointments.
    ''' </summary>
    Dim Edit_Ticket_Pk As Long
#End Region

#Region "Form Events"

    ''' <summary>
    ''' Startup order matters. Load_Category can end the application when no categories exist.
    ''' Clear_Screen then builds the empty cart and removes this counter's leftover unsaved line
    ''' items before any user input.
    ''' </summary>
    Private Sub frmTicket_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The displayed text of the selected order type is saved as tath_sot_type, and
        ' cmdEdit_Click restores it by setting Text. Stored values only match when these display
        ' strings stay unchanged.
        With Me.cboOrdertype
            .Items.Add("0", "Walk-in booking")
            .Items.Add("1", "Phone booking")
            .SelectedIndex = 0
        End With
        ' The settings menu stays hidden until a left click on picSettings shows it at the click
        ' point.
        Me.mnusetting.Visible = False
        Load_Category()
        Load_items(0)
        Clear_Screen()

        ' The flag is true only when the ALERTINST sequence row holds a non-zero number; isnull
        ' turns a null number into 0, which gives false.
        IsAlerts_Installed = Val(db.Get_Value_From_Table("select isnull(msqm_tran_slno,0) from med_seq_mast where msqm_tran_type='ALERTINST'")) <> 0

    End Sub

    ''' <summary>
    ''' Copies MLS_CTR_CODE into COUNTER_NAME. If the query returns several rows, the last row read
    ''' wins. If it returns none, COUNTER_NAME keeps its previous value.
    ''' </summary>
    Sub GetCounter_name()
        Dim rd As SqlDataReader
        rd = db.GET_READ_ONLY_DATA("select MLS_CTR_CODE from med_local_system")
        While rd.Read
            COUNTER_NAME = rd("MLS_CTR_CODE")
        End While
        ' The reader is closed explicitly once every row has been read.
        rd.Close()
    End Sub
    ''' <summary>
    ''' Must run after grdGroup.DataSource is set, because the Bands(0).Columns calls need the bound
    ''' schema. Rows(0) is read at the end, so the grid needs at least one row; Load_Category
    ''' guarantees that.
    ''' </summary>
    Sub SetGridLayout_grdGroup()
        With Me.grdGroup
            .DisplayLayout.Reset()
            .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
            .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
            ' Column 0 holds the category code. It is hidden from view, but grdGroup_ClickCell
            ' reads it to load that category's items.
            .DisplayLayout.Bands(0).Columns(0).Hidden = True
            .DisplayLayout.Bands(0).Columns(0).CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
            .DisplayLayout.EmptyRowSettings.ShowEmptyRows = True
            .DisplayLayout.EmptyRowSettings.Style = Infragistics.Win.UltraWinGrid.EmptyRowStyle.AlignWithDataRows
            .DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn
            .DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.False
            .DisplayLayout.Bands(0).Override.CellAppearance.BorderAlpha = Infragistics.Win.Alpha.Transparent
            .DisplayLayout.Bands(0).Override.CellAppearance.BorderColor = System.Drawing.Color.White
            .DisplayLayout.Bands(0).Override.RowAppearance.BorderColor = System.Drawing.Color.White
            .DisplayLayout.Override.HotTrackCellAppearance.BackColor = Color.WhiteSmoke

            .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False
            .DisplayLayout.Override.SelectedRowAppearance.BackColor = Color.LightBlue
            .DisplayLayout.Override.SelectedRowAppearance.ForeColor = Color.Black
            .DisplayLayout.Override.BorderStyleHeader = Infragistics.Win.UIElementBorderStyle.None
            .DisplayLayout.Bands(0).Override.ColumnAutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.AllRowsInBand
            .UseOsThemes = Infragistics.Win.DefaultableBoolean.False
            .DisplayLayout.Bands(0).Override.HeaderAppearance.BackColor = Color.Aqua
            .DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
            ' Ends any cell edit in progress before the remaining layout and selection settings
            ' are applied.
            .PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode, False, False)
            .DisplayLayout.Bands(0).Columns(1).CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
            .DisplayLayout.Bands(0).Columns(0).CellAppearance.TextHAlign = Infragistics.Win.HAlign.Center
            .DisplayLayout.Bands(0).Override.CellAppearance.FontData.Name = "Verdana"
            .DisplayLayout.Bands(0).Override.CellAppearance.FontData.SizeInPoints = 11
            .DisplayLayout.Bands(0).Override.CellAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
            .DisplayLayout.Override.DefaultRowHeight = 30
            ' Preselects the first category row. This relies on Load_Category having exited the
            ' application when there are no rows.
            .Rows(0).Selected = True
            .Rows(0).Cells(0).Selected = True

        End With
    End Sub
    ''' <summary>
    ''' Lists only Category-1 categories that have at least one item of product type 10, because of
    ''' the inner join and DISTINCT. A category whose items are all type 3 does not appear, even
    ''' though Load_items would show such items.
    ''' </summary>
    Sub Load_Category()

        db.DB_CONNECT()
        Dim tbl_Category As DataTable = db.GET_TABLE("SELECT DISTINCT MCD_CAT_CODE,MCD_CAT_NAME Category    FROM MED_CATEGORY_dtl  INNER JOIN MED_ITEM_HDR ON MCD_CAT_CODE=MIH_CATEGORY_1 where mcd_cat_aname ='MIH_CATEGORY_1' AND MIH_PRODTYPE=10 ")
        ' With no category rows, the message is shown and End terminates the whole application, so
        ' later code in the form never sees an empty category grid.
        If tbl_Category.Rows.Count <= 0 Then
            MsgBox("POS Category list is empty. Please create categories under Category-1 and try again.", MsgBoxStyle.Information)
            End
        End If
        With Me.grdGroup
            .DataSource = tbl_Category
            SetGridLayout_grdGroup()
            ' Activating row 0 and its first cell gives keyboard focus a starting point. A row
            ' exists because of the check above.
            .Rows(0).Activate()
            .Rows(0).Cells(0).Activate()
        End With

    End Sub

    ''' <summary>
    ''' Binds grdItem to the type 3 and type 10 items of the category code given. When the query
    ''' returns nothing, a single placeholder row with Code '0' is bound instead. Row 0 therefore
    ''' always exists, and Addto_Service_2_Cart ignores the placeholder because its Code is 0.
    ''' </summary>
    Sub Load_items(ByVal iCat_code As Long)

        Dim tbl As DataTable = db.GET_TABLE("SELECT H.MIH_ITEM_CODE Code,l.MCD_CAT_NAME Category,H.MIH_ITEM_NAME Description,H.MIH_MRP Price, '' as [Last_Purchase],H.MIH_SERVICE_DURATION AS Duration,H.Mih_prodType as ProdType FROM  MED_ITEM_HDR H INNER JOIN MED_CATEGORY_dtl L ON H.MIH_CATEGORY_1 = MCD_CAT_CODE WHERE Mih_prodType in(3,10) AND MIH_CATEGORY_1=" & iCat_code & " ORDER BY H.MIH_ITEM_NAME")

        With Me.grdItem
            If tbl.Rows.Count <= 0 Then
                ' A category code of 0 asks the user to pick a category. Any other code with no
                ' items shows the "no items" text, and both use the same column list as the real
                ' query.
                If iCat_code = 0 Then
                    tbl = db.GET_TABLE("SELECT '0' Code,'' Category,'< Select category from left LOV >' Description,'' Price, '' as [Last_Purchase], '0' as Duration, 0 AS ProdType ")
                Else
                    tbl = db.GET_TABLE("SELECT '0' Code,'' Category,'< No items under this category >' Description,'' Price, '' as [Last_Purchase], '0' as Duration, 0 AS ProdType ")
                End If
            End If
            ' The layout is reset before rebinding so settings from the previous category do not
            ' carry over. Columns are then set partly by position: 0 Code, 1 Category, 2
            ' Description, 3 Price. This order must match the SELECT column order.
            .DisplayLayout.Reset()
            .DataSource = tbl
            .DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.True
            .DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True
            .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
            .DisplayLayout.Bands(0).Override.FilterCellAppearance.BorderAlpha = Infragistics.Win.Alpha.Default
            .DisplayLayout.Bands(0).Override.FilterCellAppearance.BorderColor = Color.Black
            .DisplayLayout.Bands(0).Columns(0).Hidden = True
            ' Duration and ProdType are hidden, but Addto_Service_2_Cart still reads them from the
            ' active row to fill the cart and to detect sets.
            .DisplayLayout.Bands(0).Columns("Duration").Hidden = True

            .DisplayLayout.Bands(0).Columns("ProdType").Hidden = True
            .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
            .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
            .DisplayLayout.Bands(0).Columns(1).Width = 150
            .DisplayLayout.Bands(0).Columns(2).Width = 300
            .DisplayLayout.Bands(0).Columns(3).Width = 80
            ' Shows prices with two decimals. The placeholder row's empty Price text simply shows
            ' blank.
            .DisplayLayout.Bands(0).Columns(3).Format = "##0.00"
            .DisplayLayout.Bands(0).Columns(3).CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right
            .DisplayLayout.EmptyRowSettings.ShowEmptyRows = True
            .DisplayLayout.EmptyRowSettings.Style = Infragistics.Win.UltraWinGrid.EmptyRowStyle.AlignWithDataRows
            .DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn
            .DisplayLayout.Bands(0).Override.CellAppearance.BorderAlpha = Infragistics.Win.Alpha.Transparent
            .DisplayLayout.Bands(0).Override.CellAppearance.BorderColor = System.Drawing.Color.White
            .DisplayLayout.Bands(0).Override.RowAppearance.BorderColor = System.Drawing.Color.White
            .DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded4
            .DisplayLayout.Override.BorderStyleHeader = Infragistics.Win.UIElementBorderStyle.None
            .UseOsThemes = Infragistics.Win.DefaultableBoolean.False
            .DisplayLayout.Bands(0).Override.HeaderAppearance.BackColor = Color.Aqua
            .DisplayLayout.Override.HotTrackRowAppearance.BackColor = Color.WhiteSmoke
            .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False
            .DisplayLayout.Override.SelectedRowAppearance.BackColor = Color.LightBlue
            .DisplayLayout.Override.SelectedRowAppearance.ForeColor = Color.Black
            .DisplayLayout.Bands(0).Override.ColumnAutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.AllRowsInBand
            .PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode, False, False)
            .DisplayLayout.Bands(0).Columns(0).CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
            .DisplayLayout.Bands(0).Columns(1).CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
            .DisplayLayout.Bands(0).Columns(2).CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
            .DisplayLayout.Bands(0).Columns(3).CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
            .DisplayLayout.Bands(0).Override.CellAppearance.FontData.Name = "Verdana"
            .DisplayLayout.Bands(0).Override.CellAppearance.FontData.SizeInPoints = 10
            .DisplayLayout.Bands(0).Override.CellAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
            .DisplayLayout.Override.DefaultRowHeight = 30


            ' Safe to touch row 0, because either real items or the placeholder row were bound
            ' above.
            .Rows(0).Selected = True
            .Rows(0).Cells(0).Selected = True
            .Rows(0).Activate()
        End With


    End Sub

    ''' <summary>
    ''' Rebinds grdCart to a new table. With OnEdit, that is the table cmdEdit_Click loaded, whose
    ''' SQL aliases match the MakeDataTable column names. Otherwise it is a new empty cart, which
    ''' discards any current rows. Every column below is looked up by name, so both sources must
    ''' expose the same column names.
    ''' </summary>
    Sub SetGridLayout_Cart(Optional ByVal OnEdit As Boolean = False, Optional ByRef edittbl As DataTable = Nothing)
        If OnEdit Then
            tbl_cart = edittbl
        Else
            tbl_cart = MakeDataTable()
        End If
        With Me.grdCart
            .DisplayLayout.Reset()
            .DataSource = tbl_cart
            .DisplayLayout.Scrollbars = Infragistics.Win.UltraWinGrid.Scrollbars.Both
            .DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Deferred
            .DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
            ' Cells cannot be typed into. Employee, resource and time values change only through
            ' the double-click dialogs handled in grdCart_DoubleClickCell.
            .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
            ' The ID and key columns are hidden but read by validation, saving and the
            ' double-click handler.
            .DisplayLayout.Bands(0).Columns("ItemCode").Hidden = True
            .DisplayLayout.Bands(0).Columns("EmployeeID").Hidden = True
            .DisplayLayout.Bands(0).Columns("ResourceID").Hidden = True
            .DisplayLayout.Bands(0).Columns("ttd_Pk").Hidden = True
            .DisplayLayout.Bands(0).Columns("Assembly_code").Hidden = True
            .DisplayLayout.Bands(0).Columns("App_Task_Pk").Hidden = True
            .DisplayLayout.Bands(0).Columns("Description").Width = 250
            .DisplayLayout.Bands(0).Columns("Employee").Width = 165
            .DisplayLayout.Bands(0).Columns("Resource").Width = 90
            .DisplayLayout.Bands(0).Columns("STime").Width = 100
            .DisplayLayout.Bands(0).Columns("Duration").Width = 50
            .DisplayLayout.Bands(0).Columns("Price").Width = 75
            .DisplayLayout.Bands(0).Columns("Price").Format = "##0.00"
            .DisplayLayout.Bands(0).Columns("Price").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right
            ' STime is shown as a date and time, so a user can see when two lines fall on
            ' different days; validate_Save_Fail rejects that.
            .DisplayLayout.Bands(0).Columns("STime").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DateTime
            .DisplayLayout.Bands(0).Columns("STime").Format = "dd-MM-yy HH:mm"
            .DisplayLayout.Bands(0).Columns("STime").CellAppearance.FontData.SizeInPoints = 8
            .DisplayLayout.Bands(0).Columns("Description").CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
            .DisplayLayout.Bands(0).Columns("Employee").CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
            .DisplayLayout.Bands(0).Columns("Resource").CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
            .DisplayLayout.Bands(0).Columns("STime").CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
            .DisplayLayout.Bands(0).Columns("Duration").CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
            .DisplayLayout.Bands(0).Columns("Price").CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
            .DisplayLayout.EmptyRowSettings.ShowEmptyRows = True
            .DisplayLayout.EmptyRowSettings.Style = Infragistics.Win.UltraWinGrid.EmptyRowStyle.AlignWithDataRows
            .DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn
            .DisplayLayout.Bands(0).Override.CellAppearance.BorderAlpha = Infragistics.Win.Alpha.Transparent
            .DisplayLayout.Bands(0).Override.CellAppearance.BorderColor = System.Drawing.Color.White
            .DisplayLayout.Bands(0).Override.RowAppearance.BorderColor = System.Drawing.Color.White
            .DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded4
            .DisplayLayout.Override.BorderStyleHeader = Infragistics.Win.UIElementBorderStyle.None
            .UseOsThemes = Infragistics.Win.DefaultableBoolean.False
            .DisplayLayout.Bands(0).Override.HeaderAppearance.BackColor = Color.Aqua
            .DisplayLayout.Override.HotTrackRowAppearance.BackColor = Color.WhiteSmoke
            .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False
            .DisplayLayout.Override.SelectedRowAppearance.BackColor = Color.LightBlue
            .DisplayLayout.Override.SelectedRowAppearance.ForeColor = Color.Black
            .DisplayLayout.Bands(0).Override.ColumnAutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.AllRowsInBand
            .PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode, False, False)
            .DisplayLayout.Bands(0).Override.CellAppearance.FontData.Name = "Verdana"
            .DisplayLayout.Bands(0).Override.CellAppearance.FontData.SizeInPoints = 10
            .DisplayLayout.Bands(0).Override.CellAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.False
            .DisplayLayout.Override.DefaultRowHeight = 30

            ' Summary values are displayed in group-by rows rather than in a footer row.
            Me.grdCart.DisplayLayout.Bands(0).Override.SummaryDisplayArea = Infragistics.Win.UltraWinGrid.SummaryDisplayAreas.InGroupByRows

            ' Summaries(0) is the sum of Price. Save_Ticket reads it as the ticket amount and
            ' compares it with the member balance.
            Me.grdCart.DisplayLayout.Bands(0).Summaries.Add(Infragistics.Win.UltraWinGrid.SummaryType.Sum, Nothing, Me.grdCart.DisplayLayout.Bands(0).Columns("Price"), Infragistics.Win.UltraWinGrid.SummaryPosition.Left, Nothing)
            ' Summaries(1) is the earliest STime. The indexes 0 and 1 follow the order of these
            ' two Add calls, which Save_Ticket depends on.
            Me.grdCart.DisplayLayout.Bands(0).Summaries.Add(Infragistics.Win.UltraWinGrid.SummaryType.Minimum, Nothing, Me.grdCart.DisplayLayout.Bands(0).Columns("STime"), Infragistics.Win.UltraWinGrid.SummaryPosition.Left, Nothing)
            Me.grdCart.DisplayLayout.Bands(0).Summaries(0).SummaryPosition = Infragistics.Win.UltraWinGrid.SummaryPosition.Right
            Me.grdCart.DisplayLayout.Bands(0).Summaries(1).SummaryPosition = Infragistics.Win.UltraWinGrid.SummaryPosition.Right
            ' The minimum start time is not displayed, but it is still computed and read for the
            ' confirmation message after saving.
            grdCart.DisplayLayout.Bands(0).Summaries(1).SummaryDisplayArea = Infragistics.Win.UltraWinGrid.SummaryDisplayAreas.None
            Me.grdCart.DisplayLayout.Override.SummaryValueAppearance.BackColor = System.Drawing.Color.White
            Me.grdCart.DisplayLayout.Override.SummaryFooterAppearance.BackColor = System.Drawing.Color.White
            Me.grdCart.DisplayLayout.Override.SummaryFooterCaptionVisible = Infragistics.Win.DefaultableBoolean.False
        End With
    End Sub

    ''' <summary>
    ''' Reads the hidden category code from cell 0 of the clicked row. Empty or non-numeric text
    ''' becomes 0 through Val, which shows the "select category" placeholder when the query finds
    ''' nothing.
    ''' </summary>
    Private Sub grdGroup_ClickCell(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.ClickCellEventArgs) Handles grdGroup.ClickCell
        Load_items(CLng(Val(Me.grdGroup.ActiveRow.Cells(0).Text)))
    End Sub

    Private Sub grdGroup_DoubleClickCell(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickCellEventArgs) Handles grdGroup.DoubleClickCell

    End Sub

    ''' <summary>
    ''' Defines the cart schema. ttd_Pk is the key of the line's unsaved row in tblTicket_dtl and
    ''' stays 0 until an employee is picked. Assembly_Code is the parent set's item code, or 0 for a
    ''' single service. App_Task_Pk is filled only when an existing ticket is edited.
    ''' </summary>
    Private Function MakeDataTable() As DataTable
        Dim col As DataColumn
        Dim tbl As New DataTable("Ticket")
        col = New DataColumn("ItemCode", GetType(Long))
        tbl.Columns.Add(col)
        col = New DataColumn("Description", GetType(String))
        ' Caps Description at 100 characters.
        col.MaxLength = 100
        tbl.Columns.Add(col)
        col = New DataColumn("EmployeeID", GetType(Long))
        tbl.Columns.Add(col)
        col = New DataColumn("Employee", GetType(String))
        tbl.Columns.Add(col)
        col = New DataColumn("ResourceID", GetType(Long))
        tbl.Columns.Add(col)
        col = New DataColumn("Resource", GetType(String))
        tbl.Columns.Add(col)
        col = New DataColumn("STime", GetType(Date))
        tbl.Columns.Add(col)
        col = New DataColumn("Duration", GetType(Integer))
        tbl.Columns.Add(col)
        col = New DataColumn("Price", GetType(Decimal))
        tbl.Columns.Add(col)
        col = New DataColumn("ttd_Pk", GetType(Long))
        tbl.Columns.Add(col)
        col = New DataColumn("Assembly_Code", GetType(Long))
        tbl.Columns.Add(col)
        col = New DataColumn("App_Task_Pk", GetType(Long))
        tbl.Columns.Add(col)
        Return tbl
    End Function

    ''' <summary>
    ''' Double-clicking an item adds it, or the parts of a set chosen from it, to the cart.
    ''' </summary>
    Private Sub grdItem_DoubleClickCell(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickCellEventArgs) Handles grdItem.DoubleClickCell
        Addto_Service_2_Cart()
    End Sub

    ''' <summary>
    ''' Adds the active item to the cart. Type 3 items are sets: the user picks component items, and
    ''' each one becomes its own cart row carrying the set's code. Any other item becomes one row.
    ''' New rows get employee and resource IDs of 0 so validate_Save_Fail forces both choices before
    ''' saving.
    ''' </summary>
    Sub Addto_Service_2_Cart()
        If Me.grdItem.ActiveRow Is Nothing Then Exit Sub
        ' Exits on the placeholder row, whose Code is 0, so it can never be added.
        If Val(Me.grdItem.ActiveRow.Cells("Code").Text) = 0 Then Exit Sub
        ' Sets a default name only when no customer is chosen. Because Selected_Customer_Is is not
        ' "MEMBER", lblName_TextChanged takes the non-member branch.
        If Me.lblName.Text = "" AndAlso (Selected_Customer_Is = "WALKIN" Or Selected_Customer_Is = "") Then Me.lblName.Text = "Walk-In"
        ' Any row returned means the service needs a resource. The set branch repeats this lookup
        ' for each component.
        Dim tbl_comboService As DataTable = db.GET_TABLE("select * from MED_RESOURCE_VS_SERVICE  where MRVS_ITEM_CODE =" & Val(Me.grdItem.ActiveRow.Cells("Code").Text))

        If Val(Me.grdItem.ActiveRow.Cells("ProdType").Text) = 3 Then

            ' Lists the set's components in TSID order, with mih_easy_recharge passed to the
            ' picker as the Chk column.
            Dim Combo As DataTable = db.GET_TABLE("SELECT mih_easy_recharge as Chk, H.MIH_ITEM_CODE Code,H.MIH_ITEM_NAME Description FROM MED_ITEM_HDR H  inner join MED_PRODSET_ITEM_MAST on MPIM_ITEM_CODE = H.MIH_ITEM_CODE  WHERE MPIM_CODE=" & Val(Me.grdItem.ActiveRow.Cells("Code").Text) & " order by MED_PRODSET_ITEM_MAST.TSID")

            Dim ComboItem As New frmmultiSelect

            ' Search_Filter carries the inputs to the picker and its result back, so these fields
            ' must be set before ShowDialog and read right after it.
            Search_Filter._Search_table_name = "ASSEMBLY"
            Search_Filter._Search_Code_Field = "Code"
            Search_Filter._Search_Name_Field = "Description"
            Search_Filter._datatable = Combo
            ComboItem.Text = Me.grdItem.ActiveRow.Cells("Description").Text & " - service(s)"

            ComboItem.ShowDialog(Me)

            ' A blank return means nothing was picked, and the cart is left unchanged.
            If Trim(Search_Filter._Return_Name) = "" Then Exit Sub

            ' _Return_Name is placed directly inside IN (...), so the picker returns a
            ' comma-separated list of item codes here.
            Dim rd As DataTable = db.GET_TABLE("SELECT H.MIH_ITEM_CODE Code,l.MCD_CAT_NAME Category,H.MIH_ITEM_NAME Description,H.MIH_MRP Price, '' as [Last_Purchase],H.MIH_SERVICE_DURATION AS Duration,Mih_prodType as ProdType FROM MED_ITEM_HDR H INNER JOIN MED_CATEGORY_dtl L ON H.MIH_CATEGORY_1 = MCD_CAT_CODE  inner join MED_PRODSET_ITEM_MAST on MPIM_ITEM_CODE = H.MIH_ITEM_CODE  WHERE MIH_ITEM_CODE in(" & Search_Filter._Return_Name & ")")

            If rd.Rows.Count <= 0 Then Exit Sub

            ' The set price is split evenly across the returned rows. For example, a set priced
            ' 300 with 3 rows gives each row 100. When the set price is not above 0, each
            ' component keeps its own MRP instead.
            Dim unitprice As Decimal = Val(Me.grdItem.ActiveRow.Cells("Price").Text) / rd.Rows.Count
            For Each dr As DataRow In rd.Rows
                ' Replaces the set-level lookup with one for this component, so each component
                ' decides for itself whether it needs a resource.
                tbl_comboService = db.GET_TABLE("SELECT MRVS_ITEM_CODE FROM MED_RESOURCE_VS_SERVICE WHERE MRVS_ITEM_CODE =" & dr("Code"))

                Dim dr_New = Me.tbl_cart.NewRow

                dr_New("Assembly_code") = Val(Me.grdItem.ActiveRow.Cells("Code").Text)
                dr_New("ItemCode") = dr("Code")
                dr_New("Description") = dr("Description")
                ' The padded placeholder is display only; validation relies on EmployeeId being 0.
                dr_New("Employee") = "        < SELECT >"
                If Val(Me.grdItem.ActiveRow.Cells("Price").Text) > 0 Then
                    dr_New("Price") = unitprice
                Else
                    dr_New("Price") = dr("Price")
                End If
                dr_New("Duration") = dr("Duration")
                dr_New("EmployeeId") = 0
                dr_New("ResourceId") = 0
                ' 0 means no tblTicket_dtl row exists yet. One is inserted on the first employee
                ' pick.
                dr_New("ttd_pk") = 0
                dr_New("App_Task_Pk") = 0
                If tbl_comboService.Rows.Count > 0 Then
                    ' "<SELECT>" marks a resource as required. validate_Save_Fail blocks saving
                    ' until Find_Resource replaces it.
                    dr_New("Resource") = "<SELECT>"

                End If
                Me.tbl_cart.Rows.Add(dr_New)
            Next


        Else
            ' Single service: the row takes its code, price and duration directly from the item
            ' grid, with Assembly_code 0.
            Dim dr_New = Me.tbl_cart.NewRow
            dr_New("Assembly_code") = 0
            dr_New("ItemCode") = Val(Me.grdItem.ActiveRow.Cells("Code").Text)
            ' Description is read by position, cell 2, which depends on the column order of the
            ' Load_items query.
            dr_New("Description") = Me.grdItem.ActiveRow.Cells(2).Text
            dr_New("Employee") = "        < SELECT >"
            dr_New("Price") = Val(Me.grdItem.ActiveRow.Cells("Price").Text)
            dr_New("Duration") = Val(Me.grdItem.ActiveRow.Cells("Duration").Text)
            dr_New("EmployeeId") = 0
            dr_New("ResourceId") = 0
            dr_New("ttd_pk") = 0
            dr_New("App_Task_Pk") = 0
            If tbl_comboService.Rows.Count > 0 Then
                dr_New("Resource") = "<SELECT>"
            End If
            Me.tbl_cart.Rows.Add(dr_New)
        End If

        With grdCart
            ' Activates the newly added last row. At least one row exists here, so Rows(0) is
            ' valid.
            .Rows(.Rows.Count - 1).Activate()
            .Rows(0).Cells(0).Selected = True
        End With
    End Sub

    ''' <summary>
    ''' Runs before the grid removes the rows. Any row that already has an unsaved line in
    ''' tblTicket_dtl (ttd_Pk above 0) has that line deleted at once. Rows never given an employee
    ''' have ttd_Pk 0 and no database row.
    ''' </summary>
    Private Sub grdCart_BeforeRowsDeleted(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeRowsDeletedEventArgs) Handles grdCart.BeforeRowsDeleted
        Dim row As Infragistics.Win.UltraWinGrid.UltraGridRow
        For Each row In e.Rows
            If row.Cells("ttd_Pk").Value > 0 Then
                db.Execute_statement("DELETE FROM tblTicket_dtl WHERE ttd_Pk=" & row.Cells("ttd_Pk").Value)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Acts on the column that was double-clicked. Employee opens the appointment dialog, then
    ''' records the chosen time and employee into a tblTicket_dtl line with ticket key 0. Resource
    ''' lists resources that are free for that time. These temporary lines let Find_Resource see
    ''' clashes with other unsaved carts; Clear_Screen removes this counter's lines.
    ''' </summary>
    Private Sub grdCart_DoubleClickCell(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickCellEventArgs) Handles grdCart.DoubleClickCell
        If Me.grdCart.Rows.Count - 1 < 0 Then
            MsgBox("Please add atleast one service item to cart list", MsgBoxStyle.Information)
            Exit Sub
        End If
        If Me.grdCart.ActiveRow Is Nothing Then Exit Sub
        ' The appointment length comes from Duration, so a zero duration would give an empty time
        ' slot and is refused.
        If Val(grdCart.Rows(grdCart.ActiveRow.Index).Cells("Duration").Value) = 0 Then
            MsgBox("Please set service item duration in Item master.", MsgBoxStyle.Information, "Select service item")
            Exit Sub
        End If

        ' The resource search needs STime, which is only set when an employee is picked. An
        ' employee must therefore be chosen first.
        If e.Cell.Column.Header.Caption.ToUpper = "RESOURCE" AndAlso grdCart.Rows(grdCart.ActiveRow.Index).Cells("EmployeeID").Value = 0 Then
            MsgBox("Please select employee before resource selection", MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim sqlins As String = "INSERT INTO tblTicket_dtl(ttd_Ticket_Fk ,ttd_Item_FK ,ttd_Emp_fk ,ttd_Res_Fk,ttd_App_Begin_Time,ttd_App_end_Time, ttd_App_Duration,ttd_Counter)"
        Dim sqlVal As String
        If e.Cell.Column.Header.Caption.ToUpper = "EMPLOYEE" Then

            Dim frm As New frmAppointment
            ' Reset before the dialog opens. Only a True value after the dialog closes updates the
            ' row, so a cancelled dialog leaves the row unchanged.
            Customer_Appointment._setAppointment = False
            Customer_Appointment._Emp_or_Resource = "EMP"
            Customer_Appointment._AppointmentDuration = Val(grdCart.Rows(grdCart.ActiveRow.Index).Cells("Duration").Value)
            Customer_Appointment._Service_Name = grdCart.Rows(grdCart.ActiveRow.Index).Cells("Description").Value.ToString()
            ' Passes the line's current tblTicket_dtl key, which is 0 for a line not yet stored.
            Customer_Appointment._Lineitem_PK = Val(grdCart.Rows(grdCart.ActiveRow.Index).Cells("ttd_Pk").Value)
            Customer_Appointment._Service_fk = Val(grdCart.Rows(grdCart.ActiveRow.Index).Cells("ItemCode").Value)
            ' The global App_Task_Pk receives the ticket being edited, or 0 for a new ticket,
            ' before the dialog opens.
            App_Task_Pk = Edit_Ticket_Pk
            frm.ShowDialog(Me)
            If Customer_Appointment._setAppointment Then
                With grdCart.Rows(grdCart.ActiveRow.Index)
                    .Cells("STime").Value = Customer_Appointment._AppointmentTime.ToString
                    .Cells("EmployeeID").Value = Customer_Appointment._Emp_Fk
                    .Cells("Employee").Value = Customer_Appointment._Emp_Name
                End With
                ' A line that already has a key is updated in place. A new line is inserted once,
                ' and its key is kept.
                If Val(grdCart.Rows(grdCart.ActiveRow.Index).Cells("ttd_Pk").Value) > 0 Then
                    With grdCart.Rows(grdCart.ActiveRow.Index)
                        sqlVal = "UPDATE tblTicket_dtl SET ttd_Emp_fk=" & .Cells("EmployeeID").Value.ToString & ",ttd_Res_Fk=" & .Cells("ResourceID").Value.ToString & ",ttd_App_Begin_Time='" & .Cells("STime").Value.ToString & "',ttd_App_end_Time='" & Customer_Appointment._AppointmentEndTime & "'  where ttd_Pk=" & .Cells("ttd_Pk").Value.ToString
                        db.Execute_statement(sqlVal)
                    End With
                Else
                    With grdCart.Rows(grdCart.ActiveRow.Index)
                        ' Stores ticket key 0 and this counter's name. These two values are
                        ' exactly what Clear_Screen uses to delete unsaved lines.
                        sqlVal = "VALUES(0," & .Cells("ItemCode").Value.ToString & "," & .Cells("EmployeeID").Value.ToString & "," & .Cells("ResourceID").Value.ToString & ",'" & .Cells("STime").Value.ToString & "','" & Customer_Appointment._AppointmentEndTime & "'," & .Cells("Duration").Value.ToString & ",'" & COUNTER_NAME & "')"
                    End With
                    db.Execute_statement(sqlins & sqlVal)
                    ' The new identity value goes into ttd_Pk, so later picks for this row update
                    ' the same line instead of inserting another.
                    grdCart.Rows(grdCart.ActiveRow.Index).Cells("ttd_Pk").Value = db.get_identity
                End If
            End If
        ElseIf e.Cell.Column.Header.Caption.ToUpper = "RESOURCE" Then
            With grdCart.Rows(grdCart.ActiveRow.Index)
                Dim AppointmentTime As Date = .Cells("STime").Value
                ' The end is the start plus Duration minutes; for example, 10:00 with 45 gives
                ' 10:45. Find_Resource checks overlaps against this window.
                Dim AppointmentEndTime As Date = AppointmentTime.AddMinutes(.Cells("Duration").Value)

                ' Find_Resource uses this key to leave the line's own booking out of the clash
                ' check and to update that same line.
                Customer_Appointment._Lineitem_PK = Val(grdCart.Rows(grdCart.ActiveRow.Index).Cells("ttd_Pk").Value)

                Find_Resource(AppointmentTime, AppointmentEndTime, 0, .Cells("ItemCode").Value)

            End With

        End If
    End Sub
    ''' <summary>
    ''' Resets the customer panel to its empty state and re-enables both customer buttons.
    ''' </summary>
    Sub ClearAddress()
        ' The Tag is cleared before the name. Changing the name fires lblName_TextChanged while
        ' the status may still be "MEMBER", and get_Ledgerbalance then exits early because Val of
        ' the empty Tag is 0.
        Me.lblName.Tag = ""
        Me.lblName.Text = ""
        Me.lblDoorno.Text = ""
        Me.lblStreet.Text = ""
        Me.lblLandmark.Text = ""
        Me.lblCity.Text = ""
        Me.lblPhone.Text = ""
        Me.ubMember.Enabled = True
        Me.ubWalkin.Enabled = True
        Me.cboMember.ReadOnly = True
        Me.lblPhoneimage.Visible = False
        Selected_Customer_Is = ""
        Me.lblBalance.Text = ""
        Me.cboMember.Visible = False
        Me.cboMembership.Visible = False

        Me.lblBalance.Visible = False
        Me.lblbalcaption.Visible = False
    End Sub

    Private Sub UbCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Clear_Screen()
    End Sub

    ''' <summary>
    ''' Order matters. Edit mode is cleared, the cart is replaced with an empty table, and
    ''' COUNTER_NAME is refreshed before the cleanup delete that filters on it. Then the customer
    ''' and the item grid are reset.
    ''' </summary>
    Sub Clear_Screen()
        Edit_Ticket_Pk = 0
        SetGridLayout_Cart()
        GetCounter_name()
        ' Removes temporary detail lines (ticket key 0) that this counter created through employee
        ' picks but never saved.
        db.Execute_statement(" DELETE from tblTicket_dtl WHERE ttd_Ticket_fk=0 and ttd_Counter='" & COUNTER_NAME & "'")
        ClearAddress()
        ' Shows the "select category" placeholder unless items exist under category code 0.
        Load_items(0)
        Selected_Customer_Is = ""
    End Sub

    ''' <summary>
    ''' Stacks controls upward from the bottom. The button panel sits 35 px above the form's bottom
    ''' edge, the cart sits directly on it, and the item grid sits 5 px above the cart. For example,
    ''' a 700 px form with a 50 px panel puts the panel at 615; a 200 px cart then starts at 415.
    ''' </summary>
    Private Sub frmTicket_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.buttonPanel.Top = Me.Height - (Me.buttonPanel.Height + 35)
        Me.grdCart.Top = Me.buttonPanel.Top - Me.grdCart.Height
        Me.grdItem.Top = Me.grdCart.Top - (Me.grdItem.Height + 5)
        Me.grdCart.Width = Me.Width - (Me.grdCart.Left + 15)
        Me.grdItem.Width = Me.grdCart.Width
        Me.buttonPanel.Width = Me.grdCart.Width
        Me.UbCancel.Left = buttonPanel.Width - UbCancel.Width
        ' The buttons are right-aligned in the panel as Edit, Save, Cancel, with 5 px gaps.
        Me.ubSave.Left = buttonPanel.Width - (ubSave.Width + UbCancel.Width + 5)
        Me.cmdEdit.Left = buttonPanel.Width - (cmdEdit.Width + UbCancel.Width + 5 + Me.ubSave.Width + 5)
        Me.panelMenu.Left = Me.Width - (Me.panelMenu.Width + 10)
    End Sub

    Private Sub UbCancel_Click_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles UbCancel.Click
        If grdCart.Rows.Count > 0 Then
            ' Asks for confirmation only when the cart has rows. DefaultButton2 makes No the
            ' default choice.
            If MsgBox("Discard on screen appointment details?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
                Clear_Screen()
            End If
        Else
            Clear_Screen()
        End If
    End Sub

    ''' <summary>
    ''' Collects a walk-in name and phone. The status is set to "WALKIN" before the name is
    ''' assigned, so lblName_TextChanged hides the member controls. Apostrophes are turned into
    ''' backticks.
    ''' </summary>
    Private Sub ubWalkin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ubWalkin.Click
        Dim userOut As String
        ClearAddress()
        userOut = InputBox("Customer name", "Walk-in Customer")
        Selected_Customer_Is = "WALKIN"
        Me.lblName.Text = Replace(userOut, "'", "`")
        userOut = ""
        ' The loop repeats until the entry is numeric, and InputBox returns "" on Cancel, so the
        ' user cannot leave without entering a number. Each retry uses the last rejected entry as
        ' the prompt title.
        While userOut = "" Or IsNumeric(userOut) = False
            userOut = InputBox("Phone number", userOut)
        End While
        Me.lblPhone.Text = Replace(userOut, "'", "`")
        Me.cboMember.ReadOnly = True
    End Sub

    Private Sub ubMember_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ubMember.Click
        Dim SearchForm As New frmSearch
        Search_Filter._Search_table_name = "CUSTOMER"
        Search_Filter._Search_Code_Field = "Code"
        Search_Filter._Search_Name_Field = "Name"
        SearchForm.ShowDialog(Me)
        ' A non-zero code means a customer was chosen in the search dialog.
        If Search_Filter._Return_Code <> 0 Then
            Load_Customer_Address()
        End If
    End Sub

    ''' <summary>
    ''' Loads the customer whose code the search left in Search_Filter._Return_Code. Status and Tag
    ''' are set before LoadMemberList and before the name, because both that list and the ledger
    ''' lookup triggered by the name change read the Tag.
    ''' </summary>
    Sub Load_Customer_Address()
        ClearAddress()

        Dim tbl_Customer As DataTable = db.GET_TABLE("SELECT MCM_CUST_CODE CCode,MCM_CUST_NAME CName,MCM_CUST_ADDR1 Door,MCM_CUST_ADDR2 Street,MCM_CUST_ADDR3 Landmark,MCM_PLACE City,MCM_CUST_TEL tele,mcm_phone1,mcm_phone2 FROM med_customer_mast where MCM_CUST_CODE =" & Search_Filter._Return_Code)
        If tbl_Customer.Rows.Count > 0 Then
            With tbl_Customer
                Selected_Customer_Is = "MEMBER"
                Me.lblName.Tag = Search_Filter._Return_Code
                LoadMemberList()
                Me.lblName.Text = .Rows(0)("CName").ToString
                Me.lblDoorno.Text = .Rows(0)("Door").ToString
                Me.lblStreet.Text = .Rows(0)("Street").ToString
                Me.lblLandmark.Text = .Rows(0)("Landmark").ToString
                ' Joins the phone fields, adding a comma only when earlier text exists. For
                ' example, tele "", phone1 "111", phone2 "222" gives "111,222".
                Me.lblPhone.Text = .Rows(0)("tele").ToString & ""
                Me.lblPhone.Text = Me.lblPhone.Text & IIf(Trim(Me.lblPhone.Text) <> "", ",", "") & .Rows(0)("mcm_phone1").ToString & ""
                Me.lblPhone.Text = Me.lblPhone.Text & IIf(Trim(Me.lblPhone.Text) <> "", ",", "") & .Rows(0)("mcm_phone2").ToString & ""
                Me.cboMember.ReadOnly = False
                ' get_Ledgerbalance, run through the name change, switches the status to "WALKIN"
                ' when the customer has no membership. In that case the member controls are hidden
                ' again here.
                If Selected_Customer_Is = "MEMBER" = False Then
                    Me.cboMember.Visible = False
                    Me.cboMembership.Visible = False
                    Me.lblMembership.Visible = False
                    Me.lblmemberfamily.Visible = False
                End If

            End With
        End If
    End Sub
    ''' <summary>
    ''' Fills cboMember with a fixed row of code 0 for the primary account holder, then the family
    ''' members of the customer code in lblName.Tag. Save_Ticket stores the selected code as
    ''' tath_member_fk, so 0 means the holder.
    ''' </summary>
    Sub LoadMemberList()
        Dim mem_table As New DataTable

        mem_table = db.GET_TABLE("SELECT 0 AS CODE, 'Primary account holder' as NAME union all SELECT MCVM_AUTO_ID CODE,MCVM_MEMBER_NAME NAME FROM MED_CUSTOMER_VS_MEMBERS WHERE MCVM_CUST_CODE=" & Val(Me.lblName.Tag))
        Dim sTable As String = ""
        Dim sValue As String = ""
        Dim sText As String = ""

        sTable = mem_table.TableName
        sValue = "CODE"
        sText = "NAME"

        With Me.cboMember
            .DataSource = mem_table
            .ValueMember = sValue
            .DisplayMember = sText
            .DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
            .SelectedIndex = 0
        End With
    End Sub

    Private Sub ubSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ubSave.Click
        Save_Ticket()
    End Sub

    ''' <summary>
    ''' Saves the cart as a ticket. It validates, checks the member balance, then inside one
    ''' transaction writes or rewrites the header, followed by one detail row and one appointment
    ''' row per cart line. On success it confirms, offers printing and clears the screen. On any
    ''' exception it rolls back and clears the screen, which loses the cart.
    ''' </summary>
    Sub Save_Ticket()
        Dim strSQLins As String
        Dim User_Code As Long = 0
        Dim Pkg_Code As Long = 0
        Dim val_app_dtl As String
        Dim val_app As Long
        Dim User_Name As String = ""
        If validate_Save_Fail() Then Exit Sub
        Try
            ' The Price sum from Summaries(0) is the ticket amount.
            Dim sumOftransaction As Decimal = Me.grdCart.Rows.SummaryValues(0).Value
            If Selected_Customer_Is = "MEMBER" Then
                User_Code = Me.cboMember.SelectedItem.DataValue
                User_Name = Me.cboMember.Text
                If Me.cboMembership.Value Is Nothing Then
                    Pkg_Code = 0

                Else
                    Pkg_Code = Me.cboMembership.SelectedItem.DataValue
                    ' Checked only for a package with a non-zero code and a balance other than
                    ' "Unlimited". For example, a balance of 500.00 with a 650 total is refused.
                    ' Exit Sub comes before Begin_Tran, so nothing has been written.
                    If Me.lblBalance.Text <> "Unlimited" AndAlso (Me.lblBalance.Text < sumOftransaction And Pkg_Code > 0) Then MsgBox("There is no sufficient balance in <" & Me.lblName.Text & "> account. ", MsgBoxStyle.Exclamation) : Exit Sub
                End If
            End If
            ' The ticket date is the first row's STime with the time dropped. validate_Save_Fail
            ' has already ensured every row falls on that same date.
            Dim appDate As Date = FormatDateTime(Me.grdCart.Rows(0).Cells("STime").Value, DateFormat.LongDate)
            Dim cust_name As String
            If Me.lblName.Text = "" Then cust_name = "Walkin" Else cust_name = Me.lblName.Text
            Dim app_status As String
            ' Both order types produce "Pending". With that status, tath_check_in_time is written
            ' as null in the insert below.
            If cboOrdertype.SelectedIndex = 0 Then app_status = "Pending" Else app_status = "Pending"

            ' The statements from here to Commit_Tran are paired with Rollback_Tran in the Catch
            ' block.
            db.Begin_Tran()
            ' When editing, the ticket's old detail and appointment rows are deleted. The loop
            ' below re-inserts them from the cart, so the cart becomes the ticket's full new
            ' contents.
            If Edit_Ticket_Pk > 0 Then
                db.Execute_statement("DELETE FROM tbl_App_Ticket_dtl WHERE TATD_TICKETFK=" & Edit_Ticket_Pk)
                db.Execute_statement("DELETE FROM tblAppointments WHERE TA_TICKET_FK=" & Edit_Ticket_Pk)
            End If
            If Edit_Ticket_Pk > 0 Then
                ' Text values have apostrophes doubled. An empty name is stored as "WALKIN", and
                ' customer type is 1 for a member and 0 otherwise.
                strSQLins = "UPDATE tbl_App_Ticket_hdr SET  tath_Customer_code = " & Val(Me.lblName.Tag) & " ,tath_customer_name = '" & IIf(Me.lblName.Text = "", "WALKIN", Replace(Me.lblName.Text, "'", "''")) & "'" & " ,tath_customer_phone= '" & Replace(Me.lblPhone.Text, "'", "''") & "'" & " ,tath_Customer_Type =" & IIf(Selected_Customer_Is = "MEMBER", 1, 0) & " ,tath_member_fk =" & User_Code & " ,tath_member_name ='" & Replace(User_Name, "'", "''") & "' " & " ,tath_package_fk =" & Pkg_Code & " ,tath_amount =" & sumOftransaction & " ,tath_sot_type = '" & Replace(cboOrdertype.Text, "'", "''") & "' " & " ,tath_app_date ='" & appDate & "'" & " WHERE tath_ticket_pk=" & Edit_Ticket_Pk
                val_app = Edit_Ticket_Pk
                db.Execute_statement(strSQLins)

                ' APRES carries an edited ticket id and APBOOK a new one. AlertNotification is
                ' called before Commit_Tran.
                Dim alertMsg As String = "<APPALERTS><APRES>" & Edit_Ticket_Pk & "</APRES></APPALERTS>"
                AlertNotification(alertMsg)
            Else
                strSQLins = "INSERT INTO tbl_App_Ticket_hdr( tath_Customer_code,tath_customer_name ,tath_customer_phone,tath_Customer_Type ,tath_member_fk, " & " tath_member_name, tath_package_fk, tath_amount,tath_App_Status,tath_app_date,tath_sot_type,tath_check_in_time,tath_booked_time)"
                Dim str_tble_Phone As String
                ' Only the first 25 characters of the joined phone list are stored for a new
                ' ticket.
                If Me.lblPhone.Text.Length > 25 Then
                    str_tble_Phone = Me.lblPhone.Text.Substring(0, 25)
                Else
                    str_tble_Phone = Me.lblPhone.Text
                End If

                strSQLins &= " VALUES(" & Val(Me.lblName.Tag) & ",'" & IIf(Me.lblName.Text = "", "WALKIN", Replace(Me.lblName.Text, "'", "''")) & "','" & Replace(str_tble_Phone, "'", "''") & "'," & IIf(Selected_Customer_Is = "MEMBER", 1, 0) & "," & User_Code & ", '" & Replace(User_Name, "'", "''") & "'," & Pkg_Code & "," & sumOftransaction & ",'" & app_status & "','" & appDate & "','" & Replace(cboOrdertype.Text, "'", "''") & "'," & IIf(app_status = "Pending", "null", "'" & Now & "'") & ",'" & Now & "')"
                db.Execute_statement(strSQLins)
                ' The new header identity becomes the ticket id. Every detail and appointment row
                ' below uses it.
                val_app = db.get_identity()

                Dim alertMsg As String = "<APPALERTS><APBOOK>" & val_app & "</APBOOK></APPALERTS>"
                AlertNotification(alertMsg)
            End If
            strSQLins = "INSERT INTO tbl_App_Ticket_dtl( tatd_TicketFk,tatd_Item_code,tatd_Emp_code,tatd_res_code,  tatd_app_end_Time, tatd_app_BeginTime, tatd_app_duration, tatd_Amount,tatd_item_ass_code) "
            Dim strSqlApp As String = " INSERT INTO tblAppointments (  ta_Ticket_Fk ,  ta_App_Employee_Fk , ta_App_Res_Fk, ta_App_date ,  ta_App_From_Time , ta_App_Duration ,  ta_App_To_Time  ,  ta_App_Description ,  ta_App_Type ,   ta_App_Status ) "

            For Each Rowsx As Infragistics.Win.UltraWinGrid.UltraGridRow In grdCart.Rows
                ' End time is STime plus Duration minutes; for example, 14:30 with 90 gives 16:00.
                Dim str_endtime As Date = Rowsx.Cells("STime").Value
                str_endtime = str_endtime.AddMinutes(Rowsx.Cells("Duration").Value)
                ' Values follow the column list exactly, with end time before begin time.
                val_app_dtl = val_app & "," & Rowsx.Cells("ItemCode").Value.ToString() & "," & Val(Rowsx.Cells("EmployeeID").Value).ToString() & "," & Val(Rowsx.Cells("ResourceID").Value).ToString() & ",'" & str_endtime & "','" & Rowsx.Cells("STime").Value.ToString() & "'," & Val(Rowsx.Cells("Duration").Value).ToString() & "," & Val(Rowsx.Cells("Price").Value).ToString() & "," & Val(Rowsx.Cells("Assembly_code").Value).ToString()
                db.Execute_statement(strSQLins & " VALUES(" & val_app_dtl & ") ")
                Dim sdate As Date = Rowsx.Cells("STime").Value
                ' sdate keeps only the date part and fills ta_App_date. The full start time goes
                ' into ta_App_From_Time.
                sdate = FormatDateTime(sdate, DateFormat.LongDate)
                ' The appointment text is "Tkt:" plus the id, the customer name, a line feed, then
                ' the service description. The type is 'T' and the status matches the header.
                val_app_dtl = val_app & "," & Val(Rowsx.Cells("EmployeeID").Value).ToString() & "," & Val(Rowsx.Cells("ResourceID").Value).ToString() & ",'" & sdate & "','" & Rowsx.Cells("STime").Value.ToString() & "'," & Val(Rowsx.Cells("Duration").Value).ToString() & ",'" & str_endtime & "','Tkt:" & val_app & "  " & Replace(cust_name, "'", "''") & vbLf & Replace(Rowsx.Cells("Description").Value.ToString(), "'", "''") & "', 'T','" & app_status & "'"
                db.Execute_statement(strSqlApp & " values(" & val_app_dtl & ")")

            Next
            db.Commit_Tran()
            SocketInfo()
            ' SummaryValues(1), the earliest STime, gives the date and time shown for the ticket.
            MsgBox("Ticket ID : " & val_app & vbNewLine & "Appointment date : " & FormatDateTime(grdCart.Rows.SummaryValues(1).Value, DateFormat.LongDate) & vbNewLine & "Appointment Time : " & FormatDateTime(grdCart.Rows.SummaryValues(1).Value, DateFormat.LongTime), MsgBoxStyle.Information)
            If MsgBox("Wish to print Ticket?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                PrintBill(val_app)
            End If
            Clear_Screen()
        Catch ex As Exception
            ' After rollback, Clear_Screen also deletes this counter's temporary lines, so the
            ' user has to rebuild the cart.
            db.Rollback_Tran()
            Clear_Screen()
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True after showing a message for the first failing row; otherwise it returns False.
    ''' Each row must have an employee, a chosen resource if one is required, a non-zero price, and
    ''' the same date as the first row.
    ''' </summary>
    Function validate_Save_Fail() As Boolean
        validate_Save_Fail = False
        If Me.grdCart.Rows.Count <= 0 Then MsgBox("Nothing to save, Cart is empty", MsgBoxStyle.Information, "Save Ticket ") : Return True
        For Each Rowsx As Infragistics.Win.UltraWinGrid.UltraGridRow In grdCart.Rows
            If Val(Rowsx.Cells("EmployeeID").Value) = 0 Then
                MsgBox("Double click on employee cell to select employee for the service item " & Rowsx.Cells("Description").Value.ToString(), MsgBoxStyle.Information, "Save Ticket")
                Return True
            ElseIf Trim(Rowsx.Cells("Resource").Value & "") = "<SELECT>" Then
                MsgBox("Double click on Resource cell to select resource for the service item " & Rowsx.Cells("Description").Value.ToString(), MsgBoxStyle.Information, "Save Ticket")
                Return True
            ElseIf Val(Rowsx.Cells("Price").Value) = 0 Then
                MsgBox("Price has not set for the service item " & Rowsx.Cells("Description").Value.ToString(), MsgBoxStyle.Information, "Save Ticket")
                Return True
            End If
            ' dtMax holds the first row's date and dtMin the current row's, both without the time.
            ' A row starting on the next day at 09:00 therefore fails, even if it is earlier in
            ' clock time.
            Dim dtMax As Date = FormatDateTime(Me.grdCart.Rows(0).Cells("STime").Value, DateFormat.LongDate)
            Dim dtMin As Date = FormatDateTime(Rowsx.Cells("STime").Value, DateFormat.LongDate)
            If dtMin <> dtMax Then
                MsgBox("All service item(s) should fall under the same appointment date " & FormatDateTime(dtMax, DateFormat.LongDate), MsgBoxStyle.Information, "Appointment date validation")
                Return True
            End If
        Next
    End Function

    ''' <summary>
    ''' Opens the appointment grouping form without blocking this form.
    ''' </summary>
    Private Sub picAppointments_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picAppointments.Click
        Dim Appt As New frmAppointmentGrouping
        Appt.Show()
    End Sub

    Private Sub picSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picSettings.Click

    End Sub

    ''' <summary>
    ''' The phone icon is shown only while phone text exists.
    ''' </summary>
    Private Sub lblPhone_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblPhone.TextChanged
        If Me.lblPhone.Text = "" Then
            Me.lblPhoneimage.Visible = False
        Else
            Me.lblPhoneimage.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Shows member controls and refreshes the balance while the status is "MEMBER". Otherwise it
    ''' hides them, and clears the Tag when the name is empty. Callers set Selected_Customer_Is
    ''' before changing lblName.Text to pick the branch.
    ''' </summary>
    Private Sub lblName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblName.TextChanged
        If Selected_Customer_Is = "MEMBER" Then
            Me.cboMember.Visible = True
            Me.cboMembership.Visible = True
            Me.lblMembership.Visible = True
            Me.lblmemberfamily.Visible = True
            Me.picCustomer.Visible = True
            get_Ledgerbalance()
        ElseIf Not (Selected_Customer_Is = "MEMBER") Then
            If Me.lblName.Text = "" Then Me.lblName.Tag = ""
            Me.cboMember.Visible = False
            Me.cboMembership.Visible = False
            Me.lblMembership.Visible = False
            Me.lblmemberfamily.Visible = False
            Me.picCustomer.Visible = False
            Me.lblBalance.Visible = False
            Me.lblbalcaption.Visible = False

        Else
            Me.picCustomer.Visible = True
        End If
    End Sub

    Private Sub picStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picStatus.Click
        Dim Appt As New frmAppointmentStatus
        Appt.ShowDialog()
    End Sub
    ''' <summary>
    ''' Runs only for a member with a non-zero code in lblName.Tag. The first membership row fills
    ''' cboMembership. A package with MPM_BONUS_ALLOWED 2 shows "Unlimited", which Save_Ticket
    ''' treats as no balance limit. Otherwise the offline voucher ledger for the member's code is
    ''' summed. A customer with no membership is switched to walk-in status.
    ''' </summary>
    Sub get_Ledgerbalance()
        Dim comCode As Long
        Dim strComboLabel As String = ""
        Dim strTable As String = ""
        Dim divCode As Long
        Dim netamount As Decimal
        Dim intMemCode As Long

        Dim strComboValue As String = ""
        Dim tblPackage As DataTable
        Dim tblmemback As DataTable
        If Not Selected_Customer_Is = "MEMBER" Or Val(Me.lblName.Tag) = 0 Then Exit Sub
        tblmemback = db.GET_TABLE("SELECT MPM_ID,MPM_NAME,G.MMC_CUST_MEMO_CODE,mcm_compid,mcm_diviid  FROM  MED_PAKAGE_MASTER P INNER JOIN  MED_MEMBERSHIP_CONFIG G  ON P.MPM_ID = MMC_PACK_CODE  INNER JOIN MED_CUSTOMER_MAST AS M  ON M.MCM_CUST_CODE = MMC_CUST_CODE  WHERE M.MCM_CUST_CODE=" & Val(Me.lblName.Tag))
        ' Cleared first so a previous customer's package is never left selected.
        Me.cboMembership.Clear()
        If tblmemback.Rows.Count > 0 Then
            ' Only the first membership configuration row decides the package and ledger code.
            tblPackage = db.GET_TABLE("SELECT MPM_ID,MPM_NAME,MPM_BONUS_ALLOWED FROM MED_PAKAGE_MASTER WHERE MPM_ID=" & Val(tblmemback.Rows(0)("MPM_ID") & ""))
            With Me.cboMembership
                .DataSource = tblPackage
                strTable = tblPackage.TableName
                strComboValue = "Table.MPM_ID"
                strComboLabel = "Table.MPM_NAME"
                .ValueMember = strComboValue
                .DisplayMember = strComboLabel
                .DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
                If tblPackage.Rows.Count > 0 Then Me.cboMembership.SelectedIndex = 0

            End With
            ' Resets the member choice to the primary account holder row.
            Me.cboMember.SelectedIndex = 0

            intMemCode = Val(tblmemback.Rows(0)("MMC_CUST_MEMO_CODE") & "")
            comCode = Val(tblmemback.Rows(0)("mcm_compid"))
            divCode = Val(tblmemback.Rows(0)("mcm_diviid"))
            ' Get ledger balance for the above
            If tblPackage.Rows(0)("MPM_BONUS_ALLOWED") = 2 Then

                Me.lblBalance.Text = "Unlimited"
                Me.lblBalance.Visible = True
                Me.lblbalcaption.Visible = True

            Else
                ' The balance text carries a "Dr" suffix when the sum is negative and " Cr"
                ' otherwise.
                tblmemback = db.GET_TABLE("SELECT cast(abs(sum(amount)) as varchar(12))+(case when sum(amount)<0 then 'Dr' else ' Cr' end) balance  FROM RPOS7TRACDB..accofflinevoucher  Where companycode = 1 And divisioncode = 1 And ledgercode = " & intMemCode)
                If tblmemback.Rows.Count > 0 Then

                    ' The "Dr" suffix turns the parsed number negative, so debits show as negative
                    ' amounts.
                    netamount = Val(tblmemback.Rows(0)("balance") & "") * IIf(tblmemback.Rows(0)("balance").ToString.EndsWith("Dr"), -1, 1)
                    Me.lblBalance.Text = FormatNumber(netamount, 2)
                    Me.lblBalance.Visible = True
                    Me.lblbalcaption.Visible = True
                End If
            End If

        Else
            ' The customer code stays in lblName.Tag and is still saved as tath_Customer_code.
            ' Only the status changes, and lblName.Text is then assigned its own value.
            Selected_Customer_Is = "WALKIN"
            Me.lblName.Text = Me.lblName.Text

        End If

    End Sub
    ''' <summary>
    ''' Lists resources linked to the item that are not busy in [StartTime, EndTime]. Busy means in
    ''' an unsaved tblTicket_dtl line other than the current one, or in an appointment that is not
    ''' cancelled and not part of the ticket being edited. For example, a 10:00–10:45 request skips
    ''' a resource booked 10:30–11:00, because that booking begins inside the window.
    ''' </summary>
    Function Find_Resource(ByVal StartTime As Date, ByVal EndTime As Date, ByVal Res_Fk As Long, ByVal Item_Fk As Long) As Boolean
        Dim sqlselect As String = "SELECT MRM_ID Code ,MRM_NAME Name FROM MED_RESOURCE_MASTER INNER JOIN MED_RESOURCE_VS_SERVICE " & " ON MRM_ID = MRVS_RES_ID " & " WHERE(MRVS_ITEM_CODE = " & Item_Fk & " )" & " AND MRM_ID NOT IN (SELECT ttd_Res_Fk FROM tblTicket_dtl WHERE " & "((ttd_App_Begin_Time ='" & StartTime & "') or " & "(ttd_App_Begin_Time > '" & StartTime & "' AND ttd_App_Begin_Time < '" & EndTime & "') or " & "(ttd_App_END_Time > '" & StartTime & "' AND ttd_App_END_Time < '" & EndTime & "')) AND ttd_Pk <>" & Customer_Appointment._Lineitem_PK & " and ttd_Res_Fk >0 " & " UNION ALL " & " SELECT ta_App_Res_Fk FROM tblAppointments WHERE (('" & StartTime & "' between ta_App_From_Time and ta_App_To_Time) or " & "((ta_App_From_Time ='" & StartTime & "') or (ta_App_From_Time > '" & StartTime & "' AND ta_App_From_Time < '" & EndTime & "') or " & "(ta_App_To_Time > '" & StartTime & "' AND ta_App_To_Time < '" & EndTime & "'))) and (ta_App_status <> 'Cancel' and ta_App_Res_Fk >0 " & IIf(Edit_Ticket_Pk > 0, " AND ta_ticket_fk <> " & Edit_Ticket_Pk.ToString, " ") & "))"
        Dim tbl_Res As DataTable = db.GET_TABLE(sqlselect)

        If tbl_Res.Rows.Count > 0 Then
            Dim frm As New frmSearch
            Search_Filter._Search_table_name = "RESOURCE"
            Search_Filter._Search_Code_Field = "Code"
            Search_Filter._Search_Name_Field = "Name"
            Search_Filter._datatable = tbl_Res
            frm.ShowDialog(Me)
            ' A non-zero code means the user picked a resource. It is copied into the active cart
            ' row and into that row's temporary tblTicket_dtl line.
            If Search_Filter._Return_Code <> 0 Then
                With grdCart
                    If Search_Filter._Return_Code > 0 Then
                        Me.grdCart.Rows(grdCart.ActiveRow.Index).Cells("ResourceID").Value = Search_Filter._Return_Code
                        Me.grdCart.Rows(grdCart.ActiveRow.Index).Cells("Resource").Value = Search_Filter._Return_Name
                    End If

                End With
                db.Execute_statement("UPDATE tblTicket_dtl SET ttd_Res_Fk=" & Search_Filter._Return_Code & " WHERE TTD_PK=" & Customer_Appointment._Lineitem_PK)
            End If
        Else
            ' Shown when every resource linked to the service is busy in the window.
            MsgBox("Resources are not free", MsgBoxStyle.Information)
        End If

    End Function

    Private Sub grdItem_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdItem.KeyDown
    End Sub

    ''' <summary>
    ''' Loads an unbilled ticket that is not cancelled or completed into the empty cart for changes.
    ''' The cart must be empty because it is replaced. Customer details are restored first, then the
    ''' detail rows are bound with ttd_Pk 0, so no temporary lines exist for them.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        If Me.grdCart.Rows.Count > 0 Then MsgBox("Please cancel on-screen appointment and then do edit.", MsgBoxStyle.Information) : Exit Sub
        Dim strsql As String
        Dim ticketId As String = InputBox("Enter Ticket ID", "Edit Ticket")
        Dim tblTicket As DataTable

        If IsNumeric(ticketId) Then
            strsql = "SELECT tath_Customer_code,tath_customer_name,tath_customer_phone,tath_Customer_Type,tath_member_fk,tath_member_name,tath_package_fk, tath_sot_type from tbl_App_Ticket_HDR WHERE tath_Ticket_Pk =" & Val(ticketId) & " and TATH_APP_STATUS not in('Cancel','Completed') and (tath_bill_Pk IS NULL OR tath_bill_Pk =0) "
            tblTicket = db.GET_TABLE(strsql)
            If tblTicket.Rows.Count <= 0 Then MsgBox("Ticket doesn't exist/billed/cancelled. For more details goto appointment status screen", MsgBoxStyle.Information) : Exit Sub
            Me.cboOrdertype.Text = tblTicket.Rows(0)("tath_sot_type")
            ' A positive customer code reloads the member through Load_Customer_Address. A stored
            ' family member code then reselects that entry in cboMember.
            If tblTicket.Rows(0)("tath_Customer_code") > 0 Then
                Search_Filter._Return_Code = tblTicket.Rows(0)("tath_Customer_code")
                Load_Customer_Address()
                If tblTicket.Rows(0)("tath_member_fk") > 0 Then
                    Me.cboMember.Value = tblTicket.Rows(0)("tath_member_fk")
                End If
            Else
                ' Clear_Screen runs before the walk-in fields are set, so the reset does not wipe
                ' them. It also resets Edit_Ticket_Pk, which is assigned only later.
                Clear_Screen()
                Selected_Customer_Is = "WALKIN"
                Me.lblName.Text = tblTicket.Rows(0)("tath_customer_name")
                Me.lblPhone.Text = tblTicket.Rows(0)("tath_customer_phone")
                Me.cboMember.ReadOnly = True
            End If
            tblTicket = db.GET_TABLE(strsql)
            ' The aliases match the MakeDataTable column names that SetGridLayout_Cart and
            ' Save_Ticket look up. App_Task_pk starts as tatd_ID and is replaced below.
            strsql = "SELECT TATD_ITEM_CODE ItemCode,MIH_ITEM_NAME Description,TATD_EMP_CODE EmployeeID,MSM_NAME Employee,TATD_res_CODE ResourceID,MRM_NAME Resource,TATD_APP_BEGINTIME STime,TATD_APP_DURATION Duration,TATD_AMOUNT Price,0 as ttd_Pk,TATD_ITEM_ASS_CODE Assembly_Code, tatd_ID as App_Task_pk FROM tbl_App_Ticket_dtl D  INNER JOIN MED_ITEM_HDR I ON D.TATD_ITEM_CODE = I.MIH_ITEM_CODE   LEFT JOIN med_sales_man S ON D.TATD_EMP_CODE = S.MSM_CODE  LEFT JOIN MED_RESOURCE_MASTER R ON D.TATD_RES_CODE = R.MRM_ID  WHERE tatd_TicketFK = " & Val(ticketId) & " ORDER BY tatd_ID "
            tblTicket = db.GET_TABLE(strsql)
            If tblTicket.Rows.Count <= 0 Then
                MsgBox("Ticket not exists/billed/cancelled. For more details goto appointment status screen", MsgBoxStyle.Information)
                Exit Sub
            End If
            With Me.grdCart
                SetGridLayout_Cart(True, tblTicket)
                ' Set after any Clear_Screen above, which would otherwise reset it to 0.
                Edit_Ticket_Pk = Val(ticketId)
                For Each Rw As Infragistics.Win.UltraWinGrid.UltraGridRow In grdCart.Rows

                    ' Matches each row to its tblAppointments TA_ID by ticket, employee and start
                    ' time.
                    Rw.Cells("App_Task_Pk").Value = db.Get_Value_From_Table("select TA_ID from tblAppointments WHERE ta_ticket_fk = " & Edit_Ticket_Pk & " AND TA_APP_EMPLOYEE_FK = " & Rw.Cells("EmployeeID").Value.ToString & " AND TA_APP_FROM_TIME = '" & Rw.Cells("STime").Value.ToString & "'")
                Next
                .Focus()
            End With
        Else
            MsgBox("Invalid input", MsgBoxStyle.Information)
        End If
    End Sub

    Private Sub WorkingDaysScheduleToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WorkingDaysScheduleToolStripMenuItem.Click
        Dim frm As New frmOptions
        frm.ShowDialog(Me)
    End Sub

    Private Sub BlockEmployeeResourcesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BlockEmployeeResourcesToolStripMenuItem.Click
        Dim frm As New frmBlock_Resources
        frm.ShowDialog(Me)
    End Sub

    Private Sub picSettings_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSettings.MouseClick
        ' Only the left button opens the settings menu, shown at the click position inside
        ' picSettings.
        If e.Button = Windows.Forms.MouseButtons.Left Then

            mnusetting.Show(Me.picSettings, New Point(e.X, e.Y))
        End If
    End Sub

    Private Sub grdCart_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles grdCart.InitializeLayout

    End Sub
#End Region
End Class
