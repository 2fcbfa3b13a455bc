' Loads owners and their appointments through db.GET_TABLE into one shared ultraCalendarInfo1 and
' shows them, grouped by owner, in an Infragistics day, week, month or timeline view chosen from
' the toolbar. Load runs in a fixed order: connect, read working hours, build owners and their
' appointments, then configure grouping and styling. Every view reads the same calendar info, so
' owners, appointments and selected date ranges changed in one handler appear in all of them.
' Selecting an appointment takes two events: the Before handler records its tag, and the After
' handler selects every appointment that carries the same tag. The handlers at the end cancel
' resizing, moving, removing and the appointment dialog, so the grid is display-only.
Imports System.Drawing.Printing

Public Class frmAppointmentGrouping

    ''' <summary>
    ''' Tag of the first appointment in the selection being made. It is written in
    ''' BeforeSelectedAppointmentsChange and read in AfterSelectedAppointmentsChange. It holds ""
    ''' when the new selection is empty or its first item has no tag.
    ''' </summary>
    Private selected_appointmentTag As String
    ''' <summary>
    ''' When this equals 1, AddOwners hides every owner after index 0. AddOwners runs only from
    ''' Load, so the value must be set before the form is shown to have any effect.
    ''' </summary>
    Public Show_app_emp_count As Int32

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region " Private Classes "

#End Region

#Region " Form Variables "


    ''' <summary>
    ''' The four fields below back the lazily created properties of the same names. Once created,
    ''' each object is reused, so the property grid keeps editing the same instance when the user
    ''' switches views back and forth.
    ''' </summary>
    Private _ultraDayViewAppointmentGroupingProperties As UltraDayViewAppointmentGroupingProperties = Nothing
    Private _ultraWeekViewAppointmentGroupingProperties As UltraMonthViewSingleBaseAppointmentGroupingProperties = Nothing
    Private _ultraMonthViewSingleAppointmentGroupingProperties As UltraMonthViewSingleBaseAppointmentGroupingProperties = Nothing
    Private _ultraTimelineViewAppointmentGroupingProperties As UltraTimelineViewAppointmentGroupingProperties = Nothing

    ''' <summary>
    ''' Owner under the pointer at the last mouse-down on any schedule control, or Nothing.
    ''' mnuEditOwner_Click reads it, so it must be set by scheduleControl_MouseDown before the menu
    ''' item is used.
    ''' </summary>
    Private _ownerAtPoint As Infragistics.Win.UltraWinSchedule.Owner = Nothing

#End Region

#Region " Event Handlers "


    ''' <summary>
    ''' Handles every toolbar and menu click by key. _date is taken before the Select, so the
    ''' WorkWeek branch works from the day that was active when the click happened, or from today if
    ''' no day is active.
    ''' </summary>
    Private Sub ultraToolbarsManager1_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles ultraToolbarsManager1.ToolClick

        Dim _date As Date

        Dim day As Infragistics.Win.UltraWinSchedule.Day = Me.ultraCalendarInfo1.ActiveDay
        _date = If(day IsNot Nothing, day.Date, Date.Today)

        Select Case e.Tool.Key
            Case "Options"
                Dim _frmOptions As frmOptions = New frmOptions
                _frmOptions.ShowDialog(Me)
                ' Working hours are read again from the tables after the options dialog closes.
                set_Business_working_hours()

            Case "Today"
                ' Passing True to GetDay asks for the Day object to be created if it is not yet in
                ' the calendar, so ActiveDay always gets a non-null value here.
                day = Me.ultraCalendarInfo1.GetDay(Date.Today, True)
                Me.ultraCalendarInfo1.ActiveDay = day

                Dim workWeekTool As Infragistics.Win.UltraWinToolbars.StateButtonTool = Me.ultraToolbarsManager1.Tools.Item("WorkWeek")
                ' Keeps the current mode. In work-week mode the whole Monday-to-Friday range
                ' around today is selected; otherwise only the active day is.
                If workWeekTool.Checked Then
                    Me.SelectWorkWeek(Date.Today)
                Else
                    Me.SelectActiveDay()
                End If

            Case "Day", "WorkWeek", "Week", "Month", "Timeline"
                ' hide all view controls
                Me.ultraDayView1.Visible = False
                Me.ultraWeekView1.Visible = False
                Me.ultraMonthViewSingle1.Visible = False
                Me.ultraTimelineView1.Visible = False

                If e.Tool.Key = "Day" OrElse e.Tool.Key = "WorkWeek" Then
                    If e.Tool.Key = "WorkWeek" Then
                        Me.SelectWorkWeek(_date)
                    Else
                        Me.SelectActiveDay()
                    End If

                    ' The property grid is pointed at the grouping-properties object bound to
                    ' whichever view is being shown.
                    Me.propertyGrid1.SelectedObject = Me.UltraDayViewAppointmentGroupingProperties

                    Me.ultraDayView1.Dock = DockStyle.Fill
                    Me.ultraDayView1.Visible = True
                Else
                    ' Week, month and timeline start from a single-day selection on the active
                    ' day.
                    Me.SelectActiveDay()

                    If e.Tool.Key = "Week" Then
                        Me.propertyGrid1.SelectedObject = Me.UltraWeekViewAppointmentGroupingProperties
                        Me.ultraWeekView1.Dock = DockStyle.Fill
                        Me.ultraWeekView1.Visible = True
                    ElseIf e.Tool.Key = "Month" Then
                        Me.propertyGrid1.SelectedObject = Me.UltraMonthViewSingleAppointmentGroupingProperties
                        Me.ultraMonthViewSingle1.Dock = DockStyle.Fill
                        Me.ultraMonthViewSingle1.Visible = True
                    ElseIf e.Tool.Key = "Timeline" Then
                        Me.propertyGrid1.SelectedObject = Me.UltraTimelineViewAppointmentGroupingProperties
                        Me.ultraTimelineView1.Dock = DockStyle.Fill
                        Me.ultraTimelineView1.Visible = True
                    End If
                End If

            Case "menuMain_File_Exit"
                Me.Close()

            Case "menuMain_View_Standard"
                Me.ultraToolbarsManager1.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.WindowsXP

                Me.ultraCalendarLook1.ViewStyle = Infragistics.Win.UltraWinSchedule.ViewStyle.Standard
                Me.ultraMonthViewMulti1.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
                Me.UpdateColors()

            Case "menuMain_View_Office2003"
                Me.ultraToolbarsManager1.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2003

                Me.ultraCalendarLook1.ViewStyle = Infragistics.Win.UltraWinSchedule.ViewStyle.Office2003
                Me.ultraMonthViewMulti1.BorderStyle = Infragistics.Win.UIElementBorderStyle.Default
                Me.UpdateColors()

            Case "menuMain_View_VisualStudio2005"
                Me.ultraToolbarsManager1.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.VisualStudio2005
                Me.ultraCalendarLook1.ViewStyle = Infragistics.Win.UltraWinSchedule.ViewStyle.VisualStudio2005
                Me.ultraMonthViewMulti1.BorderStyle = Infragistics.Win.UIElementBorderStyle.Default
                Me.UpdateColors()

            ' The color scheme must be set before the toolbar and calendar styles are switched to
            ' Office2007, so both pick up the chosen scheme when they repaint.
            Case "menuMain_View_Office2007_Blue", "menuMain_View_Office2007_Black", "menuMain_View_Office2007_Silver"
                Select Case e.Tool.Key
                    Case "menuMain_View_Office2007_Blue"
                        Infragistics.Win.Office2007ColorTable.ColorScheme = Infragistics.Win.Office2007ColorScheme.Blue
                    Case "menuMain_View_Office2007_Black"
                        Infragistics.Win.Office2007ColorTable.ColorScheme = Infragistics.Win.Office2007ColorScheme.Black
                    Case "menuMain_View_Office2007_Silver"
                        Infragistics.Win.Office2007ColorTable.ColorScheme = Infragistics.Win.Office2007ColorScheme.Silver
                End Select

                Me.ultraToolbarsManager1.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2007
                Me.ultraCalendarLook1.ViewStyle = Infragistics.Win.UltraWinSchedule.ViewStyle.Office2007
                Me.ultraMonthViewMulti1.BorderStyle = Infragistics.Win.UIElementBorderStyle.Default
                Me.UpdateColors()

            Case "Owners"
                Dim frmOwners As frmOwners = New frmOwners(Me.ultraCalendarInfo1, Nothing)
                frmOwners.ShowDialog(Me)

            Case "Color"
                Dim _frmCalendarColoring As frmCalendarColoring = New frmCalendarColoring(Me.ultraCalendarLook1)
                _frmCalendarColoring.ShowDialog(Me)

            Case "AddAppointment", "AddNote"
                Dim owner As Infragistics.Win.UltraWinSchedule.Owner = Nothing
                ' An owner is requested only when some visible view groups by owner. Otherwise
                ' owner stays Nothing, and the new item is not tied to any owner.
                If Me.IsAppointmentGroupingInEffect Then
                    ' IIf returns Object; the result is converted to String on assignment, giving
                    ' "Appointment" or "Note".
                    Dim itemDescription As String = IIf(e.Tool.Key = "AddAppointment", "Appointment", "Note")

                    Dim frmSelectOwner As frmSelectOwner = New frmSelectOwner(Me.ultraCalendarInfo1, "Select the Owner of the new " & itemDescription)
                    frmSelectOwner.ShowDialog(Me)
                    owner = frmSelectOwner.SelectedOwner
                End If

                If e.Tool.Key = "AddAppointment" Then
                    ' A new appointment starts at the current moment and lasts 30 minutes; for
                    ' example, 14:10 gives 14:10–14:40.
                    Dim app As Infragistics.Win.UltraWinSchedule.Appointment = Me.ultraCalendarInfo1.Appointments.Add(DateTime.Now, DateTime.Now.AddMinutes(30), "New Appointment")
                    app.Owner = owner
                Else
                    Dim note As Infragistics.Win.UltraWinSchedule.Note = Me.ultraCalendarInfo1.Notes.Add(Date.Today, "New Note")
                    note.Owner = owner
                End If

            Case "AddOwner"
                Dim owner As Infragistics.Win.UltraWinSchedule.Owner = Nothing
                ' The key and name both come from the owner count before adding. With 12 owners,
                ' the new owner is "NewOwner12".
                Dim ownerCount As Integer = Me.ultraCalendarInfo1.Owners.Count
                owner = Me.ultraCalendarInfo1.Owners.Add("NewOwner" & ownerCount.ToString(), "NewOwner" & ownerCount.ToString())
                Dim frmOwners As frmOwners = New frmOwners(Me.ultraCalendarInfo1, owner)
                ' The owner is added before the dialog opens so the dialog can edit it. Cancelling
                ' removes it again, leaving the collection as it was.
                If frmOwners.ShowDialog(Me) = DialogResult.Cancel Then
                    Me.ultraCalendarInfo1.Owners.Remove(owner)
                End If

            Case "Print"
                ' The print document is given the current calendar info and look on each print, so
                ' the preview reflects the latest data and style.
                Me.ultraSchedulePrintDocument1.CalendarInfo = Me.ultraCalendarInfo1
                Me.ultraSchedulePrintDocument1.CalendarLook = Me.ultraCalendarLook1

                Me.printPreviewDialog1.Document = Me.ultraSchedulePrintDocument1

                Me.printPreviewDialog1.ShowDialog(Me)

        End Select
    End Sub


    Private Sub frmAppointmentGrouping_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' One MouseDown handler serves all four views. It tells them apart by sender.
        AddHandler Me.ultraDayView1.MouseDown, AddressOf Me.scheduleControl_MouseDown
        AddHandler Me.ultraWeekView1.MouseDown, AddressOf Me.scheduleControl_MouseDown
        AddHandler Me.ultraMonthViewSingle1.MouseDown, AddressOf Me.scheduleControl_MouseDown
        AddHandler Me.ultraTimelineView1.MouseDown, AddressOf Me.scheduleControl_MouseDown
        ' DB_CONNECT is called before any GET_TABLE call made by set_Business_working_hours and
        ' AddOwners below.
        db.DB_CONNECT()
        set_Business_working_hours()
        Me.AddOwners()
        ' Day view groups columns by owner, then by date inside each owner; each column is at
        ' least 150 pixels wide.
        Me.ultraDayView1.GroupingStyle = Infragistics.Win.UltraWinSchedule.DayViewGroupingStyle.DateWithinOwner
        Me.ultraDayView1.MinimumColumnWidth = 150
        Me.ultraWeekView1.OwnerDisplayStyle = Infragistics.Win.UltraWinSchedule.OwnerDisplayStyle.Separate
        ' Week, month and timeline each show owners side by side, at most two at a time; more
        ' owners require scrolling.
        Me.ultraWeekView1.MaximumOwnersInView = 2


        Me.ultraMonthViewSingle1.OwnerDisplayStyle = Infragistics.Win.UltraWinSchedule.OwnerDisplayStyle.Separate
        Me.ultraMonthViewSingle1.MaximumOwnersInView = 2

        Me.ultraTimelineView1.OwnerGroupingStyle = Infragistics.Win.UltraWinSchedule.TimelineViewOwnerGroupingStyle.Separate
        Me.ultraTimelineView1.MaximumOwnersInView = 2

        Me.ultraDayView1.Dock = DockStyle.Fill
        Me.ultraDayView1.Visible = True

        Me.ultraToolbarsManager1.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2007
        Me.ultraCalendarLook1.ViewStyle = Infragistics.Win.UltraWinSchedule.ViewStyle.Office2007

        ' The splitter takes its color from the default Outlook2007 scheme's base color, matching
        ' the Office2007 style set just above.
        Me.splitter1.BackColor = Me.ultraCalendarLook1.Outlook2007ColorSchemes.DefaultScheme.BaseColor

        Me.ultraDayView1.ShowClickToAddIndicator = Infragistics.Win.DefaultableBoolean.False
        Me.ultraWeekView1.ShowClickToAddIndicator = Infragistics.Win.DefaultableBoolean.False
        Me.ultraMonthViewSingle1.ShowClickToAddIndicator = Infragistics.Win.DefaultableBoolean.False

    End Sub

    ''' <summary>
    ''' Runs after the selection changes. If the recorded tag is non-zero, it also selects every
    ''' appointment whose Tag equals that tag. Tags are ticket keys from Add_Appointments, so one
    ''' click selects all appointments of a ticket. Val("") is 0, so an empty selection does nothing
    ''' here.
    ''' </summary>
    Private Sub ultraCalendarInfo1_AfterSelectedAppointmentsChange(ByVal sender As Object, ByVal e As EventArgs) Handles ultraCalendarInfo1.AfterSelectedAppointmentsChange
        If Val(selected_appointmentTag) <> 0 Then
            Dim ap As Infragistics.Win.UltraWinSchedule.Appointment
            For Each ap In ultraCalendarInfo1.Appointments
                ' Tag is compared as text with the stored string, so "57" matches only "57" and
                ' not "057".
                If ap.Tag = selected_appointmentTag Then
                    ap.Selected = True
                End If
            Next
        End If
    End Sub

    Private Sub ultraCalendarInfo1_CalendarInfoChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinSchedule.CalendarInfoChangedEventArgs) Handles ultraCalendarInfo1.CalendarInfoChanged

        ' The find-owner combo is rebuilt only when the change affects the Owners property. Other
        ' calendar changes are ignored.
        If Not e.PropChangeInfo.FindPropId(Infragistics.Win.UltraWinSchedule.PropertyIds.Owners) Is Nothing Then
            Me.PopulateFindOwnerCombo()
        End If

    End Sub


    ''' <summary>
    ''' Reacts only to the FindOwner combo. It reads the Owner stored as the chosen item's DataValue
    ''' by PopulateFindOwnerCombo and scrolls it into view in whichever view is visible.
    ''' </summary>
    Private Sub ultraToolbarsManager1_ToolValueChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolEventArgs) Handles ultraToolbarsManager1.ToolValueChanged
        If e.Tool.Key <> "FindOwner" Then
            Return
        End If

        Dim combo As Infragistics.Win.UltraWinToolbars.ComboBoxTool = CType(e.Tool, Infragistics.Win.UltraWinToolbars.ComboBoxTool)
        If combo Is Nothing Then
            Return
        End If

        ' Typed text that matches no list item leaves SelectedItem without a ValueListItem, so
        ' nothing is done.
        If Not TypeOf combo.SelectedItem Is Infragistics.Win.ValueListItem Then
            Return
        End If

        Dim vli As Infragistics.Win.ValueListItem = CType(combo.SelectedItem, Infragistics.Win.ValueListItem)

        Dim owner As Infragistics.Win.UltraWinSchedule.Owner = CType(vli.DataValue, Infragistics.Win.UltraWinSchedule.Owner)
        If owner Is Nothing Then
            Return
        End If

        If Me.ultraDayView1.Visible Then
            ' Day view columns are keyed by both date and owner, so the active day (or today) is
            ' used to find the owner's column.
            Dim _date As Date = If(Me.ultraCalendarInfo1.ActiveDay IsNot Nothing, Me.ultraCalendarInfo1.ActiveDay.Date, Date.Today)
            If Not Me.ultraDayView1.IsColumnInView(_date, owner) Then

                Me.ultraDayView1.EnsureColumnInView(_date, owner, True)
            End If
        ElseIf Me.ultraWeekView1.Visible Then
            If Not Me.ultraWeekView1.IsOwnerInView(owner) Then

                Me.ultraWeekView1.EnsureOwnerInView(owner, True)
            End If
        Else
            If Me.ultraMonthViewSingle1.Visible Then
                If Not Me.ultraMonthViewSingle1.IsOwnerInView(owner) Then
                    Me.ultraMonthViewSingle1.EnsureOwnerInView(owner, True)
                End If
            ElseIf Me.ultraTimelineView1.Visible Then
                ' Timeline is asked to show the owner without checking first; the other views
                ' check IsOwnerInView before scrolling.
                Me.ultraTimelineView1.EnsureOwnerVisible(owner, False, True)

            End If

            ' The combo text is set back to its prompt only in this branch, that is, when neither
            ' day view nor week view is visible.
            CType(combo, Infragistics.Win.UltraWinToolbars.TextBoxTool).Text = "(Find An Owner)"
        End If
    End Sub


    ''' <summary>
    ''' Records the owner under the pointer and enables Edit Owner only when there is one, so the
    ''' menu item is disabled over empty areas.
    ''' </summary>
    Private Sub scheduleControl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Me._ownerAtPoint = Nothing

        If sender Is Me.ultraDayView1 Then
            _ownerAtPoint = Me.ultraDayView1.GetOwnerFromPoint(e.X, e.Y)
        ElseIf sender Is Me.ultraWeekView1 Then
            _ownerAtPoint = Me.ultraWeekView1.GetOwnerFromPoint(e.X, e.Y)
        ElseIf sender Is Me.ultraMonthViewSingle1 Then
            _ownerAtPoint = Me.ultraMonthViewSingle1.GetOwnerFromPoint(e.X, e.Y)
        ElseIf sender Is Me.ultraTimelineView1 Then
            ' Timeline uses OwnerFromPoint with a Point; the other three views take separate X and
            ' Y values.
            _ownerAtPoint = Me.ultraTimelineView1.OwnerFromPoint(New Point(e.X, e.Y))
        End If
        If Not Me._ownerAtPoint Is Nothing Then
            Me.mnuEditOwner.Enabled = True
        Else
            Me.mnuEditOwner.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Edits the owner captured at the last mouse-down, not the one under the pointer when the menu
    ''' is clicked.
    ''' </summary>
    Private Sub mnuEditOwner_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEditOwner.Click

        If Not Me._ownerAtPoint Is Nothing Then
            Dim _frmOwners As frmOwners = New frmOwners(Me.ultraCalendarInfo1, Me._ownerAtPoint)
            _frmOwners.ShowDialog(Me)
        End If
    End Sub

    ''' <summary>
    ''' In work-week mode, clicking a single day widens the selection to that day's Monday–Friday.
    ''' If the selection change made by SelectWorkWeek comes back here, it spans five days, so the
    ''' count test stops it from repeating.
    ''' </summary>
    Private Sub ultraCalendarInfo1_AfterSelectedDateRangeChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles ultraCalendarInfo1.AfterSelectedDateRangeChange
        Dim workWeekTool As Infragistics.Win.UltraWinToolbars.StateButtonTool = Me.ultraToolbarsManager1.Tools.Item("WorkWeek")
        If workWeekTool IsNot Nothing AndAlso workWeekTool.Checked AndAlso Me.ultraCalendarInfo1.SelectedDateRanges.SelectedDaysCount = 1 Then
            Dim _date As Date = Me.ultraCalendarInfo1.SelectedDateRanges(0).StartDate
            Me.SelectWorkWeek(_date)

        End If

    End Sub



#End Region

#Region " Private Properties "
    ''' <summary>
    ''' Creates the day-view grouping object on first use, bound to ultraDayView1. Later calls
    ''' return the same object.
    ''' </summary>
    Private ReadOnly Property UltraDayViewAppointmentGroupingProperties() As UltraDayViewAppointmentGroupingProperties
        Get
            If Me._ultraDayViewAppointmentGroupingProperties Is Nothing Then
                Me._ultraDayViewAppointmentGroupingProperties = New UltraDayViewAppointmentGroupingProperties(Me.ultraDayView1)
            End If

            Return Me._ultraDayViewAppointmentGroupingProperties
        End Get
    End Property


    Private ReadOnly Property UltraMonthViewSingleAppointmentGroupingProperties() As UltraMonthViewSingleBaseAppointmentGroupingProperties
        Get
            If Me._ultraMonthViewSingleAppointmentGroupingProperties Is Nothing Then
                Me._ultraMonthViewSingleAppointmentGroupingProperties = New UltraMonthViewSingleBaseAppointmentGroupingProperties(Me.ultraMonthViewSingle1)
            End If

            Return Me._ultraMonthViewSingleAppointmentGroupingProperties
        End Get
    End Property
    ''' <summary>
    ''' Week view uses the same grouping-properties type as the month view, bound here to
    ''' ultraWeekView1.
    ''' </summary>
    Private ReadOnly Property UltraWeekViewAppointmentGroupingProperties() As UltraMonthViewSingleBaseAppointmentGroupingProperties
        Get
            If Me._ultraWeekViewAppointmentGroupingProperties Is Nothing Then
                Me._ultraWeekViewAppointmentGroupingProperties = New UltraMonthViewSingleBaseAppointmentGroupingProperties(Me.ultraWeekView1)
            End If

            Return Me._ultraWeekViewAppointmentGroupingProperties
        End Get
    End Property

    Private ReadOnly Property UltraTimelineViewAppointmentGroupingProperties() As UltraTimelineViewAppointmentGroupingProperties
        Get
            If Me._ultraTimelineViewAppointmentGroupingProperties Is Nothing Then
                Me._ultraTimelineViewAppointmentGroupingProperties = New UltraTimelineViewAppointmentGroupingProperties(Me.ultraTimelineView1)
            End If

            Return Me._ultraTimelineViewAppointmentGroupingProperties
        End Get
    End Property

    ''' <summary>
    ''' Returns True if any visible view shows owners separately. Day view counts when GroupingStyle
    ''' is not None; the others count only when set to Separate. It returns False only when each
    ''' view is either hidden or not grouping. Example: week view visible with OwnerDisplayStyle
    ''' Separate gives True.
    ''' </summary>
    Private ReadOnly Property IsAppointmentGroupingInEffect() As Boolean
        Get
            If Not Me.ultraDayView1.Visible OrElse Me.ultraDayView1.GroupingStyle = Infragistics.Win.UltraWinSchedule.DayViewGroupingStyle.None Then
                If Not Me.ultraWeekView1.Visible OrElse Me.ultraWeekView1.OwnerDisplayStyle <> Infragistics.Win.UltraWinSchedule.OwnerDisplayStyle.Separate Then
                    ' Timeline is tested on its resolved grouping style, so a default value is
                    ' judged by what the control actually uses.
                    If Not Me.ultraTimelineView1.Visible OrElse Me.ultraTimelineView1.OwnerGroupingStyleResolved <> Infragistics.Win.UltraWinSchedule.TimelineViewOwnerGroupingStyle.Separate Then
                        If Not Me.ultraMonthViewSingle1.Visible OrElse Me.ultraMonthViewSingle1.OwnerDisplayStyle <> Infragistics.Win.UltraWinSchedule.OwnerDisplayStyle.Separate Then


                            Return False

                        End If
                    End If
                End If
            End If

            Return True
        End Get
    End Property

#End Region

#Region " Private Methods "



    ''' <summary>
    ''' Moves _date back to Monday, then selects Monday through Friday as one range. The loop takes
    ''' at most six steps, enough for any weekday. Thursday goes back 3 days. Sunday goes back 6, to
    ''' the Monday before it, so a Sunday selects the preceding work week.
    ''' </summary>
    Private Sub SelectWorkWeek(ByVal _date As Date)
        Dim count As Integer = 0
        Do
            If _date.DayOfWeek = DayOfWeek.Monday Then
                Exit Do
            End If
            _date = _date.AddDays(-1)

            count = count + 1
        Loop While count <= 5

        ' Clearing first leaves exactly one selected range.
        Me.ultraCalendarInfo1.SelectedDateRanges.Clear()
        Me.ultraCalendarInfo1.SelectedDateRanges.Add(_date, _date.AddDays(4))
    End Sub

    ''' <summary>
    ''' Replaces any selection with a single range on the active day, or on today when no day is
    ''' active.
    ''' </summary>
    Private Sub SelectActiveDay()
        Me.ultraCalendarInfo1.SelectedDateRanges.Clear()
        Dim _date As Date = If(Me.ultraCalendarInfo1.ActiveDay IsNot Nothing, Me.ultraCalendarInfo1.ActiveDay.Date, Date.Today)
        ' this can be used to select a day
        Me.ultraCalendarInfo1.SelectedDateRanges.Add(_date, 0)
    End Sub

    ''' <summary>
    ''' Creates one owner per row of the Med_Sales_Man query, sorted by name. Each key is "K"
    ''' followed by the code, so code 42 becomes key "K42", and Add_Appointments reads the code back
    ''' from it. Every owner's appointments are then loaded, and colors are applied last.
    ''' </summary>
    Private Sub AddOwners()
        Dim dr As DataRow
        Dim dt1 As New DataTable
        dt1 = db.GET_TABLE("SELECT MSM_CODE,MSM_NAME FROM Med_Sales_Man ORDER BY MSM_NAME")

        ' The built-in unassigned owner is hidden, so only owners from the query appear as groups.
        Me.ultraCalendarInfo1.Owners.UnassignedOwner.Visible = False

        For Each dr In dt1.Rows
            Me.ultraCalendarInfo1.Owners.Add("K" & dr("msm_code").ToString(), dr("msm_name").ToString())
        Next

        Dim i As Integer
        Dim o_s As Infragistics.Win.UltraWinSchedule.Owner
        For i = 0 To Me.ultraCalendarInfo1.Owners.Count - 1
            o_s = Me.ultraCalendarInfo1.Owners(i)
            Add_Appointments(o_s)
            ' With Show_app_emp_count = 1, only the first owner stays visible. Appointments are
            ' still loaded for the hidden ones.
            If Show_app_emp_count = 1 And i > 0 Then o_s.Visible = False
        Next

        Me.UpdateColors()
    End Sub

    Public Sub Show_Owner(ByRef _owner As Infragistics.Win.UltraWinSchedule.Owner)

    End Sub

    ''' <summary>
    ''' Reloads one owner's appointments. It clears the owner's existing activity first, so repeated
    ''' calls do not duplicate entries. Only appointments later than one day before the current
    ''' server time are read. Each appointment's color comes first from its type and then from its
    ''' status.
    ''' </summary>
    Private Sub Add_Appointments(ByRef _owner As Infragistics.Win.UltraWinSchedule.Owner)
        Dim AppDescription, AppKey As String
        Dim startTime, endTime As DateTime
        Dim dr As DataRow
        Dim dt1 As New DataTable
        Dim ap As Infragistics.Win.UltraWinSchedule.Appointment
        Dim own As Infragistics.Win.UltraWinSchedule.Owner
        own = _owner
        own.DeleteAllActivity()
        Dim E_Code As Int64
        ' Strips the "K" prefix added in AddOwners and converts the rest to a number: "K42" gives
        ' 42.
        E_Code = Val(Mid(own.Key, 2))
        dt1 = db.GET_TABLE("SELECT ta_ID ,ta_Ticket_Fk ,ta_App_From_Time,ta_App_Duration,ta_App_Description,ta_App_Type,ta_app_status  FROM tblAppointments WHERE ta_App_Employee_Fk =" & E_Code & " AND ta_App_From_Time > GETDATE() -1 ")
        For Each dr In dt1.Rows
            startTime = dr("ta_App_From_Time")
            ' The end is the start plus the duration in minutes: 10:00 with 45 gives 10:45.
            endTime = startTime.AddMinutes(dr("ta_App_Duration"))
            AppDescription = dr("ta_App_Description")
            ' The status is put on its own line above the description, for example "Pending" then
            ' "Call client".
            AppDescription = dr("ta_app_status") & vbLf & AppDescription
            ' The ticket key becomes the Tag that the selection handlers use to select all
            ' appointments of the same ticket.
            AppKey = dr("ta_Ticket_Fk")

            ap = Me.ultraCalendarInfo1.Appointments.Add(startTime, endTime, AppDescription)
            With Me.ultraCalendarInfo1
                ap.Tag = AppKey.ToString
                Dim app_type As String
                app_type = dr("ta_app_type").ToString
                ' Type letters are matched in either case. O, L and B set a color and a label line
                ' above the description; any other type keeps the default look.
                If app_type = "O" OrElse app_type = "o" Then
                    ap.Appearance.BackColor = Color.Red
                    ap.Appearance.BackColor2 = Color.Red
                    ap.Subject = "OFF" & vbCrLf & AppDescription
                ElseIf app_type = "L" OrElse app_type = "l" Then
                    ap.Appearance.BackColor = Color.Green
                    ap.Appearance.BackColor2 = Color.Green
                    ap.Subject = "LEAVE" & vbCrLf & AppDescription
                ElseIf app_type = "B" OrElse app_type = "b" Then
                    ap.Appearance.ForeColor = Color.White
                    ap.Appearance.BackColor = Color.Black
                    ap.Appearance.BackColor2 = Color.Black
                    ap.Subject = "BREAK" & vbCrLf & AppDescription

                End If

                ap.Owner = _owner
            End With
            ' Status is applied after type and overwrites only BackColor. A type "O" appointment
            ' with status "Pending" therefore gets a YellowGreen BackColor while BackColor2 stays
            ' red. "Confirmed" and unlisted statuses keep the colors from the type step.
            Select Case dr("ta_app_status").ToString
                Case "Pending" : ap.Appearance.BackColor = Color.YellowGreen

                Case "Completed" : ap.Appearance.BackColor = Color.GreenYellow

                Case "Cancel" : ap.Appearance.BackColor = Color.DarkRed

                Case "Confirmed"

                Case "Check in" : ap.Appearance.BackColor = Color.LightSalmon
                Case "Ticket in Progress" : ap.Appearance.BackColor = Color.Wheat
            End Select
        Next



        own = Nothing

    End Sub

    ''' <summary>
    ''' Sets 15-minute slots. The visible logical day is taken from the earliest start and latest
    ''' end over working days, then each weekday gets its own work hours and work-day flag. It runs
    ''' on load and again after the options dialog.
    ''' </summary>
    Sub set_Business_working_hours()
        Dim day_start_time As DateTime
        Dim day_end_time As DateTime
        Dim day_name As DayOfWeek
        Dim day_status As Int32
        Dim dr As DataRow
        Dim dt1 As New DataTable
        Me.ultraDayView1.TimeSlotInterval = Infragistics.Win.UltraWinSchedule.TimeSlotInterval.FifteenMinutes
        ' One aggregate row over working days (status 1) gives the span of the logical day.
        dt1 = db.GET_TABLE("SELECT min(tbwh_Working_start_time)minTime ,max(tbwh_Working_end_time) maxtime FROM tblBIZworkingdays where tbwh_Working_status = 1 ")
        ' The logical-day settings are reset before the new values are written.
        Me.ultraCalendarInfo1.ResetLogicalDayDuration()
        Me.ultraCalendarInfo1.ResetLogicalDayOffset()
        Me.ultraCalendarInfo1.DaysOfWeek(day_name).ResetWorkDayStartTime()
        Me.ultraCalendarInfo1.DaysOfWeek(day_name).ResetWorkDayEndTime()
        For Each dr In dt1.Rows
            day_start_time = dr("minTime")
            day_end_time = dr("maxTime")
            ' Example: earliest start 08:00 and latest end 18:00 give an offset of 8 hours and a
            ' duration of 10 hours, so the day starts at 08:00 and is 10 hours long.
            Me.ultraCalendarInfo1.LogicalDayOffset = day_start_time.TimeOfDay
            Me.ultraCalendarInfo1.LogicalDayDuration = day_end_time.TimeOfDay - day_start_time.TimeOfDay
        Next
        dt1 = db.GET_TABLE("SELECT tbwh_Day,tbwh_Working_start_time,tbwh_Working_end_time,tbwh_Working_status FROM tblBIZworkingdays ")
        For Each dr In dt1.Rows
            day_start_time = dr("tbwh_Working_start_time")
            day_end_time = dr("tbwh_Working_end_time")
            day_status = dr("tbwh_Working_status")
            ' tbwh_Day is converted to DayOfWeek, where 0 is Sunday and 6 is Saturday.
            day_name = dr("tbwh_Day")
            Me.ultraCalendarInfo1.DaysOfWeek(day_name).WorkDayStartTime = day_start_time
            Me.ultraCalendarInfo1.DaysOfWeek(day_name).WorkDayEndTime = day_end_time
            ' Status 0 marks a non-working day; any other value marks a working day.
            If day_status = 0 Then
                Me.ultraCalendarInfo1.DaysOfWeek(day_name).IsWorkDay = False
            Else
                Me.ultraCalendarInfo1.DaysOfWeek(day_name).IsWorkDay = True
            End If
        Next

    End Sub
    ''' <summary>
    ''' Restyles the property-grid label and the splitter for the current view style, then sets or
    ''' resets each owner's day and time-slot appearances. It runs after every style change and once
    ''' at the end of AddOwners.
    ''' </summary>
    Private Sub UpdateColors()
        Dim _owner As Infragistics.Win.UltraWinSchedule.Owner
        Dim i As Integer
        ' This holds the label's own Appearance object, so the assignments below change the label
        ' directly.
        Dim appearanceBase As Infragistics.Win.AppearanceBase = Me.lblPropertyGrid.Appearance


        Select Case Me.ultraCalendarLook1.ViewStyle
            Case Infragistics.Win.UltraWinSchedule.ViewStyle.Standard
                Me.splitter1.BackColor = SystemColors.Control

                appearanceBase.BackColor = SystemColors.Control
                appearanceBase.BackGradientStyle = Infragistics.Win.GradientStyle.None
                appearanceBase.ForeColor = SystemColors.WindowText

            Case Infragistics.Win.UltraWinSchedule.ViewStyle.Office2003
                Me.splitter1.BackColor = Infragistics.Win.Office2003Colors.ToolbarGradientLight
                appearanceBase.BackColor = Color.FromArgb(&H59, &H87, &HD6)
                appearanceBase.BackColor2 = Color.FromArgb(&H7, &H3B, &H96)
                appearanceBase.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
                appearanceBase.ForeColor = Color.White

            Case Infragistics.Win.UltraWinSchedule.ViewStyle.VisualStudio2005
                Me.splitter1.BackColor = Infragistics.Win.VisualStudio2005ColorTable.Colors.ToolbarGradientLight
                appearanceBase.BackColor = Infragistics.Win.VisualStudio2005ColorTable.Colors.ToolbarGradientLight
                appearanceBase.BackColor2 = Infragistics.Win.VisualStudio2005ColorTable.Colors.ToolbarGradientDark

                appearanceBase.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
                appearanceBase.ForeColor = SystemColors.WindowText

            Case Infragistics.Win.UltraWinSchedule.ViewStyle.Office2007
                Dim outlook2007ColorSchemes As Infragistics.Win.UltraWinSchedule.Outlook2007ColorSchemeCollection = Me.ultraCalendarLook1.Outlook2007ColorSchemes
                Dim outlook2007ColorScheme As Infragistics.Win.UltraWinSchedule.Outlook2007ColorScheme = outlook2007ColorSchemes.DefaultScheme

                Me.splitter1.BackColor = outlook2007ColorScheme.BaseColor


                appearanceBase.BackColor = outlook2007ColorScheme.AppointmentBackColor
                appearanceBase.BackColor2 = outlook2007ColorScheme.AppointmentBackColor2
                appearanceBase.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
                appearanceBase.ForeColor = outlook2007ColorScheme.SelectedTimeSlotBackColor
                ' In the Office2007 style, when an owner with this fixed key exists, the default
                ' base color is removed from automatic assignment and given to that owner alone.
                ' Other owners then receive different auto-assigned schemes.
                If Me.ultraCalendarInfo1.Owners.Exists("Alden") Then

                    Dim baseColor As Color = outlook2007ColorSchemes.DefaultScheme.BaseColor

                    outlook2007ColorSchemes.DisallowAutoAssignment(baseColor)


                    Me.ultraCalendarInfo1.Owners.Item("Alden").Outlook2007ColorScheme = outlook2007ColorScheme
                End If

        End Select

        ' The per-owner pass runs over all owners, hidden ones included.
        For i = 0 To Me.ultraCalendarInfo1.Owners.Count() - 1
            _owner = Me.ultraCalendarInfo1.Owners.Item(i)

            Select Case Me.ultraCalendarLook1.ViewStyle
                ' Only the Office2003 and VisualStudio2005 styles get fixed colors per owner.
                ' Owners whose key matches none of the fixed keys keep the default Color value
                ' (Color.Empty) in all three variables.
                Case Infragistics.Win.UltraWinSchedule.ViewStyle.Office2003, Infragistics.Win.UltraWinSchedule.ViewStyle.VisualStudio2005
                    Dim appearance1 As Color = Nothing
                    Dim appearance2 As Color = Nothing
                    Dim appearance3 As Color = Nothing


                    If _owner.Key = "Alden" Then
                        appearance1 = Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(180, Byte), Integer))
                        appearance2 = Color.FromArgb(CType(CType(186, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(162, Byte), Integer))

                        appearance3 = Color.FromArgb(CType(CType(140, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(104, Byte), Integer))

                    ElseIf _owner.Key = "Corwin" Then
                        appearance1 = Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(201, Byte), Integer), CType(CType(219, Byte), Integer))
                        appearance2 = Color.FromArgb(CType(CType(161, Byte), Integer), CType(CType(175, Byte), Integer), CType(CType(204, Byte), Integer))

                        appearance3 = Color.FromArgb(CType(CType(97, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(152, Byte), Integer))

                    ElseIf _owner.Key = "Emery" Then
                        appearance1 = Color.FromArgb(CType(CType(218, Byte), Integer), CType(CType(189, Byte), Integer), CType(CType(199, Byte), Integer))
                        appearance2 = Color.FromArgb(CType(CType(197, Byte), Integer), CType(CType(163, Byte), Integer), CType(CType(171, Byte), Integer))

                        appearance3 = Color.FromArgb(CType(CType(156, Byte), Integer), CType(CType(101, Byte), Integer), CType(CType(122, Byte), Integer))

                    ElseIf _owner.Key = "Farrell" Then
                        appearance1 = Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(187, Byte), Integer), CType(CType(189, Byte), Integer))
                        appearance2 = Color.FromArgb(CType(CType(222, Byte), Integer), CType(CType(164, Byte), Integer), CType(CType(166, Byte), Integer))

                        appearance3 = Color.FromArgb(CType(CType(179, Byte), Integer), CType(CType(100, Byte), Integer), CType(CType(101, Byte), Integer))

                    ElseIf _owner.Key = "KT" Then
                        appearance1 = Color.FromArgb(CType(CType(144, Byte), Integer), CType(CType(226, Byte), Integer), CType(CType(227, Byte), Integer))
                        appearance2 = Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(203, Byte), Integer), CType(CType(204, Byte), Integer))

                        appearance3 = Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(153, Byte), Integer))

                    ElseIf _owner.Key = "Halvor" Then
                        appearance1 = Color.FromArgb(CType(CType(144, Byte), Integer), CType(CType(226, Byte), Integer), CType(CType(227, Byte), Integer))
                        appearance2 = Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(203, Byte), Integer), CType(CType(204, Byte), Integer))

                        appearance3 = Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(153, Byte), Integer))

                    End If

                    _owner.DayAppearance.BackColor = appearance1
                    _owner.WorkingHourTimeSlotAppearance.BackColor = appearance1
                    _owner.WorkingHourTimeSlotAppearance.BorderColor = appearance3
                    _owner.AlternateMonthDayAppearance.BackColor = appearance2
                    _owner.NonWorkingHourTimeSlotAppearance.BackColor = appearance2
                    _owner.NonWorkingHourTimeSlotAppearance.BorderColor = appearance3



                ' Every other style resets these appearances, so colors left over from an earlier
                ' style do not carry over.
                Case Else
                    _owner.DayAppearance.Reset()
                    _owner.WorkingHourTimeSlotAppearance.Reset()
                    _owner.WorkingHourTimeSlotAppearance.Reset()
                    _owner.AlternateMonthDayAppearance.Reset()
                    _owner.NonWorkingHourTimeSlotAppearance.Reset()
                    _owner.NonWorkingHourTimeSlotAppearance.Reset()


            End Select


            ' The owner with this key is hidden on every call, whatever the style.
            If _owner.Key = "Halvor" Then
                _owner.Visible = False
            End If

        Next

    End Sub


    ''' <summary>
    ''' Fills the find combo with the visible owners only. Each item stores the Owner object as its
    ''' value and shows its Name, so owners hidden by AddOwners or UpdateColors cannot be picked.
    ''' </summary>
    Private Sub PopulateFindOwnerCombo()
        Dim combo As Infragistics.Win.UltraWinToolbars.ComboBoxTool = Me.ultraToolbarsManager1.Tools.Item("FindOwner")
        If combo Is Nothing Then
            Return
        End If

        Dim vliCollection As Infragistics.Win.ValueListItemsCollection = combo.ValueList.ValueListItems
        ' Clearing first keeps the list from growing each time the Owners property changes.
        vliCollection.Clear()
        Dim i As Integer
        For i = 0 To Me.ultraCalendarInfo1.VisibleOwners.Count - 1
            Dim owner As Infragistics.Win.UltraWinSchedule.Owner = Me.ultraCalendarInfo1.VisibleOwners(i)
            vliCollection.Add(owner, owner.Name)
        Next

        CType(combo, Infragistics.Win.UltraWinToolbars.TextBoxTool).Text = "(Find an Owner)"
    End Sub


#End Region


    ''' <summary>
    ''' Runs before the selection changes and records the tag of the first newly selected
    ''' appointment for the After handler. The Count test protects index 0 when the selection is
    ''' being emptied.
    ''' </summary>
    Private Sub ultraCalendarInfo1_BeforeSelectedAppointmentsChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinSchedule.BeforeSelectedAppointmentsEventArgs) Handles ultraCalendarInfo1.BeforeSelectedAppointmentsChange
        selected_appointmentTag = ""
        If e.NewSelectedAppointments.Count >= 1 AndAlso e.NewSelectedAppointments(0).Tag <> Nothing Then
            selected_appointmentTag = e.NewSelectedAppointments(0).Tag.ToString
        End If
    End Sub

    ''' <summary>
    ''' The handlers below cancel resizing, opening the appointment dialog, removal and day-view
    ''' moves, so appointments can only be viewed and selected here.
    ''' </summary>
    Private Sub ultraDayView1_BeforeAppointmentResized(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinSchedule.BeforeAppointmentResizedEventArgs) Handles ultraDayView1.BeforeAppointmentResized
        e.Cancel = True
    End Sub

    Private Sub ultraCalendarInfo1_BeforeDisplayAppointmentDialog(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinSchedule.DisplayAppointmentDialogEventArgs) Handles ultraCalendarInfo1.BeforeDisplayAppointmentDialog
        e.Cancel = True
    End Sub

    Private Sub ultraCalendarInfo1_BeforeAppointmentRemoved(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinSchedule.CancelableAppointmentEventArgs) Handles ultraCalendarInfo1.BeforeAppointmentRemoved
        e.Cancel = True
    End Sub

    Private Sub ultraDayView1_BeforeAppointmentsMoved(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinSchedule.CancelableAppointmentsEventArgs) Handles ultraDayView1.BeforeAppointmentsMoved
        e.Cancel = True
    End Sub

    Private Sub pnlRight_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlRight.Paint

    End Sub
End Class
