Imports System.Windows.Forms
Public Class FrmErrHandler

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnexit.Click

        Try
            If DialogResult.Yes = MessageBox.Show("Do you wish to exit?", objAP.pAPP_CompanyName & " database backup", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                Dim lstr_errmsgTolog As String
                ' Builds a three-line block: a row of 80 plus signs, then a 12-hour timestamp with
                ' AM/PM followed by the message, then another row of 80 plus signs.
                lstr_errmsgTolog = StrDup(80, "+") & vbNewLine & Now.ToString( _
                     "dd/MM/yyyy hh:mm:ss tt") & " :: " & objAP.pAPP_CompanyName & " database backup service terminated manually" & vbNewLine & StrDup(80, "+")

                ' The entry is written before End because End stops the process at once and skips
                ' any later code.
                WriteLog(lstr_errmsgTolog, True, "ADB.log")

                End
            End If

        Catch ex As Exception
            ErrorLogger("Button1_Click", ex.Message, "ADB.log")

        End Try
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnresume.Click
        Me.Close()
        Me.Dispose()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        BrowseRestoreInfo()

    End Sub

    Private Sub FrmErrHandler_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        '''' These lines added for blocking KeyBoard Shortcut Keys 
        If e.KeyCode = Keys.F4 And e.Alt = True Then       ''Disabling close 
            e.SuppressKeyPress = True
        End If

    End Sub

    Private Sub FrmErrHandler_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        FrmErrHandler_Resize(sender, e)
    End Sub

    Private Sub FrmErrHandler_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

    End Sub
End Class
