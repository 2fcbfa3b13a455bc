' Wraps a schedule Owner so its text form is the owner's Name, keeping the Owner object itself
' reachable.
Imports System
Friend Class OwnerListItem

    Private _owner As Infragistics.Win.UltraWinSchedule.Owner

    Friend Sub New(ByVal owner As Infragistics.Win.UltraWinSchedule.Owner)
        _owner = owner
    End Sub

    Public ReadOnly Property Owner() As Infragistics.Win.UltraWinSchedule.Owner
        Get
            Return _owner
        End Get
    End Property

    ''' <summary>
    ''' Throws NullReferenceException if the constructor was given Nothing.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Owner.Name
    End Function

End Class
