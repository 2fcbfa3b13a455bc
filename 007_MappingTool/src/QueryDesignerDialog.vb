Imports System.Data.OleDb

''' <summary>
''' The main designer. It loads the source tables of the MIT database into _myschema, the relations
''' saved for the template (queryPk) and one QueryBuilder per master (Excel sheet) of the template
''' named in the settings. The grid shows the chosen master's fields; double-clicking a column in
''' the left list maps it to the current field. The buttons open JoinDialog, CustomDialog,
''' FilterEditorForm and DataPreviewDialog and save the master to RM_TP_TEMPLATEMAPPING; closing
''' offers to save the masters changed since their last save.
''' </summary>
Public Class QueryDesignerDialog
    Inherits Form

    Friend Shared _myschema As OleDbSchema
    Friend Shared queryPk As Integer
    Private builders As New List(Of QueryBuilder)
    Private WithEvents _cmbMaster As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 220}
    Private WithEvents _lstColumns As New ListBox With {.Dock = DockStyle.Left, .Width = 240}
    Private _grid As New DataGridView With {.Dock = DockStyle.Fill, .AutoGenerateColumns = False, .AllowUserToAddRows = False}

    Public Sub New()
        Text = "Mapping Tool"
        Size = New Size(1000, 600)
        Dim bar As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        bar.Controls.Add(_cmbMaster)
        For Each caption In {"Join...", "Relations...", "Filter...", "Add filter...", "Preview", "Save"}
            Dim btn As New Button With {.Text = caption, .AutoSize = True}
            AddHandler btn.Click, AddressOf _button_Click
            bar.Controls.Add(btn)
        Next
        For Each p In {"dest_Field", "Table", "source_Field", "Alias", "GroupBy", "Sort", "Filter", "Output"}
            Dim c As DataGridViewColumn
            If p = "GroupBy" OrElse p = "Sort" Then
                Dim t As Type = If(p = "Sort", GetType(Sort), GetType(GroupingAggregate))
                c = New DataGridViewComboBoxColumn With {.DataSource = [Enum].GetValues(t), .ValueType = t}
            ElseIf p = "Output" Then
                c = New DataGridViewCheckBoxColumn
            Else
                c = New DataGridViewTextBoxColumn With {.ReadOnly = (p = "dest_Field" OrElse p = "Filter")}
            End If
            c.DataPropertyName = p
            c.HeaderText = p
            _grid.Columns.Add(c)
        Next
        Controls.AddRange(New Control() {_grid, _lstColumns, bar})
        LoadTemplate(My.Settings.ProductPk, My.Settings.TemplateTag, My.Settings.TemplatePk)
        If _cmbMaster.Items.Count > 0 Then _cmbMaster.SelectedIndex = 0
    End Sub

    Private Sub LoadTemplate(productPk As Integer, templateTag As String, templatePk As Integer)
        queryPk = templatePk
        _myschema = New OleDbSchema
        If con.State <> ConnectionState.Open Then con.Open()
        Dim tables As DataTable = con.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
        For Each r As DataRow In tables.Rows
            Dim dt As New DataTable(CStr(r("TABLE_NAME")))
            If _myschema.Tables.Contains(dt.TableName) Then Continue For
            dt.ExtendedProperties("schema") = r("TABLE_SCHEMA").ToString()
            Using da As New OleDbDataAdapter("SELECT * FROM " & OleDbSchema.GetFullTableName(dt) & " WHERE 1=0", con)
                da.FillSchema(dt, SchemaType.Source)
            End Using
            _myschema.Tables.Add(dt)
            For Each c As DataColumn In dt.Columns
                _lstColumns.Items.Add(dt.TableName & ".." & c.ColumnName)
            Next
        Next
        ' Saved relations go back into the shared schema; flag False: they are in rm_tp_relations.
        Dim relBuilder As New QueryBuilder("", CStr(productPk), templateTag)
        For Each r As DataRow In Query("select rmtr_pktable,rmtr_pkcolumn,rmtr_fktable,rmtr_fkcolumn,rmtr_relationtype from rm_tp_relations where rmtr_templatefk = ?", templatePk).Rows
            Dim pkT As DataTable = _myschema.Tables(r(0).ToString()), fkT As DataTable = _myschema.Tables(r(2).ToString())
            If pkT Is Nothing OrElse fkT Is Nothing OrElse Not pkT.Columns.Contains(r(1).ToString()) OrElse Not fkT.Columns.Contains(r(3).ToString()) Then Continue For
            relBuilder.addRelation(pkT, pkT.Columns(r(1).ToString()), fkT, fkT.Columns(r(3).ToString()), r(4).ToString(), False)
        Next
        For Each r As DataRow In Query("select distinct rmp_excelsheet_name from rm_mig_properties where rmp_product_fk = ? and rmp_mig_type_tag = ? and isnull(rmp_sourcecolumn,'') <> ''", productPk, templateTag).Rows
            Dim b As New QueryBuilder(r(0).ToString(), CStr(productPk), templateTag)
            b.FillDestColumns()
            b.FillExistingDetails()
            b.NewChangeMade = False
            builders.Add(b)
            _cmbMaster.Items.Add(b.MasterName)
        Next
    End Sub

    ''' <summary>Returns the DType name of the column's .NET type, or "string" for types DType lacks.</summary>
    Public Function getDataType(columnName As String, tableName As String) As String
        Dim n As String = _myschema.Tables(tableName).Columns(columnName).DataType.Name
        Return If([Enum].GetNames(GetType(DType)).Contains(n, StringComparer.OrdinalIgnoreCase), n, "string")
    End Function

    Private ReadOnly Property Current As QueryBuilder
        Get
            Return If(_cmbMaster.SelectedIndex < 0, Nothing, builders(_cmbMaster.SelectedIndex))
        End Get
    End Property

    Private ReadOnly Property CurrentField As QueryField
        Get
            Return If(_grid.CurrentRow Is Nothing, Nothing, TryCast(_grid.CurrentRow.DataBoundItem, QueryField))
        End Get
    End Property

    Private Sub _cmbMaster_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _cmbMaster.SelectedIndexChanged
        _grid.DataSource = Current.QueryFields
    End Sub

    Private Sub _lstColumns_DoubleClick(sender As Object, e As EventArgs) Handles _lstColumns.DoubleClick
        Dim f As QueryField = CurrentField
        If f Is Nothing OrElse _lstColumns.SelectedItem Is Nothing Then Return
        Dim s As String = _lstColumns.SelectedItem.ToString()
        f.Table = s.Substring(0, s.IndexOf(".."))
        f.source_Field = OleDbSchema.BracketName(s.Substring(s.IndexOf("..") + 2))
        f.Output = True
        _grid.Refresh()
    End Sub

    Private Sub Changed(b As QueryBuilder)
        b._sqlIsDirty = True
        b.NewChangeMade = True
        _grid.Refresh()
    End Sub

    Private Sub _button_Click(sender As Object, e As EventArgs)
        Dim b As QueryBuilder = Current
        If b Is Nothing Then Return
        Dim f As QueryField = CurrentField
        Dim used As List(Of DataTable) = b.QueryFields.Where(Function(q) q.Output AndAlso Not String.IsNullOrEmpty(q.Table)).
            Select(Function(q) _myschema.Tables(q.Table)).Where(Function(t) t IsNot Nothing).Distinct().ToList()
        Select Case CType(sender, Button).Text
            Case "Join..."
                ' With a current field's table, that table is the child side and the join type shows.
                Dim t As DataTable = If(f Is Nothing OrElse String.IsNullOrEmpty(f.Table), Nothing, _myschema.Tables(f.Table))
                Using d As JoinDialog = If(t Is Nothing, New JoinDialog(used), New JoinDialog(t, used.Where(Function(x) x IsNot t).ToList()))
                    If d.ShowDialog(Me) = DialogResult.OK Then
                        b.addRelation(d.pkTable, d.pkColumn, d.fkTable, d.fkColumn, d.relation_type)
                        builders.ForEach(Sub(x) x._sqlIsDirty = True)
                    End If
                End Using
            Case "Relations..."
                Using d As New CustomDialog("select RMTR_PKTABLE,RMTR_PKCOLUMN,RMTR_FKTABLE,RMTR_FKCOLUMN,RMTR_RELATIONTYPE from rm_tp_relations where rmtr_templatefk = " & queryPk, _myschema, queryPk)
                    d.ShowDialog(Me)
                    If d.sqlDirty Then builders.ForEach(Sub(x) x._sqlIsDirty = True)
                End Using
            Case "Filter..."
                If f Is Nothing OrElse String.IsNullOrEmpty(f.Table) Then Return
                If f.Filter Is Nothing Then f.Filter = ""
                Using d As New FilterEditorForm()
                    d.QueryField = f
                    If d.ShowDialog(Me) = DialogResult.OK Then
                        f.Filter = d.Value
                        Changed(b)
                    End If
                End Using
            Case "Add filter..."
                ' A filter on any source column: a field with no destination, saved with an empty RMTT_DESTCOLUMN.
                Dim nf As New QueryField With {.Filter = ""}
                Using d As New FilterEditorForm(_myschema.Tables.Cast(Of DataTable).ToList(), Me)
                    d.QueryField = nf
                    If d.ShowDialog(Me) = DialogResult.OK AndAlso d.Value.Length > 0 Then
                        nf.Filter = d.Value
                        nf.where_OP = d._cmbLogOperator.Text
                        nf.Output = True
                        b.QueryFields.Add(nf)
                    End If
                End Using
            Case "Preview"
                b.GroupBy = b.QueryFields.Any(Function(q) q.Output AndAlso q.GroupBy <> GroupingAggregate.GroupBy)
                Using d As New DataPreviewDialog(b.Sql)
                    d.ShowDialog(Me)
                End Using
            Case "Save"
                Save(b)
        End Select
    End Sub

    ''' <summary>Replaces the master's rows in RM_TP_TEMPLATEMAPPING with its output fields, in one transaction.</summary>
    Private Sub Save(b As QueryBuilder)
        If con.State <> ConnectionState.Open Then con.Open()
        Dim tx As OleDbTransaction = con.BeginTransaction()
        Try
            Command("delete from RM_TP_TEMPLATEMAPPING where RMTT_MASTERNAME = ? and RMTT_TEMPLATEFK = ?", tx, b.MasterName, queryPk).ExecuteNonQuery()
            For Each f As QueryField In b.QueryFields.Where(Function(q) q.Output)
                Command("insert into RM_TP_TEMPLATEMAPPING (RMTT_DESTCOLUMN,RMTT_SOURCECOLUMN,RMTT_GROUPBY,RMTT_SORT,RMTT_TABLENAME,RMTT_FILTER,RMTT_ALIAS,RMTT_DATATYPE,RMTT_WHEREOPERAND,RMTT_MASTERNAME,RMTT_TEMPLATEFK) values (?,?,?,?,?,?,?,?,?,?,?)", tx,
                        If(f.dest_Field, ""), If(f.source_Field, ""), CInt(f.GroupBy), CInt(f.Sort), If(f.Table, ""), If(f.Filter, ""),
                        If(f.Alias, ""), If(f.dest_DataType, ""), If(f.where_OP, ""), b.MasterName, queryPk).ExecuteNonQuery()
            Next
            tx.Commit()
            b.NewChangeMade = False
        Catch ex As Exception
            tx.Rollback()
            WriteLog("E", ex.Message, "QueryDesignerDialog", "Save")
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Shared Function Command(sql As String, tx As OleDbTransaction, ParamArray values() As Object) As OleDbCommand
        Dim cmd As New OleDbCommand(sql, con, tx)
        For Each v In values
            cmd.Parameters.AddWithValue("?", v)
        Next
        Return cmd
    End Function

    Private Shared Function Query(sql As String, ParamArray values() As Object) As DataTable
        Dim dt As New DataTable
        Using da As New OleDbDataAdapter(Command(sql, Nothing, values))
            da.Fill(dt)
        End Using
        Return dt
    End Function

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        Dim unsaved As List(Of QueryBuilder) = builders.Where(Function(b) b.NewChangeMade).ToList()
        If unsaved.Count > 0 Then
            Using d As New DataPreviewDialog(unsaved)
                If d.ShowDialog(Me) = DialogResult.OK Then
                    unsaved.Where(Function(b) d.masterNames.Contains(CStr(b.MasterName))).ToList().ForEach(AddressOf Save)
                End If
            End Using
        End If
        MyBase.OnFormClosing(e)
    End Sub
End Class
