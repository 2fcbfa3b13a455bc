' Handles two events on the scheduling form: a user toggling compression sets the backup-deletion
' checkbox to match, and key presses are screened for Escape and Alt+F4.
Partial Public Class frmFullScheduling
    Inherits System.Windows.Forms.Form

    Private Sub chkCompress_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkCompress.CheckedChanged
        ' Changes made in code while the checkbox lacks focus leave chk_deletebak untouched.
        If Not chkCompress.Focused Then
            Exit Sub
        Else
            If chkCompress.Checked = True Then
                chk_deletebak.Checked = True
            Else
                chk_deletebak.Checked = False
            End If
        End If

    End Sub

    Private Sub frmFullScheduling_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            ' Escape closes the form only while FirstRun is True.
            If e.KeyCode = Keys.Escape And FirstRun = True Then
                Me.Close()
                Me.Dispose()
                Exit Sub
            End If
            If e.KeyCode = Keys.F4 And e.Alt = True Then
                e.SuppressKeyPress = True
            End If
        Catch ex As Exception
            ' Errors are logged to ADB.log instead of being rethrown.
            ErrorLogger("frmFullScheduling_KeyDown", ex.Message, "ADB.log")
        End Try
    End Sub
End Class
