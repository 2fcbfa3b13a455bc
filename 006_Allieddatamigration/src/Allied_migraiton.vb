''' <summary>
''' A Windows form that gathers a source database path and an export folder, then passes both to
''' readline when Button3 is clicked. The fields path and exportpath hold that shared state. Button1
''' and Button2 set them through dialogs, and the two text boxes' TextChanged handlers overwrite
''' them whenever the box text changes. Button3 therefore works on whatever values were set last, so
''' both paths must be chosen or typed before it is clicked.
''' </summary>
Public Class Allied_migraiton
    ''' <summary>
    ''' Untyped, so both hold Object values and are compared and concatenated through late binding.
    ''' </summary>
    Dim path, exportpath
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            ' The dialog is shown again until the chosen name contains PRODUCT.SDF or the user
            ' cancels.
            While True
                Dim OpenFileDialog1 As New OpenFileDialog()
                OpenFileDialog1.InitialDirectory = "c:\"
                OpenFileDialog1.Filter = "SDF Files (*.SDF)|All files (*.*)"

                Dim FD2 As New OpenFileDialog
                ' Cleared before each dialog, so cancelling leaves path empty and Button3 then
                ' reports that no path was selected.
                path = ""
                FD2.Filter = "|*.SDF"
                Dim res As DialogResult = FD2.ShowDialog

                If res = DialogResult.OK Then
                    path = FD2.FileName
                    TXTPATH.Text = path
                    ' The check ignores case and matches a substring, so a name such as
                    ' OLDPRODUCT.sdf is accepted.
                    If Not path.ToString.ToUpper.Contains("PRODUCT.SDF") Then
                        MsgBox("Please select a valid file with name 'PRODUCT.SDF'")
                    Else
                        Exit While
                    End If
                Else
                    Exit While
                End If
            End While
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            Dim OpenFileDialog1 As New OpenFileDialog()
            OpenFileDialog1.InitialDirectory = "c:\"

            Dim fd As New FolderBrowserDialog
            fd.ShowDialog()
            exportpath = fd.SelectedPath

            ' If this template name is already in the chosen folder, exportpath is cleared so that
            ' Button3 rejects the run.
            If IO.File.Exists(exportpath & "\Migration_Template_Retail_Pharmacy.xls") Then
                MsgBox("Please choose another path, a file with a name Migration_Template_Retail_Pharmacy.xls already exists", MsgBoxStyle.Information)
                exportpath = ""
                Exit Sub
            End If
            txtexportpath.Text = exportpath
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Try

            If Not IO.File.Exists(Application.StartupPath + "\allied_product.ini") Then
                MsgBox("The file allied_product.ini is missing the path, please make sure the file is placed where the Allied_datamigration.exe is available.", MsgBoxStyle.Information)
                Exit Sub
            End If
            ' A missing source path is reported before a missing export path.
            If path <> "" And exportpath <> "" Then
                ' Checked again because the path may have been typed into TXTPATH rather than
                ' chosen in the dialog.
                If Not path.ToString.ToUpper.Contains("PRODUCT.SDF") Then
                    MsgBox("Please select a valid file with name 'PRODUCT.SDF'", MsgBoxStyle.Information)
                    Exit Sub
                End If
                lblprocess.Visible = True
                ' Lets the label paint before the readline call blocks the UI thread.
                Application.DoEvents()
                readline(path, exportpath)

            ElseIf path = "" Then
                MsgBox("Please select PRODUCT.SDF path and try again", MsgBoxStyle.Information)

            ElseIf exportpath = "" Then
                MsgBox("Please select export path and try again", MsgBoxStyle.Information)
            End If
            lblprocess.Visible = False
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub txtexportpath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtexportpath.TextChanged
        exportpath = txtexportpath.Text
    End Sub

    Private Sub TXTPATH_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXTPATH.TextChanged
        ' Keeps path in step with the box, including when Button1 sets the text.
        path = TXTPATH.Text
    End Sub
End Class
