' The property-grid wrappers frmAppointmentGrouping shows for each schedule view: each exposes that view's owner grouping.
Imports Infragistics.Win.UltraWinSchedule

''' <summary>
''' Each wrapper keeps the view it was given and reads and writes straight through to it, so a
''' change made in the property grid shows on the view at once; nothing is copied or cached.
''' </summary>
Friend Class UltraDayViewAppointmentGroupingProperties
    Private ReadOnly view As UltraDayView
    Public Sub New(ByVal view As UltraDayView)
        Me.view = view
    End Sub
    Public Property GroupingStyle As DayViewGroupingStyle
        Get
            Return view.GroupingStyle
        End Get
        Set(ByVal value As DayViewGroupingStyle)
            view.GroupingStyle = value
        End Set
    End Property
End Class

''' <summary>
''' Serves any view deriving from UltraMonthViewSingleBase, so one wrapper covers every such
''' subclass; the grid sees only OwnerDisplayStyle.
''' </summary>
Friend Class UltraMonthViewSingleBaseAppointmentGroupingProperties
    Private ReadOnly view As UltraMonthViewSingleBase
    Public Sub New(ByVal view As UltraMonthViewSingleBase)
        Me.view = view
    End Sub
    Public Property OwnerDisplayStyle As OwnerDisplayStyle
        Get
            Return view.OwnerDisplayStyle
        End Get
        Set(ByVal value As OwnerDisplayStyle)
            view.OwnerDisplayStyle = value
        End Set
    End Property
End Class

''' <summary>
''' Like the others, it has one property: the timeline's OwnerGroupingStyle, set on the view itself.
''' </summary>
Friend Class UltraTimelineViewAppointmentGroupingProperties
    Private ReadOnly view As UltraTimelineView
    Public Sub New(ByVal view As UltraTimelineView)
        Me.view = view
    End Sub
    Public Property OwnerGroupingStyle As TimelineViewOwnerGroupingStyle
        Get
            Return view.OwnerGroupingStyle
        End Get
        Set(ByVal value As TimelineViewOwnerGroupingStyle)
            view.OwnerGroupingStyle = value
        End Set
    End Property
End Class
