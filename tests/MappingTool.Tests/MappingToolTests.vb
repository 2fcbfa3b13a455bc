Imports System.Reflection
Imports System.Windows.Forms
Imports MappingTool
Imports Xunit

Public Class MappingToolTests
    ' Source tables as QueryDesignerDialog loads them: dbo.Orders and dbo.Customers.
    Private ReadOnly os As New OleDbSchema

    Public Sub New()
        ' Each string is "table:columns"; Name and City become String, Placed becomes Date and
        ' every other column Integer, giving Orders(Id, CustId, Qty, Name, Placed) and
        ' Customers(Id, City).
        For Each t In {"Orders:Id,CustId,Qty,Name,Placed", "Customers:Id,City"}
            Dim dt = os.Tables.Add(t.Split(":"c)(0))
            ' This schema name is what appears as [dbo].[Customers] in the FROM clause expected by
            ' the join test.
            dt.ExtendedProperties("schema") = "dbo"
            For Each c In t.Split(":"c)(1).Split(","c)
                dt.Columns.Add(c, If(c = "Name" OrElse c = "City", GetType(String), If(c = "Placed", GetType(Date), GetType(Integer))))
            Next
        Next
        ' xUnit builds a new instance for each test, so every test puts a freshly built schema
        ' into this shared field, including the one that adds a column to Orders.
        QueryDesignerDialog._myschema = os
    End Sub

    ''' <summary>
    ''' In these tests dest_DataType "0" is used for numbers, "1" for text and "2" for dates; Output
    ''' is True so the field takes part in the query.
    ''' </summary>
    Private Shared Function Field(dest As String, table As String, col As String, type As String, Optional filter As String = "") As QueryField
        Return New QueryField With {.dest_Field = dest, .Table = table, .source_Field = col, .dest_DataType = type, .Filter = filter, .Alias = "", .Output = True}
    End Function

    Private Shared Function Builder(ParamArray fields() As QueryField) As QueryBuilder
        Dim b As New QueryBuilder("Item$", "1", "RETAIL")
        For Each f In fields : b.QueryFields.Add(f) : Next
        Return b
    End Function

    ' The clause builders are Private; Sql itself first reads rm_template over OleDb.
    Private Shared Function Clause(b As QueryBuilder, name As String, ParamArray args() As Object) As String
        Dim m = GetType(QueryBuilder).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance)
        ' A method with one parameter called with no arguments gets 0, so Clause(b,
        ' "BuildFromClause") passes 0 while Clause(b, "BuildSelectClause", 1) passes 1; a wrong
        ' name makes GetMethod return Nothing and the call fail.
        Return CStr(m.Invoke(b, If(args.Length = 0 AndAlso m.GetParameters().Length = 1, New Object() {0}, args)))
    End Function

    ' A FilterEditorForm control, set as the user would.
    Private Shared Function Ctl(Of T)(form As FilterEditorForm, name As String) As T
        ' Reads the named non-public instance property of the form and casts it to T.
        Return CType(GetType(FilterEditorForm).GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), T)
    End Function

    <Fact>
    Public Sub TextFilterFromTheEditorBecomesAnEscapedLike()
        Dim f = Field("Item_Name", "Orders", "[Name]", "1")
        Using ed As New FilterEditorForm()
            ed.QueryField = f
            Dim op = Ctl(Of ComboBox)(ed, "_cmbOperator")
            ' FindStringExact gives -1 when the text is not in the list, which would leave no
            ' operator selected.
            op.SelectedIndex = op.FindStringExact("Contains")
            Ctl(Of TextBox)(ed, "_txtValue").Text = "it's 5%"
            f.Filter = ed.Value
        End Using
        Assert.Equal("Contains 'it's 5%'", f.Filter)
        ' The stored filter keeps the typed text, while the expression doubles the quote and
        ' brackets the percent sign, so "it's 5%" is matched literally between the surrounding %
        ' wildcards.
        Assert.Equal("Orders.[Name] LIKE '%it''s 5[%]%'", f.GetFilterExpression())
    End Sub

    <Fact>
    Public Sub DatePickedInTheEditorReadsBackUnderAnyCulture()
        Dim f = Field("Order_Date", "Orders", "[Placed]", "2", "GreaterThan 2020-01-01")
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' Month names under fr-FR differ from English; Finally puts the thread's culture back so
        ' later tests run under the original one.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("fr-FR")
        Try
            Using ed As New FilterEditorForm()
                ' A saved date not in the pickers' form fills no box.
                ed.QueryField = f
                Dim op = Ctl(Of ComboBox)(ed, "_cmbOperator")
                op.SelectedIndex = op.FindStringExact("GreaterThan")
                Ctl(Of DateTimePicker)(ed, "_dtPicker1").Value = New Date(2026, 12, 15)
                ' Setting Value does not raise CloseUp, so the handler is called by reflection
                ' with the picker as sender, as when the user closes the calendar.
                GetType(FilterEditorForm).GetMethod("_dtPicker_CloseUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ed, {Ctl(Of DateTimePicker)(ed, "_dtPicker1"), EventArgs.Empty})
                f.Filter = ed.Value
            End Using
            Using ed As New FilterEditorForm()
                ed.QueryField = f
                ' The date comes back with an English month abbreviation, 15-Dec-2026, even though
                ' both forms are built under fr-FR.
                Assert.Equal("15-Dec-2026", Ctl(Of TextBox)(ed, "_txtValue").Text)
            End Using
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub ClearingBothIntervalBoundsClearsTheFilter()
        Dim f = Field("Qty", "Orders", "[Qty]", "0", "BETWEEN 1 AND 5")
        Assert.Equal("Orders.[Qty] BETWEEN 1 AND 5", f.GetFilterExpression())
        Using ed As New FilterEditorForm()
            ed.QueryField = f
            Ctl(Of TextBox)(ed, "_txtFrom").Text = ""
            ' With the lower bound empty the preview keeps its place, hence the two spaces between
            ' BETWEEN and AND.
            Assert.Equal("BETWEEN  AND 5", Ctl(Of Label)(ed, "_value").Text)
            Ctl(Of TextBox)(ed, "_txtTo").Text = ""
            ' Only once both bounds are empty does the editor give an empty filter.
            Assert.Equal("", ed.Value)
        End Using
    End Sub

    <Fact>
    Public Sub WhereClauseJoinsFiltersWithTheirOperatorAndComparesDatesAsDates()
        Dim d = Field("Order_Date", "Orders", "[Placed]", "2", "GreaterThan 01-Jan-2020")
        d.where_OP = "Or"
        Dim b = Builder(Field("Qty", "Orders", "[Qty]", "0", "LesserThanOrEqualTo 10"), d)
        ' The operator printed between the two filters is the where_OP of the second field, "Or";
        ' each filter is followed by a tab, and the date column is wrapped in CONVERT(DATETIME,
        ' ...) before the comparison.
        Assert.Equal("Orders.[Qty] <= 10" & vbTab & "Or" & vbCrLf & vbTab & "CONVERT(DATETIME,Orders.[Placed]) > '01-Jan-2020'" & vbTab, Clause(b, "BuildWhereClause"))
    End Sub

    <Fact>
    Public Sub SelectNamesExcelColumnsAndAggregatesWhenGrouped()
        Dim total = Field("Total", "Orders", "[Qty]", "0")
        Dim item = Field("* Item_Name", "Orders", "[Name]", "1")
        item.is_Mandatory = True
        Dim b = Builder(item, total)
        total.GroupBy = GroupingAggregate.SumDistinct ' the list handler gives it the alias "Total"
        b.GroupBy = True
        ' Argument 1 gives destination names, with the leading "* " of the mandatory field
        ' dropped; argument 0 gives source expressions, with SumDistinct written as SUM(DISTINCT
        ' ...) under its alias.
        Assert.Equal("[Item_Name]," & vbCrLf & vbTab & "[Total]", Clause(b, "BuildSelectClause", 1))
        Assert.Equal("Orders.[Name]," & vbCrLf & vbTab & "SUM(DISTINCT Orders.[Qty]) AS [Total]", Clause(b, "BuildSelectClause", 0))
        ' Only the field without an aggregate is grouped on.
        Assert.Equal("Orders.[Name]", Clause(b, "BuildGroupByClause"))
    End Sub

    <Fact>
    Public Sub FromClauseUsesTheRelationsJoinType()
        Dim b = Builder(Field("City", "Customers", "[City]", "1"), Field("Qty", "Orders", "[Qty]", "0"))
        ' The join type "Left join" comes out in upper case as LEFT JOIN, with the ON condition on
        ' its own indented line.
        b.addRelation(os.Tables("Customers"), os.Tables("Customers").Columns("Id"), os.Tables("Orders"), os.Tables("Orders").Columns("CustId"), "Left join", False)
        Assert.Equal("[dbo].[Customers] as Customers LEFT JOIN [dbo].[Orders] as Orders " & vbCrLf & vbTab & "ON Customers.[Id] = Orders.[CustId]", Clause(b, "BuildFromClause"))
    End Sub

    <Fact>
    Public Sub FromClauseIsEmptyWhenEveryFieldIsAConstant()
        ' The only field has no table and a quoted constant as its source, so there is no table to
        ' select from.
        Assert.Equal("", Clause(Builder(Field("Country", Nothing, "'IN'", "1")), "BuildFromClause"))
    End Sub

    <Fact>
    Public Sub SortingAFieldInTheGridRebuildsTheSql()
        Dim f = Field("Qty", "Orders", "[Qty]", "0")
        Dim b = Builder(f)
        ' Sql first reads the workbook's name from rm_template; with no connection here that fails with a message box, closed at once.
        Using t As New Timer With {.Interval = 50, .Enabled = True}
            ' Each tick closes every open modal form, so a blocking dialog cannot hold up the
            ' test.
            AddHandler t.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(m) m.Modal).ToList().ForEach(Sub(m) m.Close())
            Dim before = b.Sql
            ' Changing the field's Sort after the first read must make Sql build again, now ending
            ' in an ORDER BY on that field.
            f.Sort = Sort.Descending
            Assert.DoesNotContain("ORDER BY", before)
            Assert.EndsWith("ORDER BY" & vbCrLf & vbTab & "Orders.[Qty] DESC", b.Sql)
        End Using
    End Sub

    <Fact>
    Public Sub RemovingTheLastMappingLeavesNoSelectStatement()
        Dim f = Field("Qty", "Orders", "[Qty]", "0")
        Dim b = Builder(f)
        ' Seeding the private statement lets the test see that turning off the only output field
        ' clears it.
        GetType(QueryBuilder).GetField("_selectStatement", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(b, "SELECT Orders.[Qty] FROM [dbo].[Orders] as Orders")
        f.Output = False
        Assert.Equal("", b.selectStatement)
    End Sub

    <Fact>
    Public Sub SplashShowsTheWholeGotItButton()
        Using s As New SplashScreen1
            s.Show()
            ' On failure the message prints both rectangles.
            Assert.True(s.ClientRectangle.Contains(s.PictureBox1.Bounds), s.PictureBox1.Bounds.ToString() & " outside " & s.ClientRectangle.ToString())
        End Using
    End Sub

    <Fact>
    Public Sub JoinOnAColumnWhoseNameHasADotUsesThatColumn()
        ' The column name itself holds a dot, so the combo text "Orders.Item No." has two dots in
        ' it.
        os.Tables("Orders").Columns.Add("Item No.", GetType(String))
        ' Without the column found, the dialog reports the error in a message box, closed at once.
        Using t As New Timer With {.Interval = 50, .Enabled = True}, d As New JoinDialog(New List(Of DataTable) From {os.Tables("Orders"), os.Tables("Customers")})
            AddHandler t.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(m) m.Modal).ToList().ForEach(Sub(m) m.Close())
            d.Show()
            d._col1.SelectedItem = "Orders.Item No."
            ' Picking the item sets pkColumn at once, before OK is pressed.
            Assert.Same(os.Tables("Orders").Columns("Item No."), d.pkColumn)
            d._col1.SelectedItem = "Customers.City"
            d._col2.SelectedItem = "Orders.Item No."
            ' OK takes fkColumn from the second combo, here the same dotted column.
            d._btnOk.PerformClick()
            Assert.Same(os.Tables("Orders").Columns("Item No."), d.fkColumn)
        End Using
    End Sub
End Class
