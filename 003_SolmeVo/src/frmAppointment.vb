' Lets the user choose an employee assigned to the current service and book a slot on that
' employee's day-view schedule. Loading connects to the database, sets up the views, applies
' business working hours and fills the employee combo. Choosing an employee clears the calendar
' and shows that employee's booked appointments and pending ticket lines as the only owner.
' Opening the appointment dialog on a slot instead creates a temporary appointment of the
' service's length and checks it against working days, working hours, the current time and
' database overlaps. If the user confirms, the chosen times and employee go into
' Customer_Appointment's shared fields, which also supply the service, duration and line item, and
' the form closes.
Imports SolmeVo.clsData
Imports Infragistics.Win.UltraWinSchedule
Public Class frmAppointment


    Private Sub frmAppointment_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The connection must be opened before set_Business_working_hours and Load_Employees run
        ' their GET_TABLE queries.
        db.DB_CONNECT()
        'Default the grouping
        UltraDayView1.GroupingStyle = DayViewGroupingStyle.OwnerWithinDate
        UltraDayView1.MinimumColumnWidth = 150

        UltraDayView1.Visible = True
        UltraCalendarLook1.ViewStyle = Infragistics.Win.UltraWinSchedule.ViewStyle.Office2007

        Infragistics.Win.Office2007ColorTable.ColorScheme = Infragistics.Win.Office2007ColorScheme.Black
        UltraCalendarLook1.ViewStyle = Infragistics.Win.UltraWinSchedule.ViewStyle.Office2007
        UltraMonthViewMulti1.BorderStyle = Infragistics.Win.UIElementBorderStyle.Default

        UltraCalendarInfo1.Owners.UnassignedOwner.Visible = False
        UltraDayView1.ShowClickToAddIndicator = Infragistics.Win.DefaultableBoolean.False
        UltraDayView1.ShowOwnerHeader = Infragistics.Win.DefaultableBoolean.False
        ' Navigation cannot go before yesterday, which matches the GETDATE()-1 filter in
        ' Add_Appointments.
        UltraCalendarInfo1.MinDate = Today.AddDays(-1)

        set_Business_working_hours()
        Load_Employees()
        ' Set last. If the box starts unchecked, this fires CheckedValueChanged, which selects
        ' Monday to Friday and doubles the day view width.
        chkworkweekview.Checked = True

    End Sub
    Private Sub Load_Employees()
        Dim _data As New DataTable
        Dim _tableName, _valueField, _displayField As String
        _tableName = ""
        _displayField = ""
        _valueField = ""
        ' Lists only employees mapped to the current service through MED_EMP_VS_SERVICE, ordered
        ' by name.
        _data = db.GET_TABLE("SELECT MSM_CODE,MSM_NAME   From Med_Sales_Man sm INNER JOIN   MED_EMP_VS_SERVICE ES ON SM.MSM_CODE = ES.MEVS_EMP_ID  where mevs_service_code=" & Customer_Appointment._Service_fk & " ORDER BY MSM_NAME")
        If _data.Rows.Count <= 0 Then
            MsgBox("This service is not assigned to any Employee.", MsgBoxStyle.Information)
            Me.Close()
            Exit Sub
        Else
            _tableName = _data.TableName
            _valueField = "MSM_CODE"
            _displayField = "MSM_NAME"
            Me.UltraComboEditor1.DataSource = _data
            Me.UltraComboEditor1.ValueMember = _valueField
            Me.UltraComboEditor1.DisplayMember = _displayField

            Me.UltraComboEditor1.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown


            ' i tracks the row position. It is set to -1 on a match so the check below does not
            ' reset the selection. If there is no match, i ends at the row count, so the first
            ' employee is chosen. Example: with 3 rows and a match on the second, SelectedIndex is
            ' 1. With no match, i ends at 3 and SelectedIndex is 0.
            Dim i As Long = 0
            ' Despite its name, _LAST_SELECTED_EMP_LISTINDEX holds an employee code (the combo
            ' Value stored when a booking is confirmed), not a list position.
            If Customer_Appointment._LAST_SELECTED_EMP_LISTINDEX > 0 Then
                For Each dr As DataRow In _data.Rows
                    If dr("MSM_CODE") = Customer_Appointment._LAST_SELECTED_EMP_LISTINDEX Then
                        Me.UltraComboEditor1.SelectedIndex = i
                        i = -1

                        Exit For
                    End If
                    i = i + 1

                Next
                If i > 0 Then
                    Me.UltraComboEditor1.SelectedIndex = 0
                End If
            Else
                Me.UltraComboEditor1.SelectedIndex = 0
            End If

        End If
    End Sub

    ''' <summary>
    ''' Clears every appointment and owner, so only one employee is shown at a time. The owner key
    ''' is "K" plus the ID, and Add_Appointments strips that prefix again. Example: 42 gives "K42",
    ''' and Mid(.Key, 2) gives back 42.
    ''' </summary>
    Private Sub AddOwners(ByVal EmpID As Long, ByVal EmpName As String)

        With UltraCalendarInfo1
            .Appointments.Clear()
            .Owners.Clear()
            .Owners.UnassignedOwner.Visible = False
            .Owners.Add("K" & EmpID.ToString, EmpName)
            Add_Appointments(UltraCalendarInfo1.Owners("K" & EmpID.ToString))
        End With
    End Sub
    Private Sub Add_Appointments(ByRef _owner As Owner)

        With _owner
            .DeleteAllActivity()

            Dim _data As New DataTable
            Dim strDescription As String
            Dim StrTicketID As String
            Dim _appFromTime, _appToTime As Date
            Dim _empFK As Long = Val(Mid(.Key, 2))
            ' Joins the employee's appointments from the last day onward with ticket detail lines
            ' that have no ticket yet (ttd_Ticket_Fk = 0). Those lines are labelled "TIP - " plus
            ' the item name, with type 'T' and status 'Ticket in Progress', so their Tag becomes
            ' "0".
            _data = db.GET_TABLE("SELECT ta_ID ,ta_Ticket_Fk ,ta_App_From_Time,ta_App_Duration,ta_App_Description,ta_App_Type,ta_app_status  FROM tblAppointments WHERE ta_App_Employee_Fk =" & _empFK & " AND ta_App_From_Time > GETDATE() -1  UNION ALL  SELECT ttd_Pk ta_ID, ttd_Ticket_Fk ta_Ticket_Fk ,ttd_App_Begin_Time ta_App_From_Time,ttd_App_Duration ta_App_Duration, 'TIP - ' + MIH_ITEM_NAME ta_App_Description, 'T' ta_App_Type, " & _
            "'Ticket in Progress'  FROM tblTicket_dtl INNER JOIN MED_ITEM_HDR ON TTD_ITEM_FK = MIH_ITEM_CODE WHERE ttd_Emp_fk =" & _empFK & " AND ttd_Ticket_Fk =0 AND ttd_App_Begin_Time > GETDATE()-1 ")
            For Each Dr As DataRow In _data.Rows

                _appFromTime = Dr("ta_App_From_Time")
                ' The end is the start plus the duration in minutes. Example: 10:00 with 45 gives
                ' 10:45.
                _appToTime = _appFromTime.AddMinutes(Dr("ta_App_Duration"))
                strDescription = Dr("ta_App_Description")
                StrTicketID = Dr("ta_Ticket_Fk")
                ' The status is shown on its own line above the description.
                strDescription = Dr("ta_app_status") & vbLf & strDescription

                Dim _Appointment As Appointment
                With UltraCalendarInfo1
                    _Appointment = .Appointments.Add(_appFromTime, _appToTime, strDescription)
                End With
                _Appointment.Tag = StrTicketID.ToString
                ' Off time, leave and break get fixed colours and a heading in the subject. Other
                ' types, such as 'T', keep the default look.
                Select Case Dr("ta_app_type").ToString
                    Case "O", "o" 'Off Time
                        _Appointment.Appearance.BackColor = Color.Red
                        _Appointment.Appearance.BackColor2 = Color.Red
                        _Appointment.Subject = "OFF" & Chr(13) & Chr(10) & strDescription
                    Case "L", "l" 'Leave
                        _Appointment.Appearance.BackColor = Color.Green
                        _Appointment.Appearance.BackColor2 = Color.Green
                        _Appointment.Subject = "LEAVE" & Chr(13) & Chr(10) & strDescription
                    Case "B", "b"
                        _Appointment.Appearance.ForeColor = Color.White
                        _Appointment.Appearance.BackColor = Color.Black
                        _Appointment.Appearance.BackColor2 = Color.Black
                        _Appointment.Subject = "BREAK" & Chr(13) & Chr(10) & strDescription

                End Select
                ' This runs after the type colours, so a status colour replaces BackColor while
                ' BackColor2 keeps the type colour. "Confirmed" changes nothing, so whatever the
                ' type set stays.
                Select Case Dr("ta_app_status").ToString

                    Case "Pending"
                        _Appointment.Appearance.BackColor = Color.YellowGreen
                    Case "Completed"
                        _Appointment.Appearance.BackColor = Color.GreenYellow
                    Case "Cancel"
                        _Appointment.Appearance.BackColor = Color.DarkRed
                    Case "Confirmed"
                    Case "Check in"
                        _Appointment.Appearance.BackColor = Color.LightSalmon
                    Case "Ticket in Progress"
                        _Appointment.Appearance.BackColor = Color.Wheat
                End Select

                ' Assigning the owner places the appointment in that employee's column.
                _Appointment.Owner = _owner
            Next
        End With
    End Sub


    Private Sub UltraComboEditor1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UltraComboEditor1.ValueChanged
        ' DataSource is bound before ValueMember, so the event can fire while ValueMember is still
        ' empty. This guard skips loading in that state.
        If UltraComboEditor1.ValueMember <> "" Then
            Me.lblemployeename.Text = UltraComboEditor1.Text.ToString
            AddOwners(Val(UltraComboEditor1.Value), UltraComboEditor1.Text.ToString)
        End If
    End Sub

    Private Sub chkworkweekview_CheckedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkworkweekview.CheckedValueChanged
        ' Falls back to today when no day is active.
        Dim _date As Date = If(Not UltraCalendarInfo1.ActiveDay Is Nothing, UltraCalendarInfo1.ActiveDay.Date, Date.Today)
        If chkworkweekview.Checked Then
            SelectWorkWeek(_date)
        Else
            SelectActiveDay()
        End If
        On_Off_Workview()
    End Sub
    Public Sub On_Off_Workview()
        If chkworkweekview.Checked Then
            ' Width doubles when checked and halves when unchecked, so it depends on each change
            ' alternating. The form is then sized to the day view plus a 10 pixel margin and
            ' centred on the primary screen. Example: a view at left 10 growing from 400 to 800
            ' gives a form width of 820, and Left 550 on a 1920 pixel screen.
            UltraDayView1.Width = UltraDayView1.Width * 2
        Else
            UltraDayView1.Width = UltraDayView1.Width / 2
        End If
        Me.Width = UltraDayView1.Left + UltraDayView1.Width + 10
        Dim ScreenWidth As Integer = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
        Me.Left = (ScreenWidth - Me.Width) / 2
    End Sub
    Private Sub SelectWorkWeek(ByVal _date As Date)
        ' Steps back at most six days to the Monday on or before the date. Example: Thursday goes
        ' back 3 days, and Sunday goes back 6 days to the previous Monday.
        For i As Integer = 0 To 6
            If _date.DayOfWeek = System.DayOfWeek.Monday Then
                Exit For
            End If
            _date = _date.AddDays(-1)
        Next

        UltraCalendarInfo1.SelectedDateRanges.Clear()
        ' Selects Monday through Friday, the Monday plus 4 days.
        UltraCalendarInfo1.SelectedDateRanges.Add(_date, _date.AddDays(4))
    End Sub
    Private Sub SelectActiveDay()
        UltraCalendarInfo1.SelectedDateRanges.Clear()
        Dim _date As Date = If(Not UltraCalendarInfo1.ActiveDay Is Nothing, UltraCalendarInfo1.ActiveDay.Date, Date.Today)
        UltraCalendarInfo1.SelectedDateRanges.Add(_date, 0)
    End Sub
    Public Sub set_Business_working_hours()
        Dim _wrkStatus As Integer
        Dim _startTime, _endTime As Date
        Dim _i As System.DayOfWeek
        Dim _drTable As New DataTable

        UltraDayView1.TimeSlotInterval = Infragistics.Win.UltraWinSchedule.TimeSlotInterval.FifteenMinutes
        UltraDayView1.TimeSlotDescriptorLabelStyle = Infragistics.Win.UltraWinSchedule.TimeSlotDescriptorLabelStyle.StartTime
        ' One aggregate row gives the earliest start and latest end over days whose status is 1.
        _drTable = db.GET_TABLE("SELECT min(tbwh_Working_start_time)minTime ,max(tbwh_Working_end_time) maxtime FROM tblBIZworkingdays where tbwh_Working_status = 1 ")
        'Load the working days
        UltraCalendarInfo1.ResetLogicalDayDuration()
        UltraCalendarInfo1.ResetLogicalDayOffset()
        ' _i has not been assigned yet, so it holds DayOfWeek 0 (Sunday), and only that day's
        ' hours are reset here.
        UltraCalendarInfo1.DaysOfWeek(_i).ResetWorkDayStartTime()
        UltraCalendarInfo1.DaysOfWeek(_i).ResetWorkDayEndTime()

        For Each _dataRow As DataRow In _drTable.Rows
            _startTime = _dataRow("minTime")
            _endTime = _dataRow("maxTime")


            ' The visible logical day runs from the earliest start for the span up to the latest
            ' end. Example: 08:00 and 20:00 give an offset of 8 hours and a duration of 12 hours.
            UltraCalendarInfo1.LogicalDayOffset = _startTime.TimeOfDay
            UltraCalendarInfo1.LogicalDayDuration = _endTime.TimeOfDay - _startTime.TimeOfDay

        Next

        _drTable = db.GET_TABLE("SELECT tbwh_Day,tbwh_Working_start_time,tbwh_Working_end_time,tbwh_Working_status FROM tblBIZworkingdays ")
        For Each _dataRow As DataRow In _drTable.Rows
            _startTime = _dataRow("tbwh_Working_start_time")
            _endTime = _dataRow("tbwh_Working_end_time")
            _wrkStatus = _dataRow("tbwh_Working_status")
            ' tbwh_Day is cast to DayOfWeek, so 0 is Sunday through 6 Saturday. Status 0 marks the
            ' day as non-working, and any other status leaves IsWorkDay unchanged.
            _i = CInt(_dataRow("tbwh_Day"))
            UltraCalendarInfo1.DaysOfWeek(_i).WorkDayStartTime = _startTime
            UltraCalendarInfo1.DaysOfWeek(_i).WorkDayEndTime = _endTime

            If _wrkStatus = 0 Then

                UltraCalendarInfo1.DaysOfWeek(_i).IsWorkDay = False
            End If

        Next
    End Sub

    'just to make sure the same day clicked twice for workweekview
    Private Sub UltraMonthViewMulti1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraMonthViewMulti1.Click
        ' Unchecking fires CheckedValueChanged, which switches to the active day and halves the
        ' width.
        If chkworkweekview.Checked Then chkworkweekview.Checked = False
    End Sub
    'cancelled resize option
    Private Sub UltraDayView1_BeforeAppointmentResized(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinSchedule.BeforeAppointmentResizedEventArgs) Handles UltraDayView1.BeforeAppointmentResized
        ' Blocking resizing keeps each appointment at the length it was created with.
        e.Cancel = True
    End Sub
    ''' <summary>
    ''' Compares only the time of day against that weekday's work start and end, with both ends
    ''' included. The logical day values read here are not used. Example: with 09:00 to 17:00, 17:00
    ''' is True and 17:15 is False.
    ''' </summary>
    Private Function DoesDateIntersectWithAnyLogicalDay(ByVal dateToTest As Date) As Boolean

        Dim _logicalDayOffset As TimeSpan = UltraCalendarInfo1.LogicalDayOffset
        Dim _logicalDayDuration As TimeSpan = UltraCalendarInfo1.LogicalDayDuration
        Dim _startTime As Date = UltraCalendarInfo1.DaysOfWeek(dateToTest.DayOfWeek).WorkDayStartTime
        Dim _endTime As Date = UltraCalendarInfo1.DaysOfWeek(dateToTest.DayOfWeek).WorkDayEndTime
        If dateToTest.TimeOfDay >= _startTime.TimeOfDay AndAlso dateToTest.TimeOfDay <= _endTime.TimeOfDay Then
            Return True
        Else
            Return False
        End If

    End Function


    Private Sub UltraCalendarInfo1_BeforeAppointmentRemoved(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinSchedule.CancelableAppointmentEventArgs) Handles UltraCalendarInfo1.BeforeAppointmentRemoved

    End Sub
    ''' <summary>
    ''' Returns True when the employee already has a ticket detail line or a live appointment
    ''' overlapping StartTime to EndTime. The dates are joined into the SQL as text in the default
    ''' format.
    ''' </summary>
    Public Function Find_forOverlap(ByVal StartTime As Date, ByVal EndTime As Date, ByVal empFK As Long) As Boolean
        Dim _drTable As DataTable
        Dim _drRow As DataRow
        '======to make sure last saved appointment is not overlapped by time
        With db
            ' Four tests: the same start, an existing begin strictly inside the new range, an
            ' existing end strictly inside it, or the new start strictly inside an existing line.
            ' The current line item is excluded. Example: against 10:00 to 11:00, a new 10:30 to
            ' 11:30 overlaps, 09:00 to 12:00 overlaps, and 11:00 to 12:00 does not.
            _drTable = .GET_TABLE("SELECT COUNT(*) CNT FROM tblTicket_dtl WHERE ttd_Emp_fk =" & empFK & " and ((ttd_App_Begin_Time ='" & StartTime & "')  or (ttd_App_Begin_Time > '" & StartTime & "' AND ttd_App_Begin_Time < '" & EndTime & "') or (ttd_App_END_Time > '" & StartTime & "' AND ttd_App_END_Time < '" & EndTime & "') or ('" & StartTime & "' > ttd_App_Begin_Time AND '" & StartTime & "' < ttd_App_END_Time)) AND ttd_Pk <>" & Customer_Appointment._Lineitem_PK)


            ' COUNT(*) yields a single row, so this loop checks one value.
            For Each _drRow In _drTable.Rows
                If _drRow("cnt") <> 0 Then
                    Return True
                End If

            Next
        End With
        'put a check from the live table.
        _drTable = db.GET_TABLE("SELECT COUNT(*) CNT FROM tblAppointments WHERE ta_App_Employee_Fk =" & empFK & " and " & _
                                    "((ta_App_From_Time ='" & StartTime & "') or ('" & StartTime & "' > ta_App_From_Time and '" & StartTime & "' < ta_App_To_Time) or  (ta_App_From_Time > '" & StartTime & "' AND ta_App_From_Time < '" & EndTime & "') or " & _
                                    "(ta_App_To_Time > '" & StartTime & "' AND ta_App_To_Time < '" & EndTime & "')) and ta_App_status <> 'Cancel' " & IIf(App_Task_Pk > 0, " and ta_ticket_fk<>" & App_Task_Pk, " "))

        ' The query above ignores cancelled appointments. When App_Task_Pk is positive, it also
        ' ignores that ticket's appointments. It also catches a start that falls inside an
        ' existing appointment, but not one at the moment an appointment ends.
        For Each _drRow In _drTable.Rows
            If _drRow("cnt") <> 0 Then
                Return True
            End If
        Next

        ' Neither table had a conflicting row.
        Return False


    End Function

    Private Sub UltraCalendarInfo1_BeforeDisplayAppointmentDialog(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinSchedule.DisplayAppointmentDialogEventArgs) Handles UltraCalendarInfo1.BeforeDisplayAppointmentDialog
        ' Cancelling suppresses the built-in dialog. A temporary appointment is added at the
        ' selected slot's start instead, with the service's duration.
        e.Cancel = True
        With Me.UltraDayView1
            ''check the appointment 
            Dim _Appointment As Appointment
            _Appointment = UltraCalendarInfo1.Appointments.Add(.SelectedTimeSlotRange.StartDateTime, .SelectedTimeSlotRange.StartDateTime.AddMinutes(Customer_Appointment._AppointmentDuration), Customer_Appointment._Service_Name)
            _Appointment.Owner = .ActiveOwner
            ' Each flag is True when that end of the appointment falls outside the weekday's
            ' working hours. Example: with 09:00 to 17:00 and 60 minutes, a 16:30 slot ends at
            ' 17:30 and is rejected.
            Dim IsAfterEndTime As Boolean = Not Me.DoesDateIntersectWithAnyLogicalDay(_Appointment.StartDateTime)
            Dim IsBeforeStartTime As Boolean = Not Me.DoesDateIntersectWithAnyLogicalDay(_Appointment.EndDateTime)

            ' The checks run in order: working day, working hours, past time, then overlap. The
            ' database is queried only if the earlier checks pass, and each rejection removes the
            ' temporary appointment.
            If Not UltraCalendarInfo1.DaysOfWeek(_Appointment.StartDateTime.DayOfWeek).IsWorkDay Then
                UltraCalendarInfo1.Appointments.Remove(_Appointment)
                MsgBox("Access denied! since non working day.", MsgBoxStyle.Critical, "Appointment")
            ElseIf (IsAfterEndTime Or IsBeforeStartTime) Then
                UltraCalendarInfo1.Appointments.Remove(_Appointment)
                MsgBox("Access denied! as this appointment occurs in non working hours.", MsgBoxStyle.Critical, "Appointment")
            ElseIf _Appointment.StartDateTime < Now Then
                UltraCalendarInfo1.Appointments.Remove(_Appointment)
                MsgBox("Access denied! as this appointment occurs in the past", MsgBoxStyle.Exclamation, "Appointment")
            ElseIf Me.Find_forOverlap(_Appointment.StartDateTime, _Appointment.EndDateTime, Val(UltraComboEditor1.Value)) Then
                UltraCalendarInfo1.Appointments.Remove(_Appointment)
                MsgBox("Access denied! since appointment overlap", MsgBoxStyle.Exclamation, "Appointment")
            Else
                If MsgBox("Wish to fix the appointment on " & vbCr & vbLf & FormatDateTime(_Appointment.StartDateTime, DateFormat.LongDate).ToString & "  " & FormatDateTime(_Appointment.StartDateTime, DateFormat.LongTime).ToString, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Appointment") = MsgBoxResult.Yes Then

                    ' The caller reads these shared fields after the form closes. _setAppointment
                    ' marks that a booking was confirmed.
                    Customer_Appointment._AppointmentTime = _Appointment.StartDateTime
                    Customer_Appointment._AppointmentEndTime = _Appointment.EndDateTime
                    Customer_Appointment._setAppointment = True
                    Customer_Appointment._Emp_Fk = UltraComboEditor1.Value
                    Customer_Appointment._Emp_Name = UltraComboEditor1.Text.ToString
                    'To show the same Emp List in the next Appointment if the user books more than one appointnment
                    Customer_Appointment._LAST_SELECTED_EMP_LISTINDEX = UltraComboEditor1.Value
                    Me.Close()

                Else
                    ' When the user declines, the temporary appointment is removed so it does not
                    ' remain on the schedule.
                    UltraCalendarInfo1.Appointments.Remove(_Appointment)
                End If
            End If
        End With
    End Sub

    Private Sub UltraCalendarInfo1_BeforeSelectedAppointmentsChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinSchedule.BeforeSelectedAppointmentsEventArgs) Handles UltraCalendarInfo1.BeforeSelectedAppointmentsChange
        ' Cancelling every selection change keeps any appointment from being selected in the
        ' views.
        e.Cancel = True
    End Sub


End Class
