Imports System.Data.SqlClient
Imports System.IO
Imports System.Runtime.InteropServices
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinSchedule
Imports TestSupport
Imports Xunit

' 003's jobs through its own forms under Xvfb, started as `SolmeVo.exe "data source=..."` against the SQL Server stand-in
' loaded with sql/SolmeVo.sql (counter C1, Monday to Saturday 09:00-18:00, Anna and Ben, services 101-103, package 201).
Public Class JobTests
    Implements IDisposable

    Private ReadOnly sql As New SqlStandIn(False) ' by port: UDP 1434 is left to tests that need instance names
    ''' <summary>
    ''' Its timer starts at once and answers the forms' modal dialogs from the test thread.
    ''' </summary>
    Private ReadOnly dlg As New Dialogs()
    ' A working day after today.
    Private ReadOnly day As Date = Enumerable.Range(1, 2).Select(Function(i) Date.Today.AddDays(i)).First(Function(d) d.DayOfWeek <> System.DayOfWeek.Sunday)

    ''' <summary>
    ''' "__Internal" makes the call resolve inside the running Mono process instead of a separate
    ''' library.
    ''' </summary>
    <DllImport("__Internal")>
    Private Shared Sub mono_runtime_set_main_args(argc As Integer, argv As String())
    End Sub

    ''' <summary>
    ''' xUnit builds the class for each test, so each test gets a freshly loaded database. The
    ''' command line is also set again before any form reads it.
    ''' </summary>
    Public Sub New()
        sql.RunScript(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SolmeVo.sql"))
        ' The command line clsData.GetConnString reads, as the program gets it from mono.
        mono_runtime_set_main_args(2, {"SolmeVo.exe", "data source=127.0.0.1," & sql.Port & ";"})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Every open form is closed first, so no dialog or window carries over into the next test.
        ' Then the dialog timer and the database are disposed.
        For Each f In Application.OpenForms.Cast(Of Form).ToList() : f.Close() : Next
        dlg.Dispose()
        sql.Dispose()
    End Sub

    ''' <summary>
    ''' Opens a new connection on each call and returns the first column of the first row, or
    ''' Nothing when there is no row. Several statements may go in one batch, as in SavedTicket.
    ''' </summary>
    Private Function Q(text As String) As Object
        Using c As New SqlConnection(sql.ConnectionString("RPOS7"))
            c.Open()
            Return New SqlCommand(text, c).ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' A culture-independent literal with milliseconds; 10:30 on the day prints the date followed
    ''' by 10:30:00.000. SQL parses it the same way everywhere, and comparisons with stored values
    ''' match exactly.
    ''' </summary>
    Private Shared Function Canon(d As Date) As String
        Return d.ToString("yyyy-MM-dd HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture)
    End Function

    ' A ticket of one Haircut by Anna at 10:00 on the day, as Save_Ticket writes it.
    Private Sub SavedTicket(onDay As Date)
        ' 10:00 to 10:30 matches the 30-minute duration in the rows. The detail and appointment
        ' rows point at header key 1, the key this insert gets in the freshly loaded database,
        ' which later queries on ticket 1 also assume.
        Dim at = onDay.AddHours(10), ends = onDay.AddHours(10.5)
        Q("INSERT INTO tbl_App_Ticket_hdr (tath_Customer_code, tath_customer_name, tath_customer_phone, tath_Customer_Type, tath_member_fk, tath_member_name, tath_package_fk, tath_amount, tath_App_Status, tath_app_date, tath_sot_type) " &
          $"VALUES (0, 'Eve Walker', '5550199', 0, 0, '', 0, 300, 'Pending', '{Canon(onDay)}', 'Walk-in booking');" &
          "INSERT INTO tbl_App_Ticket_dtl (tatd_TicketFk, tatd_Item_code, tatd_Emp_code, tatd_res_code, tatd_app_end_Time, tatd_app_BeginTime, tatd_app_duration, tatd_Amount, tatd_item_ass_code) " &
          $"VALUES (1, 101, 1, 0, '{Canon(ends)}', '{Canon(at)}', 30, 300, 0);" &
          "INSERT INTO tblAppointments (ta_Ticket_Fk, ta_App_Employee_Fk, ta_App_Res_Fk, ta_App_date, ta_App_From_Time, ta_App_Duration, ta_App_To_Time, ta_App_Description, ta_App_Type, ta_App_Status) " &
          $"VALUES (1, 1, 0, '{Canon(onDay)}', '{Canon(at)}', 30, '{Canon(ends)}', 'Tkt:1  Eve Walker', 'T', 'Pending')")
    End Sub

    ' In frmAppointment: double-clicks Anna's slot at each time in turn (a refused one leaves the form open for the next).
    Private Function BookAt(ParamArray times() As Date) As Action(Of Form)
        ' Each time selects a 15-minute slot for the first owner and raises the dialog event as a
        ' double-click would. A refused time leaves the form open, so the next time is tried
        ' within the same call.
        Return Dialogs.Use(Of frmAppointment)(
            Sub(a)
                For Each at In times
                    a.UltraDayView1.SelectedTimeSlotRange = New TimeSlotRange(at, at.AddMinutes(15))
                    a.UltraDayView1.ActiveOwner = a.UltraCalendarInfo1.Owners(0)
                    Dialogs.Fire(a, "UltraCalendarInfo1_BeforeDisplayAppointmentDialog", New DisplayAppointmentDialogEventArgs())
                Next
            End Sub)
    End Function

    ''' <summary>
    ''' The row is made active before the handler runs, so code that reads ActiveRow sees the
    ''' clicked cell's row.
    ''' </summary>
    Private Shared Sub DoubleClick(t As frmTicket, row As Integer, column As String)
        t.grdCart.ActiveRow = t.grdCart.Rows(row)
        Dialogs.Fire(t, "grdCart_DoubleClickCell", New DoubleClickCellEventArgs(t.grdCart.Rows(row).Cells(column)))
    End Sub

    ''' <summary>
    ''' First throws when no item has that description, so a renamed item fails here.
    ''' </summary>
    Private Shared Sub PickItem(t As frmTicket, name As String)
        t.grdItem.ActiveRow = t.grdItem.Rows.Cast(Of UltraGridRow).First(Function(r) r.Cells("Description").Text = name)
        Dialogs.Fire(t, "grdItem_DoubleClickCell", New DoubleClickCellEventArgs(t.grdItem.ActiveRow.Cells("Description")))
    End Sub

    <Fact>
    Public Sub BookATicket()
        ' Both are filled inside dialog callbacks, which run in the dialogs' message loops, and
        ' are asserted only after the dialogs are gone.
        Dim workWeek As DateRange = Nothing
        Dim overlaps As Boolean() = Nothing
        ' Another ticket's appointment of Anna's, 12:30 to 13:00.
        Q("INSERT INTO tblAppointments (ta_Ticket_Fk, ta_App_Employee_Fk, ta_App_Res_Fk, ta_App_date, ta_App_From_Time, ta_App_Duration, ta_App_To_Time, ta_App_Description, ta_App_Type, ta_App_Status) " &
          $"VALUES (9, 1, 0, '{Canon(day)}', '{Canon(day.AddHours(12.5))}', 30, '{Canon(day.AddHours(13))}', 'Tkt:9', 'T', 'Pending')")
        Using t As New frmTicket
            t.Show()
            ' The first group is made active and clicked before PickItem searches the item grid.
            t.grdGroup.ActiveRow = t.grdGroup.Rows(0)
            Dialogs.Fire(t, "grdGroup_ClickCell", New ClickCellEventArgs(t.grdGroup.Rows(0).Cells(1)))
            PickItem(t, "Massage")
            ' Queued before PickItem because the package's selection dialog opens modally from the
            ' double-click and takes the next answer. Every component row is checked.
            dlg.Answer(Dialogs.Use(Of frmmultiSelect)(Sub(m)
                                                          For Each r As UltraGridRow In m.grdSeaarch.Rows : r.Cells("Chk").Value = 1 : Next
                                                          m.cmdOK.PerformClick()
                                                      End Sub))
            PickItem(t, "Cut and colour")
            Assert.Equal({"Massage", "Haircut", "Hair colour"}, t.grdCart.Rows.Cast(Of UltraGridRow).Select(Function(r) r.Cells("Description").Text))

            ' Massage at 10:00, Haircut at 11:00; Hair colour at 11:15 overlaps the haircut and is refused, 11:30 is taken.
            ' Then 10:15-10:30 lies within the massage, and 13:00-14:00 starts as the other ticket's appointment ends.
            dlg.Answer(Dialogs.Use(Of frmAppointment)(Sub(a)
                                                          ' Read from the calendar when the form opens, before
                                                          ' any slot is picked.
                                                          workWeek = a.UltraCalendarInfo1.SelectedDateRanges(0)
                                                          BookAt(day.AddHours(10))(a)
                                                      End Sub), Dialogs.Press("Yes"))
            ' Each Employee double-click opens frmAppointment for that cart row, which takes the
            ' answers queued just before it.
            DoubleClick(t, 0, "Employee")
            dlg.Answer(BookAt(day.AddHours(11)), Dialogs.Press("Yes"))
            DoubleClick(t, 1, "Employee")
            ' The three answers go, in order, to frmAppointment, to the OK of the refusal at
            ' 11:15, and to the Yes for 11:30.
            dlg.Answer(Dialogs.Use(Of frmAppointment)(Sub(a)
                                                          ' Asked for employee 1: 10:15-10:30 lies inside the
                                                          ' booked massage. 13:00-14:00 only touches the other
                                                          ' appointment's 13:00 end, so it is no overlap.
                                                          overlaps = {a.Find_forOverlap(day.AddHours(10.25), day.AddHours(10.5), 1), a.Find_forOverlap(day.AddHours(13), day.AddHours(14), 1)}
                                                          BookAt(day.AddHours(11.25), day.AddHours(11.5))(a)
                                                      End Sub), Dialogs.Press("OK"), Dialogs.Press("Yes"))
            DoubleClick(t, 2, "Employee")
            Assert.Equal({True, False}, overlaps)
            Assert.Contains("Access denied! since appointment overlap", dlg.Messages)
            ' Until the save, the cart's lines sit in tblTicket_dtl under ticket 0 and counter C1.
            ' After the save the table is empty, as checked at the end.
            Assert.Equal(3, CInt(Q("SELECT COUNT(*) FROM tblTicket_dtl WHERE ttd_Ticket_Fk = 0 AND ttd_Counter = 'C1'")))

            ' The resource search is answered by double-clicking the Name cell of its first row.
            dlg.Answer(Dialogs.Use(Of frmSearch)(Sub(s)
                                                     s.grdSeaarch.ActiveRow = s.grdSeaarch.Rows(0)
                                                     Dialogs.Fire(s, "grdSeaarch_DoubleClickCell", New DoubleClickCellEventArgs(s.grdSeaarch.Rows(0).Cells("Name")))
                                                 End Sub))
            DoubleClick(t, 0, "Resource")
            Assert.Equal("Massage room", t.grdCart.Rows(0).Cells("Resource").Text)

            ' The walk-in button asks for the name and then the phone number, each typed into an
            ' input box.
            dlg.Answer(Dialogs.Press("OK", "Eve Walker"), Dialogs.Press("OK", "5550199"))
            t.ubWalkin.PerformClick()
            ' OK and then Yes answer the two boxes the save opens.
            dlg.Answer(Dialogs.Press("OK"), Dialogs.Press("Yes"))
            t.ubSave.PerformClick()
        End Using

        ' frmAppointment shows the work week: Monday to Friday.
        Assert.Equal(System.DayOfWeek.Monday, workWeek.StartDate.DayOfWeek)
        ' Monday plus 4 days is Friday.
        Assert.Equal(4, (workWeek.EndDate - workWeek.StartDate).Days)
        Assert.Contains(dlg.Messages, Function(m) m.StartsWith("Ticket ID : 1"))
        Assert.Equal("Eve Walker|5550199|Pending", Q("SELECT tath_customer_name + '|' + tath_customer_phone + '|' + tath_App_Status FROM tbl_App_Ticket_hdr"))
        ' 2200 is the stored total for the three booked services.
        Assert.Equal(2200D, CDec(Q("SELECT tath_amount FROM tbl_App_Ticket_hdr")))
        Assert.Equal(3, CInt(Q("SELECT COUNT(*) FROM tbl_App_Ticket_dtl WHERE tatd_TicketFk = 1")))
        ' Only the massage's appointment, at 10:00, carries resource 1.
        Assert.Equal(1, CInt(Q($"SELECT COUNT(*) FROM tblAppointments WHERE ta_Ticket_Fk = 1 AND ta_App_Res_Fk = 1 AND ta_App_From_Time = '{Canon(day.AddHours(10))}'")))
        Assert.Equal(3, CInt(Q("SELECT COUNT(*) FROM tblAppointments WHERE ta_Ticket_Fk = 1 AND ta_App_Type = 'T'")))
        Assert.Equal(0, CInt(Q("SELECT COUNT(*) FROM tblTicket_dtl")))
        ' The save also queued one print: PrintNo 1 for profile 7.
        Assert.Equal("1", Q("SELECT PrintNo FROM printserver..PPTStatus WHERE ProfileId = 7"))
    End Sub

    <Fact>
    Public Sub LeaveTheFilterRowWithEnter()
        Using t As New frmTicket
            t.Show()
            t.grdGroup.ActiveRow = t.grdGroup.Rows(0)
            Dialogs.Fire(t, "grdGroup_ClickCell", New ClickCellEventArgs(t.grdGroup.Rows(0).Cells(1)))
            dlg.Answer(Dialogs.Use(Of frmmultiSelect)(Sub(m)
                                                          ' All rows are cleared and only row 1 is checked,
                                                          ' with the filter row active when Enter is pressed.
                                                          For Each r As UltraGridRow In m.grdSeaarch.Rows : r.Cells("Chk").Value = 0 : Next
                                                          m.grdSeaarch.Rows(1).Cells("Chk").Value = 1
                                                          m.grdSeaarch.Rows.FilterRow.Activate()
                                                          ' KeyDown and KeyUp both fire, as a real key press
                                                          ' would. Afterwards the cart must hold only the
                                                          ' checked item.
                                                          Dialogs.Fire(m, "grdSeaarch_KeyDown", New KeyEventArgs(Keys.Enter))
                                                          Dialogs.Fire(m, "grdSeaarch_KeyUp", New KeyEventArgs(Keys.Enter))
                                                          m.cmdOK.PerformClick()
                                                      End Sub))
            PickItem(t, "Cut and colour")
            Assert.Equal({"Hair colour"}, t.grdCart.Rows.Cast(Of UltraGridRow).Select(Function(r) r.Cells("Description").Text))
        End Using
    End Sub

    <Fact>
    Public Sub EditASavedTicket()
        SavedTicket(day)
        Using t As New frmTicket
            t.Show()
            ' The input box gives cmdEdit ticket number 1.
            dlg.Answer(Dialogs.Press("OK", "1"))
            t.cmdEdit.PerformClick()
            Assert.Equal("Eve Walker", t.lblName.Text)
            ' The haircut moves to 10:15, over its own old slot, which the edit does not count as taken.
            dlg.Answer(BookAt(day.AddHours(10.25)), Dialogs.Press("Yes"))
            DoubleClick(t, 0, "Employee")
            ' OK and then No answer the save's two questions.
            dlg.Answer(Dialogs.Press("OK"), Dialogs.Press("No"))
            t.ubSave.PerformClick()
        End Using
        Assert.Contains(dlg.Messages, Function(m) m.StartsWith("Ticket ID : 1"))
        ' The edit updates the one saved ticket instead of adding another.
        Assert.Equal(1, CInt(Q("SELECT COUNT(*) FROM tbl_App_Ticket_hdr")))
        Assert.Equal(1, CInt(Q($"SELECT COUNT(*) FROM tbl_App_Ticket_dtl WHERE tatd_TicketFk = 1 AND tatd_app_BeginTime = '{Canon(day.AddHours(10.25))}'")))
        ' The appointment row moved along with the detail line.
        Assert.Equal(Canon(day.AddHours(10.25)), Canon(CDate(Q("SELECT ta_App_From_Time FROM tblAppointments WHERE ta_Ticket_Fk = 1"))))
    End Sub

    <Fact>
    Public Sub ChangeAnAppointmentsStatus()
        SavedTicket(Date.Today)
        Using t As New frmTicket
            t.Show()
            ' The status form is answered first. The Yes, Yes, reason input and final Yes then go
            ' in order to the boxes it opens.
            dlg.Answer(Dialogs.Use(Of frmAppointmentStatus)(
                Sub(s)
                    ' Cancel, confirmed twice, with a reason.
                    s.udStatus.OnPicked("Cancel")
                    ' Fired as if the status list had just closed after Cancel was picked.
                    Dialogs.Fire(s, "grdHdr_AfterCellListCloseUp", New CellEventArgs(s.grdHdr.Rows(0).Cells("Status")))
                    ' Performed by Ben, job started 10:06 (Enter in the cell saves it).
                    s.udPerformed.OnPicked(2)
                    ' The pick is employee key 2, which the detail's performed-by column stores.
                    Dialogs.Fire(s, "grdDetails_AfterCellListCloseUp", New CellEventArgs(s.grdDetails.Rows(0).Cells("PerformedBy")))
                    s.grdDetails.ActiveCell = s.grdDetails.Rows(0).Cells("Job_B_Time")
                    ' 10.1 hours is 10:06.
                    s.grdDetails.ActiveCell.Value = Date.Today.AddHours(10.1)
                    Dialogs.Fire(s, "grdDetails_KeyDown", New KeyEventArgs(Keys.Enter))
                    s.cmdPrintTicket.PerformClick()
                    ' Closed by hand, because the form otherwise waits for the user.
                    s.Close()
                End Sub), Dialogs.Press("Yes"), Dialogs.Press("Yes"), Dialogs.Press("OK", "Customer called"), Dialogs.Press("Yes"))
            ' Opens the status form modally, and the queued answers take over from here.
            Dialogs.Fire(t, "picStatus_Click")
        End Using
        Assert.Equal("Cancel|Customer called", Q("SELECT tath_App_Status + '|' + tath_cancel_reason FROM tbl_App_Ticket_hdr"))
        Assert.Equal("Cancel", Q("SELECT ta_App_Status FROM tblAppointments"))
        Assert.Equal(2, CInt(Q("SELECT tatd_Performed_Emp_Code FROM tbl_App_Ticket_dtl")))
        Assert.Equal(Date.Today.AddHours(10.1), CDate(Q("SELECT tatd_Job_start_Time FROM tbl_App_Ticket_dtl")))
        Assert.Equal("1", Q("SELECT PrintNo FROM printserver..PPTStatus"))
    End Sub

    <Fact>
    Public Sub CloseAStatusListWithoutPicking()
        SavedTicket(Date.Today)
        ' A second header with key 2 and no appointments.
        Q("INSERT INTO tbl_App_Ticket_hdr (tath_customer_name, tath_Customer_Type, tath_package_fk, tath_amount, tath_App_Status, tath_app_date) " &
          $"VALUES ('Finn Roe', 0, 0, 300, 'Pending', '{Canon(Date.Today)}')")
        Using t As New frmTicket
            t.Show()
            dlg.Answer(Dialogs.Use(Of frmAppointmentStatus)(
                Sub(s)
                    s.udStatus.OnPicked("Check in")
                    Dialogs.Fire(s, "grdHdr_AfterCellListCloseUp", New CellEventArgs(s.grdHdr.Rows(0).Cells("Status")))
                    ' The second ticket's list is opened and closed with nothing picked.
                    Dialogs.Fire(s, "grdHdr_AfterCellListCloseUp", New CellEventArgs(s.grdHdr.Rows(1).Cells("Status")))
                    s.Close()
                End Sub))
            Dialogs.Fire(t, "picStatus_Click")
        End Using
        ' Statuses are read by keys 1 and 2. The checked-in ticket changed, while the list closed
        ' with nothing picked left the other ticket at Pending.
        Assert.Equal("Check in,Pending", String.Join(",", Enumerable.Range(1, 2).Select(Function(k) Q($"SELECT tath_App_Status FROM tbl_App_Ticket_hdr WHERE tath_Ticket_Pk = {k}"))))
    End Sub

    <Fact>
    Public Sub BlockAnEmployee()
        Dim blocked As String = Nothing, edited As Object = Nothing
        Using t As New frmTicket
            t.Show()
            dlg.Answer(Dialogs.Use(Of frmBlock_Resources)(
                Sub(b)
                    b.cmbType.SelectedIndex = 1
                    b.cmbRes_emp.SelectedIndex = 1
                    b.cmbReasonType.SelectedIndex = 2
                    ' The block spans 13:00 to 14:00.
                    b.DTFrom.DateTime = day.AddHours(13) : b.DTTo.DateTime = day.AddHours(14)
                    b.txtComment.Text = "Lunch"
                    b.CMDOK.PerformClick()
                    ' After the save, the grid's first row names the blocked employee.
                    blocked = b.UGrid_Res.Rows(0).Cells("Resources_Employee").Text
                    ' A block around it is refused.
                    b.DTFrom.DateTime = day.AddHours(12) : b.DTTo.DateTime = day.AddHours(15)
                    ' 12:00-15:00 encloses the saved block, so this save is refused. Its
                    ' already-blocked message is answered by the queued OK.
                    b.CMDOK.PerformClick()
                    ' Edited in the grid: 14:30 typed into the end, and one Enter saves it.
                    Dim row = b.UGrid_Res.Rows(0)
                    b.UGrid_Res.ActiveCell = row.Cells("To Date")
                    b.UGrid_Res.PerformAction(UltraGridAction.EnterEditMode)
                    ' The grid edits through a DataGridView, whose editing control takes the typed
                    ' end time.
                    b.UGrid_Res.Controls.OfType(Of DataGridView).Single().EditingControl.Text = day.AddHours(14.5).ToString()
                    Dialogs.Fire(b, "UGrid_Res_KeyDown", New KeyEventArgs(Keys.Enter))
                    ' Read while the form is open and before the delete. 13:00 to 14:30 is 90
                    ' minutes, and the block's appointment has type B with the comment as its
                    ' description.
                    edited = Q($"SELECT ta_App_Type + '|' + ta_App_Description + '|' + CAST(ta_App_Duration AS varchar(5)) FROM tblAppointments JOIN tbl_Res_Emp_Blk ON TREB_APP_ID = ta_ID WHERE ta_App_Employee_Fk = 2 AND ta_App_To_Time = '{Canon(day.AddHours(14.5))}' AND TREB_ToDate = ta_App_To_Time")
                    ' Deleted.
                    Dialogs.Fire(b, "UGrid_Res_BeforeRowsDeleted", New BeforeRowsDeletedEventArgs({row}))
                    b.Close()
                End Sub), Dialogs.Press("OK"))
            Dialogs.Fire(t, "BlockEmployeeResourcesToolStripMenuItem_Click")
        End Using
        Assert.Equal("Ben", blocked)
        Assert.StartsWith("EMPLOYEE  alreay blocked", dlg.Messages.Single())
        Assert.Equal("B|Lunch|90", edited)
        Assert.Equal(0, CInt(Q("SELECT COUNT(*) FROM tbl_Res_Emp_Blk")) + CInt(Q("SELECT COUNT(*) FROM tblAppointments")))
    End Sub

    <Fact>
    Public Sub SaveTheWorkingDays()
        Using t As New frmTicket
            t.Show()
            dlg.Answer(Dialogs.Use(Of frmOptions)(
                Sub(o)
                    ' Row index 6 is the row saved as tbwh_Day 6.
                    Dim saturday = o.UltraGrid1.Rows(6)
                    saturday.Cells("Working day").Value = 0
                    saturday.Cells("End time").Value = New Date(1900, 1, 1, 14, 0, 0)
                    o.ubSave.PerformClick()
                End Sub))
            Dialogs.Fire(t, "WorkingDaysScheduleToolStripMenuItem_Click")
        End Using
        ' The changed end time reaches the table as given.
        Assert.Equal(New Date(1900, 1, 1, 14, 0, 0), CDate(Q("SELECT tbwh_Working_end_time FROM tblBIZworkingdays WHERE tbwh_Day = 6")))
        ' Saturday is off now; Sunday stays off and Monday on.
        Assert.Equal("0,1,1,1,1,1,0", String.Join(",", Enumerable.Range(0, 7).Select(Function(d) Q($"SELECT tbwh_Working_status FROM tblBIZworkingdays WHERE tbwh_Day = {d}"))))
    End Sub

    <Fact>
    Public Sub BrowseTheAppointmentsHistory()
        SavedTicket(day)
        Using t As New frmTicket
            t.Show()
            ' The grouping form opens without being modal, so the click returns and Single finds
            ' exactly one open.
            Dialogs.Fire(t, "picAppointments_Click")
            Dim g = Application.OpenForms.OfType(Of frmAppointmentGrouping).Single()
            Assert.Equal("Anna", g.ultraCalendarInfo1.Appointments(0).Owner.Name)
            ' Each view is chosen through its toolbar tool. Only the work week is checked for a
            ' count, which is 5 days.
            For Each view In {"WorkWeek", "Day", "Week", "Month", "Timeline"}
                Dialogs.Fire(g, "ultraToolbarsManager1_ToolClick", New Infragistics.Win.UltraWinToolbars.ToolClickEventArgs(g.ultraToolbarsManager1.Tools.Item(view)))
                If view = "WorkWeek" Then Assert.Equal(5, g.ultraCalendarInfo1.SelectedDateRanges.SelectedDaysCount)
            Next
            ' After the last view, Timeline, the property grid shows the timeline's grouping
            ' properties.
            Assert.IsType(Of UltraTimelineViewAppointmentGroupingProperties)(g.propertyGrid1.SelectedObject)
            ' Find an owner: Ben.
            Dim find = CType(g.ultraToolbarsManager1.Tools.Item("FindOwner"), Infragistics.Win.UltraWinToolbars.ComboBoxTool)
            Assert.Equal({"Anna", "Ben"}, find.ValueList.ValueListItems.Cast(Of Infragistics.Win.ValueListItem).Select(Function(i) i.DisplayText))
            find.SelectedItem = find.ValueList.ValueListItems(1)
            Dialogs.Fire(g, "ultraToolbarsManager1_ToolValueChanged", New Infragistics.Win.UltraWinToolbars.ToolEventArgs(find))
            ' Choosing an owner resets the combo's text to its prompt.
            Assert.Equal("(Find An Owner)", find.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ApplyThenOkAnOwner()
        Dim afterApply As DialogResult
        Using t As New frmTicket
            t.Show()
            Dialogs.Fire(t, "picAppointments_Click")
            Dim g = Application.OpenForms.OfType(Of frmAppointmentGrouping).Single()
            dlg.Answer(Dialogs.Use(Of frmOwners)(
                Sub(o)
                    o.txtName.Text = "Cara"
                    ' Apply saves without closing the form, so DialogResult stays None.
                    o.cmdApply.PerformClick()
                    afterApply = o.DialogResult
                    o.txtEmailAddress.Text = "cara@example.com"
                    o.cmdOk.PerformClick()
                End Sub))
            Dialogs.Fire(g, "ultraToolbarsManager1_ToolClick", New Infragistics.Win.UltraWinToolbars.ToolClickEventArgs(g.ultraToolbarsManager1.Tools.Item("AddOwner")))
            Assert.Equal(DialogResult.None, afterApply)
            ' The new owner is the third, after the two loaded ones, and keeps the email address
            ' set after Apply.
            Assert.Equal("Cara|cara@example.com", g.ultraCalendarInfo1.Owners(2).Name & "|" & g.ultraCalendarInfo1.Owners(2).EmailAddress)
        End Using
    End Sub

    <Fact>
    Public Sub FindAMemberWithTheBalance()
        ' A voucher of -6000 which, with the 5000 paid in, leaves the member a balance of -1000.
        Q("INSERT INTO RPOS7TRACDB..accofflinevoucher VALUES (1, 1, 5001, -6000)")
        Using t As New frmTicket
            t.Show()
            dlg.Answer(Dialogs.Use(Of frmSearch)(Sub(s)
                                                     s.grdSeaarch.ActiveRow = s.grdSeaarch.Rows(0)
                                                     Dialogs.Fire(s, "grdSeaarch_DoubleClickCell", New DoubleClickCellEventArgs(s.grdSeaarch.Rows(0).Cells("Name")))
                                                 End Sub))
            ' The member button opens the search, and its first row is picked.
            t.ubMember.PerformClick()
            Assert.Equal("Carla Diaz|Park Street", t.lblName.Text & "|" & t.lblStreet.Text)
            Assert.Equal("Dan Diaz", CType(t.cboMember.DataSource, DataTable).Rows(1)("NAME"))
            Assert.Equal(1, CInt(t.cboMembership.SelectedItem.DataValue))
            ' 5000 paid in and 6000 spent: 1000 owed, a debit.
            Assert.Equal(FormatNumber(-1000, 2), t.lblBalance.Text)
        End Using
    End Sub
End Class
