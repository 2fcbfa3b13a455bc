#Region "Using directives"
Imports System.ComponentModel
Imports System.Text
#End Region

''' <summary>
''' Holds the editable field list for one master sheet and builds from it an INSERT ... OPENROWSET
''' statement that wraps a SELECT with joins, WHERE or HAVING, GROUP BY and ORDER BY. Fields are
''' loaded by FillDestColumns and then overlaid by FillExistingDetails. Each list edit goes through
''' _queryFields_ListChanged, which marks the SQL dirty. Sql and selectStatement rebuild the text
''' lazily on their next read. The schema, its relations and the template key come from shared
''' members of QueryDesignerDialog, so those must be set before any SQL is built.
''' </summary>
Public Class QueryBuilder
    Implements INotifyPropertyChanged

#Region "Fields"

    Private _prod_pk As String
    Private _template_tag As String
    Private _mastername As String
    Private _distinct As Boolean
    Private _gbExtension As GroupByExtension
    Private _groupBy As Boolean
    ''' <summary>
    ''' Bound list of mapping rows. Its ListChanged event is wired in the constructor, so every add,
    ''' remove or item edit marks the SQL dirty.
    ''' </summary>
    Private _queryFields As BindingList(Of QueryField)
    ''' <summary>
    ''' Cached full statement. Property setters clear it to Nothing, and the Sql and selectStatement
    ''' getters rebuild it when it is Nothing or when _sqlIsDirty is set.
    ''' </summary>
    Private _sql As String = Nothing
    ''' <summary>
    ''' Set by BuildFromClause when at least one output table could not be chained to the others
    ''' through relations and was appended after a comma instead.
    ''' </summary>
    Private _missingJoins As Boolean
    ''' <summary>
    ''' Friend, so code elsewhere in the assembly can force a rebuild. The getters clear it before
    ''' rebuilding.
    ''' </summary>
    Friend _sqlIsDirty As Boolean
    ''' <summary>
    ''' Count of distinct schema tables referenced by output fields. BuildFromClause sets it, and
    ''' BuildSqlStatement resets it to 0 when there is nothing to build.
    ''' </summary>
    Private _tableCount As Integer
    Private _top As Integer
    ''' <summary>
    ''' The SELECT part alone, without the INSERT prefix. It is written only as a side effect of
    ''' BuildSqlStatement.
    ''' </summary>
    Private _selectStatement As String
    ''' <summary>
    ''' Change marker exposed through NewChangeMade. It raises PropertyChanged only when its value
    ''' actually flips.
    ''' </summary>
    Private _newChangeMade As Boolean
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

#Region "Constructor"
    ''' <summary>
    ''' name is the master sheet name used in the lookup queries. prodpk is concatenated unquoted
    ''' into SQL, so it must be numeric text. temptag is quoted with its apostrophes doubled.
    ''' </summary>
    Friend Sub New(ByVal name As String, ByVal prodpk As String, ByVal temptag As String)
        _prod_pk = prodpk
        _template_tag = temptag
        _mastername = name
        _queryFields = New BindingList(Of QueryField)
        _newChangeMade = False
        ' The handler is attached while the list is still empty, so the fields added later by
        ' FillDestColumns and FillExistingDetails also set the dirty and change flags.
        AddHandler _queryFields.ListChanged, New ListChangedEventHandler(AddressOf _queryFields_ListChanged)
    End Sub

    ''' <summary>
    ''' Overridable so a subclass can intercept notifications. The private String overload below
    ''' routes through this one.
    ''' </summary>
    Public Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, e)
    End Sub

    Private Sub OnPropertyChanged(ByVal propName As String)
        OnPropertyChanged(New PropertyChangedEventArgs(propName))
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Only ItemChanged events for Alias, GroupBy and Output get special handling. Every
    ''' ListChanged event, including adds, deletes and resets, ends by marking the SQL dirty and
    ''' setting NewChangeMade.
    ''' </summary>
    Public Sub _queryFields_ListChanged(ByVal sender As Object, _
                                        ByVal e As ListChangedEventArgs)

        If e.ListChangedType = ListChangedType.ItemChanged Then
            Dim field As QueryField = _queryFields(e.NewIndex)
            Select Case e.PropertyDescriptor.Name
                Case "Alias"
                    ' When the edited alias matches another field's alias, the edited field is
                    ' given a unique alias built from its destination name instead.
                    For Each f2 As QueryField In _queryFields
                        If Not f2 Is field Then
                            If field.Alias = f2.Alias Then
                                field.Alias = CreateUniqueAlias(field)
                                Exit For
                            End If
                        End If
                    Next
                Case "GroupBy"
                    ' A field whose dest_DataType is "1" (FillDestColumns assigns this to every
                    ' non-SIMP_MAP field) may only use plain GroupBy. Any aggregate is reported in
                    ' a message box and reset.
                    If CDbl(QueryFields(e.NewIndex).dest_DataType) = 1 AndAlso Not QueryFields(e.NewIndex).GroupBy = GroupingAggregate.GroupBy Then
                        MsgBox("You cannot apply " & [Enum].GetName(GetType(GroupingAggregate), QueryFields(e.NewIndex).GroupBy) & " for " & QueryFields(e.NewIndex).dest_Field & " which is a text type field")
                        QueryFields(e.NewIndex).GroupBy = GroupingAggregate.GroupBy
                    End If
                    ' An aggregated field with no alias gets one derived from dest_Field, so its
                    ' result column still has a name.
                    If field.GroupBy <> GroupingAggregate.GroupBy AndAlso String.IsNullOrEmpty(field.Alias) Then
                        field.Alias = CreateUniqueAlias(field)
                    End If

                Case "Output"
                    ' Unticking Output removes rows with no destination, such as the
                    ' blank-destination rows added by FillExistingDetails. Destination rows stay
                    ' in the list, but their mapping is cleared back to defaults.
                    If Not field.Output Then

                        If String.IsNullOrEmpty(field.dest_Field) Then
                            ' Removing the item raises an ItemDeleted event, which re-enters this
                            ' handler and only sets the flags again.
                            QueryFields.Remove(field)
                        Else
                            QueryFields(e.NewIndex).source_Field = Nothing
                            QueryFields(e.NewIndex).Table = Nothing
                            QueryFields(e.NewIndex).GroupBy = GroupingAggregate.GroupBy
                            QueryFields(e.NewIndex).Sort = Sort.NoSort
                            QueryFields(e.NewIndex).Alias = Nothing
                            QueryFields(e.NewIndex).Filter = Nothing
                        End If
                    End If
            End Select
        End If
        _sqlIsDirty = True
        NewChangeMade = True
    End Sub

    ''' <summary>
    ''' Builds the alias from dest_Field with every "*" removed, then appends 2, 3, ... until no
    ''' other field holds the name, ignoring case. Example: dest_Field "Amount" with another field
    ''' aliased "amount" first tries "Amount", which clashes, and then returns "Amount2". A
    ''' mandatory "* Code" yields " Code", keeping the leading space.
    ''' </summary>
    Public Function CreateUniqueAlias(ByVal f As QueryField) As String
        Dim suffix As Integer = 1
        While True

            ' Rebuilt from the base name on every pass, so suffixes replace each other rather than
            ' accumulating, as in "Amount2" followed by "Amount3".
            Dim alias_name As String = f.dest_Field.Replace("*", "")
            If suffix > 1 Then alias_name &= suffix.ToString()
            Dim inUse As Boolean = False

            For Each other As QueryField In QueryFields
                ' The field's own current alias must not count as a clash, or the first candidate
                ' would always be rejected.
                If other Is f Then
                    Continue For
                End If
                If [String].Compare(alias_name, other.Alias, True) = 0 Then
                    inUse = True
                    Exit For
                End If
            Next
            If Not inUse Then
                Return alias_name
            End If
            suffix += 1
        End While
    End Function
    ''' <summary>
    ''' Gathers the distinct schema tables of output fields and orders them so that neighbours are
    ''' related. It then emits one join per adjacent related pair and finally appends any tables it
    ''' could not chain, separated by commas.
    ''' </summary>
    Private Function BuildFromClause() As String

        Dim AswithB As Boolean

        'Create a list of all tables involved in this query
        Dim tables As New List(Of DataTable)
        Dim q As QueryField
        Dim qtable_name As String
        Dim dt As DataTable
        For Each q In QueryFields
            If q.Output = True Then
                qtable_name = q.Table
                ' Looks up the schema table named in the field. A name not in the schema, such as
                ' the empty Table of a field mapped to a constant, yields Nothing and is skipped.
                dt = QueryDesignerDialog._myschema.Tables(qtable_name)
                If dt IsNot Nothing AndAlso Not tables.Contains(dt) Then tables.Add(dt)
            End If
        Next

        'Insert tables in the proper order so that each table
        'is related to a table before it or after it (except the
        'first table).
        _tableCount = tables.Count
        ' Each pass tries to place every table, and a pass that places nothing ends the loop.
        ' Example: tables A, B and C with relations A–C and C–B. Pass 1 seeds A, fails B and puts
        ' C in front, giving [C, A]. Pass 2 puts B before C, giving [B, C, A].
        Dim list As New List(Of DataTable)
        AswithB = False
        While list.Count < tables.Count AndAlso AswithB = False
            AswithB = True
            For Each t As DataTable In tables
                If InsertRelatedTable(t, list) Then AswithB = False
            Next
        End While

        'Analyse each pair of tables in the list.
        'The list should be ordered so that each table
        'is related to a table before it or after it (except the
        'first table)... unless there is a missing relation.
        'If there is a missing relation, just append the table
        'to the sql FROM clause
        Dim sb As New StringBuilder
        If list.Count > 1 Then
            ' Walks the adjacent pairs (0,1), (1,2), ... of the ordered list. A pair with no
            ' relation emits nothing here.
            For i As Integer = 0 To list.Count - 1 - 1
                Dim table1 As DataTable = list(i)
                Dim table2 As DataTable = list(i + 1)

                Dim rels As List(Of DataRelation) = GetRelation(table1, table2)

                'If there is no relation between the two tables we are going to have to add one
                'through the users intervention...later:)
                If rels IsNot Nothing AndAlso rels.Count > 0 Then

                    Dim on_clauses As New List(Of String)

                    'Actually, there shouldn't be more than
                    'once relation.
                    For Each rel As DataRelation In rels
                        on_clauses.Add(String.Format( _
                            "{0}.{1} = {2}.{3}", _
                            rel.ParentTable.TableName, _
                            OleDbSchema.BracketName(rel.ParentColumns(0).ColumnName), _
                            rel.ChildTable.TableName, _
                            OleDbSchema.BracketName(rel.ChildColumns(0).ColumnName)))
                        ' After the loop, table1 is the relation's parent and table2 its child,
                        ' whichever way round the pair was ordered. The parent is written first
                        ' and the child is joined to it.
                        table1 = rel.ParentTable
                        table2 = rel.ChildTable
                    Next

                    If sb.Length > 0 Then
                        sb.Append(vbCrLf & vbTab)
                    End If
                    ' Substring check that keeps a table from being named twice when it was
                    ' already emitted as the previous pair's joined table.
                    If Not sb.ToString().Contains(OleDbSchema.GetFullTableName(table1)) Then
                        sb.AppendFormat( _
                            "{0} as {1}", OleDbSchema.GetFullTableName(table1), table1.TableName)
                    End If
                    ' custom_relations holds the upper-cased join keyword that addRelation
                    ' recorded for non-INNER relations. It replaces INNER JOIN, keyed by the first
                    ' relation's name.
                    If QueryDesignerDialog._myschema.custom_relations.ContainsKey(rels(0).RelationName()) Then
                        sb.AppendFormat( _
                      " {0} {1} as {2} ", _
                      QueryDesignerDialog._myschema.custom_relations.Item(rels(0).RelationName), _
                      OleDbSchema.GetFullTableName(table2), _
                      table2.TableName)
                    Else
                        sb.AppendFormat( _
                            " INNER JOIN {0} as {1}", OleDbSchema.GetFullTableName(table2), table2.TableName)
                    End If

                    ' The first condition is introduced with ON and later ones with AND, each on
                    ' its own indented line.
                    For col As Integer = 0 To on_clauses.Count - 1
                        Dim on_clause As String = on_clauses(col)

                        If col = 0 Then
                            sb.AppendFormat( _
                                vbCrLf & vbTab & "ON {0}", on_clause)
                        Else
                            sb.AppendFormat( _
                                vbCrLf & vbTab & "AND {0}", on_clause)
                        End If
                    Next
                End If
                '   table 1 to table2 join done from schema
            Next
        ElseIf list.Count = 1 Then
            ' A lone table needs no join and is written as "fullname as name".
            sb.AppendFormat( _
                " {0} as {1}", _
                OleDbSchema.GetFullTableName(list(list.Count - 1)), _
                list(list.Count - 1).TableName)
        End If

        'If there are any missing joins at all, append any
        'missing tables to the FROM clause. Set the _missingJoins
        'flag so we can report that to the user.
        _missingJoins = (list.Count < tables.Count)
        ' Unchained tables are appended comma-separated, which gives a cross product unless a
        ' filter links them.
        If _missingJoins Then
            For Each table As DataTable In tables
                If Not list.Contains(table) Then
                    sb.AppendFormat(", {0} as {1}", OleDbSchema.GetFullTableName(table), table.TableName)
                    list.Add(table)
                End If
            Next
        End If

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Names the relation "parent_child" and, if that name is already taken, appends the current
    ''' relation count: "ORDERS_ITEMS" with 5 relations becomes "ORDERS_ITEMS5". The DataRelation is
    ''' added without constraints. When flag is True it is also persisted to rm_tp_relations under
    ''' queryPk. Any exception is only logged, and a relation added before the failure stays in the
    ''' schema.
    ''' </summary>
    Public Sub addRelation(ByVal pkT As DataTable, ByVal pkC As DataColumn, ByVal fkT As DataTable, ByVal fkC As DataColumn, ByVal relation_type As String, Optional ByVal flag As Boolean = True)

        Dim relationName As String = String.Concat(pkT.TableName, "_", fkT.TableName)

        If QueryDesignerDialog._myschema.Relations.Contains(relationName) Then
            relationName += QueryDesignerDialog._myschema.Relations.Count.ToString()
        End If

        Try
            QueryDesignerDialog._myschema.Relations.Add(relationName, pkC, fkC, False)
            If flag Then
                ConnxClass.insertDataIntoTable( _
                    "insert into rm_tp_relations (rmtr_templateFk,rmtr_pkTable,rmtr_pkColumn,rmtr_fkTable,rmtr_fkColumn,rmtr_relationType) values (" _
                    & QueryDesignerDialog.queryPk & ",'" & Replace(pkT.TableName, "'", "''") & "','" & _
                    Replace(pkC.ColumnName, "'", "''") & "','" & Replace(fkT.TableName, "'", "''") & "','" & _
                    Replace(fkC.ColumnName, "'", "''") & "','" & Replace(UCase(relation_type), "'", "''") & "')")
            End If
            ' Trimmed and upper-cased, so " left join " is stored as "LEFT JOIN". Only non-INNER
            ' types are recorded, because BuildFromClause defaults to INNER JOIN.
            If UCase(Trim(relation_type)) <> "INNER JOIN" Then
                QueryDesignerDialog._myschema.custom_relations.Add(relationName, UCase(Trim(relation_type)))
            End If

            _sqlIsDirty = True
        Catch ex As Exception
            ConnxClass.WriteLog("E", ex.Message, "QueryBuilder", "addRelation")
        End Try

    End Sub
    ''' <summary>
    ''' Loads one QueryField per distinct source column of the sheet. row_number keeps the row with
    ''' the lowest attrib_pk for each name. A null mandatory flag becomes 'Z' and 'n' becomes 'z'
    ''' before sorting. Rows are added in that query order with Output False, so they stay out of
    ''' the SQL until they are mapped.
    ''' </summary>
    Public Sub FillDestColumns(Optional flag As Boolean = True)
        ConnxClass.WriteLog("I", "Loading fields from " & _mastername & "...", "", "")

        Dim dt As DataTable = ConnxClass.GetDataTable(String.Format("select name,type, Mandatory,mType,DefVal " & _
                                                      "from(select a.rmp_sourcecolumn as name,col_datatype as type,case when isnull(b.rmt_mandatory,'Z')='n' " & _
                                                      "then 'z' else isnull(b.rmt_mandatory,'Z') end as Mandatory,RMP_Mapping_type as mType,attrib_pk," & _
                                                      "row_number() over(partition by a.rmp_sourcecolumn order by attrib_pk) as row,isnull(RMT_Default_Value,'') as DefVal " & _
                                                      "from rm_mig_properties a inner join rm_tablevsfields b on b.rtf_pcode_fk = rmp_product_fk and " & _
                                                      "attrib_pk = rmp_field_id  where rmp_product_fk = " & _prod_pk & _
                                                      " and rmp_mig_type_tag = '" & Replace(_template_tag, "'", "''") & "' and isnull(rmp_sourcecolumn,'') <> '' and rmp_excelsheet_name = '" & Replace(_mastername, "'", "''") & _
                                                      "' group by rmp_sourcecolumn,col_datatype,attrib_pk ,rmt_mandatory,RMP_Mapping_type,RMT_Default_Value " & _
                                                      ") x where x.row = 1 order by x.Mandatory,x.attrib_pk"), Nothing)
        If dt IsNot Nothing Then
            For Each dr As DataRow In dt.Rows
                Dim f As New QueryField
                If dr("Mandatory").ToString.ToLower = "y" Then
                    f.is_Mandatory = True
                    ' Mandatory names carry a "* " prefix. CreateUniqueAlias strips the "*", and
                    ' BuildSelectClause(1) drops the first two characters.
                    f.dest_Field = String.Format("* {0}", dr("name"))

                Else
                    f.is_Mandatory = False
                    f.dest_Field = dr("name").ToString
                End If
                If dr("mType").ToString.ToUpper = "SIMP_MAP" Then
                    f.dest_DataType = dr("type").ToString
                Else
                    ' Only SIMP_MAP rows keep their column type. All others are forced to "1",
                    ' which the GroupBy check then treats as text.
                    f.dest_DataType = "1"
                End If
                f.default_value = CStr(dr("DefVal"))
                f.Table = ""
                f.Filter = ""
                f.Alias = ""
                f.Output = False
                _queryFields.Add(f)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Must run after FillDestColumns, because saved mapping rows are matched to existing fields by
    ''' exact dest_Field, including any "* " prefix. A DBNull in a CStr column throws, which is
    ''' logged and leaves the list partly updated.
    ''' </summary>
    Friend Sub FillExistingDetails()
        Dim dt As DataTable = Nothing
        Try
            dt = ConnxClass.GetDataTable("select RMTT_DESTCOLUMN,RMTT_SOURCECOLUMN,RMTT_GROUPBY,RMTT_SORT,RMTT_TABLENAME,RMTT_FILTER,RMTT_ALIAS,RMTT_DATATYPE,RMTT_WHEREOPERAND from RM_TP_TEMPLATEMAPPING where RMTT_MASTERNAME = '" & Replace(_mastername, "'", "''") & "' and RMTT_TEMPLATEFK = " & QueryDesignerDialog.queryPk, Nothing)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                Dim dr As DataRow()
                For Each f As QueryField In QueryFields
                    'query for existing row.
                    dr = dt.Select("RMTT_DESTCOLUMN = '" & Replace(f.dest_Field, "'", "''") & "'")
                    ' Only exactly one matching row is applied. Zero or several matches leave the
                    ' field unchanged.
                    If dr.Length = 1 Then
                        'existing row found, so get the stored data
                        f.source_Field = dr(0)("RMTT_SOURCECOLUMN").ToString()
                        f.GroupBy = CType(dr(0)("RMTT_GROUPBY"), GroupingAggregate)
                        f.Sort = CType(dr(0)("RMTT_SORT"), Sort)
                        f.Table = CStr(dr(0)("RMTT_TABLENAME"))
                        f.Filter = CStr(dr(0)("RMTT_FILTER"))
                        f.Alias = CStr(dr(0)("RMTT_ALIAS"))
                        f.dest_DataType = CStr(dr(0)("RMTT_DATATYPE"))
                        f.where_OP = CStr(dr(0)("RMTT_WHEREOPERAND"))
                        f.Output = True
                    End If
                    ' If dr.Length = 0 then check while saving if this field was
                    'not checked from the grid. That is irrespective of whether
                    'data is present in a MandatoryTable or not
                Next
                'Check for unsaved(in destinationcolumn) records.
                'mapped in the earlier versions of the application
                'and may have been mapped to constants
                'These are special case records
                dr = dt.Select("RMTT_DESTCOLUMN = ''")
                If dr.Length > 0 Then
                    For Each row As DataRow In dr
                        Dim f As New QueryField
                        'existing row found, so get the stored data

                        f.source_Field = CStr(row("RMTT_SOURCECOLUMN"))
                        f.GroupBy = CType(row("RMTT_GROUPBY"), GroupingAggregate)
                        f.Sort = CType(row("RMTT_SORT"), Sort)
                        f.Table = CStr(row("RMTT_TABLENAME"))
                        f.Filter = CStr(row("RMTT_FILTER"))
                        f.Alias = CStr(row("RMTT_ALIAS"))
                        f.dest_DataType = CStr(row("RMTT_DATATYPE"))
                        f.where_OP = CStr(row("RMTT_WHEREOPERAND"))
                        f.Output = True
                        _queryFields.Add(f)
                    Next
                End If
            End If
        Catch ex As Exception
            ConnxClass.WriteLog("E", ex.Message, "QueryBuilder", "FillExistingDetails")
        Finally
            If dt IsNot Nothing Then dt = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Lists the output fields left at plain GroupBy, using GetFullName1(0), joined by commas on
    ''' new lines. CUBE and ROLLUP are appended as suffixes, while All prefixes "ALL ". The result
    ''' is empty when GroupBy is off.
    ''' </summary>
    Private Function BuildGroupByClause() As String
        Dim sb As New StringBuilder
        If GroupBy Then
            For Each f As QueryField In QueryFields
                If f.Output AndAlso f.GroupBy = GroupingAggregate.GroupBy Then
                    If sb.Length > 0 Then sb.Append("," & vbCrLf & vbTab)
                    Dim groupByColumn As String = _
                        f.GetFullName1(0)

                    sb.Append(groupByColumn)
                End If
            Next
            Select Case GroupByExtension
                Case GroupByExtension.Cube
                    sb.Append(" WITH CUBE")
                Case GroupByExtension.Rollup
                    sb.Append(" WITH ROLLUP")
                Case GroupByExtension.All
                    Return "ALL " & sb.ToString()
            End Select
        End If
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Lists every output field with a sort in list order. Descending adds " DESC", and any other
    ''' non-NoSort value sorts ascending by default.
    ''' </summary>
    Private Function BuildOrderByClause() As String

        Dim sb As New StringBuilder
        For Each f As QueryField In Me.QueryFields
            If f.Output AndAlso f.Sort <> Sort.NoSort Then
                If sb.Length > 0 Then
                    sb.Append(", " + vbCrLf + vbTab)
                End If
                Dim fieldname As String = _
                    f.GetFullName(True, 0)

                sb.Append(fieldname)
                If f.Sort = Sort.Descending Then sb.Append(" DESC")
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' flag 1 builds the column list for the inner OPENROWSET select: no aliases, and mandatory
    ''' names lose their first two characters. flag 0 builds the outer SELECT: fields of
    ''' dest_DataType "2" are wrapped in CONVERT style 106 with spaces turned into hyphens, fields
    ''' without a Table emit source_Field verbatim, and aliases are added.
    ''' </summary>
    Private Function BuildSelectClause(Optional flag As Integer = 0) As String
        Dim sb As New StringBuilder
        For Each f As QueryField In QueryFields
            If f.Output AndAlso Not String.IsNullOrEmpty(f.dest_Field) Then
                If sb.Length > 0 Then sb.Append("," & vbCrLf & vbTab)
                Dim fullName As String
                'Through the master query we are inserting into rm_raw_master table
                'so skipping comparision of datatypes as everything would work fine with import option
                If flag = 1 Then
                    fullName = f.GetFullName(GroupBy, flag)
                    If f.is_Mandatory Then
                        fullName = fullName.Substring(2)
                    End If
                    'Through the FromClause we are applying the filter condition on the converted field datatype
                    'We are converting the source_field from text to date format in the fromclause
                ElseIf f.dest_DataType = "2" AndAlso f.Table IsNot Nothing AndAlso f.Table.Length > 0 Then
                    ' Fields with a Table go through GetFullName. This branch takes every type-"2"
                    ' field that has a table, so the Else below only meets type-"2" fields that
                    ' have no table.
                    fullName = String.Format("REPLACE(CONVERT(VARCHAR(11),{0}, 106),' ','-')", f.GetFullName(GroupBy, 0))
                Else
                    If f.dest_DataType = "2" Then
                        If f.Table Is Nothing OrElse f.Table.Length < 1 Then
                            fullName = String.Format("REPLACE(CONVERT(VARCHAR(11),{0}, 106),' ','-')", f.source_Field)
                        Else
                            fullName = f.GetFullName(GroupBy, 0)
                        End If
                    Else
                        If f.Table Is Nothing OrElse f.Table.Length < 1 Then
                            ' With no table, source_Field is inserted as raw SQL text, so it can
                            ' be a constant or an expression.
                            fullName = f.source_Field
                        Else
                            fullName = f.GetFullName(GroupBy, 0)
                        End If
                    End If
                End If
                sb.Append(fullName)

                If Not flag = 1 Then
                    If Not String.IsNullOrEmpty(f.Alias) Then
                        sb.AppendFormat(" AS {0}", OleDbSchema.BracketName(f.Alias))
                    End If
                End If
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Returns an empty string, and zeroes the table count, when no field has a source_Field or no
    ''' schema is loaded. Otherwise it returns an OPENROWSET INSERT prefix followed by the outer
    ''' SELECT, and keeps the SELECT alone in _selectStatement.
    ''' </summary>
    Private Function BuildSqlStatement() As String

        'This could happend if the Onesheet Save failes
        'so clearing the table count if not being used
        'i.e. wrong number of tables getting displayed
        'and resulting in javascript error
        Dim count As Integer = 0
        For Each qf As QueryField In QueryFields
            If qf.source_Field IsNot Nothing Then
                count += 1
            End If
        Next

        If count = 0 OrElse QueryDesignerDialog._myschema Is Nothing Then
            _tableCount = 0
            _selectStatement = String.Empty
            Return String.Empty
        Else

            Dim insertsb As New StringBuilder
            Dim selectsb As New StringBuilder

            insertsb.Append("INSERT INTO OPENROWSET ('Microsoft.Jet.OLEDB.4.0','Excel 8.0;Database=<<Dbpath>>\")
            ' The file name comes from the visible rm_template row for this product and tag. The
            ' trailing apostrophe closes the quoted connection string opened on the line above.
            insertsb.Append(ConnxClass.GetValueFromTbl("select rmt_excel_name from rm_template where rmt_product_fk=" & _prod_pk & " and rmt_template_tag='" & Replace(_template_tag, "'", "''") & "' and rmt_visible = 'y'") & "'")
            insertsb.Append(",")
            insertsb.Append("'Select ")
            insertsb.Append(vbCrLf & vbTab)
            insertsb.Append(BuildSelectClause(1))
            ' The sheet name is bracketed as the inner select's source, and the closing ')' ends
            ' the OPENROWSET target.
            insertsb.AppendFormat(vbCrLf & "FROM [" & _mastername & "]')" & vbCrLf)
            selectsb.Append("SELECT ")
            If Distinct Then selectsb.Append("DISTINCT ")
            If Top > 0 Then selectsb.AppendFormat("TOP {0} ", Top)
            selectsb.Append(vbCrLf & vbTab)
            selectsb.Append(BuildSelectClause(0))
            Dim from_clause As String = BuildFromClause()
            If from_clause.Length > 0 Then selectsb.AppendFormat(vbCrLf & "FROM" & vbCrLf & vbTab & "{0}", from_clause)

            ' With grouping on, the same filter text becomes HAVING instead of WHERE. GROUP BY is
            ' emitted only when at least one field is left at plain GroupBy.
            If GroupBy Then
                Dim group_by_clause As String = BuildGroupByClause()
                If group_by_clause.Length > 0 Then
                    selectsb.AppendFormat(vbCrLf & "GROUP BY" & vbCrLf & vbTab & "{0}", group_by_clause)
                End If

                Dim having_clause As String = BuildWhereClause()
                If having_clause.Length > 0 Then
                    selectsb.AppendFormat(vbCrLf & "HAVING" & vbCrLf & vbTab & "{0}", having_clause)
                End If
            Else
                Dim where_clause As String = BuildWhereClause()
                If where_clause.Length > 0 Then
                    selectsb.AppendFormat(vbCrLf & "WHERE" & vbCrLf & vbTab & "{0}", where_clause)
                End If
            End If
            Dim orderby As String = BuildOrderByClause()
            If orderby.Length > 0 Then selectsb.AppendFormat(vbCrLf & "ORDER BY" & vbCrLf & vbTab & "{0}", orderby)
            _selectStatement = selectsb.ToString()
            insertsb.Append(selectsb.ToString())
            Return insertsb.ToString
        End If
    End Function
    ''' <summary>
    ''' Joins the filter expression of each output field that has both a Table and a Filter. The
    ''' connector placed before a field is that field's own where_OP, so the first field's operator
    ''' is never used. Example: "x = 1" then "y = 2" with where_OP "OR" gives "x =
    ''' 1&lt;tab&gt;OR&lt;newline&gt;&lt;tab&gt;y = 2&lt;tab&gt;".
    ''' </summary>
    Private Function BuildWhereClause() As String
        Dim sb As New StringBuilder
        Dim where As String
        For Each f As QueryField In QueryFields
            If f.Output AndAlso Not String.IsNullOrEmpty(f.Table) AndAlso Not String.IsNullOrEmpty(f.Filter) Then
                where = f.GetFilterExpression()
                If where.Length > 0 Then
                    If sb.Length > 0 Then
                        sb.Append(f.where_OP & vbCrLf & vbTab)
                    End If
                    sb.Append(where & vbTab)
                End If
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Collects relations between the two tables in either direction. It always returns a list,
    ''' which is empty when none exist, so callers' Nothing checks always pass.
    ''' </summary>
    Public Function GetRelation(ByVal dt1 As DataTable, ByVal dt2 As DataTable) As List(Of DataRelation)
        Dim result As New List(Of DataRelation)
        'private variable to directly access the relations avaibale between the tables
        For Each dr In QueryDesignerDialog._myschema.Relations
            If dr.ParentTable Is dt1 AndAlso dr.ChildTable Is dt2 Then
            ElseIf dr.ParentTable Is dt2 AndAlso dr.ChildTable Is dt1 Then
            Else
                Continue For
            End If
            result.Add(dr)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Inserts dt at the first slot whose neighbours both relate to it. Slot 0 needs only a
    ''' relation with list(0), and slot Count, reached because idx runs inclusively, needs only one
    ''' with the last table. Returns True only on insertion, so tables already present or not yet
    ''' placeable return False, letting the caller detect a pass with no progress.
    ''' </summary>
    Private Function InsertRelatedTable(ByVal dt As DataTable, ByVal list As List(Of DataTable)) As Boolean
        If Not list.Contains(dt) Then
            If list.Count = 0 Then
                list.Add(dt)
                Return True
            Else
                For idx As Integer = 0 To list.Count

                    Dim t_2 As Boolean = (idx = 0) OrElse _
                        (GetRelation(dt, list(idx - 1)) IsNot Nothing AndAlso _
                        GetRelation(dt, list(idx - 1)).Count > 0)

                    Dim t_1 As Boolean = (idx = list.Count) OrElse _
                        (GetRelation(dt, list(idx)) IsNot Nothing AndAlso _
                        GetRelation(dt, list(idx)).Count > 0)

                    If t_2 Then
                        If t_1 Then
                            list.Insert(idx, dt)
                            Return True
                        End If
                    End If
                Next
            End If
        End If
        Return False
    End Function


#End Region

#Region "Properties"
    ''' <summary>
    ''' Shares the rebuild rule and cache with Sql, but returns only the SELECT part kept by
    ''' BuildSqlStatement.
    ''' </summary>
    Public ReadOnly Property selectStatement() As String
        Get
            If _sql Is Nothing OrElse _sqlIsDirty Then
                _sqlIsDirty = False
                _sql = BuildSqlStatement()
            End If
            Return _selectStatement
        End Get
    End Property

    ''' <summary>
    ''' Typed Object but always returns the name given to the constructor.
    ''' </summary>
    Public ReadOnly Property MasterName As Object
        Get
            Return _mastername
        End Get
    End Property

    ''' <summary>
    ''' Unlike GroupBy, this setter clears the cache even when the value is unchanged.
    ''' </summary>
    Public Property Distinct() As Boolean
        Get
            Return _distinct
        End Get
        Set(ByVal value As Boolean)
            _distinct = value
            _sql = Nothing
        End Set
    End Property

    Public Property GroupBy() As Boolean
        Get
            Return _groupBy
        End Get
        Set(ByVal value As Boolean)
            If _groupBy <> value Then
                _groupBy = value
                _sql = Nothing
            End If
        End Set
    End Property

    Public Property GroupByExtension() As GroupByExtension
        Get
            Return _gbExtension
        End Get
        Set(ByVal value As GroupByExtension)
            If Not _gbExtension = value Then
                _gbExtension = value
                _sql = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the live list, so callers' edits go through _queryFields_ListChanged and mark the
    ''' SQL dirty.
    ''' </summary>
    Public ReadOnly Property QueryFields() As BindingList(Of QueryField)
        Get
            Return _queryFields
        End Get
    End Property

    ''' <summary>
    ''' The setter discards its value, so Sql always reflects the current field list.
    ''' </summary>
    Public Property Sql() As String
        Get
            If _sql Is Nothing OrElse _sqlIsDirty Then
                _sqlIsDirty = False
                _sql = BuildSqlStatement()
            End If
            Return _sql
        End Get
        Set(ByVal value As String)
            'If a user sets the SQL value then we can't know how to
            'update the other properties, so we just have to override the user's
            'value every time...
        End Set
    End Property

    ''' <summary>
    ''' A value of 0 or less omits the TOP clause.
    ''' </summary>
    Public Property Top() As Integer
        Get
            Return _top
        End Get
        Set(ByVal value As Integer)
            _top = value
            _sql = Nothing
        End Set
    End Property

    ''' <summary>
    ''' Raises PropertyChanged only on an actual flip, so a run of edits raises it once until it is
    ''' set back to False.
    ''' </summary>
    Public Property NewChangeMade() As Boolean
        Get
            Return _newChangeMade
        End Get
        Set(ByVal value As Boolean)
            If (Not value = _newChangeMade) Then
                _newChangeMade = value
                OnPropertyChanged("NewChangeMade")
            End If
        End Set
    End Property

#End Region


End Class
