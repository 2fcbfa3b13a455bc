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

    ''' <summary>
    ''' Shared and rebuilt by each LoadTemplate. One schema serves every master, which is why a
    ''' relation change marks all masters dirty.
    ''' </summary>
    Friend Shared _myschema As OleDbSchema
    ''' <summary>
    ''' The template key: it filters rm_tp_relations, is passed to CustomDialog, and is written with
    ''' every saved mapping row.
    ''' </summary>
    Friend Shared queryPk As Integer
    ''' <summary>
    ''' Parallel to _cmbMaster.Items: builder i is the master shown at index i, which Current relies
    ''' on.
    ''' </summary>
    Private builders As New List(Of QueryBuilder)

    Public Sub New()
        InitializeComponent()
        ' Only the columns set up in the designer show; otherwise the grid would add a column for
        ' every public QueryField property.
        _grid.AutoGenerateColumns = False
        ' ValueType makes the combo cells hold enum values rather than their text, matching
        ' QueryField.GroupBy and Sort.
        colGroupBy.DataSource = [Enum].GetValues(GetType(GroupingAggregate))
        colGroupBy.ValueType = GetType(GroupingAggregate)
        colSort.DataSource = [Enum].GetValues(GetType(Sort))
        colSort.ValueType = GetType(Sort)
        LoadTemplate(My.Settings.ProductPk, My.Settings.TemplateTag, My.Settings.TemplatePk)
        If _cmbMaster.Items.Count > 0 Then _cmbMaster.SelectedIndex = 0
    End Sub

    Private Sub LoadTemplate(productPk As Integer, templateTag As String, templatePk As Integer)
        queryPk = templatePk
        _myschema = New OleDbSchema
        ' con is opened on demand and not closed here; the schema reads and queries below all use
        ' it.
        If con.State <> ConnectionState.Open Then con.Open()
        ' The restrictions are catalog, schema, table name and table type, so only base tables are
        ' listed and views are excluded.
        Dim tables As DataTable = con.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
        For Each r As DataRow In tables.Rows
            Dim dt As New DataTable(CStr(r("TABLE_NAME")))
            ' The same table name under two schemas would clash in the DataSet, so only the first
            ' one listed is kept.
            If _myschema.Tables.Contains(dt.TableName) Then Continue For
            dt.ExtendedProperties("schema") = r("TABLE_SCHEMA").ToString()
            ' WHERE 1=0 returns no rows, so FillSchema reads just the column definitions and
            ' types, which getDataType later uses.
            Using da As New OleDbDataAdapter("SELECT * FROM " & OleDbSchema.GetFullTableName(dt) & " WHERE 1=0", con)
                da.FillSchema(dt, SchemaType.Source)
            End Using
            _myschema.Tables.Add(dt)
            For Each c As DataColumn In dt.Columns
                ' The entry is table..column. The double-click handler splits it at the first
                ' "..", so "Orders..Id" gives "Orders" and "[Id]".
                _lstColumns.Items.Add(dt.TableName & ".." & c.ColumnName)
            Next
        Next
        ' Saved relations go back into the shared schema; flag False: they are in rm_tp_relations.
        Dim relBuilder As New QueryBuilder("", CStr(productPk), templateTag)
        For Each r As DataRow In Query("select rmtr_pktable,rmtr_pkcolumn,rmtr_fktable,rmtr_fkcolumn,rmtr_relationtype from rm_tp_relations where rmtr_templatefk = ?", templatePk).Rows
            Dim pkT As DataTable = _myschema.Tables(r(0).ToString())
            Dim fkT As DataTable = _myschema.Tables(r(2).ToString())
            ' A saved relation whose table or column is no longer in the source is skipped rather
            ' than failing the load.
            If pkT Is Nothing OrElse fkT Is Nothing OrElse Not pkT.Columns.Contains(r(1).ToString()) OrElse Not fkT.Columns.Contains(r(3).ToString()) Then Continue For
            relBuilder.addRelation(pkT, pkT.Columns(r(1).ToString()), fkT, fkT.Columns(r(3).ToString()), r(4).ToString(), False)
        Next
        ' There is one master per distinct sheet name that has at least one row with a non-empty
        ' source column for this product and template tag.
        For Each r As DataRow In Query("select distinct rmp_excelsheet_name from rm_mig_properties where rmp_product_fk = ? and rmp_mig_type_tag = ? and isnull(rmp_sourcecolumn,'') <> ''", productPk, templateTag).Rows
            Dim b As New QueryBuilder(r(0).ToString(), CStr(productPk), templateTag)
            b.FillDestColumns()
            b.FillExistingDetails()
            ' Cleared after the fills, so a freshly loaded master starts as saved and closing
            ' right away offers nothing to save.
            b.NewChangeMade = False
            builders.Add(b)
            _cmbMaster.Items.Add(b.MasterName)
        Next
    End Sub

    ''' <summary>Returns the DType name of the column's .NET type, or "string" for types DType lacks.</summary>
    Public Function getDataType(columnName As String, tableName As String) As String
        ' For an Int32 column, n is "Int32". It is returned in that spelling only when DType has a
        ' member of that name, ignoring case.
        Dim n As String = _myschema.Tables(tableName).Columns(columnName).DataType.Name
        For Each name As String In [Enum].GetNames(GetType(DType))
            If String.Compare(name, n, True) = 0 Then Return n
        Next
        Return "string"
    End Function

    Private ReadOnly Property Current As QueryBuilder
        Get
            If _cmbMaster.SelectedIndex < 0 Then Return Nothing
            Return builders(_cmbMaster.SelectedIndex)
        End Get
    End Property

    Private ReadOnly Property CurrentField As QueryField
        Get
            If _grid.CurrentRow Is Nothing Then Return Nothing
            Return TryCast(_grid.CurrentRow.DataBoundItem, QueryField)
        End Get
    End Property

    Private Sub _cmbMaster_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _cmbMaster.SelectedIndexChanged
        _grid.DataSource = Current.QueryFields
    End Sub

    Private Sub _lstColumns_DoubleClick(sender As Object, e As EventArgs) Handles _lstColumns.DoubleClick
        Dim f As QueryField = CurrentField
        If f Is Nothing OrElse _lstColumns.SelectedItem Is Nothing Then Return
        Dim s As String = _lstColumns.SelectedItem.ToString()
        ' For example, "Orders..Order Id" gives Table "Orders" and source_Field "[Order Id]", the
        ' bracketed form GetFullName expects.
        f.Table = s.Substring(0, s.IndexOf(".."))
        f.source_Field = OleDbSchema.BracketName(s.Substring(s.IndexOf("..") + 2))
        f.Output = True
        _grid.Refresh()
    End Sub

    Private Sub Changed(b As QueryBuilder)
        ' _sqlIsDirty makes the builder rebuild its SQL; NewChangeMade is what OnFormClosing
        ' checks before offering to save.
        b._sqlIsDirty = True
        b.NewChangeMade = True
        _grid.Refresh()
    End Sub

    ''' <summary>A relation added or deleted: every master's SQL is built again.</summary>
    Private Sub AllDirty()
        For Each x As QueryBuilder In builders
            x._sqlIsDirty = True
        Next
    End Sub

    ''' <summary>
    ''' One handler serves all six buttons, and the case is picked by the button's Text, so a
    ''' caption must match its Case string exactly.
    ''' </summary>
    Private Sub _button_Click(sender As Object, e As EventArgs) Handles _join.Click, _relations.Click, _filter.Click, _addFilter.Click, _preview.Click, _save.Click
        Dim b As QueryBuilder = Current
        If b Is Nothing Then Return
        Dim f As QueryField = CurrentField
        Select Case CType(sender, Button).Text
            Case "Join..."
                ' The tables of the output fields, each once.
                Dim used As New List(Of DataTable)
                For Each q As QueryField In b.QueryFields
                    If q.Output AndAlso Not String.IsNullOrEmpty(q.Table) Then
                        Dim tbl As DataTable = _myschema.Tables(q.Table)
                        ' A field whose table is not in the schema gives Nothing and is skipped.
                        If tbl IsNot Nothing AndAlso Not used.Contains(tbl) Then used.Add(tbl)
                    End If
                Next
                ' With a current field's table, that table is the child side and the join type shows.
                Dim t As DataTable = Nothing
                If f IsNot Nothing AndAlso Not String.IsNullOrEmpty(f.Table) Then t = _myschema.Tables(f.Table)
                Dim d As JoinDialog
                If t Is Nothing Then
                    d = New JoinDialog(used)
                Else
                    used.Remove(t)
                    d = New JoinDialog(t, used)
                End If
                Using d
                    If d.ShowDialog(Me) = DialogResult.OK Then
                        b.addRelation(d.pkTable, d.pkColumn, d.fkTable, d.fkColumn, d.relation_type)
                        AllDirty()
                    End If
                End Using
            Case "Relations..."
                Using d As New CustomDialog("select RMTR_PKTABLE,RMTR_PKCOLUMN,RMTR_FKTABLE,RMTR_FKCOLUMN,RMTR_RELATIONTYPE from rm_tp_relations where rmtr_templatefk = " & queryPk, _myschema, queryPk)
                    d.ShowDialog(Me)
                    ' All masters' SQL is rebuilt only when the dialog reports sqlDirty.
                    If d.sqlDirty Then AllDirty()
                End Using
            Case "Filter..."
                ' A filter needs a source column, so a constant field with no Table, or no current
                ' row, does nothing.
                If f Is Nothing OrElse String.IsNullOrEmpty(f.Table) Then Return
                If f.Filter Is Nothing Then f.Filter = ""
                Using d As New FilterEditorForm()
                    d.QueryField = f
                    If d.ShowDialog(Me) = DialogResult.OK Then
                        f.Filter = d.Value
                        ' Changed marks the master dirty and unsaved, so the new filter reaches
                        ' the SQL and the close prompt.
                        Changed(b)
                    End If
                End Using
            Case "Add filter..."
                ' A filter on any source column: a field with no destination, saved with an empty RMTT_DESTCOLUMN.
                Dim nf As New QueryField
                nf.Filter = ""
                Dim all As New List(Of DataTable)
                For Each t As DataTable In _myschema.Tables
                    all.Add(t)
                Next
                Using d As New FilterEditorForm(all, Me)
                    d.QueryField = nf
                    ' Cancel or an empty filter adds nothing, so no blank field is left in the
                    ' master.
                    If d.ShowDialog(Me) = DialogResult.OK AndAlso d.Value.Length > 0 Then
                        nf.Filter = d.Value
                        nf.where_OP = d._cmbLogOperator.Text
                        nf.Output = True
                        b.QueryFields.Add(nf)
                    End If
                End Using
            Case "Preview"
                Dim grouped As Boolean = False
                For Each q As QueryField In b.QueryFields
                    ' One SUM field among plain GroupBy fields turns grouping on; with every
                    ' output field on GroupBy, b.GroupBy stays False.
                    If q.Output AndAlso q.GroupBy <> GroupingAggregate.GroupBy Then grouped = True
                Next
                b.GroupBy = grouped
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
        ' The delete and the inserts share this transaction, so a failure part-way leaves the
        ' master's old rows in place.
        Dim tx As OleDbTransaction = con.BeginTransaction()
        Try
            ' Deleting the master's rows first makes Save a full replace: fields no longer output
            ' disappear from the table.
            Command("delete from RM_TP_TEMPLATEMAPPING where RMTT_MASTERNAME = ? and RMTT_TEMPLATEFK = ?", tx, b.MasterName, queryPk).ExecuteNonQuery()
            For Each f As QueryField In b.QueryFields
                If f.Output Then
                    ' Values bind in the insert's column order. & "" turns Nothing into an empty
                    ' string, and the enums are stored as integers.
                    Command("insert into RM_TP_TEMPLATEMAPPING (RMTT_DESTCOLUMN,RMTT_SOURCECOLUMN,RMTT_GROUPBY,RMTT_SORT,RMTT_TABLENAME,RMTT_FILTER,RMTT_ALIAS,RMTT_DATATYPE,RMTT_WHEREOPERAND,RMTT_MASTERNAME,RMTT_TEMPLATEFK) values (?,?,?,?,?,?,?,?,?,?,?)", tx,
                            f.dest_Field & "", f.source_Field & "", CInt(f.GroupBy), CInt(f.Sort), f.Table & "", f.Filter & "",
                            f.Alias & "", f.dest_DataType & "", f.where_OP & "", b.MasterName, queryPk).ExecuteNonQuery()
                End If
            Next
            tx.Commit()
            ' Cleared only after the commit, so a failed save still counts as unsaved at close.
            b.NewChangeMade = False
        Catch ex As Exception
            ' The error is logged and shown, not rethrown, so callers such as OnFormClosing carry
            ' on.
            tx.Rollback()
            WriteLog("E", ex.Message, "QueryDesignerDialog", "Save")
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Shared Function Command(sql As String, tx As OleDbTransaction, ParamArray values() As Object) As OleDbCommand
        Dim cmd As New OleDbCommand(sql, con, tx)
        For Each v In values
            ' OLE DB ignores parameter names and binds by position, so values must come in the
            ' order of the ? markers.
            cmd.Parameters.AddWithValue("?", v)
        Next
        Return cmd
    End Function

    Private Shared Function Query(sql As String, ParamArray values() As Object) As DataTable
        Dim dt As New DataTable
        ' Fill opens con itself if it is closed, closes it again afterwards, and leaves it open if
        ' it was already open.
        Using da As New OleDbDataAdapter(Command(sql, Nothing, values))
            da.Fill(dt)
        End Using
        Return dt
    End Function

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        Dim unsaved As New List(Of QueryBuilder)
        For Each b As QueryBuilder In builders
            If b.NewChangeMade Then unsaved.Add(b)
        Next
        If unsaved.Count > 0 Then
            Using d As New DataPreviewDialog(unsaved)
                If d.ShowDialog(Me) = DialogResult.OK Then
                    For Each b As QueryBuilder In unsaved
                        ' Only masters named in masterNames are saved; the other changes are
                        ' dropped with the form.
                        If d.masterNames.Contains(CStr(b.MasterName)) Then Save(b)
                    Next
                End If
            End Using
        End If
        ' Closing is never cancelled here: the base is called after saving, whatever the dialog
        ' returned.
        MyBase.OnFormClosing(e)
    End Sub
End Class
