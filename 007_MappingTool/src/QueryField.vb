Imports System.ComponentModel
Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' One row of a master's mapping: the destination (Excel) column and the source column, constant
''' or filter feeding it. Source columns are held as Table + "[column]"; a field with no Table holds
''' a constant expression in source_Field. The properties the designer's grid edits raise
''' PropertyChanged, which QueryBuilder's list handler acts on.
''' </summary>
Public Class QueryField
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private _alias As String
    Private _groupBy As GroupingAggregate
    Private _output As Boolean
    Private _sort As Sort
    Private _table As String
    Private _source As String

    ''' <summary>A mandatory field's name starts with "* ".</summary>
    Public Property dest_Field As String
    ''' <summary>The DType category as a digit: "0" number, "1" text, "2" date, "3" boolean, "4" guid.</summary>
    Public Property dest_DataType As String
    ''' <summary>The text FilterEditorForm.Value writes, e.g. "Contains 'ab'" or "BETWEEN 1 AND 5".</summary>
    Public Property Filter As String
    Public Property is_Mandatory As Boolean
    Public Property default_value As String
    ''' <summary>"And" or "Or": joins this field's filter to the one before it.</summary>
    Public Property where_OP As String = "And"

    Private Sub OnPropertyChanged(propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub

    Public Property [Alias] As String
        Get
            Return _alias
        End Get
        Set(value As String)
            _alias = value
            OnPropertyChanged("Alias")
        End Set
    End Property

    Public Property GroupBy As GroupingAggregate
        Get
            Return _groupBy
        End Get
        Set(value As GroupingAggregate)
            _groupBy = value
            OnPropertyChanged("GroupBy")
        End Set
    End Property

    Public Property Output As Boolean
        Get
            Return _output
        End Get
        Set(value As Boolean)
            _output = value
            OnPropertyChanged("Output")
        End Set
    End Property

    Public Property Sort As Sort
        Get
            Return _sort
        End Get
        Set(value As Sort)
            _sort = value
            OnPropertyChanged("Sort")
        End Set
    End Property

    Public Property Table As String
        Get
            Return _table
        End Get
        Set(value As String)
            _table = value
            OnPropertyChanged("Table")
        End Set
    End Property

    Public Property source_Field As String
        Get
            Return _source
        End Get
        Set(value As String)
            _source = value
            OnPropertyChanged("source_Field")
        End Set
    End Property

    ''' <summary>
    ''' flag 1: the Excel column, "[name]" ("* [name]" when mandatory). flag 0: the source expression,
    ''' "Table.[col]" or the constant; with groupBy and an aggregate set, e.g. "SUM(Table.[col])" or
    ''' "COUNT(DISTINCT Table.[col])".
    ''' </summary>
    Public Function GetFullName(groupBy As Boolean, flag As Integer) As String
        If flag = 1 Then
            If is_Mandatory Then
                Return "* " & OleDbSchema.BracketName(dest_Field.Substring(2))
            End If
            Return OleDbSchema.BracketName(dest_Field)
        End If
        If String.IsNullOrEmpty(Table) Then Return source_Field
        Dim col As String = Table & "." & OleDbSchema.BracketName(source_Field)
        If Not groupBy OrElse _groupBy = GroupingAggregate.GroupBy Then Return col
        Dim agg As String = _groupBy.ToString().ToUpper()
        If agg.EndsWith("DISTINCT") Then Return String.Format("{0}(DISTINCT {1})", agg.Substring(0, agg.Length - 8), col)
        Return String.Format("{0}({1})", agg, col)
    End Function

    ''' <summary>The GROUP BY expression: the column without aggregate.</summary>
    Public Function GetFullName1(flag As Integer) As String
        Return GetFullName(False, flag)
    End Function

    ''' <summary>
    ''' Turns Filter into a condition on this field (aggregated when an aggregate is set, so it can
    ''' stand in HAVING): "Contains 'a'" gives "T.[c] LIKE '%a%'", "GreaterThan 5" gives "T.[c] &gt; 5",
    ''' "IsNull" gives "T.[c] IS NULL". Date fields compare as DATETIME with quoted dd-MMM-yyyy
    ''' values. A filter in no known form follows the column as it is.
    ''' </summary>
    Public Function GetFilterExpression() As String
        If String.IsNullOrEmpty(Filter) Then Return ""
        Dim col As String = GetFullName(True, 0)
        If dest_DataType = "2" Then col = "CONVERT(DATETIME," & col & ")"
        Dim m As Match = Regex.Match(Filter, "^BETWEEN\s+(.+?)\s+AND\s+(.+)$", RegexOptions.IgnoreCase)
        If m.Success Then Return String.Format("{0} BETWEEN {1} AND {2}", col, Literal(m.Groups(1).Value), Literal(m.Groups(2).Value))
        Dim parts As String() = Filter.Split(New Char() {" "c}, 2)
        Dim v As String = ""
        If parts.Length = 2 Then v = parts(1)
        Select Case parts(0).ToLower()
            Case "isnull"
                Return col & " IS NULL"
            Case "isnotnull"
                Return col & " IS NOT NULL"
            Case "contains"
                Return col & " LIKE " & Literal(v, "%", "%")
            Case "startswith"
                Return col & " LIKE " & Literal(v, "", "%")
            Case "endswith"
                Return col & " LIKE " & Literal(v, "%", "")
            Case "is", "equalto"
                Return col & " = " & Literal(v)
            Case "isnot", "notequalto"
                Return col & " <> " & Literal(v)
            Case "greaterthan"
                Return col & " > " & Literal(v)
            Case "greaterthanorequalto"
                Return col & " >= " & Literal(v)
            Case "lesserthan"
                Return col & " < " & Literal(v)
            Case "lesserthanorequalto"
                Return col & " <= " & Literal(v)
        End Select
        Return col & " " & Filter
    End Function

    ''' <summary>
    ''' A SQL literal for a filter value (one pair of surrounding quotes dropped): a number of a
    ''' numeric field stays bare, anything else is quoted with its quotes doubled. With pre/post
    ''' (LIKE), the value's wildcard characters are escaped and pre/post put around it.
    ''' </summary>
    Private Function Literal(v As String, Optional pre As String = Nothing, Optional post As String = "") As String
        If v.Length > 1 AndAlso v.StartsWith("'") AndAlso v.EndsWith("'") Then v = v.Substring(1, v.Length - 2)
        Dim d As Double
        If pre Is Nothing AndAlso dest_DataType = "0" AndAlso Double.TryParse(v, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return v
        If pre IsNot Nothing Then v = Regex.Replace(v, "[\[%_]", "[$0]")
        Return "'" & pre & v.Replace("'", "''") & post & "'"
    End Function
End Class
