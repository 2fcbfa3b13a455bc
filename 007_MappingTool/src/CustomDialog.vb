' Shows the custom relations returned by a query in a read-only style grid and lets the user
' delete one. A delete finds the matching relation object in os from the selected row's table and
' column names. It then removes the stored row from rm_tp_relations for this template. Only when
' that removal affects a row does it drop the relation from os.custom_relations, os.Relations and
' the grid, and set sqlDirty so the opener can tell that something changed.
Imports System.Data.OleDb
Public Class CustomDialog
    Inherits Form
    Dim template As Integer
    Dim os As OleDbSchema
    ''' <summary>
    ''' Read by the caller after the dialog closes; it becomes True only after a successful delete.
    ''' </summary>
    Friend sqlDirty As Boolean = False
    Sub New(qry As String, os As OleDbSchema, tempFk As Integer)
        InitializeComponent()
        Me.os = os
        Me.template = tempFk
        ' The adapter fills from the shared connection; Fill opens a closed connection itself and
        ' restores its state afterwards.
        Dim da As New OleDbDataAdapter(qry, con)
        Dim dt As New DataTable()
        da.Fill(dt)
        With _dgv
            .MultiSelect = False
            ' With auto-generation off, only the five columns below appear, each bound to an RMTR_
            ' field by name.
            .AutoGenerateColumns = False
            .Columns.Add("pTbl", "Parent Table")
            .Columns(0).DataPropertyName = "RMTR_PKTABLE"

            .Columns.Add("pCol", "Parent Column")
            .Columns(1).DataPropertyName = "RMTR_PKCOLUMN"

            .Columns.Add("cTbl", "Child Table")
            .Columns(2).DataPropertyName = "RMTR_FKTABLE"

            .Columns.Add("cCol", "Child Column")
            .Columns(3).DataPropertyName = "RMTR_FKCOLUMN"

            .Columns.Add("relationType", "Relation")
            .Columns(4).DataPropertyName = "RMTR_RELATIONTYPE"

            .DataSource = dt
        End With
        Panel1.Controls.Add(_dgv)
        Panel1.Dock = DockStyle.Fill

    End Sub
    Private Sub _delete_Click(sender As System.Object, e As System.EventArgs) Handles _delete.Click
        ' The confirmation comes before the selection check, so the user is asked even when no row
        ' is selected.
        If MsgBox("Are you sure you want to delete? You cannot undo the changes you have made!", MsgBoxStyle.Information + vbYesNo) <> vbYes Then Return
        If _dgv.SelectedRows.Count > 0 Then
            Try
                Dim selectedRow = _dgv.SelectedRows(0)
                Dim index As Integer = selectedRow.Index
                If index >= 0 Then

                    Dim Dtparent As DataTable = os.Tables.Item(selectedRow.Cells(0).Value)
                    Dim Dcparent As DataColumn = Dtparent.Columns.Item(selectedRow.Cells(1).Value)

                    Dim DtChild As DataTable = os.Tables.Item(selectedRow.Cells(2).Value)
                    Dim DcChild As DataColumn = DtChild.Columns.Item(selectedRow.Cells(3).Value)

                    Dim argRelation As DataRelation = Nothing
                    ' The first relation whose tables match and whose column arrays contain both
                    ' selected columns is taken, so a multi-column relation matches on any one of
                    ' its column pairs.
                    For Each drel As DataRelation In os.Relations
                        If drel.ParentTable Is Dtparent And drel.ChildTable Is DtChild And _
                            Array.IndexOf(drel.ParentColumns, Dcparent) >= 0 And _
                            Array.IndexOf(drel.ChildColumns, DcChild) >= 0 Then
                            argRelation = drel

                            Exit For
                        End If
                    Next

                    If argRelation IsNot Nothing Then

                        ' Single quotes are doubled to fit inside SQL literals, for example it's
                        ' becomes 'it''s'. The relation type comes from the grid cell, while the
                        ' names come from the matched objects.
                        Dim sql As String = "delete from rm_tp_relations where rmtr_templatefk=" & Me.template & " and " & _
                                           "rmtr_pktable='" & Dtparent.TableName.Replace("'", "''") & "' and rmtr_pkcolumn='" & Dcparent.ColumnName.Replace("'", "''") & "' and rmtr_fktable='" & _
                                           DtChild.TableName.Replace("'", "''") & "' and rmtr_fkcolumn='" & DcChild.ColumnName.Replace("'", "''") & "' and rmtr_relationtype = '" & _
                                           Convert.ToString(selectedRow.Cells("relationType").Value).Replace("'", "''") & "'"


                        ' The in-memory relation and the grid row are removed only after the
                        ' database delete succeeds, which keeps both in step.
                        If insertDataIntoTable(sql) > 0 Then
                            Dim key = argRelation.RelationName
                            ' custom_relations is keyed by relation name, so the check avoids
                            ' removing a key that is absent.
                            If Me.os.custom_relations.ContainsKey(key) Then
                                Me.os.custom_relations.Remove(key)
                            End If
                            Me.os.Relations.Remove(argRelation)
                            _dgv.Rows.RemoveAt(index)
                            Me.sqlDirty = True
                        End If
                    Else
                        ' A missing relation is logged as information rather than as an error, and
                        ' nothing is deleted.
                        WriteLog("I", "failed to delete " & index & "! Relation does not exist!", "CustomDialog", "_delete_Click")
                        MsgBox("Failed to delete!", MsgBoxStyle.Information)
                    End If
                End If
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
                WriteLog("E", ex.Message, "CustomDialog", "_delete_Click")
            End Try

        End If
    End Sub

    Private Sub CustomDialog_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Drops this dialog's reference to the shared schema object when the form closes.
        os = Nothing
    End Sub
End Class
