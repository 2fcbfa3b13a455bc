Option Strict On

Imports System
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinSchedule
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
''' <summary>
''' Summary description for frmCalendarColoring.
''' </summary>
Public Class frmCalendarColoring
    Inherits System.Windows.Forms.Form
#Region "Constructor"

    ''' <summary>
    ''' Null is rejected before InitializeComponent runs, so no controls are built. The property
    ''' grid edits the passed look object itself, so changes take effect immediately.
    ''' </summary>
    Public Sub New(ByVal calendarLook As Infragistics.Win.UltraWinSchedule.UltraCalendarLook)
        If calendarLook Is Nothing Then
            Throw New ArgumentNullException()
        End If
        '
        ' Required for Windows Form Designer support
        '
        Me.InitializeComponent()

        ' set the PropertyGrid's SelectedObject
        '
        Me.propGrid.SelectedObject = calendarLook


    End Sub
#End Region 'Constructor
End Class
