' Stand-in for Infragistics.Win (appearances, value lists, shared enums), written from the callers in 003, 004, 008 and 010.
Namespace Infragistics.Win

    Public Enum DefaultableBoolean : [Default] = 0 : [True] = 1 : [False] = 2 : End Enum
    Public Enum Alpha : [Default] : Transparent : UseAlphaLevel : End Enum
    Public Enum ButtonDisplayStyle : [Default] : Always : End Enum
    Public Enum DropDownStyle : [Default] : DropDown : DropDownList : End Enum
    Public Enum EmbeddableElementDisplayStyle : [Default] : Office2003 : Office2007 : WindowsVista : End Enum
    Public Enum GradientStyle : [Default] : None : Vertical : Horizontal : ForwardDiagonal : BackwardDiagonal : VerticalWithTransparent : End Enum
    Public Enum GradientAlignment : [Default] : Element : End Enum
    Public Enum HAlign : [Default] : Left : Center : Right : End Enum
    Public Enum VAlign : [Default] : Top : Middle : Bottom : End Enum
    Public Enum TextTrimming : [Default] : EllipsisCharacter : End Enum
    Public Enum HeaderStyle : [Default] : WindowsXPCommand : End Enum
    Public Enum Office2007ColorScheme : Blue : Black : Silver : End Enum
    Public Enum ToolTipImage : [Default] : End Enum
    Public Enum UIElementBorderStyle : [Default] : None : Solid : Dotted : Dashed : Raised : Inset : Rounded1 : Rounded4 : Rounded4Thick : RaisedSoft : InsetSoft : Etched : WindowsVista : End Enum
    Public Enum UIElementButtonStyle : [Default] : Flat : Borderless : Button3D : WindowsXPCommandButton : TaskPaneButton : WindowsVista : WindowsVistaButton : Office2007RibbonButton : End Enum
    Public Enum ValueListSortStyle : None : Ascending : Descending : End Enum

    ''' <summary>Font settings of an appearance; a change is reported to the owning appearance.</summary>
    Public Class FontData
        Friend Owner As AppearanceBase
        Private _name As String, _size As Single, _bold, _underline As DefaultableBoolean
        Public Property Name As String
            Get
                Return _name
            End Get
            Set(v As String)
                _name = v : Touch()
            End Set
        End Property
        Public Property SizeInPoints As Single
            Get
                Return _size
            End Get
            Set(v As Single)
                _size = v : Touch()
            End Set
        End Property
        Public Property Bold As DefaultableBoolean
            Get
                Return _bold
            End Get
            Set(v As DefaultableBoolean)
                _bold = v : Touch()
            End Set
        End Property
        Public Property Underline As DefaultableBoolean
            Get
                Return _underline
            End Get
            Set(v As DefaultableBoolean)
                _underline = v : Touch()
            End Set
        End Property
        Public Property BoldAsString As String
            Get
                Return _bold.ToString()
            End Get
            Set(v As String)
                Bold = CType([Enum].Parse(GetType(DefaultableBoolean), v, True), DefaultableBoolean)
            End Set
        End Property
        Private Sub Touch()
            If Owner IsNot Nothing Then Owner.OnChanged()
        End Sub
        Friend Sub Reset()
            _name = Nothing : _size = 0 : _bold = 0 : _underline = 0
        End Sub
        ''' <summary>The font these settings give over a base font, or the base font when none is set.</summary>
        Friend Function Apply(baseFont As Font) As Font
            If baseFont Is Nothing Then baseFont = Control.DefaultFont
            If _name Is Nothing AndAlso _size <= 0 AndAlso _bold = 0 AndAlso _underline = 0 Then Return baseFont
            Dim st As FontStyle = baseFont.Style
            If _bold = DefaultableBoolean.True Then st = st Or FontStyle.Bold Else If _bold = DefaultableBoolean.False Then st = st And Not FontStyle.Bold
            If _underline = DefaultableBoolean.True Then st = st Or FontStyle.Underline Else If _underline = DefaultableBoolean.False Then st = st And Not FontStyle.Underline
            Try
                Return New Font(If(_name, baseFont.FontFamily.Name), If(_size > 0, _size, baseFont.SizeInPoints), st, GraphicsUnit.Point)
            Catch
                Return baseFont
            End Try
        End Function
    End Class

    ''' <summary>Colours, font, image and alignment that a control takes over where it has a matching property.</summary>
    <TypeConverter(GetType(ExpandableObjectConverter))>
    Public Class AppearanceBase
        Public Event Changed As EventHandler
        Private _back, _back2, _fore, _foreDis, _border As Color
        Private _grad As GradientStyle, _gradAlign As GradientAlignment, _alpha As Alpha
        Private _h As HAlign, _v As VAlign, _trim As TextTrimming, _image As Object, _cursor As Cursor
        Private ReadOnly _font As New FontData()
        Public Sub New()
            _font.Owner = Me
        End Sub
        Friend Sub OnChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
        Public Property BackColor As Color
            Get
                Return _back
            End Get
            Set(v As Color)
                _back = v : OnChanged()
            End Set
        End Property
        Public Property BackColor2 As Color
            Get
                Return _back2
            End Get
            Set(v As Color)
                _back2 = v : OnChanged()
            End Set
        End Property
        Public Property ForeColor As Color
            Get
                Return _fore
            End Get
            Set(v As Color)
                _fore = v : OnChanged()
            End Set
        End Property
        Public Property ForeColorDisabled As Color
            Get
                Return _foreDis
            End Get
            Set(v As Color)
                _foreDis = v : OnChanged()
            End Set
        End Property
        Public Property BorderColor As Color
            Get
                Return _border
            End Get
            Set(v As Color)
                _border = v : OnChanged()
            End Set
        End Property
        Public Property BackGradientStyle As GradientStyle
            Get
                Return _grad
            End Get
            Set(v As GradientStyle)
                _grad = v : OnChanged()
            End Set
        End Property
        Public Property BackGradientAlignment As GradientAlignment
            Get
                Return _gradAlign
            End Get
            Set(v As GradientAlignment)
                _gradAlign = v : OnChanged()
            End Set
        End Property
        Public Property BorderAlpha As Alpha
            Get
                Return _alpha
            End Get
            Set(v As Alpha)
                _alpha = v : OnChanged()
            End Set
        End Property
        Public Property TextHAlign As HAlign
            Get
                Return _h
            End Get
            Set(v As HAlign)
                _h = v : OnChanged()
            End Set
        End Property
        Public Property TextVAlign As VAlign
            Get
                Return _v
            End Get
            Set(v As VAlign)
                _v = v : OnChanged()
            End Set
        End Property
        Public Property TextHAlignAsString As String
            Get
                Return _h.ToString()
            End Get
            Set(v As String)
                TextHAlign = CType([Enum].Parse(GetType(HAlign), v, True), HAlign)
            End Set
        End Property
        Public Property TextVAlignAsString As String
            Get
                Return _v.ToString()
            End Get
            Set(v As String)
                TextVAlign = CType([Enum].Parse(GetType(VAlign), v, True), VAlign)
            End Set
        End Property
        Public Property TextTrimming As TextTrimming
            Get
                Return _trim
            End Get
            Set(v As TextTrimming)
                _trim = v : OnChanged()
            End Set
        End Property
        ''' <summary>An Image, or a key or index into the owning control's ImageList.</summary>
        Public Property Image As Object
            Get
                Return _image
            End Get
            Set(v As Object)
                _image = v : OnChanged()
            End Set
        End Property
        Public Property Cursor As Cursor
            Get
                Return _cursor
            End Get
            Set(v As Cursor)
                _cursor = v : OnChanged()
            End Set
        End Property
        Public ReadOnly Property FontData As FontData
            Get
                Return _font
            End Get
        End Property
        Public Sub Reset()
            _back = Color.Empty : _back2 = Color.Empty : _fore = Color.Empty : _foreDis = Color.Empty : _border = Color.Empty
            _grad = 0 : _gradAlign = 0 : _alpha = 0 : _h = 0 : _v = 0 : _trim = 0 : _image = Nothing : _cursor = Nothing
            _font.Reset() : OnChanged()
        End Sub

        ''' <summary>Copies the set values onto a control: colours, font, cursor, and image and text alignment where the control has them.</summary>
        Friend Sub ApplyTo(c As Control, Optional images As ImageList = Nothing)
            Try
                If Not _back.IsEmpty Then c.BackColor = If(_back = Color.Transparent AndAlso Not TypeOf c Is Label, c.BackColor, _back)
            Catch
            End Try
            If Not _fore.IsEmpty Then c.ForeColor = _fore
            If _cursor IsNot Nothing Then c.Cursor = _cursor
            Dim f = _font.Apply(c.Font)
            If f IsNot c.Font Then c.Font = f
            Dim img = ResolveImage(images)
            Dim al = ContentAlign()
            If TypeOf c Is Label Then
                If img IsNot Nothing Then CType(c, Label).Image = img
                If al.HasValue Then CType(c, Label).TextAlign = al.Value
            ElseIf TypeOf c Is ButtonBase Then
                If img IsNot Nothing Then CType(c, ButtonBase).Image = img
                If al.HasValue Then CType(c, ButtonBase).TextAlign = al.Value
            ElseIf TypeOf c Is PictureBox AndAlso img IsNot Nothing Then
                CType(c, PictureBox).Image = img
            End If
        End Sub
        Friend Function ResolveImage(images As ImageList) As Image
            If TypeOf _image Is Image Then Return CType(_image, Image)
            If images Is Nothing OrElse _image Is Nothing Then Return Nothing
            If TypeOf _image Is Integer AndAlso CInt(_image) < images.Images.Count Then Return images.Images(CInt(_image))
            If TypeOf _image Is String AndAlso images.Images.ContainsKey(CStr(_image)) Then Return images.Images(CStr(_image))
            Return Nothing
        End Function
        Friend Function ContentAlign() As ContentAlignment?
            If _h = 0 AndAlso _v = 0 Then Return Nothing
            Dim col = If(_h = HAlign.Center, 1, If(_h = HAlign.Right, 2, 0))
            Dim row = If(_v = VAlign.Top, 0, If(_v = VAlign.Bottom, 2, 1))
            Return CType(1 << (row * 4 + col), ContentAlignment)
        End Function
        ''' <summary>Copies the set values onto a grid cell style.</summary>
        Friend Sub ApplyTo(s As DataGridViewCellStyle)
            If Not _back.IsEmpty AndAlso _back.A = 255 Then s.BackColor = _back
            If Not _fore.IsEmpty Then s.ForeColor = _fore
            s.Font = _font.Apply(s.Font)
            Dim al = ContentAlign()
            If _h <> 0 Then s.Alignment = CType(CInt(al.Value), DataGridViewContentAlignment)
        End Sub
    End Class

    Public Class Appearance
        Inherits AppearanceBase
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The key argument is dropped here, so the appearance is left without a key, whereas the
        ''' Infragistics Appearance(key) constructor keeps the key it is given as the appearance's
        ''' Key.
        ''' </summary>
        Public Sub New(key As String)
        End Sub
    End Class

    ''' <summary>Anything a grid column can take as its drop-down list: a ValueList or an UltraDropDown.</summary>
    Public Interface IValueList
        ''' <summary>The (value, display text) pairs the list offers.</summary>
        Function GetPairs() As List(Of KeyValuePair(Of Object, String))
        ''' <summary>Called when the user picked the given value from the list.</summary>
        Sub OnPicked(value As Object)
    End Interface

    Public Class ValueListItem
        Public Property DataValue As Object
        Private _text As String
        Public Sub New()
        End Sub
        Public Sub New(dataValue As Object, Optional displayText As String = Nothing)
            Me.DataValue = dataValue : _text = displayText
        End Sub
        Public Property DisplayText As String
            Get
                Return If(_text, If(DataValue Is Nothing, "", DataValue.ToString()))
            End Get
            Set(v As String)
                _text = v
            End Set
        End Property
        Public Overrides Function ToString() As String
            Return DisplayText
        End Function
    End Class

    Public Class ValueListItemsCollection
        Inherits System.Collections.ObjectModel.Collection(Of ValueListItem)
        Public Event Changed As EventHandler
        Private ReadOnly _list As ValueList
        Friend Sub New(list As ValueList)
            _list = list
        End Sub
        Public ReadOnly Property ValueList As ValueList
            Get
                Return _list
            End Get
        End Property
        Public Overloads Function Add(dataValue As Object, displayText As String) As ValueListItem
            Dim it As New ValueListItem(dataValue, displayText)
            MyBase.Add(it) : Return it
        End Function
        Public Overloads Function Add(dataValue As Object) As ValueListItem
            If TypeOf dataValue Is ValueListItem Then MyBase.Add(CType(dataValue, ValueListItem)) : Return CType(dataValue, ValueListItem)
            Return Add(dataValue, Nothing)
        End Function
        Public Sub AddRange(items As ValueListItem())
            For Each it In items : MyBase.Add(it) : Next
        End Sub
        ''' <summary>Puts the items again, each through InsertItem, which places it by the list's SortStyle.</summary>
        Friend Sub Sort()
            Dim l = Items.ToList()
            Items.Clear() : For Each i In l : InsertItem(Count, i) : Next
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As ValueListItem)
            If _list IsNot Nothing AndAlso _list.SortStyle <> ValueListSortStyle.None Then ' a sorted list puts the item in its place
                Dim sign As Integer = If(_list.SortStyle = ValueListSortStyle.Descending, -1, 1)
                index = 0
                While index < Count AndAlso sign * StringComparer.CurrentCultureIgnoreCase.Compare(Items(index).DisplayText, item.DisplayText) <= 0
                    index += 1
                End While
            End If
            MyBase.InsertItem(index, item) : RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index) : RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
        Protected Overrides Sub ClearItems()
            MyBase.ClearItems() : RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class ValueList
        Implements IValueList
        Public ReadOnly Property ValueListItems As ValueListItemsCollection
        Public Property Key As String
        Private _sort As ValueListSortStyle
        Public Sub New()
            ValueListItems = New ValueListItemsCollection(Me)
        End Sub
        Public Sub New(key As Integer)
            Me.New()
        End Sub
        Public Property SortStyle As ValueListSortStyle
            Get
                Return _sort
            End Get
            Set(v As ValueListSortStyle)
                _sort = v : ValueListItems.Sort()
            End Set
        End Property
        Public Function GetPairs() As List(Of KeyValuePair(Of Object, String)) Implements IValueList.GetPairs
            Return ValueListItems.Select(Function(i) New KeyValuePair(Of Object, String)(i.DataValue, i.DisplayText)).ToList()
        End Function
        Public Sub OnPicked(value As Object) Implements IValueList.OnPicked
        End Sub
    End Class

    ''' <summary>Named value lists of a grid layout.</summary>
    Public Class ValueListsCollection
        Inherits System.Collections.ObjectModel.KeyedCollection(Of String, ValueList)
        Public Sub New()
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub
        Protected Overrides Function GetKeyForItem(item As ValueList) As String
            Return item.Key
        End Function
        Public Overloads Function Add(key As String) As ValueList
            Dim v As New ValueList() With {.Key = key}
            MyBase.Add(v) : Return v
        End Function
    End Class

    Public NotInheritable Class Office2007ColorTable
        Public Shared Property ColorScheme As Office2007ColorScheme = Office2007ColorScheme.Blue
    End Class

    Public NotInheritable Class Office2003Colors
        Public Shared ReadOnly Property ToolbarGradientLight As Color = Color.FromArgb(227, 239, 255)
    End Class

    Public NotInheritable Class VisualStudio2005ColorTable
        Public Class ColorSet
            Public ReadOnly Property ToolbarGradientLight As Color = Color.FromArgb(250, 249, 245)
            Public ReadOnly Property ToolbarGradientDark As Color = Color.FromArgb(192, 192, 168)
        End Class
        Public Shared ReadOnly Property Colors As New ColorSet()
    End Class

End Namespace
