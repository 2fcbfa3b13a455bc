' A dialog in which the user picks two columns to join, storing the choice in the Friend table and
' column fields for the caller to read once the dialog returns OK. Both constructors list every
' table's columns in _col1 as "Table.Column" text. Choosing one sets pkTable and pkColumn and
' refills _col2 with columns of the same data type: from the fixed fkTable in default mode, or
' from every other table otherwise. The OK button parses the _col2 entry back into fkTable and
' fkColumn.
Imports System.Data
Imports System.Windows.Forms
Imports System

Public Class JoinDialog
    ''' <summary>
    ''' Set to True only by the constructor that receives a fixed table; it decides where _col2's
    ''' candidates come from and how OK resolves fkTable.
    ''' </summary>
    Private isDefault As Boolean
    Private tableList As Generic.List(Of DataTable)
    Friend pkTable As DataTable
    Friend pkColumn As DataColumn
    Friend fkTable As DataTable
    Friend fkColumn As DataColumn
    ''' <summary>
    ''' Filled from _joinType's text; each constructor's SelectedIndex = 0 raises the change
    ''' handler, so it starts as the first entry.
    ''' </summary>
    Friend relation_type As String

    'default
    Public Sub New(ByVal dt As DataTable, ByVal listOfTables As Generic.List(Of DataTable))

        InitializeComponent()
        _lblEqualTo.Visible = False
        isDefault = True
        Me.Font = Me.Font
        tableList = listOfTables
        ' In default mode the foreign-key table is fixed here and the OK button only chooses its
        ' column.
        fkTable = dt
        For Each tbl As DataTable In tableList
            fillCombo(tbl, _col1)
        Next
        _joinType.SelectedIndex = 0

    End Sub

    Public Sub New(ByVal listOfTables As Generic.List(Of DataTable))

        InitializeComponent()
        _joinType.SendToBack()
        _joinType.Visible = False
        _lblEqualTo.BringToFront()
        _lblEqualTo.Visible = True
        isDefault = False
        _joinType.Enabled = False 'since we are using connx
        tableList = listOfTables
        For Each tbl As DataTable In tableList
            fillCombo(tbl, _col1)
        Next
        _joinType.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' The "Table.Column" text built here is split back into names by the selection and OK
    ''' handlers.
    ''' </summary>
    Private Sub fillCombo(ByVal dt As DataTable, ByVal cmb As ComboBox)
        For Each column As DataColumn In dt.Columns
            cmb.Items.Add(dt.TableName & "." & column.ColumnName)
        Next
    End Sub


    Private Sub _col1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _col1.SelectedIndexChanged
        Dim idx As Integer = _col1.SelectedIndex

        Try
            ' A table or column name containing a dot splits into more than two parts, so the
            ' names are then matched against the known tables instead.
            Dim splitarray As String() = _col1.Items(_col1.SelectedIndex).ToString().Split(".")
            Dim columnName As String = ""
            Dim tableName As String = ""

            ' "Orders.Id" splits into exactly two parts; a name such as "dbo.Orders.Id" gives
            ' three and is resolved by splitItem.
            If splitarray.Length = 2 Then
                tableName = splitarray(0)
                columnName = splitarray(1)
            Else
                splitItem(_col1.Items(_col1.SelectedIndex).ToString(), tableList, tableName, columnName)
            End If

            ' When no table matched, tableName stays empty and pkTable keeps whatever it held
            ' before.
            If tableName.Length > 0 Then
                For Each tbl As DataTable In tableList
                    If (tbl.TableName = tableName) Then
                        pkTable = tbl
                        Exit For
                    End If
                Next
            End If

            _col2.Items.Clear()
            Dim datatype As String = If(pkTable.Columns(columnName), pkTable.Columns(idx)).DataType.Name
            pkColumn = pkTable.Columns(columnName)
            ' Candidates must share the type name, so choosing an Int32 column lists only Int32
            ' columns; outside default mode, pkTable is skipped by reference so a table is never
            ' joined to itself.
            If Not isDefault Then
                For Each dt As DataTable In tableList
                    If dt Is pkTable Then

                    Else
                        For Each column As DataColumn In dt.Columns
                            If (column.DataType.Name = datatype) Then
                                _col2.Items.Add(column.Table.TableName & "." & column.ColumnName)
                            End If
                        Next
                    End If
                Next
            Else
                For Each column As DataColumn In fkTable.Columns
                    If (column.DataType.Name = datatype) Then
                        _col2.Items.Add(column.Table.TableName & "." & column.ColumnName)
                    End If
                Next
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            ConnxClass.WriteLog("E", ex.Message, "JoinDialog", "_col1_SelectedIndexChanged")
        End Try
    End Sub

    Private Sub _btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _btnOk.Click
        If checkIfAllValuesAreGiven() Then
            Dim splitarray As String() = _col2.Items(_col2.SelectedIndex).ToString().Split(".")
            Dim columnName As String = ""
            Dim tableName As String = ""

            If splitarray.Length = 2 Then
                tableName = splitarray(0)
                columnName = splitarray(1)
            ElseIf isDefault Then
                ' In default mode only fkTable is searched, matching the entries _col2 was filled
                ' with.
                splitItem(_col2.Items(_col2.SelectedIndex).ToString(), New DataTable() {fkTable}, tableName, columnName)
            Else
                splitItem(_col2.Items(_col2.SelectedIndex).ToString(), tableList, tableName, columnName)
            End If

            If Not isDefault Then
                If tableName.Length > 0 Then
                    For Each tbl As DataTable In tableList
                        If (tbl.TableName = tableName) Then
                            fkTable = tbl
                            fkColumn = fkTable.Columns(columnName)
                        End If
                    Next
                End If
            Else
                fkColumn = fkTable.Columns(columnName)
            End If

            ' Setting DialogResult ends ShowDialog with OK, after which the caller reads the
            ' Friend fields.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            MsgBox("One or more required values are not given. Please check!", MsgBoxStyle.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Takes the first table whose name plus a dot starts the item (ordinal comparison) and whose
    ''' column set contains the rest; for "a.b.c" with a table "a.b" holding column "c", that gives
    ''' "a.b" and "c". If nothing matches, both ByRef values are left unchanged.
    ''' </summary>
    Private Sub splitItem(ByVal item As String, ByVal tables As Generic.IEnumerable(Of DataTable), ByRef tableName As String, ByRef columnName As String)
        For Each tbl As DataTable In tables
            Dim prefix As String = tbl.TableName & "."
            If item.StartsWith(prefix, StringComparison.Ordinal) AndAlso tbl.Columns.Contains(item.Substring(prefix.Length)) Then
                tableName = tbl.TableName
                columnName = item.Substring(prefix.Length)
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' All three lists need a selection; _joinType still counts when hidden, because each
    ''' constructor selects its first entry.
    ''' </summary>
    Private Function checkIfAllValuesAreGiven() As Boolean
        If (_col1.SelectedIndex < 0 OrElse _col2.SelectedIndex < 0 OrElse _joinType.SelectedIndex < 0) Then
            Return False
        End If
        Return True
    End Function

    Private Sub jointype_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _joinType.SelectedIndexChanged
        relation_type = _joinType.Items(_joinType.SelectedIndex).ToString()
    End Sub
End Class
