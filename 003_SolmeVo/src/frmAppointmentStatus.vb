Imports Infragistics.Win

''' <summary>
''' Shows the appointment tickets for the date in fltr_Date in grdHdr, and the detail lines of the
''' active ticket in grdDetails. The form's Load event runs cmdGo_Click, which calls
''' Load_appointments; that binds the header grid, applies its layout and status list, locks billed
''' or cancelled rows, and calls Load_Details, which binds, lays out and locks the detail grid in
''' the same way. The udStatus and udPerformed RowSelected handlers store the picked list row in
''' m_dropdownRow, and the two AfterCellListCloseUp handlers read it, write the change with
''' Execute_statement and then clear it. A change of selection in grdHdr reloads the details, and
''' KeyDown in grdDetails saves job start and end times when Enter is pressed.
''' </summary>
Public Class frmAppointmentStatus
    ''' <summary>
    ''' Shared by both grids: each RowSelected handler sets it and each close-up handler clears it
    ''' in its Finally block, so a list closed without a new pick finds Nothing and writes nothing.
    ''' </summary>
    Private m_dropdownRow As Infragistics.Win.UltraWinGrid.UltraGridRow = Nothing  ' Row last selected in a drop down
    ''' <summary>
    ''' Rebuilds the header grid from the query, then the status list and row locks, and finally the
    ''' detail grid, so the details always match the newly active header row.
    ''' </summary>
    Public Sub Load_appointments()
        Dim dt As DataTable

        Try
            db.DB_CONNECT()

            ' Type maps tath_Customer_Type 1 to MEMBER and any other value, NULL included, to
            ' WALK-IN. BillStatus turns NULL into 0 so the numeric test below works. The LEFT JOIN
            ' keeps tickets that have no package, with Member_of left empty. The date is compared
            ' as the text form of fltr_Date.Value.
            dt = db.GET_TABLE("SELECT tath_Ticket_Pk TK_ID," & _
                               "tath_customer_name Customer," & _
                               "tath_customer_phone Phone, " & _
                               " CASE WHEN tath_Customer_Type =1 THEN 'MEMBER' ELSE 'WALK-IN' END AS Type," & _
                              "tath_sot_type SOT_Type, " & _
                               "tath_member_name Attendee , " & _
                               " MPM_NAME as Member_of, " & _
                               " tath_amount Amount, " & _
                               " tath_App_Status Status, " & _
                            " case when tath_bill_status is null then 0 else tath_bill_status end BillStatus " & _
                               " FROM tbl_App_Ticket_hdr H LEFT JOIN " & _
                               " MED_PAKAGE_MASTER P ON H.tath_package_fk = P.MPM_ID " & _
                               " WHERE tath_app_date ='" & fltr_Date.Value & "'" & _
                               " ORDER BY tath_Ticket_Pk ")


            With grdHdr
                .DataSource = dt
                ' The layout refers to columns by the aliases in the query, so it can only run
                ' after DataSource is set, and renaming an alias above breaks it.
                SetGridLayout_Hdr()


                ' The status list is bound and row 0 activated only when tickets exist; activating
                ' row 0 is what lets Load_Details pick the first ticket.
                If grdHdr.Rows.Count > 0 Then
                    Load_Status_Dropdown_List()
                    .Rows(0).Activate()
                    .Rows(0).Cells(0).Activate()
                    ' BillStatus stays in the row for the lock test below; it is only hidden from
                    ' view.
                    .DisplayLayout.Bands(0).Columns("BillStatus").Hidden = True
                    ' Activating the first cell can leave it in edit mode, so edit mode is ended
                    ' straight away.
                    grdHdr.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
                End If

                For Each R As Infragistics.Win.UltraWinGrid.UltraGridRow In .Rows

                    ' Or evaluates both sides. A row is locked if it is billed or cancelled. For
                    ' example, BillStatus 2 with Status Confirmed becomes NoEdit and shows Billed,
                    ' while BillStatus 0 with Status Cancel becomes NoEdit and keeps Cancel.
                    If R.Cells.Item("BillStatus").Value <> 0 Or R.Cells.Item("Status").Value = "Cancel" Then
                        R.Activation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
                        ' Billed replaces whatever status the row held, but only in the grid cell;
                        ' no statement here writes it back.
                        If R.Cells.Item("BillStatus").Value <> 0 Then R.Cells.Item("Status").Value = "Billed"
                    End If

                Next

                ' Runs even when no tickets were found, so the detail grid is re-queried with
                ' ticket ID 0 and its label is updated.
                Load_Details()

            End With

        Catch ex As Exception
            ' An error leaves the grids however far loading got; only the message is shown.
            MsgBox("Load_appointments:: " & ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Layout for the header grid. Unlike SetGridLayout_Dtl it does not reset the layout first, so
    ''' its settings are reapplied over the previous ones on each reload.
    ''' </summary>
    Public Sub SetGridLayout_Hdr()

        With grdHdr

            .DisplayLayout.Scrollbars = Infragistics.Win.UltraWinGrid.Scrollbars.Both
            .DisplayLayout.ScrollStyle = UltraWinGrid.ScrollStyle.Immediate
            .DisplayLayout.ScrollBounds = UltraWinGrid.ScrollBounds.ScrollToFill

            .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
            .DisplayLayout.Bands(0).Columns("TK_ID").Width = 80
            .DisplayLayout.Bands(0).Columns("Customer").Width = 200
            .DisplayLayout.Bands(0).Columns("Phone").Width = 100
            .DisplayLayout.Bands(0).Columns("Type").Width = 60
            .DisplayLayout.Bands(0).Columns("SOT_Type").Width = 80
            .DisplayLayout.Bands(0).Columns("Attendee").Width = 120
            .DisplayLayout.Bands(0).Columns("Member_of").Width = 100
            .DisplayLayout.Bands(0).Columns("Amount").Width = 90
            .DisplayLayout.Bands(0).Columns("Status").Width = 50

            .DisplayLayout.Bands(0).Columns("Amount").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Currency
            ' DropDownList limits Status to entries of the value list attached in
            ' Load_Status_Dropdown_List.
            .DisplayLayout.Bands(0).Columns("Status").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList

            .DisplayLayout.Bands(0).Columns("TK_ID").CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.CellSelect
            .DisplayLayout.Bands(0).Columns("Customer").CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.CellSelect
            .DisplayLayout.Bands(0).Columns("Phone").CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.CellSelect
            .DisplayLayout.Bands(0).Columns("Type").CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.CellSelect
            .DisplayLayout.Bands(0).Columns("Attendee").CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.CellSelect
            .DisplayLayout.Bands(0).Columns("Member_of").CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.CellSelect
            .DisplayLayout.Bands(0).Columns("Amount").CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.CellSelect
            .DisplayLayout.Bands(0).Columns("Status").CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.CellSelect
            .DisplayLayout.Bands(0).Columns("SOT_Type").CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.CellSelect

            ' Blank rows fill the grid below the data and line up with its columns.
            .DisplayLayout.EmptyRowSettings.ShowEmptyRows = True
            .DisplayLayout.EmptyRowSettings.Style = Infragistics.Win.UltraWinGrid.EmptyRowStyle.AlignWithDataRows

            .DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn

            .DisplayLayout.Bands(0).Override.CellAppearance.BorderAlpha = Alpha.Transparent
            .DisplayLayout.Bands(0).Override.CellAppearance.BorderColor = Color.White
            .DisplayLayout.Bands(0).Override.RowAppearance.BorderColor = Color.White
            .DisplayLayout.BorderStyle = UIElementBorderStyle.Default

            .DisplayLayout.Override.BorderStyleHeader = Infragistics.Win.UIElementBorderStyle.Raised

            .UseOsThemes = DefaultableBoolean.[False]
            .DisplayLayout.Bands(0).Override.HeaderAppearance.BackColor = Color.Aqua
            .DisplayLayout.Override.HotTrackRowAppearance.BackColor = Color.WhiteSmoke

            .DisplayLayout.Override.RowSelectors = DefaultableBoolean.False
            .DisplayLayout.Override.SelectedRowAppearance.BackColor = Color.AliceBlue
            .DisplayLayout.Override.SelectedRowAppearance.ForeColor = Color.Black
            ' Auto-sizing considers every row in the band, and AutoFitColumns is then run against
            ' the fixed widths set above.
            .DisplayLayout.Bands(0).Override.ColumnAutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.AllRowsInBand
            .PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.AutoFitColumns)
            ' grid font style
            '
            .DisplayLayout.Bands(0).Override.CellAppearance.FontData.Name = "Verdana"
            .DisplayLayout.Bands(0).Override.CellAppearance.FontData.SizeInPoints = 9

            .DisplayLayout.Bands(0).Override.CellAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.False
            .DisplayLayout.Bands(0).Override.FilterCellAppearance.BorderAlpha = Alpha.Default
            .DisplayLayout.Bands(0).Override.FilterCellAppearance.BorderColor = Color.Black

            .DisplayLayout.Override.DefaultRowHeight = 20
        End With
    End Sub
    ''' <summary>
    ''' Loads the detail lines for the active header ticket. The ID is 0 when there are no header
    ''' rows or no active row index, and otherwise comes from TK_ID through Val, which also gives 0
    ''' for non-numeric text.
    ''' </summary>
    Public Sub Load_Details()
        Dim dt As DataTable
        Dim ID As Long

        Try

            If grdHdr.Rows.Count <= 0 Then
                ID = 0
            ElseIf grdHdr.ActiveRow.Index < 0 Then
                ID = 0
            Else
                ID = Val(grdHdr.Rows(grdHdr.ActiveRow.Index).Cells("TK_ID").Value)
            End If


            ' The INNER JOIN drops detail lines whose item code has no item header. The three LEFT
            ' JOINs keep lines that have no employee, resource or performer, leaving those names
            ' empty. Med_Sales_Man is joined twice: SM for the booked employee and PE for the
            ' performer.
            dt = db.GET_TABLE("SELECT tatd_ID, tatd_TicketFk , IH.MIH_ITEM_NAME Description," & _
                 " SM.MSM_NAME AS Employee, " & _
                 " RM.MRM_NAME as Resource, tatd_app_BeginTime App_B_Time, tatd_app_end_Time App_E_Time, " & _
                 " tatd_Amount Amount, D.tatd_Performed_Emp_Code Peformed_ID, PE.MSM_NAME AS PerformedBy," & _
                 "tatd_Job_start_Time Job_B_Time, tatd_Job_end_Time Job_E_Time " & _
                 " FROM tbl_App_Ticket_dtl D INNER JOIN MED_ITEM_HDR IH ON D.tatd_Item_code = IH.MIH_ITEM_CODE " & _
                 " LEFT JOIN Med_Sales_Man SM ON D.tatd_Emp_code = SM.MSM_CODE " & _
                 " LEFT JOIN MED_RESOURCE_MASTER RM ON D.tatd_res_code = RM.MRM_ID " & _
                 " Left JOIN Med_Sales_Man PE ON D.tatd_Performed_Emp_Code = PE.MSM_CODE " & _
                 " WHERE tatd_TicketFk=" & ID & " ORDER BY tatd_ID")

            With grdDetails
                ' With ID 0 the label reads "Ticket ID [ 0 ] detail(s)".
                lblTicketdetails.Text = "Ticket ID [ " & ID & " ] detail(s)"
                .DataSource = dt
                ' SetGridLayout_Dtl begins with DisplayLayout.Reset, so the PerformedBy value list
                ' must be attached after it; swapping these two calls would drop the list.
                SetGridLayout_Dtl()
                Load_Performedby_Dropdown_List()


                If grdHdr.Rows.Count > 0 Then
                    ' This Exit Sub also skips the lock propagation below when there is no active
                    ' header row.
                    If grdHdr.ActiveRow.Index < 0 Then Exit Sub
                    If .Rows.Count > 0 Then
                        .Rows(0).Activate()
                        .Rows(0).Cells(0).Activate()
                    End If

                End If

                ' Detail rows take the lock of their header row. For example, a cancelled or
                ' billed ticket set to NoEdit in Load_appointments makes every one of its detail
                ' rows NoEdit too.
                If grdHdr.Rows.Count > 0 AndAlso grdHdr.Rows(grdHdr.ActiveRow.Index).Activation = Infragistics.Win.UltraWinGrid.Activation.NoEdit Then
                    For Each row As Infragistics.Win.UltraWinGrid.UltraGridRow In .Rows
                        row.Activation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
                    Next
                End If

            End With

        Catch ex As Exception
            MsgBox("Load_Details:: " & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Layout for the detail grid. Reset clears the layout left by the previous ticket before the
    ''' settings are applied again.
    ''' </summary>
    Public Sub SetGridLayout_Dtl()

        With grdDetails
            .DisplayLayout.Reset()
            .DisplayLayout.Scrollbars = Infragistics.Win.UltraWinGrid.Scrollbars.Both
            .DisplayLayout.ScrollStyle = UltraWinGrid.ScrollStyle.Immediate
            .DisplayLayout.ScrollBounds = UltraWinGrid.ScrollBounds.ScrollToFill

            .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
            ' These columns are hidden but still read: tatd_ID is the key in every detail UPDATE,
            ' and Peformed_ID receives the picked performer code.
            .DisplayLayout.Bands(0).Columns("tatd_ID").Hidden = True
            .DisplayLayout.Bands(0).Columns("tatd_TicketFk").Hidden = True
            .DisplayLayout.Bands(0).Columns("Peformed_ID").Hidden = True

            .DisplayLayout.Bands(0).Columns("Description").Width = 250
            .DisplayLayout.Bands(0).Columns("Employee").Width = 100
            .DisplayLayout.Bands(0).Columns("Resource").Width = 80
            .DisplayLayout.Bands(0).Columns("App_B_Time").Width = 80
            .DisplayLayout.Bands(0).Columns("App_E_Time").Width = 80
            .DisplayLayout.Bands(0).Columns("Amount").Width = 80
            .DisplayLayout.Bands(0).Columns("PerformedBy").Width = 100
            .DisplayLayout.Bands(0).Columns("Job_B_Time").Width = 85
            .DisplayLayout.Bands(0).Columns("Job_E_Time").Width = 85

            ' Job_B_Time and Job_E_Time get no CellSelect action; they are the columns that
            ' KeyDown saves on Enter.
            .DisplayLayout.Bands(0).Columns("Description").CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.CellSelect
            .DisplayLayout.Bands(0).Columns("Employee").CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.CellSelect
            .DisplayLayout.Bands(0).Columns("Resource").CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.CellSelect
            .DisplayLayout.Bands(0).Columns("App_B_Time").CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.CellSelect
            .DisplayLayout.Bands(0).Columns("App_E_Time").CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.CellSelect
            .DisplayLayout.Bands(0).Columns("Amount").CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.CellSelect
            .DisplayLayout.Bands(0).Columns("PerformedBy").CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.CellSelect

            .DisplayLayout.Bands(0).Columns("Amount").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Currency

            ' Spin-button time editors for the appointment and job times; only the job times are
            ' written back, in grdDetails_KeyDown.
            .DisplayLayout.Bands(0).Columns("App_B_Time").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.TimeWithSpinButtons
            .DisplayLayout.Bands(0).Columns("App_E_Time").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.TimeWithSpinButtons
            .DisplayLayout.Bands(0).Columns("Job_B_Time").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.TimeWithSpinButtons
            .DisplayLayout.Bands(0).Columns("Job_E_Time").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.TimeWithSpinButtons

            .DisplayLayout.EmptyRowSettings.ShowEmptyRows = True
            .DisplayLayout.EmptyRowSettings.Style = Infragistics.Win.UltraWinGrid.EmptyRowStyle.AlignWithDataRows
            .DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn

            .DisplayLayout.Bands(0).Override.CellAppearance.BorderAlpha = Alpha.Transparent
            .DisplayLayout.Bands(0).Override.CellAppearance.BorderColor = Color.White
            .DisplayLayout.Bands(0).Override.RowAppearance.BorderColor = Color.White
            .DisplayLayout.BorderStyle = UIElementBorderStyle.Default

            .DisplayLayout.Override.BorderStyleHeader = Infragistics.Win.UIElementBorderStyle.Raised

            .UseOsThemes = DefaultableBoolean.[False]
            .DisplayLayout.Bands(0).Override.HeaderAppearance.BackColor = Color.Aqua

            .DisplayLayout.Override.HotTrackRowAppearance.BackColor = Color.WhiteSmoke


            .DisplayLayout.Override.RowSelectors = DefaultableBoolean.False
            .DisplayLayout.Override.SelectedRowAppearance.BackColor = Color.AliceBlue
            .DisplayLayout.Override.SelectedRowAppearance.ForeColor = Color.Black
            .DisplayLayout.Bands(0).Override.ColumnAutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.AllRowsInBand
            .PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.AutoFitColumns)
            ' grid font style
            '
            .DisplayLayout.Bands(0).Override.CellAppearance.FontData.Name = "Verdana"
            .DisplayLayout.Bands(0).Override.CellAppearance.FontData.SizeInPoints = 9

            .DisplayLayout.Bands(0).Override.CellAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.False
            .DisplayLayout.Bands(0).Override.FilterCellAppearance.BorderAlpha = Alpha.Default
            .DisplayLayout.Bands(0).Override.FilterCellAppearance.BorderColor = Color.Black

            .DisplayLayout.Override.DefaultRowHeight = 20
        End With
    End Sub
    ''' <summary>
    ''' Sets the date display format before the first load, then loads the appointments right away
    ''' through the Go handler.
    ''' </summary>
    Private Sub frmAppointmentStatus_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        fltr_Date.FormatString = "dd/MM/yyy"
        cmdGo_Click(sender, e)
    End Sub
    Private Sub cmdGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGo.Click
        Call Load_appointments()
    End Sub

    ''' <summary>
    ''' On every resize the form is set to the full primary screen width at x = 1. The grids sit 5
    ''' px in, 15 px narrower than the form, and the print button is right-aligned 10 px inside the
    ''' grid. For example, on a 1920 px screen the grids are 1905 px wide and the button's left edge
    ''' is 1900 minus its width.
    ''' </summary>
    Private Sub frmAppointmentStatus_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        Dim ScreenWidth As Integer = Screen.PrimaryScreen.Bounds.Width
        Me.Width = ScreenWidth
        Me.Left = 1

        grdHdr.Left = 5
        grdHdr.Width = Me.Width - 15
        grdDetails.Width = grdHdr.Width
        grdDetails.Left = grdHdr.Left
        cmdPrintTicket.Left = grdHdr.Left + grdHdr.Width - (cmdPrintTicket.Width + 10)
    End Sub

    ''' <summary>
    ''' Saves a status picked from the header grid's list. Check in stores the status and the
    ''' current time. Every other status stores the status and a cancel reason, where Cancel first
    ''' asks for two confirmations and a reason, locks the row and raises an alert. All statuses are
    ''' then copied to tblAppointments, the writes are committed, and the grid cell is updated.
    ''' </summary>
    Private Sub grdHdr_AfterCellListCloseUp(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles grdHdr.AfterCellListCloseUp
        Dim Col As Infragistics.Win.UltraWinGrid.UltraGridCell = e.Cell

        ' Closing the list without choosing a row leaves m_dropdownRow Nothing, so nothing is
        ' written.
        If m_dropdownRow Is Nothing Then Exit Sub

        Try
            db.Begin_Tran()

            ' The Status value of the picked list row is compared, not the grid cell, which still
            ' holds the old value at this point.
            If m_dropdownRow.Cells("Status").Value.ToString = "Check in" Then
                db.Execute_statement("UPDATE tbl_App_Ticket_hdr SET tath_App_Status='" & m_dropdownRow.Cells("Status").Value.ToString & "',tath_check_in_time ='" & Now & "' " & _
               " WHERE tath_Ticket_Pk=" & e.Cell.Row.Cells("TK_ID").Value)
            Else

                Dim CancelReason As String = ""
                If m_dropdownRow.Cells("Status").Value.ToString = "Cancel" Then

                    ' DefaultButton2 makes No the default in both prompts, so pressing Enter does
                    ' not cancel an appointment.
                    If MsgBox("Wish to cancel the appointment ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
                        If MsgBox("Cancelled appointments can't be retrieved." & vbCrLf & "anyway continue ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) = MsgBoxResult.No Then
                            ' Begin_Tran has already been called, so each early exit rolls back
                            ' and reverts the cell before leaving. The Finally block still clears
                            ' m_dropdownRow, but the refresh after the Try is skipped.
                            db.Rollback_Tran()
                            e.Cell.CancelUpdate()
                            Exit Sub
                        End If

                        CancelReason = InputBox("Please enter reason for cancellation", "Reason")
                        ' The reason is cut to its first 200 characters and single quotes are
                        ' removed, because it is embedded in a quoted SQL literal. A cancelled
                        ' InputBox returns an empty string, and the cancellation then goes ahead
                        ' with an empty reason.
                        CancelReason = Mid(CancelReason, 1, 200)
                        CancelReason = Replace(CancelReason, "'", "")
                    Else
                        db.Rollback_Tran()
                        e.Cell.CancelUpdate()
                        Exit Sub
                    End If
                    ' The row is locked before the writes; the Catch block unlocks it again if any
                    ' of them fails.
                    e.Cell.Row.Activation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
                End If

                ' For Pending, Confirmed and Completed, CancelReason is still empty, so any stored
                ' reason is overwritten with ''.
                db.Execute_statement("UPDATE tbl_App_Ticket_hdr SET tath_App_Status='" & m_dropdownRow.Cells("Status").Value.ToString & "', tath_cancel_reason = '" & CancelReason & "' " & _
                  " WHERE tath_Ticket_Pk=" & e.Cell.Row.Cells("TK_ID").Value)

                If m_dropdownRow.Cells("Status").Value.ToString = "Cancel" Then
                    ' For ticket 57 the alert data is <APPALERTS><APCAN>57</APCAN></APPALERTS>.
                    Dim data As String = "<APPALERTS><APCAN>" & e.Cell.Row.Cells("TK_ID").Value & "</APCAN></APPALERTS>"
                    AlertNotification(data)
                End If

            End If

            ' Runs for every status, Check in included, so both tables receive the same status
            ' text within the same Begin_Tran/Commit_Tran span.
            db.Execute_statement("UPDATE tblAppointments SET ta_App_Status ='" & m_dropdownRow.Cells("Status").Value.ToString & "' " & _
       " WHERE ta_Ticket_Fk=" & e.Cell.Row.Cells("TK_ID").Value)

            db.Commit_Tran()
            ' SocketInfo is reached only after Commit_Tran returns without an exception.
            Call SocketInfo()

            ' Copies the picked list row's Status value, which is the list's ValueMember, into the
            ' grid cell.
            e.Cell.Row.Cells("Status").Value = m_dropdownRow.Cells("Status").Value
        Catch ex As Exception
            ' Any failure rolls back, reverts the cell and sets the row back to AllowEdit,
            ' including a row locked above for Cancel.
            db.Rollback_Tran()
            e.Cell.CancelUpdate()
            e.Cell.Row.Activation = Infragistics.Win.UltraWinGrid.Activation.AllowEdit
            MsgBox("grdHdr_AfterCellListCloseUp:: " & ex.Message, MsgBoxStyle.Critical)
        Finally
            m_dropdownRow = Nothing
        End Try

        ' Redraws the row and pushes the new cell value into the grid's data source after both
        ' success and failure.
        e.Cell.Row.GetUIElement.Invalidate(True)
        grdHdr.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
        grdHdr.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.Update)

    End Sub

    ''' <summary>
    ''' Each change of selection in the header grid reloads the detail grid for the new active row.
    ''' </summary>
    Private Sub grdHdr_AfterSelectChange(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles grdHdr.AfterSelectChange
        Call Load_Details()
    End Sub

    Public Sub Load_Status_Dropdown_List()
        Dim dt As DataTable

        ' Five fixed statuses, each with identical value and display text, built from UNION ALL
        ' selects with no table.
        dt = db.GET_TABLE("SELECT 'Pending' as Status, 'Pending' as APP_Status " & _
                          "UNION ALL SELECT 'Confirmed' as Status, 'Confirmed' as APP_Status " & _
                          "UNION ALL SELECT 'Check in' as Status, 'Check in' as APP_Status " & _
                          "UNION ALL SELECT 'Cancel' as Status, 'Cancel' as APP_Status " & _
                          "UNION ALL SELECT 'Completed' as Status ,'Completed' as APP_Status " _
                          )

        udStatus.DataSource = dt


        udStatus.DisplayLayout.Bands(0).Columns("Status").Hidden = True
        udStatus.DisplayLayout.Bands(0).Columns("APP_Status").Width = 200
        ' The hidden Status column is the stored value and APP_Status is the text shown; the two
        ' are always equal here.
        udStatus.ValueMember = "Status"
        udStatus.DisplayMember = "APP_Status"

        grdHdr.DisplayLayout.Bands(0).Columns("Status").ValueList = udStatus

    End Sub

    ''' <summary>
    ''' Builds the performer list from Med_Sales_Man, with the hidden CODE as the value and NAME as
    ''' the display text. Load_Details rebuilds it on every detail reload.
    ''' </summary>
    Public Sub Load_Performedby_Dropdown_List()
        Dim dt As DataTable

        dt = db.GET_TABLE("SELECT MSM_CODE CODE,MSM_NAME NAME FROM Med_Sales_Man")
        udPerformed.DataSource = dt

        udPerformed.DisplayLayout.Bands(0).Columns("CODE").Hidden = True
        udPerformed.DisplayLayout.Bands(0).Columns("NAME").Width = 400

        udPerformed.ValueMember = "CODE"
        udPerformed.DisplayMember = "NAME"

        grdDetails.DisplayLayout.Bands(0).Columns("PerformedBy").ValueList = udPerformed
    End Sub


    Private Sub grdHdr_DoubleClickCell(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickCellEventArgs) Handles grdHdr.DoubleClickCell

    End Sub

    ''' <summary>
    ''' Handles only the PerformedBy column, matched by its header caption in upper case. The picked
    ''' code goes into the hidden Peformed_ID cell and is written through Val as an unquoted number,
    ''' outside any Begin_Tran.
    ''' </summary>
    Private Sub grdDetails_AfterCellListCloseUp(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles grdDetails.AfterCellListCloseUp
        Dim Col As Infragistics.Win.UltraWinGrid.UltraGridCell = e.Cell

        Try

            If e.Cell.Column.Header.Caption.ToUpper = "PERFORMEDBY" Then
                ' This Exit Sub sits inside the Try block, so the Finally block still clears
                ' m_dropdownRow.
                If m_dropdownRow Is Nothing Then Exit Sub
                e.Cell.Row.Cells("Peformed_ID").Value = m_dropdownRow.Cells("CODE").Value

                db.Execute_statement("UPDATE tbl_App_Ticket_dtl SET tatd_Performed_Emp_Code =" & Val(m_dropdownRow.Cells("CODE").Value) & _
                                     " WHERE tatd_ID=" & e.Cell.Row.Cells("tatd_ID").Value)
                e.Cell.Row.GetUIElement.Invalidate(True)
                grdDetails.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
                grdDetails.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.Update)

            End If

        Catch ex As Exception
            ' The exception text is not shown; any failure gives the same generic message.
            MsgBox("grdDetails_AfterCellListCloseUp:: Invalid operation. ", MsgBoxStyle.Critical)
        Finally
            m_dropdownRow = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Stores the performer pick for grdDetails_AfterCellListCloseUp; it shares the field with
    ''' udStatus_RowSelected.
    ''' </summary>
    Private Sub udPerformed_RowSelected(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowSelectedEventArgs) Handles udPerformed.RowSelected
        m_dropdownRow = e.Row
    End Sub

    Private Sub grdDetails_AfterExitEditMode(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdDetails.AfterExitEditMode
        If grdDetails.ActiveCell.Column.Header.Caption.ToUpper = "JOB_B_TIME" Or grdDetails.ActiveCell.Column.Header.Caption.ToUpper = "JOB_E_TIME" Then
        End If
    End Sub

    ''' <summary>
    ''' Keeps non-editable detail columns read-only from the keyboard and saves job times on Enter.
    ''' </summary>
    Private Sub grdDetails_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdDetails.KeyDown
        Try
            ' The active row index must be non-negative before the column checks below are made.
            If grdDetails.ActiveRow.Index < 0 Then Exit Sub

            ' And evaluates every operand. Outside PerformedBy and the two job-time columns, a
            ' keystroke in a cell that is in edit mode is swallowed and edit mode is ended, so
            ' typing cannot change those cells.
            If grdDetails.ActiveCell.Column.Header.Caption.ToUpper <> "PERFORMEDBY" And grdDetails.ActiveCell.Column.Header.Caption.ToUpper <> "JOB_B_TIME" And grdDetails.ActiveCell.Column.Header.Caption.ToUpper <> "JOB_E_TIME" And grdDetails.Rows(grdDetails.ActiveRow.Index).Cells(grdDetails.ActiveCell.Column.Header.Caption).IsInEditMode = True Then
                e.SuppressKeyPress = True
                grdDetails.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
                Exit Sub
            End If


            If (grdDetails.ActiveCell.Column.Header.Caption.ToUpper = "JOB_B_TIME" Or grdDetails.ActiveCell.Column.Header.Caption.ToUpper = "JOB_E_TIME") And _
            e.KeyCode = Keys.Enter Then
                ' Edit mode is ended first so the edited time is committed to the cell before its
                ' Value is read.
                grdDetails.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)

                Select Case grdDetails.ActiveCell.Column.Header.Caption.ToUpper
                    Case "JOB_B_TIME"
                        ' The time is written as quoted text to the line identified by the hidden
                        ' tatd_ID.
                        db.Execute_statement("UPDATE tbl_App_Ticket_dtl SET tatd_Job_start_Time ='" & grdDetails.ActiveCell.Row.Cells("Job_B_Time").Value & "'" & _
                                             " WHERE tatd_ID=" & grdDetails.ActiveCell.Row.Cells("tatd_ID").Value)

                    Case "JOB_E_TIME"
                        db.Execute_statement("UPDATE tbl_App_Ticket_dtl SET tatd_Job_end_Time ='" & grdDetails.ActiveCell.Row.Cells("Job_E_Time").Value & "'" & _
                                             " WHERE tatd_ID=" & grdDetails.ActiveCell.Row.Cells("tatd_ID").Value)

                End Select


            End If

        Catch ex As Exception
            MsgBox("grdDetails_KeyDown:: Invalid operation.", MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the status pick that grdHdr_AfterCellListCloseUp reads and then clears.
    ''' </summary>
    Private Sub udStatus_RowSelected(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowSelectedEventArgs) Handles udStatus.RowSelected
        m_dropdownRow = e.Row
    End Sub

    ''' <summary>
    ''' Uses the same ticket ID rule as Load_Details. An ID of 0 or less, meaning no tickets or no
    ''' active row, exits without asking; otherwise printing happens only after the user answers
    ''' Yes.
    ''' </summary>
    Private Sub cmdPrintTicket_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintTicket.Click
        Dim ID As Long

        Try
            If grdHdr.Rows.Count <= 0 Then
                ID = 0
            ElseIf grdHdr.ActiveRow.Index < 0 Then
                ID = 0
            Else
                ID = Val(grdHdr.Rows(grdHdr.ActiveRow.Index).Cells("TK_ID").Value)
            End If

            If ID <= 0 Then Exit Sub

            If MsgBox("Wish to print Ticket ?        ", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                Call PrintBill(ID)
            End If

        Catch ex As Exception
            MsgBox("cmdPrintTicket_Click:: " & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub grdHdr_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles grdHdr.InitializeLayout

    End Sub
End Class
