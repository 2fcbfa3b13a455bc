' Edits a single filter condition for a query field in a Windows Forms dialog. Setting QueryField
' parses the field's existing filter string into the operator list, the value boxes and the
' single/interval radio buttons, and the parse depends on the field's dest_DataType ("0" number,
' "1" text, "2" date). As the user types or picks, UpdateSimple and UpdateBetween rebuild the
' shared criteria, _value.Text and _isReset state. The Value property turns that state into the
' final filter text. Date fields are edited through drop-down pickers that write back in
' dd-MMM-yyyy form, and OK validates the entries unless nothing was entered.
Imports System.Globalization
Imports System.Text.RegularExpressions

Partial Public Class FilterEditorForm

#Region "Private fields"
    ''' <summary>
    ''' Comparison form: group 1 is any text before the operator, group 2 is one of the six
    ''' operators, and group 3 is the non-empty right-hand side with no &lt;, &gt; or = in it.
    ''' </summary>
    Private Shared _rx1 As New Regex("^([^<>=]*)\s*(<|>|=|<>|<=|>=)\s*([^<>=]+)$", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    ''' <summary>
    ''' BETWEEN form, matched case-insensitively; for "BETWEEN 1 AND 10" group 1 is empty, group 2
    ''' is "1" and group 3 is "10".
    ''' </summary>
    Private Shared _rx2 As New Regex("^([^<>=]*)\s*BETWEEN\s+(.+)\s+AND\s+(.+)$", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    ''' <summary>
    ''' Finds dates written as a one- or two-digit day, an English month abbreviation and a 19xx or
    ''' 20xx year, such as 5-Mar-2021 or 05-mar-1999; the date case of QueryField counts these
    ''' matches.
    ''' </summary>
    Private Shared _rx3 As New Regex("(\b(\d{1,2}-(jan|feb|mar|apr|may|jun|jul|aug|sep|oct|nov|dec)-(19|20)\d{2})\b)", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    ''' <summary>
    ''' Matches an optional leading not, then a single-quoted value whose inner text (group 4) may
    ''' have a leading and/or trailing % (groups 3 and 5).
    ''' </summary>
    Private Shared _rx4 As New Regex("(not){0,1}.*('{1}(%{0,1})([^%]*)(%{0,1})'{1})", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    ''' <summary>
    ''' Set only by the table-list constructor; it supplies column data types through getDataType
    ''' when another column is picked.
    ''' </summary>
    Private q As QueryDesignerDialog
    ''' <summary>
    ''' Value part of the current condition; empty means no condition, and the Value getter then
    ''' returns an empty string.
    ''' </summary>
    Private criteria As String
    ''' <summary>
    ''' Field whose filter is being edited; most handlers read its dest_DataType, so QueryField has
    ''' to be assigned before the user interacts with the form.
    ''' </summary>
    Private _field As QueryField
    ''' <summary>
    ''' True while no condition is entered; OK then closes without validating anything.
    ''' </summary>
    Private _isReset As Boolean

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Hides the column and logical-operator pickers, so the form edits only the field passed
    ''' through QueryField.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        _cmbOtherFilters.Visible = False
        _cmbLogOperator.Visible = False
        _isReset = True
        criteria = String.Empty
    End Sub

    ''' <summary>
    ''' Lists every column of each table as "Table..Column", the format the column-picker handler
    ''' later splits on ".."; the condition group stays disabled until a column is chosen.
    ''' </summary>
    Public Sub New(lst As List(Of DataTable), qdd As QueryDesignerDialog)
        InitializeComponent()
        q = qdd
        criteria = String.Empty
        For Each dtb As DataTable In lst
            For Each col As DataColumn In dtb.Columns
                _cmbOtherFilters.Items.Add((dtb.TableName & ".." & col.ColumnName))
            Next
        Next

        _cmbLogOperator.SelectedIndex = 0
        GroupBox3.Enabled = False
    End Sub

    Public Property QueryField() As QueryField
        Get
            Return _field
        End Get
        Set(value As QueryField)
            _field = value

            Dim filterstr As String = _field.Filter
            ' Splits at the first space only, so "= 'abc def'" gives {"=", "'abc def'"} and the
            ' operator lands in val(0).
            Dim val As String() = filterstr.Split(CType(" ", Char()), 2, StringSplitOptions.None)

            ' For dates the quotes are dropped from the displayed text and from the string the
            ' date regex scans; val was split earlier and still carries them.
            If _field.dest_DataType = "2" Then
                filterstr = filterstr.Replace("'", "")
            End If


            'fill in column textbox
            _value.Text = filterstr
            'Fill in condition textbox (other conditions)
            loadCriteria()

            ' Strips one surrounding pair of quotes from the value part, so "'abc'" becomes "abc".
            If val.Length = 2 AndAlso val(1).StartsWith("'") AndAlso val(1).EndsWith("'") Then
                val(1) = val(1).Substring(1, val(1).Length - 2)
            End If

            ' A null test has no value part, so only the operator is selected.
            If val(0).ToLower() = "isnull" OrElse val(0).ToLower() = "isnotnull" Then
                _cmbOperator.SelectedIndex = _cmbOperator.FindStringExact(val(0))
            ElseIf filterstr.Length > 0 Then
                Select Case _field.dest_DataType
                    Case "0" 'number 
                        ' A number filter is either BETWEEN a AND b, which fills the interval
                        ' boxes, or an operator and a value, so "> 5" selects > and shows 5.
                        Dim m As Match = _rx2.Match(filterstr)
                        If m.Success Then
                            _txtFrom.Text = m.Groups(2).Value
                            _txtTo.Text = m.Groups(3).Value
                            _rbtnInterval.Checked = True
                        Else
                            _cmbOperator.SelectedIndex = _cmbOperator.FindStringExact(val(0))
                            _txtValue.Text = val(1)
                            _rbtnSingle.Checked = True
                        End If

                    Case "1" 'text
                        _txtValue.Text = val(1)
                        _cmbOperator.SelectedIndex = _cmbOperator.FindStringExact(val(0))
                        _rbtnSingle.Checked = True
                    Case "2" 'date
                        ' One date match means a single comparison. With two or more, the first two
                        ' matches are taken as the range ends; with none, no box is filled.
                        Dim d As MatchCollection = _rx3.Matches(filterstr)
                        If d.Count = 1 Then
                            _txtValue.Text = d(0).Value
                            _cmbOperator.SelectedIndex = _cmbOperator.FindStringExact(val(0))
                            _rbtnSingle.Checked = True
                        ElseIf d.Count > 1 Then
                            ' "BETWEEN 01-Jan-2020 AND 05-Feb-2020" gives From 01-Jan-2020 and To
                            ' 05-Feb-2020.
                            _txtFrom.Text = d(0).Value
                            _txtTo.Text = d(1).Value
                            _rbtnInterval.Checked = True
                        End If
                    Case Else
                        ' Other types guard val(1), since a filter with no space yields a
                        ' one-element array.
                        If val.Length = 2 Then
                            _txtValue.Text = val(1)
                        End If
                        _cmbOperator.SelectedIndex = _cmbOperator.FindStringExact(val(0))
                        _rbtnSingle.Checked = True
                End Select

            End If

        End Set
    End Property

    Public Property Value As String
        Get
            ' Single mode returns only the null-test name, quotes the value for text fields ("="
            ' with abc gives "= 'abc'") and leaves it bare otherwise. Interval mode reads the From
            ' and To boxes and quotes them only for dates.
            If criteria.Length > 0 Then
                If _rbtnSingle.Checked Then
                    Dim oper As String = _cmbOperator.Text
                    If oper = TextFilter.IsNotNull.ToString() Then
                        Return TextFilter.IsNotNull.ToString()
                    ElseIf oper = TextFilter.IsNull.ToString() Then
                        Return TextFilter.IsNull.ToString()
                    ElseIf Me.QueryField.dest_DataType = "1" Then
                        Return String.Format("{0} '{1}'", _cmbOperator.Text, criteria)
                    Else
                        Return String.Format("{0} {1}", _cmbOperator.Text, criteria)
                    End If
                Else
                    If _field.dest_DataType = "0" Then
                        Return String.Format("BETWEEN {0} AND {1}", _txtFrom.Text, _txtTo.Text)
                    ElseIf _field.dest_DataType = "2" Then
                        Return String.Format("BETWEEN '{0}' AND '{1}'", _txtFrom.Text, _txtTo.Text)
                    Else
                        Return criteria
                    End If
                End If

            End If
            Return ""
        End Get

        Set(value As String)
            ' Setting Value changes only the displayed text, not criteria, so it does not change
            ' what the getter returns.
            _value.Text = value
        End Set
    End Property
#End Region

#Region "Event Handlers"
    ''' <summary>
    ''' A change in either interval box rebuilds the BETWEEN text.
    ''' </summary>
    Private Sub _between_Changed(sender As Object, e As EventArgs) Handles _txtFrom.TextChanged, _txtTo.TextChanged
        UpdateBetween()
    End Sub

    Private Sub _btnClear_Click(sender As Object, e As EventArgs) Handles _btnClear.Click
        ' Selecting index 0 may itself trigger clearFields through _simpleChanged; the direct call
        ' covers the case where index 0 was already selected.
        _cmbOperator.SelectedIndex = 0
        clearFields()
    End Sub

    ''' <summary>
    ''' Returns the form to the no-condition state; checking _rbtnSingle also raises CheckedChanged,
    ''' which switches the enabled group boxes.
    ''' </summary>
    Public Sub clearFields()
        _txtValue.Text = String.Empty
        _txtFrom.Text = String.Empty
        _txtTo.Text = String.Empty
        _value.Text = String.Empty
        criteria = String.Empty
        _rbtnSingle.Checked = True
        _rbtnInterval.Checked = False
        _isReset = True
        _txtValue.Enabled = False
    End Sub

    Private Sub _txtValue_KeyPress(sender As Object, e As KeyPressEventArgs) Handles _txtValue.KeyPress, _txtFrom.KeyPress, _txtTo.KeyPress
        'only numbers for number fields
        If _field.dest_DataType = "0" Then
            ' Key codes accepted for number fields in all three value boxes; any other key is
            ' swallowed by replacing KeyChar with ChrW(0).
            Dim allowedChars As Integer() = New Integer() {8, 48, 49, 50, 51, 52, 53, 54, 55, 56, 57, 46}

            If Array.IndexOf(allowedChars, Convert.ToInt32(e.KeyChar)) < 0 Then
                e.KeyChar = ChrW(0)
            End If
        End If
    End Sub

    Private Sub _simpleChanged(sender As Object, e As EventArgs) Handles _txtValue.TextChanged, _cmbOperator.SelectedIndexChanged
        ' Index 0 of the operator list stands for no operator and clears everything; any other
        ' operator or value edit rebuilds the single condition.
        If sender Is _cmbOperator AndAlso _cmbOperator.SelectedIndex = 0 Then
            clearFields()
        Else
            UpdateSimple()
        End If
    End Sub
#End Region

#Region "Private methods"
    Private Sub UpdateBetween()
        'IF both texts are empty, RESET value
        'If one is filled, UPDATE value (note that this was probably caused by remove of one of the conditions as these are all linked  by AND)
        If _txtFrom.Text.Length > 0 OrElse _txtTo.Text.Length > 0 Then
            Dim f As String = _txtFrom.Text
            Dim t As String = _txtTo.Text
            ' One empty box still produces text, so From 3 with To empty gives "BETWEEN 3 AND ";
            ' the OK checks catch the missing end.
            _value.Text = String.Format("BETWEEN {0} AND {1}", f, t)
            criteria = _value.Text
            _isReset = False
        Else
            _isReset = True
            criteria = String.Empty
            _value.Text = String.Empty
        End If
    End Sub
    Private Sub UpdateSimple()
        'IF no operator chosen, clear variable and return
        'IF operator is IsNull, return operator to criteria and value to criteria
        'ELSE if operator is one of the others, criteria is the Value text
        If _cmbOperator.SelectedIndex > 0 Then
            _isReset = False
            If _cmbOperator.Text = "IsNull" OrElse _cmbOperator.Text = "IsNotNull" Then
                _txtValue.Enabled = False
                criteria = CStr(IIf(_cmbOperator.Text = "IsNull", "Is Null", "Is Not Null"))
                _value.Text = criteria
            Else
                _txtValue.Enabled = True
                If _txtValue.Text.Length >= 0 Then
                    criteria = _txtValue.Text
                    _value.Text = String.Format("{0} {1}", _cmbOperator.Text, criteria)
                End If
            End If
        Else
            _isReset = True
            _txtValue.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' An empty string is returned unchanged. A number parsed with the invariant culture, or an
    ''' already quoted value, stays bare, and anything else is quoted. Text fields are always quoted
    ''' with embedded quotes doubled, so it's becomes 'it''s'.
    ''' </summary>
    Private Function GetParameter(p As String) As String
        ' if parameter has no value, skip it
        If p.Length > 0 Then
            Dim v As Double
            Dim isText As Boolean = True
            If Double.TryParse(p, NumberStyles.Any, CultureInfo.InvariantCulture, v) Then
                isText = False
            End If

            'check if already quoted
            If p.StartsWith("'") AndAlso p.EndsWith("'") AndAlso p.Length > 1 Then
                isText = False
            End If

            'check if it is text typed
            If _field.dest_DataType = "1" Then
                isText = True
                If p.Contains("'") Then
                    p = p.Replace("'", "''")
                End If
            End If

            If isText Then
                p = String.Format("'{0}'", p)
            End If

            Return p
        End If
        Return p
    End Function

    ''' <summary>
    ''' The enabled group is chosen by which button raised the event, not by its Checked value.
    ''' </summary>
    Private Sub CheckedChanged(sender As Object, e As EventArgs) Handles _rbtnSingle.CheckedChanged, _rbtnInterval.CheckedChanged
        If sender Is _rbtnSingle Then
            groupBox1.Enabled = True
            groupBox2.Enabled = False
        Else
            groupBox1.Enabled = False
            groupBox2.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Each failed check shows a message and returns, leaving the dialog open; passing every check,
    ''' or having no condition at all, closes it with OK.
    ''' </summary>
    Private Sub _btnOK_Click(sender As Object, e As EventArgs) Handles _btnOK.Click
        If Not _isReset Then
            ' A column must be chosen whenever the column picker is shown.
            If _cmbOtherFilters.Visible AndAlso _cmbOtherFilters.Text.Length <= 0 Then
                MsgBox("Please select the field!", CType((MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly), MsgBoxStyle), Nothing)
                _cmbOtherFilters.Focus()
                Return
            End If

            If _rbtnInterval.Checked Then
                If _txtFrom.Text.Length < 1 Then
                    MsgBox("Please enter 'from' value!", CType((MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly), MsgBoxStyle), Nothing)
                    _txtFrom.Focus()
                    Return
                End If

                If _txtTo.Text.Length < 1 Then
                    MsgBox("Please enter 'to' value!", CType((MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly), MsgBoxStyle), Nothing)
                    _txtTo.Focus()
                    Return
                End If

                ' For text fields the two ends are compared as strings.
                If _field.dest_DataType = "1" AndAlso _txtFrom.Text > _txtTo.Text Then
                    MsgBox("From value should be lesser than to value!", CType((MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly), MsgBoxStyle), Nothing)
                    Return
                End If

                If _field.dest_DataType = "2" Then
                    ' Date ranges are checked on the From and To picker values, not on the box
                    ' text.
                    If Date.Compare(_dtPicker2.Value, _dtPicker3.Value) > 0 Then
                        MsgBox("From date should be lesser than to date!", CType((MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly), MsgBoxStyle), Nothing)
                        Return
                    End If
                End If
            ElseIf _rbtnSingle.Checked Then
                If _cmbOperator.Text <> "IsNull" AndAlso _cmbOperator.Text <> "IsNotNull" AndAlso _txtValue.Text.Length < 1 Then
                    MsgBox("Please enter the value!", CType((MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly), MsgBoxStyle), Nothing)
                    _txtValue.Focus()
                    Return
                End If
                DialogResult = DialogResult.OK
            End If
        End If
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub loadCriteria()
        ' Fills the operator list from TextFilter for text fields and from OtherFilter otherwise;
        ' interval mode is offered only for non-text fields.
        If _field.dest_DataType = "1" Then
            _cmbOperator.DataSource = System.Enum.GetValues(GetType(TextFilter))
            _rbtnInterval.Enabled = False
        Else
            _cmbOperator.DataSource = System.Enum.GetValues(GetType(OtherFilter))
            _rbtnInterval.Enabled = True
        End If
    End Sub

    Private Sub _btnCancel_Click(sender As Object, e As EventArgs) Handles _btnCancel.Click
        ' Clears all inputs and criteria before closing.
        _btnClear_Click(sender, e)
        Close()
    End Sub

    Private Sub textBox_GotFucus(sender As Object, e As EventArgs) Handles _txtFrom.GotFocus, _txtTo.GotFocus, _txtValue.GotFocus
        ' For date fields the value boxes become read-only and act as launchers. Any dd-MMM-yyyy
        ' text in the box is parsed with the invariant culture into the matching picker, which is
        ' then shown, focused and sent F4 to open its calendar. ParseExact throws if the text is
        ' not in exactly that form.
        If _field.dest_DataType = "2" Then
            If sender Is _txtValue Then
                _txtValue.ReadOnly = True
                If _txtValue.TextLength > 0 Then
                    _dtPicker1.Value = DateTime.ParseExact(_txtValue.Text, "dd-MMM-yyyy", DateTimeFormatInfo.InvariantInfo)
                End If
                _dtPicker1.Show()
                _dtPicker1.Focus()
                System.Windows.Forms.SendKeys.Send("{F4}")
            ElseIf sender Is _txtFrom Then
                _txtFrom.ReadOnly = True
                If _txtFrom.TextLength > 0 Then
                    _dtPicker2.Value = DateTime.ParseExact(_txtFrom.Text, "dd-MMM-yyyy", DateTimeFormatInfo.InvariantInfo)
                End If
                _dtPicker2.Show()
                _dtPicker2.Focus()
                System.Windows.Forms.SendKeys.Send("{F4}")
            ElseIf sender Is _txtTo Then
                _txtTo.ReadOnly = True
                If _txtTo.TextLength > 0 Then
                    _dtPicker3.Value = DateTime.ParseExact(_txtTo.Text, "dd-MMM-yyyy", DateTimeFormatInfo.InvariantInfo)
                End If
                _dtPicker3.Show()
                _dtPicker3.Focus()
                System.Windows.Forms.SendKeys.Send("{F4}")
            End If
        End If

    End Sub

    Private Sub _cmbOtherFilters_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _cmbOtherFilters.SelectedIndexChanged
        If Not GroupBox3.Enabled Then
            GroupBox3.Enabled = True
        End If
        ' Items have the form "Table..Column", so "Orders..Amount" sets Table to Orders and
        ' source_Field to [Amount]. The handler then asks q for the column's type, parses it
        ' case-insensitively into DType and reloads the operator list for that type.
        Dim valuee As String = _cmbOtherFilters.Items(_cmbOtherFilters.SelectedIndex).ToString()
        If valuee.Length > 0 Then
            Dim Table As String = valuee.Substring(0, valuee.IndexOf(".."))
            valuee = valuee.Substring(valuee.IndexOf("..") + 2)
            _field.source_Field = String.Format("[{0}]", valuee)
            _field.Table = Table
            _field.dest_DataType = System.Enum.Parse(GetType(DType), q.getDataType(valuee, Table), True)
            loadCriteria()
        End If
    End Sub

    Private Sub FilterEditorForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Drops the reference to the query designer dialog.
        q = Nothing
    End Sub

    Private Sub _dtPicker_CloseUp(sender As Object, e As System.EventArgs) Handles _dtPicker1.CloseUp, _dtPicker2.CloseUp, _dtPicker3.CloseUp
        ' Hides the picker and writes its date back in dd-MMM-yyyy form, the same format the
        ' GotFocus handler parses; the TextChanged that follows rebuilds the single or interval
        ' condition.
        If sender Is _dtPicker1 Then
            _dtPicker1.Visible = False
            _txtValue.Text = _dtPicker1.Value.ToString("dd-MMM-yyyy", DateTimeFormatInfo.InvariantInfo)
        ElseIf sender Is _dtPicker2 Then
            _dtPicker2.Visible = False
            _txtFrom.Text = _dtPicker2.Value.ToString("dd-MMM-yyyy", DateTimeFormatInfo.InvariantInfo)
        ElseIf sender Is _dtPicker3 Then
            _dtPicker3.Visible = False
            _txtTo.Text = _dtPicker3.Value.ToString("dd-MMM-yyyy", DateTimeFormatInfo.InvariantInfo)
        End If

    End Sub
#End Region

End Class
