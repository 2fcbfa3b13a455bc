' A dialog that lists a "(None)" entry followed by each visible owner of an UltraCalendarInfo and
' reports the choice through SelectedOwner after it closes; OK keeps the selection and Cancel
' clears it.
Option Strict Off
Option Explicit On 
Imports Infragistics.Win.UltraWinSchedule
Public Class frmSelectOwner
    Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

    Public Sub New(ByVal calendarInfo As UltraCalendarInfo, ByVal caption As String)
        MyBase.New()

        ' The null check runs before InitializeComponent, so no controls are built when the
        ' calendar info is missing.
        If calendarInfo Is Nothing Then
            Throw New ArgumentNullException()
        End If

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.lblDescription.Text = caption

        ' Populate the listbox with a none owner and all the items in
        ' the visible owners collection.
        '
        Me.lstOwners.Items.Clear()
        ' "(None)" is a plain string, so the TryCast in SelectedOwner gives Nothing for it.
        Me.lstOwners.Items.Add("(None)")

        Dim i As Integer
        For i = 0 To calendarInfo.VisibleOwners.Count - 1
            Dim li As OwnerListItem
            li = New OwnerListItem(calendarInfo.VisibleOwners(i))
            Me.lstOwners.Items.Add(li)
        Next i

        Me.lstOwners.SelectedIndex = 0

    End Sub

#End Region

    Public ReadOnly Property SelectedOwner() As Owner
        Get
            If Me.lstOwners.SelectedIndex = -1 Then
                Return Nothing
            Else
                Dim li As OwnerListItem
                li = TryCast(Me.lstOwners.SelectedItem, OwnerListItem)

                Return If(li IsNot Nothing, li.Owner, Nothing)
            End If
        End Get
    End Property

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Clearing the selection makes SelectedOwner return Nothing, so callers see a cancel the
        ' same way as a choice of (None).
        Me.lstOwners.SelectedIndex = -1
        Me.Close()
    End Sub
End Class
