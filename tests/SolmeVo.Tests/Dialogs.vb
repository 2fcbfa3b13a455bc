' Test helper: answers the modal dialogs the forms open (MsgBox, InputBox and the forms' own dialogs), in order, from a timer on the test's thread.
Imports System.Reflection

Friend NotInheritable Class Dialogs
    Implements IDisposable

    Private ReadOnly answers As New Queue(Of Action(Of Form))
    Private ReadOnly seen As New HashSet(Of Form)
    Private WithEvents timer As New Timer With {.Interval = 50, .Enabled = True}
    ''' <summary>The text of each message box met, in order.</summary>
    Public ReadOnly Messages As New List(Of String)

    Public Sub Answer(ParamArray a() As Action(Of Form))
        For Each x In a : answers.Enqueue(x) : Next
    End Sub

    ''' <summary>Presses a message or input box's button (Yes, No, OK), typing the text into an input box first.</summary>
    Public Shared Function Press(caption As String, Optional text As String = Nothing) As Action(Of Form)
        Return Sub(f)
                   If text IsNot Nothing Then f.Controls.OfType(Of TextBox).First().Text = text
                   f.Controls.OfType(Of Button).First(Function(b) b.Text = caption).PerformClick()
               End Sub
    End Function

    ''' <summary>Works a dialog of the program, e.g. picks a row in it.</summary>
    Public Shared Function Use(Of T As Form)(a As Action(Of T)) As Action(Of Form)
        Return Sub(f) a(CType(f, T))
    End Function

    ' Each new modal form takes the next answer; it runs posted, inside that form's own message loop.
    Private Sub Tick(sender As Object, e As EventArgs) Handles timer.Tick
        For Each f In Application.OpenForms.Cast(Of Form).ToList()
            If f.Modal AndAlso f.Visible AndAlso seen.Add(f) Then
                Dim text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                If text IsNot Nothing Then Messages.Add(CStr(text.GetValue(f)))
                Dim a As Action(Of Form) = If(answers.Count > 0, answers.Dequeue(), Sub(x) x.Close())
                f.BeginInvoke(Sub() a(f))
            End If
        Next
    End Sub

    ''' <summary>Calls a form's own (private) event handler as its control's event would.</summary>
    Public Shared Sub Fire(target As Object, handler As String, Optional e As EventArgs = Nothing)
        target.GetType().GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(target, {target, If(e, EventArgs.Empty)})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub
End Class
