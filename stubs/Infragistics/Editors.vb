' Stand-in for Infragistics.Win.UltraWinEditors (combo, check, text, date-time and picture editors), written from the callers in 003 and 008.
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinEditors

    ''' <summary>A combo box whose entries are ValueListItems: filled by Items.Add or from DataSource through ValueMember and DisplayMember.</summary>
    Public Class UltraComboEditor
        Inherits ComboBox
        Implements ISupportInitialize
        Public Event ValueChanged As EventHandler
        Private ReadOnly _items As New ValueListItemsCollection(Nothing)
        Private _src As Object, _valueMember As String = "", _displayMember As String = "", _style As DropDownStyle, _filling As Boolean
        Private ReadOnly _app As New AppSlot(Sub() Appearance.ApplyTo(Me))
        Public Sub New()
            AddHandler _items.Changed, AddressOf Refill
        End Sub
        Public Shadows ReadOnly Property Items As ValueListItemsCollection
            Get
                Return _items
            End Get
        End Property
        Public Shadows Property DataSource As Object
            Get
                Return _src
            End Get
            Set(v As Object)
                _src = v : Rebuild()
            End Set
        End Property
        Public Shadows Property ValueMember As String
            Get
                Return _valueMember
            End Get
            Set(v As String)
                _valueMember = If(v, "") : Rebuild()
            End Set
        End Property
        Public Shadows Property DisplayMember As String
            Get
                Return _displayMember
            End Get
            Set(v As String)
                _displayMember = If(v, "") : Rebuild()
            End Set
        End Property
        Public Shadows Property DropDownStyle As DropDownStyle
            Get
                Return _style
            End Get
            Set(v As DropDownStyle)
                _style = v
                MyBase.DropDownStyle = If(v = DropDownStyle.DropDownList, ComboBoxStyle.DropDownList, ComboBoxStyle.DropDown)
            End Set
        End Property
        Public Shadows ReadOnly Property SelectedItem As ValueListItem
            Get
                Return TryCast(MyBase.SelectedItem, ValueListItem)
            End Get
        End Property
        ''' <summary>The selected item's DataValue, or the typed text when nothing is selected.</summary>
        Public Property Value As Object
            Get
                If SelectedItem IsNot Nothing Then Return SelectedItem.DataValue
                Return If(String.IsNullOrEmpty(Text), Nothing, Text)
            End Get
            Set(v As Object)
                For i = 0 To _items.Count - 1
                    If Object.Equals(_items(i).DataValue, v) OrElse (v IsNot Nothing AndAlso _items(i).DataValue IsNot Nothing AndAlso _items(i).DataValue.ToString() = v.ToString()) Then SelectedIndex = i : Return
                Next
                SelectedIndex = -1 : Text = If(v Is Nothing, "", v.ToString())
            End Set
        End Property
        ''' <summary>
        ''' ReadOnly here disables the whole control, so it greys out and cannot take focus, unlike
        ''' Infragistics, where a read-only editor stays enabled and only refuses edits.
        ''' </summary>
        Public Property [ReadOnly] As Boolean
            Get
                Return Not Enabled
            End Get
            Set(v As Boolean)
                Enabled = Not v
            End Set
        End Property
        Public Property Appearance As AppearanceBase
            Get
                Return _app.Value
            End Get
            Set(v As AppearanceBase)
                _app.Value = v
            End Set
        End Property
        Public Property DisplayStyle As EmbeddableElementDisplayStyle

        ''' <summary>Empties the editor: no items, no data source, no text.</summary>
        Public Sub Clear()
            _src = Nothing : _items.Clear() : Text = ""
        End Sub
        ''' <summary>Refills the items from the data source.</summary>
        Private Sub Rebuild()
            If _src Is Nothing Then Return
            Dim list = ListBindingHelper.GetList(_src, "")
            If TypeOf list Is IListSource Then list = CType(list, IListSource).GetList()
            Dim props = ListBindingHelper.GetListItemProperties(list)
            Dim vp = Prop(props, _valueMember), dp = Prop(props, _displayMember)
            Dim keep = SelectedIndex
            _filling = True
            _items.Clear()
            For Each o In CType(list, IEnumerable)
                _items.Add(If(vp Is Nothing, o, vp.GetValue(o)), If(dp Is Nothing, If(vp Is Nothing, Nothing, Convert.ToString(vp.GetValue(o))), Convert.ToString(dp.GetValue(o))))
            Next
            _filling = False
            Refill(Nothing, Nothing)
            If keep >= 0 AndAlso keep < _items.Count Then MyBase.SelectedIndex = keep
        End Sub
        ''' <summary>A member by name; a "Table.Column" path is taken by its last part.</summary>
        Private Shared Function Prop(props As PropertyDescriptorCollection, name As String) As PropertyDescriptor
            If String.IsNullOrEmpty(name) Then Return Nothing
            Return If(props.Find(name, True), props.Find(name.Substring(name.LastIndexOf("."c) + 1), True))
        End Function
        Private Sub Refill(s As Object, e As EventArgs)
            If _filling Then Return
            Dim keep = MyBase.SelectedIndex
            MyBase.Items.Clear()
            For Each it In _items : MyBase.Items.Add(it) : Next
            If keep >= 0 AndAlso keep < _items.Count Then MyBase.SelectedIndex = keep
        End Sub
        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End Sub
        ''' <summary>
        ''' Typed text with no selected item raises ValueChanged only while the control has focus
        ''' and is not a drop-down list, so setting Text from code raises nothing, unlike
        ''' Infragistics, which raises ValueChanged on every change of Value.
        ''' </summary>
        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            If MyBase.SelectedIndex < 0 AndAlso _style <> DropDownStyle.DropDownList AndAlso Focused Then RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class UltraCheckEditor
        Inherits CheckBox
        Implements ISupportInitialize
        Public Event CheckedValueChanged As EventHandler
        Private ReadOnly _app As New AppSlot(AddressOf ApplyLooks), _checkedApp As New AppSlot(AddressOf ApplyLooks)
        Public Shadows Property Appearance As AppearanceBase
            Get
                Return _app.Value
            End Get
            Set(v As AppearanceBase)
                _app.Value = v
            End Set
        End Property
        ''' <summary>Taken over the Appearance while checked.</summary>
        Public Property CheckedAppearance As AppearanceBase
            Get
                Return _checkedApp.Value
            End Get
            Set(v As AppearanceBase)
                _checkedApp.Value = v
            End Set
        End Property
        ''' <summary>
        ''' UseFlatMode, UseOsThemes and UseAppStyling are only stored and change nothing in how the
        ''' box is drawn, unlike Infragistics, where they select the drawing style.
        ''' </summary>
        Public Property UseFlatMode As DefaultableBoolean
        Public Property UseOsThemes As DefaultableBoolean
        Public Property UseAppStyling As Boolean = True
        Public Property UseMnemonics As Boolean
            Get
                Return UseMnemonic
            End Get
            Set(v As Boolean)
                UseMnemonic = v
            End Set
        End Property
        ''' <summary>
        ''' Unchecking reapplies only Appearance, and only when it is set, so any look from
        ''' CheckedAppearance that Appearance does not cover stays on the control, unlike
        ''' Infragistics, which shows CheckedAppearance only while checked.
        ''' </summary>
        Private Sub ApplyLooks()
            If _app.IsSet Then Appearance.ApplyTo(Me)
            If Checked AndAlso _checkedApp.IsSet Then CheckedAppearance.ApplyTo(Me)
        End Sub
        Protected Overrides Sub OnCheckedChanged(e As EventArgs)
            MyBase.OnCheckedChanged(e)
            ApplyLooks()
            RaiseEvent CheckedValueChanged(Me, EventArgs.Empty)
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class UltraTextEditor
        Inherits TextBox
        Implements ISupportInitialize
        Private ReadOnly _app As New AppSlot(Sub() Appearance.ApplyTo(Me))
        Public Property Appearance As AppearanceBase
            Get
                Return _app.Value
            End Get
            Set(v As AppearanceBase)
                _app.Value = v
            End Set
        End Property
        Public Property UseFlatMode As DefaultableBoolean
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A date-time picker whose Value is an Object; MaskInput or FormatString choose the shown format.</summary>
    Public Class UltraDateTimeEditor
        Inherits DateTimePicker
        Implements ISupportInitialize
        Private _mask, _format As String, _provider As IFormatProvider
        Public Sub New()
            MyBase.Value = Date.Today
        End Sub
        Public Shadows Property Value As Object
            Get
                Return MyBase.Value
            End Get
            Set(v As Object)
                ' Nothing or DBNull is ignored and the previous date stays, unlike Infragistics,
                ' where a nullable editor takes them as no value and shows blank.
                If v Is Nothing OrElse IsDBNull(v) Then Return
                MyBase.Value = CDate(v)
            End Set
        End Property
        Public Property DateTime As Date
            Get
                Return MyBase.Value
            End Get
            Set(v As Date)
                MyBase.Value = v
            End Set
        End Property
        Public Property FormatString As String
            Get
                Return _format
            End Get
            Set(v As String)
                _format = v : UpdateFormat()
            End Set
        End Property
        Public Property MaskInput As String
            Get
                Return _mask
            End Get
            Set(v As String)
                _mask = v : UpdateFormat()
            End Set
        End Property
        Public Property FormatProvider As IFormatProvider
            Get
                Return _provider
            End Get
            Set(v As IFormatProvider)
                _provider = v : UpdateFormat()
            End Set
        End Property
        ''' <summary>
        ''' SpinButtonDisplayStyle and DisplayStyle are only stored and have no effect on the picker
        ''' here, unlike Infragistics, where they show spin buttons or change the drawing style.
        ''' </summary>
        Public Property SpinButtonDisplayStyle As ButtonDisplayStyle
        Public Property DisplayStyle As EmbeddableElementDisplayStyle
        Private Sub UpdateFormat()
            Dim dtf = System.Globalization.DateTimeFormatInfo.GetInstance(_provider)
            Dim f = _format
            If String.IsNullOrEmpty(f) AndAlso Not String.IsNullOrEmpty(_mask) Then
                f = _mask.Replace("{date}", dtf.ShortDatePattern).Replace("{longtime}", dtf.LongTimePattern).Replace("{time}", dtf.ShortTimePattern)
            End If
            If String.IsNullOrEmpty(f) Then Return
            Format = DateTimePickerFormat.Custom : CustomFormat = f
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class UltraPictureBox
        Inherits PictureBox
        Private ReadOnly _app As New AppSlot(Sub() Appearance.ApplyTo(Me))
        Private _border As UIElementBorderStyle
        ''' <summary>An Image (other objects show nothing).</summary>
        Public Shadows Property Image As Object
            Get
                Return MyBase.Image
            End Get
            Set(v As Object)
                MyBase.Image = TryCast(v, Image)
            End Set
        End Property
        Public Overrides Property AutoSize As Boolean
            Get
                Return SizeMode = PictureBoxSizeMode.AutoSize
            End Get
            Set(v As Boolean)
                SizeMode = If(v, PictureBoxSizeMode.AutoSize, PictureBoxSizeMode.Normal)
            End Set
        End Property
        Public Shadows Property BorderStyle As UIElementBorderStyle
            Get
                Return _border
            End Get
            Set(v As UIElementBorderStyle)
                _border = v : MyBase.BorderStyle = ToBorder(v)
            End Set
        End Property
        Public Property Appearance As AppearanceBase
            Get
                Return _app.Value
            End Get
            Set(v As AppearanceBase)
                _app.Value = v
            End Set
        End Property
        ''' <summary>
        ''' These border-shadow and transparency settings are only stored: nothing here draws a
        ''' shadow or makes ImageTransparentColor transparent, as the Infragistics control does.
        ''' </summary>
        Public Property BorderShadowColor As Color
        Public Property BorderShadowDepth As Byte
        Public Property DrawBorderShadow As Boolean
        Public Property ImageTransparentColor As Color
        Public Property UseFlatMode As DefaultableBoolean
    End Class
End Namespace
