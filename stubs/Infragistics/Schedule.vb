' Stand-in for Infragistics.Win.UltraWinSchedule (calendar info, owners, appointments, day/week/month/timeline views, print document), written from the callers in 003.
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinSchedule
    Public Enum DayViewGroupingStyle : None : DateWithinOwner : OwnerWithinDate : End Enum
    Public Enum FirstDayOfWeek : [Default] : Sunday : End Enum
    Public Enum MonthOrientation : DownThenAcross : AcrossThenDown : End Enum
    Public Enum OwnerDisplayStyle : Merged : Separate : End Enum
    Public Enum PropertyIds : Appointments : Owners : ActiveDay : LogicalDayOffset : LogicalDayDuration : End Enum
    Public Enum TimelineViewOwnerGroupingStyle : [Default] : Merged : Separate : End Enum
    Public Enum TimeSlotDescriptorLabelStyle : [Default] : StartTime : End Enum
    Public Enum TimeSlotInterval : FiveMinutes = 5 : FifteenMinutes = 15 : ThirtyMinutes = 30 : End Enum
    Public Enum ViewStyle : Standard : Office2003 : VisualStudio2005 : Office2007 : End Enum

    ' ---- event args ----
    Public Class DisplayAppointmentDialogEventArgs
        Inherits CancelEventArgs
    End Class
    Public Class CancelableAppointmentEventArgs
        Inherits CancelEventArgs
        Public ReadOnly Property Appointment As Appointment
        Public Sub New(a As Appointment)
            Appointment = a
        End Sub
    End Class
    Public Class BeforeAppointmentResizedEventArgs
        Inherits CancelableAppointmentEventArgs
        Public ReadOnly Property NewEndDateTime As Date
        Public Sub New(a As Appointment, newEnd As Date)
            MyBase.New(a) : NewEndDateTime = newEnd
        End Sub
    End Class
    Public Class CancelableAppointmentsEventArgs
        Inherits CancelEventArgs
        Public ReadOnly Property Appointments As Appointment()
        Public Sub New(a As Appointment())
            Appointments = a
        End Sub
    End Class
    Public Class BeforeSelectedAppointmentsEventArgs
        Inherits CancelEventArgs
        Public ReadOnly Property NewSelectedAppointments As SelectedAppointmentsCollection
        Public Sub New(a As SelectedAppointmentsCollection)
            NewSelectedAppointments = a
        End Sub
    End Class
    Public Class SelectedAppointmentsCollection
        Inherits System.Collections.ObjectModel.ReadOnlyCollection(Of Appointment)
        Public Sub New(l As IList(Of Appointment))
            MyBase.New(l)
        End Sub
    End Class
    Public Class PropChangeInfo
        Public ReadOnly Property PropId As PropertyIds
        Public Sub New(id As PropertyIds)
            PropId = id
        End Sub
        ''' <summary>This change when it is about the given property, else Nothing.</summary>
        Public Function FindPropId(id As PropertyIds) As PropChangeInfo
            Return If(id = PropId, Me, Nothing)
        End Function
    End Class
    Public Class CalendarInfoChangedEventArgs
        Inherits EventArgs
        Public ReadOnly Property PropChangeInfo As PropChangeInfo
        Public Sub New(p As PropChangeInfo)
            PropChangeInfo = p
        End Sub
    End Class

    ' ---- data ----
    Public Class Day
        Public ReadOnly Property [Date] As Date
        Public Sub New(d As Date)
            [Date] = d.Date
        End Sub
    End Class

    ''' <summary>Work hours of one weekday (the times' time of day counts).</summary>
    Public Class DayOfWeek
        Public ReadOnly Property DayOfTheWeek As System.DayOfWeek
        Public Property IsWorkDay As Boolean
        Public Property WorkDayStartTime As Date
        Public Property WorkDayEndTime As Date
        Public Sub New(d As System.DayOfWeek)
            DayOfTheWeek = d : IsWorkDay = d <> System.DayOfWeek.Saturday AndAlso d <> System.DayOfWeek.Sunday
            ResetWorkDayStartTime() : ResetWorkDayEndTime()
        End Sub
        Public Sub ResetWorkDayStartTime()
            WorkDayStartTime = Date.MinValue.AddHours(8)
        End Sub
        Public Sub ResetWorkDayEndTime()
            WorkDayEndTime = Date.MinValue.AddHours(17)
        End Sub
    End Class

    Public Class DaysOfWeekCollection
        Private ReadOnly _days As New Dictionary(Of System.DayOfWeek, DayOfWeek)
        Default Public ReadOnly Property Item(d As System.DayOfWeek) As DayOfWeek
            Get
                Dim x As DayOfWeek = Nothing
                If Not _days.TryGetValue(d, x) Then x = New DayOfWeek(d) : _days(d) = x
                Return x
            End Get
        End Property
        Public Sub Add(d As DayOfWeek)
            _days(d.DayOfTheWeek) = d
        End Sub
    End Class

    Public Class Owner
        Friend Info As UltraCalendarInfo
        Private _visible As Boolean = True, _name As String
        Public Property Key As String
        Public Property EmailAddress As String
        Public Property Locked As Boolean
        Public Property AppointmentActionsEnabled As DefaultableBoolean
        Public Property Outlook2007ColorScheme As Outlook2007ColorScheme
        Public Property DayAppearance As AppearanceBase = New Appearance()
        Public Property AlternateMonthDayAppearance As AppearanceBase = New Appearance()
        Public Property HeaderAppearance As AppearanceBase = New Appearance()
        Public Property WorkingHourTimeSlotAppearance As AppearanceBase = New Appearance()
        Public Property NonWorkingHourTimeSlotAppearance As AppearanceBase = New Appearance()
        Public Property SelectedTimeSlotAppearance As AppearanceBase = New Appearance()
        Friend Sub New(info As UltraCalendarInfo, key As String, name As String)
            Me.Info = info : Me.Key = key : _name = name
        End Sub
        Public Property Name As String
            Get
                Return _name
            End Get
            Set(v As String)
                _name = v : Info.Notify(PropertyIds.Owners)
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(v As Boolean)
                _visible = v : Info.Notify(PropertyIds.Owners)
            End Set
        End Property
        Public ReadOnly Property IsUnassigned As Boolean
            Get
                Return Me Is Info.Owners.UnassignedOwner
            End Get
        End Property
        Public ReadOnly Property AppointmentActionsEnabledResolved As Boolean
            Get
                Return AppointmentActionsEnabled <> DefaultableBoolean.False AndAlso Not Locked
            End Get
        End Property
        ''' <summary>Removes this owner's appointments and notes.</summary>
        Public Sub DeleteAllActivity()
            Info.Appointments.RemoveWhere(Function(a) a.Owner Is Me)
            Info.Notes.RemoveAll(Function(n) n.Owner Is Me)
        End Sub
        Public Overrides Function ToString() As String
            Return If(_name, Key)
        End Function
    End Class

    Public Class OwnersCollection
        Implements IEnumerable(Of Owner)
        Private ReadOnly _info As UltraCalendarInfo, _list As New List(Of Owner)
        Public ReadOnly Property UnassignedOwner As Owner
        Friend Sub New(info As UltraCalendarInfo)
            _info = info : UnassignedOwner = New Owner(info, "", "(Unassigned)")
        End Sub
        Public Function Add(key As String, name As String) As Owner
            If Exists(key) Then Throw New ArgumentException("An owner with the key '" & key & "' already exists.")
            Dim o As New Owner(_info, key, name)
            _list.Add(o) : _info.Notify(PropertyIds.Owners) : Return o
        End Function
        Public Sub Remove(o As Owner)
            If _list.Remove(o) Then
                For Each a In _info.Appointments.Where(Function(x) x.Owner Is o).ToList() : a.Owner = Nothing : Next
                _info.Notify(PropertyIds.Owners)
            End If
        End Sub
        Public Sub Clear()
            _list.Clear() : _info.Notify(PropertyIds.Owners)
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property
        Public Function Exists(key As String) As Boolean
            Return _list.Any(Function(o) o.Key = key)
        End Function
        Default Public ReadOnly Property Item(index As Integer) As Owner
            Get
                Return _list(index)
            End Get
        End Property
        Default Public ReadOnly Property Item(key As String) As Owner
            Get
                Dim o = _list.FirstOrDefault(Function(x) x.Key = key)
                If o Is Nothing Then Throw New KeyNotFoundException("Key not found: " & key)
                Return o
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of Owner) Implements IEnumerable(Of Owner).GetEnumerator
            Return _list.ToList().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>The shown owners: the unassigned owner when visible, then each visible owner.</summary>
    Public Class VisibleOwnersCollection
        Implements IEnumerable(Of Owner)
        Private ReadOnly _info As UltraCalendarInfo
        Friend Sub New(info As UltraCalendarInfo)
            _info = info
        End Sub
        Private Function All() As List(Of Owner)
            Dim l As New List(Of Owner)
            If _info.Owners.UnassignedOwner.Visible Then l.Add(_info.Owners.UnassignedOwner)
            l.AddRange(_info.Owners.Where(Function(o) o.Visible))
            Return l
        End Function
        Public ReadOnly Property Count As Integer
            Get
                Return All().Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As Owner
            Get
                Return All()(index)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of Owner) Implements IEnumerable(Of Owner).GetEnumerator
            Return All().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Appointment
        Friend Info As UltraCalendarInfo
        Private _owner As Owner
        Public Property StartDateTime As Date
        Public Property EndDateTime As Date
        Public Property Subject As String
        Public Property Tag As Object
        Public Property Selected As Boolean
        Public Property Appearance As AppearanceBase = New Appearance()
        ''' <summary>The owner; Nothing (or the unassigned owner) leaves it unassigned.</summary>
        Public Property Owner As Owner
            Get
                Return If(_owner, Info.Owners.UnassignedOwner)
            End Get
            Set(v As Owner)
                _owner = If(v IsNot Nothing AndAlso v.IsUnassigned, Nothing, v) : Info.Notify(PropertyIds.Appointments)
            End Set
        End Property
        Friend Function Overlaps(s As Date, e As Date) As Boolean
            Return StartDateTime < e AndAlso EndDateTime > s
        End Function
    End Class

    Public Class AppointmentsCollection
        Implements IEnumerable(Of Appointment)
        Private ReadOnly _info As UltraCalendarInfo, _list As New List(Of Appointment)
        Friend Sub New(info As UltraCalendarInfo)
            _info = info
        End Sub
        Public Function Add(start As Date, [end] As Date, subject As String) As Appointment
            Dim a As New Appointment() With {.Info = _info, .StartDateTime = start, .EndDateTime = [end], .Subject = subject}
            _list.Add(a) : _info.Notify(PropertyIds.Appointments) : Return a
        End Function
        Public Sub Remove(a As Appointment)
            If _list.Remove(a) Then _info.Notify(PropertyIds.Appointments)
        End Sub
        Public Sub Clear()
            _list.Clear() : _info.Notify(PropertyIds.Appointments)
        End Sub
        Friend Sub RemoveWhere(p As Predicate(Of Appointment))
            If _list.RemoveAll(p) > 0 Then _info.Notify(PropertyIds.Appointments)
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As Appointment
            Get
                Return _list(index)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of Appointment) Implements IEnumerable(Of Appointment).GetEnumerator
            Return _list.ToList().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Note
        Public Property [Date] As Date
        Public Property Description As String
        Public Property Owner As Owner
    End Class
    Public Class NotesCollection
        Inherits List(Of Note)
        Public Overloads Function Add(d As Date, text As String) As Note
            Dim n As New Note() With {.Date = d.Date, .Description = text}
            MyBase.Add(n) : Return n
        End Function
    End Class

    Public Class DateRange
        Public ReadOnly Property StartDate As Date
        Public ReadOnly Property EndDate As Date
        Public Sub New(s As Date, e As Date)
            StartDate = If(s <= e, s, e).Date : EndDate = If(s <= e, e, s).Date
        End Sub
    End Class

    ''' <summary>The selected days; each change raises AfterSelectedDateRangeChange.</summary>
    Public Class SelectedDateRanges
        Implements IEnumerable(Of DateRange)
        Private ReadOnly _info As UltraCalendarInfo, _list As New List(Of DateRange)
        Friend Sub New(info As UltraCalendarInfo)
            _info = info
        End Sub
        Public Sub Clear()
            _list.Clear() : _info.DateRangeChanged()
        End Sub
        Public Function Add(start As Date, [end] As Date) As DateRange
            Dim r As New DateRange(start, [end])
            _list.Add(r) : _info.DateRangeChanged() : Return r
        End Function
        ''' <summary>The day and the given number of days after it.</summary>
        Public Function Add(start As Date, numberOfDays As Integer) As DateRange
            Return Add(start, start.AddDays(Math.Max(0, numberOfDays)))
        End Function
        Default Public ReadOnly Property Item(i As Integer) As DateRange
            Get
                Return _list(i)
            End Get
        End Property
        Friend Function Dates() As List(Of Date)
            Dim s As New SortedSet(Of Date)
            For Each r In _list
                Dim d = r.StartDate
                While d <= r.EndDate : s.Add(d) : d = d.AddDays(1) : End While
            Next
            Return s.ToList()
        End Function
        Public ReadOnly Property SelectedDaysCount As Integer
            Get
                Return Dates().Count
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of DateRange) Implements IEnumerable(Of DateRange).GetEnumerator
            Return _list.ToList().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class DataBindingsInfo
        Public Property BindingContextControl As Control
    End Class

    ''' <summary>Owners, appointments, notes, work hours and the selection that the schedule views show.</summary>
    Public Class UltraCalendarInfo
        Inherits Component
        Public Event AfterSelectedAppointmentsChange As EventHandler
        Public Event AfterSelectedDateRangeChange As EventHandler
        Public Event BeforeAppointmentRemoved As EventHandler(Of CancelableAppointmentEventArgs)
        Public Event BeforeDisplayAppointmentDialog As EventHandler(Of DisplayAppointmentDialogEventArgs)
        Public Event BeforeSelectedAppointmentsChange As EventHandler(Of BeforeSelectedAppointmentsEventArgs)
        Public Event CalendarInfoChanged As EventHandler(Of CalendarInfoChangedEventArgs)
        Friend Event Changed As EventHandler
        Private _active As Day = New Day(Date.Today), _offset As TimeSpan, _duration As TimeSpan = TimeSpan.FromDays(1)
        Public ReadOnly Property Owners As OwnersCollection
        Public ReadOnly Property VisibleOwners As VisibleOwnersCollection
        Public ReadOnly Property Appointments As AppointmentsCollection
        Public ReadOnly Property Notes As New NotesCollection()
        Public ReadOnly Property DaysOfWeek As New DaysOfWeekCollection()
        Public ReadOnly Property SelectedDateRanges As SelectedDateRanges
        ''' <summary>
        ''' Only BindingContextControl exists, and nothing reads it. Appointments and owners are
        ''' never loaded from a data source, unlike Infragistics, which binds them through these
        ''' objects.
        ''' </summary>
        Public ReadOnly Property DataBindingsForAppointments As New DataBindingsInfo()
        Public ReadOnly Property DataBindingsForOwners As New DataBindingsInfo()
        ''' <summary>
        ''' AllowAllDayEvents, FirstDayOfWeek and MinDate are only stored. The views here show no
        ''' all-day area, start weeks on Sunday and set no lower date limit, unlike Infragistics,
        ''' where these settings govern all three.
        ''' </summary>
        Public Property AllowAllDayEvents As Boolean = True
        Public Property FirstDayOfWeek As FirstDayOfWeek
        Public Property MinDate As Date = New Date(1900, 1, 1)
        Public Sub New()
            Owners = New OwnersCollection(Me) : VisibleOwners = New VisibleOwnersCollection(Me)
            Appointments = New AppointmentsCollection(Me) : SelectedDateRanges = New SelectedDateRanges(Me)
        End Sub
        Public Sub New(container As IContainer)
            Me.New()
            container.Add(Me)
        End Sub
        Friend Sub Notify(id As PropertyIds)
            RaiseEvent CalendarInfoChanged(Me, New CalendarInfoChangedEventArgs(New PropChangeInfo(id)))
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
        Friend Sub DateRangeChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
            RaiseEvent AfterSelectedDateRangeChange(Me, EventArgs.Empty)
        End Sub
        Public Property ActiveDay As Day
            Get
                Return _active
            End Get
            Set(v As Day)
                _active = v : Notify(PropertyIds.ActiveDay)
            End Set
        End Property
        Public Function GetDay(d As Date, create As Boolean) As Day
            ' create is ignored and a new Day is built on every call, so two calls for one date
            ' never return the same object. Infragistics keeps one Day per date and, with create
            ' False, gives Nothing for a day not yet made.
            Return New Day(d)
        End Function
        Public Property LogicalDayOffset As TimeSpan
            Get
                Return _offset
            End Get
            Set(v As TimeSpan)
                _offset = v : Notify(PropertyIds.LogicalDayOffset)
            End Set
        End Property
        Public Property LogicalDayDuration As TimeSpan
            Get
                Return _duration
            End Get
            Set(v As TimeSpan)
                _duration = If(v <= TimeSpan.Zero, TimeSpan.FromDays(1), v) : Notify(PropertyIds.LogicalDayDuration)
            End Set
        End Property
        Public Sub ResetLogicalDayOffset()
            LogicalDayOffset = TimeSpan.Zero
        End Sub
        Public Sub ResetLogicalDayDuration()
            LogicalDayDuration = TimeSpan.FromDays(1)
        End Sub
        Public ReadOnly Property SelectedAppointments As SelectedAppointmentsCollection
            Get
                Return New SelectedAppointmentsCollection(Appointments.Where(Function(a) a.Selected).ToList())
            End Get
        End Property
        ''' <summary>The selected days, or the active day (else today) when none is selected.</summary>
        Friend Function ShownDates() As List(Of Date)
            Dim l = SelectedDateRanges.Dates()
            If l.Count = 0 Then l.Add(If(_active Is Nothing, Date.Today, _active.Date))
            Return l
        End Function
        ''' <summary>A user's selection of appointments: BeforeSelectedAppointmentsChange may cancel it; AfterSelectedAppointmentsChange follows.</summary>
        Friend Function SelectAppointments(l As List(Of Appointment)) As Boolean
            Dim e As New BeforeSelectedAppointmentsEventArgs(New SelectedAppointmentsCollection(l))
            RaiseEvent BeforeSelectedAppointmentsChange(Me, e)
            If e.Cancel Then Return False
            For Each a In Appointments : a.Selected = l.Contains(a) : Next
            RaiseEvent AfterSelectedAppointmentsChange(Me, EventArgs.Empty)
            RaiseEvent Changed(Me, EventArgs.Empty)
            Return True
        End Function
        ''' <summary>Asks before the appointment dialog; returns whether it may be shown.</summary>
        Friend Function AskAppointmentDialog() As Boolean
            Dim e As New DisplayAppointmentDialogEventArgs()
            RaiseEvent BeforeDisplayAppointmentDialog(Me, e)
            Return Not e.Cancel
        End Function
        Friend Function AskRemove(a As Appointment) As Boolean
            Dim e As New CancelableAppointmentEventArgs(a)
            RaiseEvent BeforeAppointmentRemoved(Me, e)
            Return Not e.Cancel
        End Function
        Friend Function IsWorkingTime(t As Date) As Boolean
            Dim d = DaysOfWeek(t.DayOfWeek)
            Return d.IsWorkDay AndAlso t.TimeOfDay >= d.WorkDayStartTime.TimeOfDay AndAlso t.TimeOfDay < d.WorkDayEndTime.TimeOfDay
        End Function
    End Class

    ' ---- look ----
    <TypeConverter(GetType(ExpandableObjectConverter))>
    Public Class Outlook2007ColorScheme
        Public Property BaseColor As Color = Color.FromArgb(141, 178, 227)
        Public Property AppointmentBackColor As Color = Color.FromArgb(255, 255, 255)
        Public Property AppointmentBackColor2 As Color = Color.FromArgb(214, 229, 250)
        Public Property SelectedTimeSlotBackColor As Color = Color.FromArgb(41, 76, 122)
    End Class
    Public Class Outlook2007ColorSchemeCollection
        Private ReadOnly _blocked As New List(Of Color)
        Public ReadOnly Property DefaultScheme As New Outlook2007ColorScheme()
        ''' <summary>Keeps the colour from being given to owners automatically.</summary>
        Public Sub DisallowAutoAssignment(c As Color)
            ' The colour is only recorded, and nothing here assigns colour schemes to owners.
            ' Infragistics assigns owners schemes automatically and skips colours listed this way.
            If Not _blocked.Contains(c) Then _blocked.Add(c)
        End Sub
    End Class
    Public Class UltraCalendarLook
        Inherits Component
        ''' <summary>
        ''' ViewStyle and TodayAppearance are only stored. The views here draw one fixed look and do
        ''' not mark today, unlike Infragistics, where these settings change the drawing.
        ''' </summary>
        Public Property ViewStyle As ViewStyle
        Public Property TodayAppearance As AppearanceBase = New Appearance()
        <Browsable(False)> Public ReadOnly Property Outlook2007ColorSchemes As New Outlook2007ColorSchemeCollection()
        Public Sub New()
        End Sub
        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub
    End Class

    Public Class TimeInterval
    End Class

    Public Class TimeSlotRange
        Public ReadOnly Property StartDateTime As Date
        Public ReadOnly Property EndDateTime As Date
        Public Sub New(s As Date, e As Date)
            StartDateTime = s : EndDateTime = e
        End Sub
    End Class

    ' ---- views ----
    ''' <summary>What the schedule views share: the calendar info they show, the look, scrolling and repainting on changes.</summary>
    Public MustInherit Class UltraScheduleControlBase
        Inherits ScrollableControl
        Implements ISupportInitialize
        Private _info As UltraCalendarInfo
        Public Property CalendarLook As UltraCalendarLook
        ''' <summary>
        ''' Only stored: no click-to-add hint is ever drawn, unlike Infragistics, which shows one in
        ''' the selected time slot when enabled.
        ''' </summary>
        Public Property ShowClickToAddIndicator As DefaultableBoolean
        Public Sub New()
            DoubleBuffered = True : ResizeRedraw = True : AutoScroll = True : BackColor = SystemColors.Window
        End Sub
        Public Property CalendarInfo As UltraCalendarInfo
            Get
                If _info Is Nothing Then CalendarInfo = New UltraCalendarInfo()
                Return _info
            End Get
            Set(v As UltraCalendarInfo)
                If _info IsNot Nothing Then RemoveHandler _info.Changed, AddressOf InfoChanged
                _info = v
                If v IsNot Nothing Then AddHandler v.Changed, AddressOf InfoChanged
                Invalidate()
            End Set
        End Property
        Private Sub InfoChanged(s As Object, e As EventArgs)
            UpdateScroll() : Invalidate()
        End Sub
        Protected Overridable Sub UpdateScroll()
        End Sub
        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e) : UpdateScroll()
        End Sub
        ''' <summary>A point of the control in content coordinates.</summary>
        Private _firstOwner As Integer
        ''' <summary>The owner bands in view: one band for all when merged or there are no owners, else at most max (0: all) from the first in view.</summary>
        Protected Function OwnerWindow(merged As Boolean, max As Integer) As List(Of Owner)
            If merged Then Return New List(Of Owner) From {Nothing}
            Dim all = CalendarInfo.VisibleOwners.ToList()
            If all.Count = 0 Then Return New List(Of Owner) From {Nothing}
            If max <= 0 Then max = all.Count
            _firstOwner = Math.Max(0, Math.Min(_firstOwner, all.Count - max))
            Return all.Skip(_firstOwner).Take(max).ToList()
        End Function
        ''' <summary>Makes a visible owner the first in view; False when it is not visible.</summary>
        Protected Function ScrollToOwner(o As Owner) As Boolean
            Dim i = CalendarInfo.VisibleOwners.ToList().IndexOf(o)
            If i >= 0 Then _firstOwner = i
            Return i >= 0
        End Function
        Protected Function ToContent(p As Point) As Point
            Return New Point(p.X - AutoScrollPosition.X, p.Y - AutoScrollPosition.Y)
        End Function
        Protected Shared Function AppColor(a As AppearanceBase, fallback As Color) As Color
            Return If(a Is Nothing OrElse a.BackColor.IsEmpty OrElse a.BackColor.A = 0, fallback, a.BackColor)
        End Function
        ''' <summary>Draws an appointment box with its subject.</summary>
        Protected Shared Sub DrawAppointment(g As Graphics, a As Appointment, r As Rectangle, f As Font)
            Dim back = AppColor(a.Appearance, Color.LightSteelBlue)
            Using b As New SolidBrush(back), p As New Pen(If(a.Selected, Color.Black, Color.SteelBlue), If(a.Selected, 2, 1))
                g.FillRectangle(b, r) : g.DrawRectangle(p, r)
            End Using
            Dim fore = If(a.Appearance.ForeColor.IsEmpty, Color.Black, a.Appearance.ForeColor)
            TextRenderer.DrawText(g, a.StartDateTime.ToString("t") & " " & a.Subject, f, Rectangle.Inflate(r, -2, -1), fore, TextFormatFlags.WordBreak Or TextFormatFlags.EndEllipsis)
        End Sub
        Protected Function OwnerAppointments(o As Owner, s As Date, e As Date) As List(Of Appointment)
            Return CalendarInfo.Appointments.Where(Function(a) (o Is Nothing OrElse a.Owner Is o) AndAlso a.Overlaps(s, e)).OrderBy(Function(a) a.StartDateTime).ToList()
        End Function
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>Days side by side, split into time slots; a double-click on a free slot asks BeforeDisplayAppointmentDialog and, unless cancelled, books that slot.</summary>
    Public Class UltraDayView
        Inherits UltraScheduleControlBase
        Public Event BeforeAppointmentResized As EventHandler(Of BeforeAppointmentResizedEventArgs)
        Public Event BeforeAppointmentsMoved As EventHandler(Of CancelableAppointmentsEventArgs)
        Friend Const TimeWidth As Integer = 50, SlotHeight As Integer = 20, HeaderRow As Integer = 20
        Private _grouping As DayViewGroupingStyle, _interval As TimeSlotInterval = TimeSlotInterval.ThirtyMinutes
        Private _drag As Appointment, _dragResize As Boolean, _dragFrom As Date
        Public Property MinimumColumnWidth As Integer
        Public Property TimeSlotDescriptorLabelStyle As TimeSlotDescriptorLabelStyle
        Public Property ShowOwnerHeader As DefaultableBoolean
        Public Property SelectedTimeSlotRange As TimeSlotRange
        Public Property ActiveOwner As Owner
        Public Property GroupingStyle As DayViewGroupingStyle
            Get
                Return _grouping
            End Get
            Set(v As DayViewGroupingStyle)
                _grouping = v : UpdateScroll() : Invalidate()
            End Set
        End Property
        Public Property TimeSlotInterval As TimeSlotInterval
            Get
                Return _interval
            End Get
            Set(v As TimeSlotInterval)
                _interval = v : UpdateScroll() : Invalidate()
            End Set
        End Property

        ''' <summary>The shown columns: each shown day with each visible owner, in the grouping's order (owner Nothing: all owners).</summary>
        Friend Function Columns() As List(Of KeyValuePair(Of Date, Owner))
            Dim dates = CalendarInfo.ShownDates()
            Dim owners As List(Of Owner) = If(_grouping = DayViewGroupingStyle.None, New List(Of Owner) From {Nothing}, CalendarInfo.VisibleOwners.ToList())
            If owners.Count = 0 Then owners.Add(Nothing)
            If _grouping = DayViewGroupingStyle.DateWithinOwner Then Return owners.SelectMany(Function(o) dates.Select(Function(d) New KeyValuePair(Of Date, Owner)(d, o))).ToList()
            Return dates.SelectMany(Function(d) owners.Select(Function(o) New KeyValuePair(Of Date, Owner)(d, o))).ToList()
        End Function
        Friend ReadOnly Property HeaderHeight As Integer
            Get
                Return HeaderRow + If(_grouping <> DayViewGroupingStyle.None AndAlso ShowOwnerHeader <> DefaultableBoolean.False, HeaderRow, 0)
            End Get
        End Property
        Private ReadOnly Property SlotCount As Integer
            Get
                Return Math.Max(1, CInt(Math.Ceiling(CalendarInfo.LogicalDayDuration.TotalMinutes / CInt(_interval))))
            End Get
        End Property
        Private Function ColumnWidth(n As Integer) As Integer
            Return Math.Max(Math.Max(MinimumColumnWidth, 40), (ClientSize.Width - TimeWidth) \ Math.Max(1, n))
        End Function
        Protected Overrides Sub UpdateScroll()
            Dim n = Columns().Count
            AutoScrollMinSize = New Size(TimeWidth + n * ColumnWidth(n), HeaderHeight + SlotCount * SlotHeight)
        End Sub
        Private Function SlotStart(d As Date, slot As Integer) As Date
            Return d.Date + CalendarInfo.LogicalDayOffset + TimeSpan.FromMinutes(slot * CInt(_interval))
        End Function
        ''' <summary>The column and slot under a point of the control, or Nothing.</summary>
        Private Function HitSlot(p As Point, ByRef col As KeyValuePair(Of Date, Owner), ByRef slot As Integer) As Boolean
            Dim cols = Columns(), w = ColumnWidth(cols.Count), c = ToContent(p)
            If c.X < TimeWidth OrElse c.Y < HeaderHeight Then Return False
            Dim i = (c.X - TimeWidth) \ w
            slot = (c.Y - HeaderHeight) \ SlotHeight
            If i >= cols.Count OrElse slot >= SlotCount Then Return False
            col = cols(i) : Return True
        End Function
        Private Function AppointmentAt(p As Point) As Appointment
            Dim col As KeyValuePair(Of Date, Owner) = Nothing, slot As Integer
            If Not HitSlot(p, col, slot) Then Return Nothing
            Dim s = SlotStart(col.Key, slot)
            Return OwnerAppointments(col.Value, s, s.AddMinutes(CInt(_interval))).FirstOrDefault()
        End Function
        Public Function GetOwnerFromPoint(x As Integer, y As Integer) As Owner
            Dim col As KeyValuePair(Of Date, Owner) = Nothing, slot As Integer
            If HitSlot(New Point(x, y), col, slot) Then Return col.Value
            Dim c = ToContent(New Point(x, y)), cols = Columns()
            Dim i = (c.X - TimeWidth) \ ColumnWidth(cols.Count)
            Return If(c.X >= TimeWidth AndAlso i < cols.Count, cols(i).Value, Nothing)
        End Function
        Public Function IsColumnInView(d As Date, o As Owner) As Boolean
            Dim cols = Columns(), w = ColumnWidth(cols.Count)
            Dim i = cols.FindIndex(Function(c) c.Key = d.Date AndAlso (c.Value Is o OrElse c.Value Is Nothing))
            If i < 0 Then Return False
            Dim x = TimeWidth + i * w + AutoScrollPosition.X
            Return x >= TimeWidth AndAlso x + w <= ClientSize.Width
        End Function
        Public Sub EnsureColumnInView(d As Date, o As Owner, scrollToLeft As Boolean)
            Dim cols = Columns()
            Dim i = cols.FindIndex(Function(c) c.Key = d.Date AndAlso (c.Value Is o OrElse c.Value Is Nothing))
            If i >= 0 Then AutoScrollPosition = New Point(i * ColumnWidth(cols.Count), -AutoScrollPosition.Y)
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            Focus()
            Dim col As KeyValuePair(Of Date, Owner) = Nothing, slot As Integer
            If e.Button = MouseButtons.Left AndAlso HitSlot(e.Location, col, slot) Then
                Dim a = AppointmentAt(e.Location)
                If a IsNot Nothing Then
                    If CalendarInfo.SelectAppointments(New List(Of Appointment) From {a}) Then
                        _drag = a : _dragFrom = SlotStart(col.Key, slot)
                        _dragResize = ToContent(e.Location).Y >= HeaderHeight + (slot + 1) * SlotHeight - 4 AndAlso a.EndDateTime <= _dragFrom.AddMinutes(CInt(_interval))
                    End If
                Else
                    SelectSlot(col, slot)
                End If
            End If
            MyBase.OnMouseDown(e)
        End Sub
        Private Sub SelectSlot(col As KeyValuePair(Of Date, Owner), slot As Integer)
            Dim s = SlotStart(col.Key, slot)
            SelectedTimeSlotRange = New TimeSlotRange(s, s.AddMinutes(CInt(_interval)))
            ActiveOwner = If(col.Value, If(CalendarInfo.VisibleOwners.Count > 0, CalendarInfo.VisibleOwners(0), CalendarInfo.Owners.UnassignedOwner))
            If CalendarInfo.ActiveDay Is Nothing OrElse CalendarInfo.ActiveDay.Date <> col.Key Then CalendarInfo.ActiveDay = CalendarInfo.GetDay(col.Key, True)
            Invalidate()
        End Sub
        ''' <summary>Dropping a dragged appointment on another slot moves it (or, from its bottom edge, resizes it) unless the Before event is cancelled.</summary>
        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            Dim a = _drag : _drag = Nothing
            Dim col As KeyValuePair(Of Date, Owner) = Nothing, slot As Integer
            If a IsNot Nothing AndAlso HitSlot(e.Location, col, slot) Then
                Dim target = SlotStart(col.Key, slot)
                If target <> _dragFrom Then
                    If _dragResize Then
                        Dim newEnd = target.AddMinutes(CInt(_interval))
                        Dim r As New BeforeAppointmentResizedEventArgs(a, newEnd)
                        RaiseEvent BeforeAppointmentResized(Me, r)
                        If Not r.Cancel AndAlso newEnd > a.StartDateTime Then a.EndDateTime = newEnd : Invalidate()
                    Else
                        Dim m As New CancelableAppointmentsEventArgs({a})
                        RaiseEvent BeforeAppointmentsMoved(Me, m)
                        If Not m.Cancel Then
                            Dim shift = target - _dragFrom
                            a.StartDateTime += shift : a.EndDateTime += shift
                            If col.Value IsNot Nothing Then a.Owner = col.Value Else Invalidate()
                        End If
                    End If
                End If
            End If
            MyBase.OnMouseUp(e)
        End Sub
        Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
            MyBase.OnMouseDoubleClick(e)
            Dim col As KeyValuePair(Of Date, Owner) = Nothing, slot As Integer
            If e.Button <> MouseButtons.Left OrElse Not HitSlot(e.Location, col, slot) OrElse AppointmentAt(e.Location) IsNot Nothing Then Return
            SelectSlot(col, slot)
            ' Unless the event is cancelled, the stub adds an appointment with an empty subject
            ' for the selected slot and shows no dialog. Infragistics opens its appointment dialog
            ' so the user can fill the appointment in.
            If CalendarInfo.AskAppointmentDialog() Then
                Dim a = CalendarInfo.Appointments.Add(SelectedTimeSlotRange.StartDateTime, SelectedTimeSlotRange.EndDateTime, "")
                a.Owner = ActiveOwner
            End If
        End Sub
        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.KeyCode <> Keys.Delete Then Return
            For Each a In CalendarInfo.SelectedAppointments
                If CalendarInfo.AskRemove(a) Then CalendarInfo.Appointments.Remove(a)
            Next
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g = e.Graphics, cols = Columns(), w = ColumnWidth(cols.Count), hh = HeaderHeight, n = SlotCount, f = Font
            g.TranslateTransform(AutoScrollPosition.X, AutoScrollPosition.Y)
            For s = 0 To n - 1
                Dim t = SlotStart(Date.Today, s)
                If TimeSlotDescriptorLabelStyle = TimeSlotDescriptorLabelStyle.StartTime OrElse t.Minute = 0 Then
                    TextRenderer.DrawText(g, t.ToString("t"), f, New Rectangle(0, hh + s * SlotHeight, TimeWidth - 2, SlotHeight), ForeColor, TextFormatFlags.Right Or TextFormatFlags.VerticalCenter)
                End If
            Next
            For i = 0 To cols.Count - 1
                Dim x = TimeWidth + i * w, d = cols(i).Key, o = cols(i).Value
                TextRenderer.DrawText(g, d.ToString("ddd d MMM"), f, New Rectangle(x, 0, w, HeaderRow), ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
                If hh > HeaderRow AndAlso o IsNot Nothing Then
                    Using b As New SolidBrush(AppColor(o.HeaderAppearance, SystemColors.Control))
                        g.FillRectangle(b, x, HeaderRow, w, HeaderRow)
                    End Using
                    TextRenderer.DrawText(g, o.Name, f, New Rectangle(x, HeaderRow, w, HeaderRow), ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
                End If
                For s = 0 To n - 1
                    Dim st = SlotStart(d, s), r As New Rectangle(x, hh + s * SlotHeight, w, SlotHeight)
                    Dim sel = SelectedTimeSlotRange IsNot Nothing AndAlso SelectedTimeSlotRange.StartDateTime = st AndAlso (o Is Nothing OrElse o Is ActiveOwner)
                    Dim back = If(sel, SystemColors.Highlight, If(CalendarInfo.IsWorkingTime(st),
                        AppColor(If(o Is Nothing, Nothing, o.WorkingHourTimeSlotAppearance), Color.White), AppColor(If(o Is Nothing, Nothing, o.NonWorkingHourTimeSlotAppearance), Color.FromArgb(230, 237, 247))))
                    Using b As New SolidBrush(back)
                        g.FillRectangle(b, r)
                    End Using
                    g.DrawLine(SystemPens.ControlLight, r.Left, r.Bottom - 1, r.Right, r.Bottom - 1)
                Next
                g.DrawLine(SystemPens.ControlDark, x, 0, x, hh + n * SlotHeight)
                Dim dayStart = SlotStart(d, 0), dayEnd = dayStart + CalendarInfo.LogicalDayDuration
                Dim apps = OwnerAppointments(o, dayStart, dayEnd), lanes As New List(Of Date)
                For Each a In apps
                    Dim lane = lanes.FindIndex(Function(l) l <= a.StartDateTime)
                    If lane < 0 Then lanes.Add(a.EndDateTime) : lane = lanes.Count - 1 Else lanes(lane) = a.EndDateTime
                Next
                Dim laneW = (w - 6) \ Math.Max(1, lanes.Count) : lanes.Clear()
                For Each a In apps
                    Dim lane = lanes.FindIndex(Function(l) l <= a.StartDateTime)
                    If lane < 0 Then lanes.Add(a.EndDateTime) : lane = lanes.Count - 1 Else lanes(lane) = a.EndDateTime
                    Dim y1 = hh + CInt(((If(a.StartDateTime < dayStart, dayStart, a.StartDateTime)) - dayStart).TotalMinutes / CInt(_interval) * SlotHeight)
                    Dim y2 = hh + CInt(((If(a.EndDateTime > dayEnd, dayEnd, a.EndDateTime)) - dayStart).TotalMinutes / CInt(_interval) * SlotHeight)
                    DrawAppointment(g, a, New Rectangle(x + 4 + lane * laneW, y1, laneW - 2, Math.Max(SlotHeight \ 2, y2 - y1 - 1)), f)
                Next
            Next
        End Sub
    End Class

    ''' <summary>Week and month views: a grid of day cells listing each owner's appointments; a click selects the day.</summary>
    Public MustInherit Class UltraMonthViewSingleBase
        Inherits UltraScheduleControlBase
        Public Property OwnerDisplayStyle As OwnerDisplayStyle
        Public Property MaximumOwnersInView As Integer
        Protected MustOverride Function ShownDays() As List(Of Date)
        Protected MustOverride ReadOnly Property DayColumns As Integer
        Protected Function AnchorDate() As Date
            Return If(CalendarInfo.ActiveDay IsNot Nothing, CalendarInfo.ActiveDay.Date, CalendarInfo.ShownDates()(0))
        End Function
        ''' <summary>The owner bands in view.</summary>
        Friend Function OwnersInView() As List(Of Owner)
            Return OwnerWindow(OwnerDisplayStyle = OwnerDisplayStyle.Merged, MaximumOwnersInView)
        End Function
        Private Function Measure(ByRef bandW As Integer, ByRef cellW As Integer, ByRef cellH As Integer) As List(Of Owner)
            Dim owners = OwnersInView(), days = ShownDays()
            bandW = ClientSize.Width \ owners.Count : cellW = bandW \ DayColumns
            cellH = (ClientSize.Height - 20) \ Math.Max(1, CInt(Math.Ceiling(days.Count / DayColumns)))
            Return owners
        End Function
        Public Function GetOwnerFromPoint(x As Integer, y As Integer) As Owner
            Dim bw, cw, ch As Integer, owners = Measure(bw, cw, ch)
            Dim i = x \ Math.Max(1, bw)
            Return If(i >= 0 AndAlso i < owners.Count, owners(i), Nothing)
        End Function
        Public Function IsOwnerInView(o As Owner) As Boolean
            Return OwnersInView().Contains(o)
        End Function
        Public Sub EnsureOwnerInView(o As Owner, scrollToFirst As Boolean)
            If ScrollToOwner(o) Then Invalidate()
        End Sub
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            Dim bw, cw, ch As Integer, owners = Measure(bw, cw, ch), days = ShownDays()
            Dim idx = ((e.Y - 20) \ Math.Max(1, ch)) * DayColumns + (e.X Mod Math.Max(1, bw)) \ Math.Max(1, cw)
            If e.Y >= 20 AndAlso idx >= 0 AndAlso idx < days.Count Then
                CalendarInfo.ActiveDay = CalendarInfo.GetDay(days(idx), True)
                CalendarInfo.SelectedDateRanges.Clear() : CalendarInfo.SelectedDateRanges.Add(days(idx), 0)
            End If
            MyBase.OnMouseDown(e)
        End Sub
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim bw, cw, ch As Integer, owners = Measure(bw, cw, ch), days = ShownDays(), g = e.Graphics
            Dim sel = CalendarInfo.SelectedDateRanges.Dates()
            For oi = 0 To owners.Count - 1
                Dim o = owners(oi)
                TextRenderer.DrawText(g, If(o Is Nothing, "", o.Name), Font, New Rectangle(oi * bw, 0, bw, 20), ForeColor, TextFormatFlags.HorizontalCenter)
                For i = 0 To days.Count - 1
                    Dim r As New Rectangle(oi * bw + (i Mod DayColumns) * cw, 20 + (i \ DayColumns) * ch, cw, ch)
                    Using b As New SolidBrush(If(sel.Contains(days(i)), Color.FromArgb(255, 244, 188), AppColor(If(o Is Nothing, Nothing, If(days(i).Month Mod 2 = 0, o.AlternateMonthDayAppearance, o.DayAppearance)), BackColor)))
                        g.FillRectangle(b, r)
                    End Using
                    g.DrawRectangle(SystemPens.ControlDark, r)
                    TextRenderer.DrawText(g, days(i).ToString("ddd d"), Font, New Rectangle(r.X + 2, r.Y, r.Width - 4, 16), ForeColor, TextFormatFlags.Right)
                    Dim y = r.Y + 16
                    For Each a In OwnerAppointments(o, days(i), days(i).AddDays(1))
                        If y + 16 > r.Bottom Then Exit For
                        DrawAppointment(g, a, New Rectangle(r.X + 2, y, r.Width - 4, 15), Font) : y += 16
                    Next
                Next
            Next
        End Sub
    End Class

    Public Class UltraWeekView
        Inherits UltraMonthViewSingleBase
        Protected Overrides ReadOnly Property DayColumns As Integer
            Get
                Return 1
            End Get
        End Property
        Protected Overrides Function ShownDays() As List(Of Date)
            Dim a = AnchorDate()
            ' The week always starts on the Sunday on or before the anchor day; for example, an
            ' anchor on a Wednesday steps back 3 days. Infragistics instead follows
            ' FirstDayOfWeek, or the culture by default.
            Dim s = a.AddDays(-CInt(a.DayOfWeek))
            Return Enumerable.Range(0, 7).Select(Function(i) s.AddDays(i)).ToList()
        End Function
    End Class

    Public Class UltraMonthViewSingle
        Inherits UltraMonthViewSingleBase
        Protected Overrides ReadOnly Property DayColumns As Integer
            Get
                Return 7
            End Get
        End Property
        Protected Overrides Function ShownDays() As List(Of Date)
            Dim a = AnchorDate(), m As New Date(AnchorDate().Year, AnchorDate().Month, 1)
            ' The grid always shows 42 days, from the Sunday on or before the first of the
            ' anchor's month. It ignores FirstDayOfWeek, which Infragistics honours.
            Dim s = m.AddDays(-CInt(m.DayOfWeek))
            Return Enumerable.Range(0, 42).Select(Function(i) s.AddDays(i)).ToList()
        End Function
    End Class

    ''' <summary>One row per owner along the hours of the shown days.</summary>
    Public Class UltraTimelineView
        Inherits UltraScheduleControlBase
        Friend Const OwnerWidth As Integer = 100, RowHeight As Integer = 40
        Public Property ColumnWidth As Integer = 60
        ''' <summary>The width of an hour; 0 (as the designer sets it) means the default.</summary>
        Private ReadOnly Property HourWidth As Integer
            Get
                Return If(ColumnWidth > 0, ColumnWidth, 60)
            End Get
        End Property
        Public Property MaximumOwnersInView As Integer
        Public Property OwnerGroupingStyle As TimelineViewOwnerGroupingStyle
        ''' <summary>
        ''' The timeline always uses one-hour columns and does not read PrimaryInterval. In
        ''' Infragistics, PrimaryInterval sets the interval of the columns.
        ''' </summary>
        Public Property PrimaryInterval As New TimeInterval()
        Public ReadOnly Property OwnerGroupingStyleResolved As TimelineViewOwnerGroupingStyle
            Get
                Return If(OwnerGroupingStyle = TimelineViewOwnerGroupingStyle.Default, TimelineViewOwnerGroupingStyle.Merged, OwnerGroupingStyle)
            End Get
        End Property
        Private Function OwnersInView() As List(Of Owner)
            Return OwnerWindow(OwnerGroupingStyleResolved = TimelineViewOwnerGroupingStyle.Merged, MaximumOwnersInView)
        End Function
        Private Function Hours() As List(Of Date)
            Dim l As New List(Of Date)
            For Each d In CalendarInfo.ShownDates()
                Dim s = d + CalendarInfo.LogicalDayOffset
                For h = 0 To CInt(Math.Ceiling(CalendarInfo.LogicalDayDuration.TotalHours)) - 1 : l.Add(s.AddHours(h)) : Next
            Next
            Return l
        End Function
        Protected Overrides Sub UpdateScroll()
            AutoScrollMinSize = New Size(OwnerWidth + Hours().Count * HourWidth, 20 + OwnersInView().Count * RowHeight)
        End Sub
        Public Function OwnerFromPoint(p As Point) As Owner
            Dim c = ToContent(p), owners = OwnersInView()
            Dim i = (c.Y - 20) \ RowHeight
            Return If(c.Y >= 20 AndAlso i < owners.Count, owners(i), Nothing)
        End Function
        Public Sub EnsureOwnerVisible(o As Owner, scrollToTop As Boolean, activate As Boolean)
            ' scrollToTop and activate are ignored: a visible owner always becomes the first row
            ' in view and is not made active. In Infragistics, activate makes it the active owner.
            If ScrollToOwner(o) Then UpdateScroll() : Invalidate()
        End Sub
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g = e.Graphics, hrs = Hours(), owners = OwnersInView()
            g.TranslateTransform(AutoScrollPosition.X, AutoScrollPosition.Y)
            For i = 0 To hrs.Count - 1
                TextRenderer.DrawText(g, hrs(i).ToString("ddd HH:mm"), Font, New Rectangle(OwnerWidth + i * HourWidth, 0, HourWidth, 20), ForeColor, TextFormatFlags.Left)
                g.DrawLine(SystemPens.ControlLight, OwnerWidth + i * HourWidth, 0, OwnerWidth + i * HourWidth, 20 + owners.Count * RowHeight)
            Next
            For r = 0 To owners.Count - 1
                Dim y = 20 + r * RowHeight, o = owners(r)
                TextRenderer.DrawText(g, If(o Is Nothing, "", o.Name), Font, New Rectangle(0, y, OwnerWidth, RowHeight), ForeColor, TextFormatFlags.VerticalCenter)
                g.DrawLine(SystemPens.ControlDark, 0, y + RowHeight - 1, OwnerWidth + hrs.Count * HourWidth, y + RowHeight - 1)
                If hrs.Count = 0 Then Continue For
                For Each a In OwnerAppointments(o, hrs(0), hrs(hrs.Count - 1).AddHours(1))
                    Dim x1 = -1, x2 = -1
                    For i = 0 To hrs.Count - 1
                        If a.Overlaps(hrs(i), hrs(i).AddHours(1)) Then
                            Dim s = Math.Max(0, (a.StartDateTime - hrs(i)).TotalMinutes), en = Math.Min(60, (a.EndDateTime - hrs(i)).TotalMinutes)
                            If x1 < 0 Then x1 = OwnerWidth + i * HourWidth + CInt(s / 60 * HourWidth)
                            x2 = OwnerWidth + i * HourWidth + CInt(en / 60 * HourWidth)
                        End If
                    Next
                    If x1 >= 0 Then DrawAppointment(g, a, New Rectangle(x1, y + 4, Math.Max(4, x2 - x1), RowHeight - 8), Font)
                Next
            Next
        End Sub
    End Class

    ''' <summary>Small month calendars; picking days selects them in the calendar info and makes the first the active day.</summary>
    Public Class UltraMonthViewMulti
        Inherits MonthCalendar
        Implements ISupportInitialize
        Private _info As UltraCalendarInfo, _syncing As Boolean, _border As UIElementBorderStyle
        Public Property CalendarLook As UltraCalendarLook
        ''' <summary>
        ''' MonthOrientation, CalendarLook and the BorderStyle below are only stored. The WinForms
        ''' MonthCalendar draws the months, unlike Infragistics, where these settings change the
        ''' layout and look.
        ''' </summary>
        Public Property MonthOrientation As MonthOrientation
        Public Sub New()
            MaxSelectionCount = 42
        End Sub
        Public Property CalendarInfo As UltraCalendarInfo
            Get
                Return _info
            End Get
            Set(v As UltraCalendarInfo)
                If _info IsNot Nothing Then RemoveHandler _info.Changed, AddressOf InfoChanged
                _info = v
                If v IsNot Nothing Then AddHandler v.Changed, AddressOf InfoChanged
            End Set
        End Property
        Public Property MonthDimensions As Size
            Get
                Return CalendarDimensions
            End Get
            Set(v As Size)
                CalendarDimensions = v
            End Set
        End Property
        Public Shadows Property BorderStyle As UIElementBorderStyle
            Get
                Return _border
            End Get
            Set(v As UIElementBorderStyle)
                _border = v
            End Set
        End Property
        Private Sub InfoChanged(s As Object, e As EventArgs)
            If _syncing Then Return
            Dim d = _info.SelectedDateRanges.Dates()
            If d.Count = 0 Then Return
            _syncing = True
            Try
                If SelectionStart.Date <> d(0) OrElse SelectionEnd.Date <> d(d.Count - 1) Then SetSelectionRange(d(0), d(d.Count - 1))
            Finally
                _syncing = False
            End Try
        End Sub
        Protected Overrides Sub OnDateSelected(e As DateRangeEventArgs)
            If _info IsNot Nothing AndAlso Not _syncing Then
                _syncing = True
                Try
                    _info.ActiveDay = _info.GetDay(e.Start, True)
                    _info.SelectedDateRanges.Clear() : _info.SelectedDateRanges.Add(e.Start, e.End)
                Finally
                    _syncing = False
                End Try
            End If
            MyBase.OnDateSelected(e)
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>Prints the shown days' appointments, per day, with time, owner and subject.</summary>
    Public Class UltraSchedulePrintDocument
        Inherits System.Drawing.Printing.PrintDocument
        Private _lines As List(Of String), _next As Integer
        Public Property CalendarInfo As UltraCalendarInfo
        Public Property CalendarLook As UltraCalendarLook
        Public Sub New()
        End Sub
        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub
        ''' <summary>
        ''' The printout is plain text, with each shown date followed by one line per appointment,
        ''' and CalendarLook is not used. Infragistics prints the schedule itself in its print
        ''' styles.
        ''' </summary>
        Protected Overrides Sub OnBeginPrint(e As System.Drawing.Printing.PrintEventArgs)
            MyBase.OnBeginPrint(e)
            _lines = New List(Of String) : _next = 0
            If CalendarInfo Is Nothing Then Return
            For Each d In CalendarInfo.ShownDates()
                _lines.Add(d.ToLongDateString())
                For Each a In CalendarInfo.Appointments.Where(Function(x) x.Overlaps(d, d.AddDays(1))).OrderBy(Function(x) x.StartDateTime)
                    _lines.Add("    " & a.StartDateTime.ToString("t") & " - " & a.EndDateTime.ToString("t") & "  " & a.Owner.Name & "  " & Replace(a.Subject, vbCrLf, " "))
                Next
            Next
        End Sub
        Protected Overrides Sub OnPrintPage(e As System.Drawing.Printing.PrintPageEventArgs)
            MyBase.OnPrintPage(e)
            Using f As New Font("Arial", 10)
                Dim y = e.MarginBounds.Top, h = CInt(f.GetHeight(e.Graphics)) + 2
                While _next < _lines.Count AndAlso y + h <= e.MarginBounds.Bottom
                    e.Graphics.DrawString(_lines(_next), f, Brushes.Black, e.MarginBounds.Left, y) : y += h : _next += 1
                End While
            End Using
            e.HasMorePages = _next < _lines.Count
        End Sub
    End Class
End Namespace
