' Collects a password and records the result in the shared Isauthorized flag, which the load
' handler resets before any key is handled. Pressing Enter compares the typed text with an app
' setting and closes the form only on a match. Escape at form level clears the flag and closes.
' Alt+F4 is swallowed, so that shortcut cannot close the form.
Imports System.Windows.Forms
Public Class FrmAuthorize
    Private Sub FrmAuthorize_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            If e.KeyCode = Keys.Enter Then
                ' The comparison is ordinal and case-sensitive. On a mismatch the form stays open
                ' and the typed text is kept.
                If String.Equals(Txtpwd.Text, System.Configuration.ConfigurationManager.AppSettings("AuthorizePassword")) Then
                    Isauthorized = True
                    Me.Close()

                End If
            ElseIf e.KeyCode = Keys.Escape Then
                Isauthorized = False
                Me.Close()
            ElseIf e.Alt = True And e.KeyCode = Keys.F4 Then       ''Disabling close 
                e.SuppressKeyPress = True
            End If
        Catch ex As Exception
            ErrorLogger("FrmAuthorize_KeyDown", ex.Message, "ADB.log")
        End Try
    End Sub
    Private Sub FrmAuthorize_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Reset here so that a success from an earlier showing never carries over.
            Isauthorized = False
            Txtpwd.Focus()
            Txtpwd.Clear()
        Catch ex As Exception
            ErrorLogger("FrmAuthorize_Load", ex.Message, "ADB.log")
        End Try
    End Sub

    Private Sub Txtpwd_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Txtpwd.KeyDown
        Try
            If e.KeyCode = Keys.Enter Then
                ' This handler checks the RestorePassword setting, not AuthorizePassword, so which
                ' password works depends on which handler receives the Enter key.
                If String.Equals(Txtpwd.Text, System.Configuration.ConfigurationManager.AppSettings("RestorePassword")) Then
                    Isauthorized = True
                    Me.Close()

                End If
            ElseIf e.KeyCode = Keys.F4 And e.Alt = True Then       ''Disabling close 
                e.SuppressKeyPress = True
            End If
        Catch ex As Exception
            ErrorLogger("Txtpwd_KeyDown", ex.Message, "ADB.log")
        End Try
    End Sub
End Class
