''' <summary>
''' Serves two uses picked by the constructor. One shows a SQL string in a full-size text box that
''' closes on Escape and selects all on Ctrl+A. The other hides the text box and lists one checkbox
''' per QueryBuilder master name, keeping masterNames in step with the boxes that are checked.
''' </summary>
Public Class DataPreviewDialog
    Sub New(sql As String)

        ' This call is required by the designer.
        InitializeComponent()



        ' Add any initialization after the InitializeComponent() call.
        Me.Font = Me.Font
        Me.Size = Me.Size
        ' KeyPreview lets the form see keys before the text box does, so Escape and Ctrl+A work
        ' while it has focus.
        Me.KeyPreview = True


        Me._txtSQL.Text = sql
        Panel1.Visible = False
        _txtSQL.Dock = DockStyle.Fill
        MyBase.Text = "Mapped Query"
        _txtSQL.Cursor = Cursors.Default
        _txtSQL.Visible = True
        AddHandler KeyDown, AddressOf me_keyDown
    End Sub

    Private Sub me_keyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Escape Then Me.Close()

    End Sub

    ''' <summary>
    ''' Names are held in the order they were checked; unchecking removes the first matching entry.
    ''' </summary>
    Public masterNames As New List(Of String)
    Sub New(lstOfBuilder As List(Of QueryBuilder))
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.ShowInTaskbar = False
        _txtSQL.Visible = False

        For Each bldr As QueryBuilder In lstOfBuilder
            Dim cb As New CheckBox
            cb.Text = bldr.MasterName
            ' The FlowLayoutPanel arranges its children itself, so this location has no effect.
            cb.Location = New Point(500, 500)
            Me.FlowLayoutPanel1.Controls.Add(cb)
            AddHandler cb.CheckStateChanged, AddressOf CheckStateChanged
        Next

        Panel1.Dock = DockStyle.Fill


    End Sub

    Private Sub CheckStateChanged(sender As Object, e As EventArgs)
        Dim cb As CheckBox = TryCast(sender, CheckBox)
        If cb.Checked Then
            masterNames.Add(cb.Text)
        Else
            masterNames.Remove(cb.Text)
        End If
    End Sub

    Protected Overrides Sub OnKeyDown(e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyDown(e)
        If (e.KeyCode = Keys.Escape) Then
            Me.Close()
        ElseIf e.Control AndAlso e.KeyCode = Keys.A Then
            _txtSQL.SelectAll()
        End If

    End Sub
End Class
