' Stand-in for Infragistics.Win.UltraWinGrid (grid, drop-down grid, layout, rows, cells, Excel exporter), written from the callers in 003, 004 and 008.
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid
    Public Enum Activation : AllowEdit : NoEdit : End Enum
    Public Enum AllowAddNew : [Default] : Yes : End Enum
    Public Enum AllowColMoving : [Default] : NotAllowed : End Enum
    Public Enum AutoFitStyle : None : ExtendLastColumn : End Enum
    Public Enum CellClickAction : [Default] : Edit : RowSelect : CellSelect : EditAndSelectText : End Enum
    Public Enum ColumnAutoSizeMode : [Default] : AllRowsInBand : End Enum
    Public Enum ColumnStyle : [Default] : CheckBox : DropDownList : Currency : [Date] : DateTime : DateTimeNonNegative : TimeWithSpinButtons : End Enum
    Public Enum EmptyRowStyle : AlignWithDataRows : ExtendFirstCell : HideRowSelector : PrefixWithEmptyCell : End Enum
    Public Enum FilterUIType : [Default] : FilterRow : End Enum
    Public Enum HeaderCheckBoxVisibility : [Default] : Always : WhenUsingCheckEditor : End Enum
    Public Enum HeaderClickAction : [Default] : [Select] : SortSingle : SortMulti : End Enum
    Public Enum PerformAutoSizeType : None : VisibleRows : End Enum
    Public Enum RowConnectorStyle : [Default] : None : End Enum
    Public Enum RowSelectorHeaderStyle : [Default] : SeparateElement : End Enum
    Public Enum RowSizing : [Default] : AutoFree : End Enum
    Public Enum ScrollBounds : ScrollToLastItem : ScrollToFill : End Enum
    Public Enum ScrollStyle : Deferred : Immediate : End Enum
    Public Enum Scrollbars : [Default] : None : Horizontal : Vertical : Both : End Enum
    <Flags> Public Enum SummaryDisplayAreas : [Default] = 0 : None = 1 : InGroupByRows = 32 : End Enum
    Public Enum SummaryPosition : [Default] : Left : Right : End Enum
    Public Enum SummaryType : Average : Minimum : Sum : End Enum
    Public Enum TabNavigation : NextCell : NextControl : End Enum
    Public Enum ViewStyle : SingleBand : MultiBand : End Enum
    Public Enum ViewStyleBand : Vertical : OutlookGroupBy : End Enum
    Public Enum UltraGridAction
        AcceptRowChanges
        AutoFitColumns
        BelowCell
        BelowFromCell
        EnterEditMode
        ExitEditMode
        FirstColInGroup
        FirstRowInBlock
        ToggleCheck
        ToggleFilterRowOff
        Update
    End Enum

    ' ---- event args ----
    Public Class InitializeLayoutEventArgs
        Inherits EventArgs
        Public ReadOnly Property Layout As UltraGridLayout
        Public Sub New(layout As UltraGridLayout)
            Me.Layout = layout
        End Sub
    End Class
    Public Class CellEventArgs
        Inherits EventArgs
        Public ReadOnly Property Cell As UltraGridCell
        Public Sub New(cell As UltraGridCell)
            Me.Cell = cell
        End Sub
    End Class
    Public Class ClickCellEventArgs
        Inherits CellEventArgs
        Public Sub New(cell As UltraGridCell)
            MyBase.New(cell)
        End Sub
    End Class
    Public Class DoubleClickCellEventArgs
        Inherits CellEventArgs
        Public Sub New(cell As UltraGridCell)
            MyBase.New(cell)
        End Sub
    End Class
    Public Class AfterSelectChangeEventArgs
        Inherits EventArgs
    End Class
    Public Class BeforeRowsDeletedEventArgs
        Inherits CancelEventArgs
        Public ReadOnly Property Rows As UltraGridRow()
        Public Property DisplayPromptMsg As Boolean = True
        Public Sub New(rows As UltraGridRow())
            Me.Rows = rows
        End Sub
    End Class
    Public Class RowSelectedEventArgs
        Inherits EventArgs
        Public ReadOnly Property Row As UltraGridRow
        Public Sub New(row As UltraGridRow)
            Me.Row = row
        End Sub
    End Class

    ' ---- layout ----
    Public Class UltraGridOverride
        Public Property ActiveCellAppearance As AppearanceBase = New Appearance()
        Public Property ActiveRowAppearance As AppearanceBase = New Appearance()
        Public Property CardAreaAppearance As AppearanceBase = New Appearance()
        Public Property CellAppearance As AppearanceBase = New Appearance()
        Public Property FilterCellAppearance As AppearanceBase = New Appearance()
        Public Property FilterRowSelectorAppearance As AppearanceBase = New Appearance()
        Public Property GroupByRowAppearance As AppearanceBase = New Appearance()
        Public Property HeaderAppearance As AppearanceBase = New Appearance()
        Public Property HotTrackCellAppearance As AppearanceBase = New Appearance()
        Public Property HotTrackRowAppearance As AppearanceBase = New Appearance()
        Public Property RowAlternateAppearance As AppearanceBase = New Appearance()
        Public Property RowAppearance As AppearanceBase = New Appearance()
        Public Property RowSelectorAppearance As AppearanceBase = New Appearance()
        Public Property RowSelectorHeaderAppearance As AppearanceBase = New Appearance()
        Public Property SelectedRowAppearance As AppearanceBase = New Appearance()
        Public Property SummaryFooterAppearance As AppearanceBase = New Appearance()
        Public Property SummaryValueAppearance As AppearanceBase = New Appearance()
        Public Property TemplateAddRowAppearance As AppearanceBase = New Appearance()
        Public Property AllowAddNew As AllowAddNew
        Public Property AllowColMoving As AllowColMoving
        Public Property AllowDelete As DefaultableBoolean
        Public Property AllowRowFiltering As DefaultableBoolean
        Public Property AllowUpdate As DefaultableBoolean
        Public Property BorderStyleCell As UIElementBorderStyle
        Public Property BorderStyleHeader As UIElementBorderStyle
        Public Property BorderStyleRow As UIElementBorderStyle
        Public Property CellClickAction As CellClickAction
        Public Property CellPadding As Integer
        Public Property ColumnAutoSizeMode As ColumnAutoSizeMode
        Public Property DefaultRowHeight As Integer
        Public Property FilterUIType As FilterUIType
        Public Property HeaderClickAction As HeaderClickAction
        Public Property HeaderStyle As HeaderStyle
        Public Property RowSelectorHeaderStyle As RowSelectorHeaderStyle
        Public Property RowSelectors As DefaultableBoolean
        Public Property RowSizing As RowSizing
        Public Property RowSpacingAfter As Integer
        Public Property SummaryDisplayArea As SummaryDisplayAreas
        Public Property SummaryFooterCaptionVisible As DefaultableBoolean
        Public Property WrapHeaderText As DefaultableBoolean
    End Class

    Public Class EmptyRowSettings
        Public Property ShowEmptyRows As Boolean
        Public Property Style As EmptyRowStyle
    End Class

    Public Class GroupByBox
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property BandLabelAppearance As AppearanceBase = New Appearance()
        Public Property PromptAppearance As AppearanceBase = New Appearance()
        Public Property BorderStyle As UIElementBorderStyle
        Public Property Hidden As Boolean
    End Class

    Public Class HeaderBase
        Friend Col As UltraGridColumn
        Private _caption As String
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property CheckBoxVisibility As HeaderCheckBoxVisibility
        Public Property Caption As String
            Get
                Return If(_caption, If(Col Is Nothing, "", Col.Key))
            End Get
            Set(v As String)
                _caption = v
                If Col IsNot Nothing Then Col.Apply()
            End Set
        End Property
        Public Property VisiblePosition As Integer
            Get
                Dim c = If(Col Is Nothing, Nothing, Col.ViewColumn)
                Return If(c Is Nothing, 0, c.DisplayIndex)
            End Get
            Set(v As Integer)
                Dim c = If(Col Is Nothing, Nothing, Col.ViewColumn)
                If c IsNot Nothing AndAlso v >= 0 AndAlso v < c.DataGridView.Columns.Count Then c.DisplayIndex = v
            End Set
        End Property
    End Class
    Public Class ColumnHeader
        Inherits HeaderBase
    End Class

    Public Class UltraGridColumn
        Friend Band As UltraGridBand
        Friend Prop As PropertyDescriptor
        Private _hidden As Boolean, _width As Integer, _format As String, _activation As Activation, _valueList As IValueList
        Public ReadOnly Property Key As String
        Public ReadOnly Property Header As New ColumnHeader()
        Public Property CellAppearance As AppearanceBase = New Appearance()
        Public Property CellClickAction As CellClickAction
        Public Property Style As ColumnStyle
        Friend Sub New(band As UltraGridBand, p As PropertyDescriptor)
            Me.Band = band : Prop = p : Key = p.Name : Header.Col = Me
        End Sub
        ''' <summary>The grid view column shown for this one, when the view has made it.</summary>
        Friend ReadOnly Property ViewColumn As DataGridViewColumn
            Get
                If Band.Grid Is Nothing Then Return Nothing
                For Each c As DataGridViewColumn In Band.Grid.View.Columns
                    If String.Equals(c.DataPropertyName, Key, StringComparison.OrdinalIgnoreCase) Then Return c
                Next
                Return Nothing
            End Get
        End Property
        Public Property Hidden As Boolean
            Get
                Return _hidden
            End Get
            Set(v As Boolean)
                _hidden = v : Apply()
            End Set
        End Property
        Public Property Width As Integer
            Get
                Dim c = ViewColumn
                Return If(c Is Nothing, If(_width > 0, _width, 100), c.Width)
            End Get
            Set(v As Integer)
                _width = v : Apply()
            End Set
        End Property
        Public Property Format As String
            Get
                Return _format
            End Get
            Set(v As String)
                _format = v : Apply()
            End Set
        End Property
        Public Property CellActivation As Activation
            Get
                Return _activation
            End Get
            Set(v As Activation)
                _activation = v : Apply()
            End Set
        End Property
        ''' <summary>The drop-down list of the column's cells: a ValueList or an UltraDropDown.</summary>
        Public Property ValueList As IValueList
            Get
                Return _valueList
            End Get
            Set(v As IValueList)
                _valueList = v
                If Band.Grid IsNot Nothing Then Band.Grid.View.Invalidate()
            End Set
        End Property
        ''' <summary>Puts the settings onto the view column.</summary>
        Friend Sub Apply()
            Dim c = ViewColumn
            If c Is Nothing Then Return
            If c.Visible = _hidden Then c.Visible = Not _hidden
            If _width > 0 AndAlso c.Width <> _width Then c.Width = _width
            If c.HeaderText <> Header.Caption Then c.HeaderText = Header.Caption
            If _format IsNot Nothing AndAlso c.DefaultCellStyle.Format <> _format Then c.DefaultCellStyle.Format = _format
            Dim ro = _activation = Activation.NoEdit
            If c.ReadOnly <> ro AndAlso Not c.DataGridView.ReadOnly Then c.ReadOnly = ro
        End Sub
        Public Overrides Function ToString() As String
            Return Key
        End Function
    End Class

    Public Class ColumnsCollection
        Inherits System.Collections.ObjectModel.Collection(Of UltraGridColumn)
        Default Public Overloads ReadOnly Property Item(key As String) As UltraGridColumn
            Get
                For Each c In Me
                    If String.Equals(c.Key, key, StringComparison.OrdinalIgnoreCase) Then Return c
                Next
                Throw New ArgumentException("Key not found: " & key, NameOf(key))
            End Get
        End Property
    End Class

    Public Class SummarySettings
        Public Property SummaryType As SummaryType
        Public Property SourceColumn As UltraGridColumn
        Public Property SummaryPosition As SummaryPosition
        Public Property SummaryDisplayArea As SummaryDisplayAreas
    End Class

    Public Class SummarySettingsCollection
        Inherits System.Collections.ObjectModel.Collection(Of SummarySettings)
        ''' <summary>
        ''' This stub keeps only the summary type, source column and position; the formula and the
        ''' position column are ignored and no display area is set, unlike Infragistics, which
        ''' stores the position column to place the summary under it and uses the formula for
        ''' formula summaries.
        ''' </summary>
        Public Overloads Function Add(type As SummaryType, formula As Object, column As UltraGridColumn, position As SummaryPosition, positionColumn As UltraGridColumn) As SummarySettings
            Dim s As New SummarySettings() With {.SummaryType = type, .SourceColumn = column, .SummaryPosition = position}
            Add(s) : Return s
        End Function
    End Class

    Public Class UltraGridBand
        Friend Grid As UltraGridBase
        Public ReadOnly Property Key As String
        Public ReadOnly Property Columns As New ColumnsCollection()
        Public Property Override As New UltraGridOverride()
        Public ReadOnly Property Header As New HeaderBase()
        Public Property HeaderVisible As Boolean
        Public Property ColHeaderLines As Integer = 1
        Public ReadOnly Property Summaries As New SummarySettingsCollection()
        ''' <summary>
        ''' The parent column argument is ignored, so every band here is a root band with no parent.
        ''' </summary>
        Public Sub New(key As String, parentColumn As Integer)
            Me.Key = key
        End Sub
    End Class

    Public Class BandsCollection
        Inherits System.Collections.ObjectModel.Collection(Of UltraGridBand)
    End Class

    Public Class BandsSerializer
        Private ReadOnly _layout As UltraGridLayout
        Friend Sub New(layout As UltraGridLayout)
            _layout = layout
        End Sub
        ''' <summary>Takes the designer's band settings (caption, header) into band 0.</summary>
        Public Sub Add(band As UltraGridBand)
            Dim b = _layout.Bands(0)
            ' Here Add does not add a band; it only copies the caption and header visibility onto
            ' band 0. Infragistics instead adds the band to the layout's serialized bands
            ' collection.
            b.Header.Caption = band.Header.Caption : b.HeaderVisible = band.HeaderVisible
        End Sub
    End Class

    Public Class UltraGridLayout
        Friend ReadOnly Grid As UltraGridBase
        Public ReadOnly Property Bands As New BandsCollection()
        Public ReadOnly Property BandsSerializer As BandsSerializer
        Public ReadOnly Property ValueLists As New ValueListsCollection()
        Public Property Override As New UltraGridOverride()
        Public Property Appearance As AppearanceBase = New Appearance()
        Public ReadOnly Property EmptyRowSettings As New EmptyRowSettings()
        Public ReadOnly Property GroupByBox As New GroupByBox()
        Public Property AutoFitStyle As AutoFitStyle
        Public Property BorderStyle As UIElementBorderStyle
        Public Property CaptionVisible As DefaultableBoolean
        Public Property MaxColScrollRegions As Integer
        Public Property MaxRowScrollRegions As Integer
        Public Property RowConnectorStyle As RowConnectorStyle
        Public Property ScrollBounds As ScrollBounds
        Public Property ScrollStyle As ScrollStyle
        Public Property Scrollbars As Scrollbars
        Public Property TabNavigation As TabNavigation
        Public Property ViewStyle As ViewStyle
        Public Property ViewStyleBand As ViewStyleBand
        Friend Sub New(grid As UltraGridBase)
            Me.Grid = grid : BandsSerializer = New BandsSerializer(Me)
            Bands.Add(New UltraGridBand("", -1) With {.Grid = grid})
        End Sub
        Public ReadOnly Property Rows As RowsCollection
            Get
                Return Grid.Rows
            End Get
        End Property
        ''' <summary>Back to the default settings, with the columns taken anew from the data source.</summary>
        Public Sub Reset()
            Override = New UltraGridOverride() : Appearance = New Appearance()
            Bands(0).Override = New UltraGridOverride() : Bands(0).Summaries.Clear()
            AutoFitStyle = 0 : BorderStyle = 0 : CaptionVisible = 0 : Scrollbars = 0
            Grid.BuildColumns()
        End Sub
        ''' <summary>
        ''' Both arguments are ignored, and the columns are always sized to the cells currently
        ''' displayed. In Infragistics, the auto-size type chooses which rows are measured, and None
        ''' measures none.
        ''' </summary>
        Public Sub PerformAutoResizeColumns(sameSize As Boolean, type As PerformAutoSizeType)
            Grid.View.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.DisplayedCells)
        End Sub
        ''' <summary>The band's setting where it has one, else the layout's.</summary>
        Friend Function Resolve(Of T)(f As Func(Of UltraGridOverride, T)) As T
            Dim v = f(Bands(0).Override)
            Return If(Convert.ToInt32(v) <> 0, v, f(Override))
        End Function
        Friend Function ResolveApp(f As Func(Of UltraGridOverride, AppearanceBase), s As DataGridViewCellStyle) As Boolean
            f(Override).ApplyTo(s) : f(Bands(0).Override).ApplyTo(s) : Return True
        End Function
    End Class

    ' ---- rows and cells ----
    Public Class UltraGridCell
        Public ReadOnly Property Row As UltraGridRow
        Public ReadOnly Property Column As UltraGridColumn
        Public Property Appearance As AppearanceBase = New Appearance()
        Friend Original As Object
        Friend Sub New(row As UltraGridRow, col As UltraGridColumn)
            Me.Row = row : Column = col
        End Sub
        Public Property Value As Object
            Get
                Return Column.Prop.GetValue(Row.ListObject)
            End Get
            Set(v As Object)
                Dim t = Column.Prop.PropertyType
                If v Is Nothing OrElse v Is DBNull.Value Then
                    v = If(TypeOf Row.ListObject Is DataRowView, DBNull.Value, Nothing)
                ElseIf Not t.IsInstanceOfType(v) Then
                    Dim nt = If(Nullable.GetUnderlyingType(t), t)
                    Try
                        v = Convert.ChangeType(v, nt)
                    Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException
                    End Try
                End If
                Column.Prop.SetValue(Row.ListObject, v)
                Row.Invalidate()
            End Set
        End Property
        ''' <summary>The value as shown: the value list's text, or the value in the column's format.</summary>
        Public ReadOnly Property Text As String
            Get
                Return Row.Grid.FormatValue(Column, Value)
            End Get
        End Property
        Public Sub Activate()
            Row.Grid.ActivateCell(Row.Index, Column)
        End Sub
        Public Property Selected As Boolean
            Get
                Dim c = ViewCell()
                Return c IsNot Nothing AndAlso c.Selected
            End Get
            Set(v As Boolean)
                Dim c = ViewCell()
                If c IsNot Nothing Then c.Selected = v
            End Set
        End Property
        Public ReadOnly Property IsInEditMode As Boolean
            Get
                Dim c = ViewCell()
                Return c IsNot Nothing AndAlso c.IsInEditMode
            End Get
        End Property
        ''' <summary>Puts back the value the cell had before the last edit.</summary>
        Public Sub CancelUpdate()
            Dim v = ViewCell()
            If v IsNot Nothing AndAlso v.IsInEditMode Then v.DataGridView.CancelEdit() : v.DataGridView.EndEdit()
            If Original IsNot Nothing Then Value = Original : Original = Nothing
        End Sub
        Friend Function ViewCell() As DataGridViewCell
            Dim vc = Column.ViewColumn, i = Row.Index
            If vc Is Nothing OrElse i < 0 OrElse i >= vc.DataGridView.Rows.Count Then Return Nothing
            Return vc.DataGridView.Rows(i).Cells(vc.Index)
        End Function
    End Class

    Public Class CellsCollection
        Implements IEnumerable(Of UltraGridCell)
        Private ReadOnly _row As UltraGridRow
        Private ReadOnly _cells As New Dictionary(Of UltraGridColumn, UltraGridCell)
        Friend Sub New(row As UltraGridRow)
            _row = row
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As UltraGridCell
            Get
                Return Cell(_row.Grid.Band.Columns(index))
            End Get
        End Property
        Default Public ReadOnly Property Item(key As String) As UltraGridCell
            Get
                Return Cell(_row.Grid.Band.Columns(key))
            End Get
        End Property
        Default Public ReadOnly Property Item(column As UltraGridColumn) As UltraGridCell
            Get
                Return Cell(column)
            End Get
        End Property
        Private Function Cell(c As UltraGridColumn) As UltraGridCell
            Dim x As UltraGridCell = Nothing
            If Not _cells.TryGetValue(c, x) Then x = New UltraGridCell(_row, c) : _cells(c) = x
            Return x
        End Function
        Public Function GetEnumerator() As IEnumerator(Of UltraGridCell) Implements IEnumerable(Of UltraGridCell).GetEnumerator
            Return _row.Grid.Band.Columns.Select(Function(c) Cell(c)).GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class UIElement
        Private ReadOnly _row As UltraGridRow
        Friend Sub New(row As UltraGridRow)
            _row = row
        End Sub
        ''' <summary>
        ''' The recursive flag is ignored, and the whole row is repainted rather than only this
        ''' element's area.
        ''' </summary>
        Public Sub Invalidate(recursive As Boolean)
            _row.Invalidate()
        End Sub
    End Class

    Public Class UltraGridRow
        Friend ReadOnly Grid As UltraGridBase
        Public ReadOnly Property ListObject As Object
        Public ReadOnly Property Cells As CellsCollection
        Public Property Activation As Activation
        Public Property Appearance As AppearanceBase = New Appearance()
        Friend Sub New(grid As UltraGridBase, item As Object)
            Me.Grid = grid : ListObject = item : Cells = New CellsCollection(Me)
        End Sub
        Public ReadOnly Property Index As Integer
            Get
                Return Grid.IndexOfItem(ListObject)
            End Get
        End Property
        Public Function GetCellValue(column As Object) As Object
            Return If(TypeOf column Is UltraGridColumn, Cells(CType(column, UltraGridColumn)), Cells(CStr(column))).Value
        End Function
        Public Sub Activate()
            Grid.ActivateCell(Index, Nothing)
        End Sub
        Public Property Selected As Boolean
            Get
                Dim r = ViewRow()
                Return r IsNot Nothing AndAlso r.Selected
            End Get
            Set(v As Boolean)
                Dim r = ViewRow()
                If r IsNot Nothing Then r.Selected = v
            End Set
        End Property
        Public Property Height As Integer
            Get
                Dim r = ViewRow()
                Return If(r Is Nothing, Grid.RowHeight, r.Height)
            End Get
            Set(v As Integer)
                Dim r = ViewRow()
                If r IsNot Nothing Then r.Height = v
            End Set
        End Property
        Public Function GetUIElement() As UIElement
            Return New UIElement(Me)
        End Function
        Friend Function ViewRow() As DataGridViewRow
            Dim i = Index
            Return If(i >= 0 AndAlso i < Grid.View.Rows.Count, Grid.View.Rows(i), Nothing)
        End Function
        Friend Sub Invalidate()
            Dim i = Index
            If i >= 0 AndAlso i < Grid.View.Rows.Count Then Grid.View.InvalidateRow(i)
        End Sub
    End Class

    Public Class SummaryValue
        Private ReadOnly _rows As RowsCollection, _s As SummarySettings
        Friend Sub New(rows As RowsCollection, s As SummarySettings)
            _rows = rows : _s = s
        End Sub
        ''' <summary>The summary computed over the rows' values of the source column.</summary>
        Public ReadOnly Property Value As Object
            Get
                Dim vals = _rows.Select(Function(r) r.Cells(_s.SourceColumn).Value).Where(Function(v) v IsNot Nothing AndAlso Not IsDBNull(v)).ToList()
                Select Case _s.SummaryType
                    Case SummaryType.Sum : Return vals.Sum(Function(v) Convert.ToDecimal(v))
                    ' Only Sum and Minimum are computed. Average, and any other type, falls
                    ' through to DBNull, unlike Infragistics, which computes the average. A Sum
                    ' over no non-null values gives a decimal 0.
                    Case SummaryType.Minimum : Return If(vals.Count = 0, DBNull.Value, vals.Min())
                End Select
                Return DBNull.Value
            End Get
        End Property
    End Class

    Public Class SummaryValuesCollection
        Private ReadOnly _rows As RowsCollection
        Friend Sub New(rows As RowsCollection)
            _rows = rows
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As SummaryValue
            Get
                Return New SummaryValue(_rows, _rows.Grid.Band.Summaries(index))
            End Get
        End Property
    End Class

    ''' <summary>The filter row: a one-row strip above the grid whose typed texts filter the rows (those starting with the text).</summary>
    Public Class UltraGridFilterRow
        Private ReadOnly _grid As UltraGridBase
        Friend Sub New(grid As UltraGridBase)
            _grid = grid
        End Sub
        Public ReadOnly Property Activated As Boolean
            Get
                Return _grid.FilterActive
            End Get
        End Property
        Public Sub Activate()
            _grid.ActivateFilter(Nothing)
        End Sub
        Public ReadOnly Property Cells As FilterCellsCollection
            Get
                Return New FilterCellsCollection(_grid)
            End Get
        End Property
    End Class
    Public Class FilterCellsCollection
        Private ReadOnly _grid As UltraGridBase
        Friend Sub New(grid As UltraGridBase)
            _grid = grid
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As UltraGridFilterCell
            Get
                Return New UltraGridFilterCell(_grid, _grid.Band.Columns(index))
            End Get
        End Property
    End Class
    Public Class UltraGridFilterCell
        Private ReadOnly _grid As UltraGridBase, _col As UltraGridColumn
        Friend Sub New(grid As UltraGridBase, col As UltraGridColumn)
            _grid = grid : _col = col
        End Sub
        Public Sub Activate()
            _grid.ActivateFilter(_col)
        End Sub
    End Class

    Public Class RowsCollection
        Implements IEnumerable(Of UltraGridRow)
        Friend ReadOnly Grid As UltraGridBase
        Public ReadOnly Property FilterRow As UltraGridFilterRow
        Public ReadOnly Property SummaryValues As SummaryValuesCollection
        Friend Sub New(grid As UltraGridBase)
            Me.Grid = grid : FilterRow = New UltraGridFilterRow(grid) : SummaryValues = New SummaryValuesCollection(Me)
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return If(Grid.List Is Nothing, 0, Grid.List.Count)
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As UltraGridRow
            Get
                If index < 0 OrElse index >= Count Then Throw New ArgumentOutOfRangeException(NameOf(index))
                Return Grid.RowFor(Grid.List(index))
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of UltraGridRow) Implements IEnumerable(Of UltraGridRow).GetEnumerator
            Return Enumerable.Range(0, Count).Select(Function(i) Item(i)).ToList().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>The data grid view the Ultra grids show their rows in.</summary>
    Friend Class GridView
        Inherits DataGridView
        Friend Owner As UltraGridBase
        Public Sub New()
            DoubleBuffered = True
            AllowUserToAddRows = False : AllowUserToDeleteRows = False : AllowUserToResizeRows = True
            EnableHeadersVisualStyles = False : BackgroundColor = SystemColors.Window
            EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2 : Dock = DockStyle.Fill
        End Sub
        Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
            If (keyData And Keys.KeyCode) = Keys.Enter AndAlso Owner IsNot Nothing Then
                Dim e As New KeyEventArgs(keyData)
                Owner.RaiseKey(e, True)
                If e.Handled Then Return True
            End If
            Return MyBase.ProcessDialogKey(keyData)
        End Function
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            If Owner IsNot Nothing Then Owner.SyncLayout()
            MyBase.OnPaint(e)
        End Sub
    End Class

    ''' <summary>What the grid and the drop-down grid share: binding, layout, rows and the view that shows them.</summary>
    Public MustInherit Class UltraGridBase
        Inherits Control
        Implements ISupportInitialize
        Friend ReadOnly View As New GridView()
        Friend List As BindingSource
        Private _src As Object, _rows As RowsCollection, _rowMap As New Dictionary(Of Object, UltraGridRow)
        Friend Binding As Boolean
        Public ReadOnly Property DisplayLayout As UltraGridLayout
        Public Property UseOsThemes As DefaultableBoolean
        Public Property UseFlatMode As DefaultableBoolean
        Public Property UseAppStyling As Boolean = True

        Public Sub New()
            View.Owner = Me
            DisplayLayout = New UltraGridLayout(Me)
            _rows = New RowsCollection(Me)
            Controls.Add(View)
            AddHandler View.CellFormatting, AddressOf FormatCell
            AddHandler View.DataBindingComplete, Sub() ApplyColumns()
            AddHandler View.DataError, Sub(s, e) e.ThrowException = False
        End Sub

        Public ReadOnly Property Rows As RowsCollection
            Get
                Return _rows
            End Get
        End Property
        Friend ReadOnly Property Band As UltraGridBand
            Get
                Return DisplayLayout.Bands(0)
            End Get
        End Property

        ''' <summary>A DataTable, DataView, DataSet or a list of objects.</summary>
        Public Property DataSource As Object
            Get
                Return _src
            End Get
            Set(v As Object)
                _src = v : DataBind()
            End Set
        End Property
        Public Property DataMember As String = ""

        Public Sub DataBind()
            Binding = True
            Try
                _rowMap.Clear()
                Dim src = _src
                ' Only one table of a DataSet is bound, the named one or else the first. Its
                ' relations give no child bands, unlike UltraGrid, which shows related tables as
                ' child bands.
                If TypeOf src Is DataSet Then src = If(DataMember <> "", CType(src, DataSet).Tables(DataMember), CType(src, DataSet).Tables(0))
                If TypeOf src Is DataTable Then src = New DataView(CType(src, DataTable))
                If BindingContext Is Nothing Then BindingContext = New BindingContext()
                If src Is Nothing Then
                    List = Nothing : View.DataSource = Nothing
                Else
                    List = New BindingSource(src, "")
                    View.AutoGenerateColumns = True
                    View.DataSource = List
                End If
                BuildColumns()
            Finally
                Binding = False
            End Try
            OnBound()
        End Sub
        ''' <summary>Raised once the grid is bound (InitializeLayout for the grid).</summary>
        Protected Overridable Sub OnBound()
        End Sub

        ''' <summary>Band 0's columns, one a property of the bound items.</summary>
        Friend Sub BuildColumns()
            Band.Columns.Clear()
            If List Is Nothing Then Return
            For Each p As PropertyDescriptor In List.GetItemProperties(Nothing)
                Band.Columns.Add(New UltraGridColumn(Band, p))
            Next
            ApplyColumns()
        End Sub
        Friend Sub ApplyColumns()
            For Each c In Band.Columns : c.Apply() : Next
            SyncLayout()
        End Sub

        Friend Function RowFor(item As Object) As UltraGridRow
            Dim r As UltraGridRow = Nothing
            If Not _rowMap.TryGetValue(KeyOf(item), r) Then r = New UltraGridRow(Me, item) : _rowMap(KeyOf(item)) = r
            Return r
        End Function
        ''' <summary>What identifies a bound item: its DataRow for a row view (views of one row may be different objects).</summary>
        Private Shared Function KeyOf(item As Object) As Object
            Return If(TypeOf item Is DataRowView, CType(item, DataRowView).Row, item)
        End Function
        Friend Function IndexOfItem(item As Object) As Integer
            If List Is Nothing Then Return -1
            Dim k = KeyOf(item)
            For i = 0 To List.Count - 1
                If Object.Equals(KeyOf(List(i)), k) Then Return i
            Next
            Return -1
        End Function
        Friend Function ColumnFor(viewColumnIndex As Integer) As UltraGridColumn
            If viewColumnIndex < 0 OrElse viewColumnIndex >= View.Columns.Count Then Return Nothing
            Dim name = View.Columns(viewColumnIndex).DataPropertyName
            Return Band.Columns.FirstOrDefault(Function(c) String.Equals(c.Key, name, StringComparison.OrdinalIgnoreCase))
        End Function
        Friend Function CellAt(row As Integer, col As Integer) As UltraGridCell
            If row < 0 OrElse row >= _rows.Count Then Return Nothing
            Dim c = ColumnFor(col)
            Return If(c Is Nothing, Nothing, _rows(row).Cells(c))
        End Function
        Friend ReadOnly Property RowHeight As Integer
            Get
                Dim h = DisplayLayout.Resolve(Function(o) o.DefaultRowHeight)
                Return If(h > 0, h, View.RowTemplate.Height)
            End Get
        End Property

        Friend Function FormatValue(col As UltraGridColumn, v As Object) As String
            If v Is Nothing OrElse IsDBNull(v) Then Return ""
            If col.ValueList IsNot Nothing Then
                For Each p In col.ValueList.GetPairs()
                    If Object.Equals(p.Key, v) OrElse (p.Key IsNot Nothing AndAlso p.Key.ToString() = v.ToString()) Then Return p.Value
                Next
            End If
            If Not String.IsNullOrEmpty(col.Format) AndAlso TypeOf v Is IFormattable Then Return CType(v, IFormattable).ToString(col.Format, Nothing)
            Return v.ToString()
        End Function

        ''' <summary>Makes the row (and the column's cell, or the first shown cell) the active one.</summary>
        Friend Overridable Sub ActivateCell(row As Integer, col As UltraGridColumn)
            If row < 0 OrElse row >= View.Rows.Count Then Return
            Dim vc = If(col Is Nothing, Nothing, col.ViewColumn)
            If vc Is Nothing OrElse Not vc.Visible Then vc = FirstVisible(View)
            If vc Is Nothing Then Return
            Try
                View.CurrentCell = View.Rows(row).Cells(vc.Index)
            Catch ex As InvalidOperationException
            End Try
        End Sub
        Friend Shared Function FirstVisible(v As DataGridView) As DataGridViewColumn
            Return v.Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).FirstOrDefault()
        End Function
        Friend Overridable ReadOnly Property FilterActive As Boolean
            Get
                Return False
            End Get
        End Property
        Friend Overridable Sub ActivateFilter(col As UltraGridColumn)
        End Sub
        Friend Overridable Sub RaiseKey(e As KeyEventArgs, down As Boolean)
            If down Then OnKeyDown(e) Else OnKeyUp(e)
        End Sub

        ''' <summary>Puts the layout's settings onto the view (called when bound and before each paint).</summary>
        Friend Overridable Sub SyncLayout()
            Dim L = DisplayLayout
            Dim rs = L.Resolve(Function(o) o.RowSelectors) <> DefaultableBoolean.False
            If View.RowHeadersVisible <> rs Then View.RowHeadersVisible = rs
            Dim h = RowHeight
            If View.RowTemplate.Height <> h AndAlso h > 0 Then View.RowTemplate.Height = h : For Each r As DataGridViewRow In View.Rows : r.Height = h : Next
            Dim sb = L.Scrollbars
            Dim want = If(sb = Scrollbars.None, System.Windows.Forms.ScrollBars.None, If(sb = Scrollbars.Horizontal, System.Windows.Forms.ScrollBars.Horizontal, If(sb = Scrollbars.Vertical, System.Windows.Forms.ScrollBars.Vertical, System.Windows.Forms.ScrollBars.Both)))
            If View.ScrollBars <> want Then View.ScrollBars = want
            Dim sm = If(L.Resolve(Function(o) o.CellClickAction) = CellClickAction.RowSelect, DataGridViewSelectionMode.FullRowSelect, DataGridViewSelectionMode.RowHeaderSelect)
            If View.SelectionMode <> sm Then View.SelectionMode = sm
            Dim bs = ToBorder(L.BorderStyle)
            If View.BorderStyle <> bs AndAlso L.BorderStyle <> 0 Then View.BorderStyle = bs
            Dim ro = L.Resolve(Function(o) o.AllowUpdate) = DefaultableBoolean.False
            If View.ReadOnly <> ro Then View.ReadOnly = ro : ApplyReadOnlyColumns()
            If Not L.Appearance.BackColor.IsEmpty AndAlso L.Appearance.BackColor.A = 255 Then View.BackgroundColor = L.Appearance.BackColor
            Dim sel = L.Resolve(Function(o) If(o.SelectedRowAppearance.BackColor.IsEmpty, 0, 1))
            Dim sa = If(Band.Override.SelectedRowAppearance.BackColor.IsEmpty, L.Override.SelectedRowAppearance, Band.Override.SelectedRowAppearance)
            If Not sa.BackColor.IsEmpty AndAlso View.DefaultCellStyle.SelectionBackColor <> sa.BackColor Then View.DefaultCellStyle.SelectionBackColor = sa.BackColor
            If Not sa.ForeColor.IsEmpty AndAlso View.DefaultCellStyle.SelectionForeColor <> sa.ForeColor Then View.DefaultCellStyle.SelectionForeColor = sa.ForeColor
            Dim hs As New DataGridViewCellStyle(View.ColumnHeadersDefaultCellStyle)
            L.ResolveApp(Function(o) o.HeaderAppearance, hs)
            If hs.BackColor <> View.ColumnHeadersDefaultCellStyle.BackColor OrElse Not Equals(hs.Font, View.ColumnHeadersDefaultCellStyle.Font) Then View.ColumnHeadersDefaultCellStyle = hs
            Dim alt = If(Band.Override.RowAlternateAppearance.BackColor.IsEmpty, L.Override.RowAlternateAppearance, Band.Override.RowAlternateAppearance)
            If Not alt.BackColor.IsEmpty AndAlso View.AlternatingRowsDefaultCellStyle.BackColor <> alt.BackColor Then View.AlternatingRowsDefaultCellStyle.BackColor = alt.BackColor
            Dim vis = View.Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).LastOrDefault()
            For Each c As DataGridViewColumn In View.Columns
                Dim m = If((L.AutoFitStyle = AutoFitStyle.ExtendLastColumn AndAlso c Is vis), DataGridViewAutoSizeColumnMode.Fill, DataGridViewAutoSizeColumnMode.NotSet)
                If c.AutoSizeMode <> m AndAlso c.Visible Then c.AutoSizeMode = m
                Dim so = If(L.Resolve(Function(o) o.HeaderClickAction) = HeaderClickAction.Select, DataGridViewColumnSortMode.NotSortable, DataGridViewColumnSortMode.Automatic)
                If c.SortMode <> so AndAlso Not TypeOf c Is DataGridViewCheckBoxColumn Then c.SortMode = so
            Next
        End Sub
        Private Sub ApplyReadOnlyColumns()
            For Each c In Band.Columns : c.Apply() : Next
        End Sub

        ''' <summary>Cell looks: layout, band, column, row and cell appearances in that order, the column's format and value list texts.</summary>
        Private Sub FormatCell(sender As Object, e As DataGridViewCellFormattingEventArgs)
            If e.RowIndex < 0 OrElse e.RowIndex >= _rows.Count Then Return
            Dim col = ColumnFor(e.ColumnIndex)
            If col Is Nothing Then Return
            Dim row = _rows(e.RowIndex)
            DisplayLayout.ResolveApp(Function(o) o.RowAppearance, e.CellStyle)
            DisplayLayout.ResolveApp(Function(o) o.CellAppearance, e.CellStyle)
            col.CellAppearance.ApplyTo(e.CellStyle) : row.Appearance.ApplyTo(e.CellStyle) : row.Cells(col).Appearance.ApplyTo(e.CellStyle)
            If col.ValueList IsNot Nothing AndAlso Not TypeOf View.Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn Then
                e.Value = FormatValue(col, e.Value) : e.FormattingApplied = True
            End If
        End Sub

        Protected Overrides Sub OnContextMenuChanged(e As EventArgs)
            MyBase.OnContextMenuChanged(e)
            View.ContextMenu = ContextMenu
        End Sub
        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            View.Focus()
        End Sub
        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(v As String)
                MyBase.Text = v
            End Set
        End Property
        ''' <summary>
        ''' BeginInit and EndInit do nothing here. Settings made between them take effect at once
        ''' rather than being deferred until EndInit.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>The data grid: shows its DataSource, edits values back into it and raises the events the forms handle.</summary>
    Public Class UltraGrid
        Inherits UltraGridBase
        Public Event InitializeLayout As EventHandler(Of InitializeLayoutEventArgs)
        Public Event ClickCell As EventHandler(Of ClickCellEventArgs)
        Public Event DoubleClickCell As EventHandler(Of DoubleClickCellEventArgs)
        Public Event AfterCellListCloseUp As EventHandler(Of CellEventArgs)
        Public Event AfterSelectChange As EventHandler(Of AfterSelectChangeEventArgs)
        Public Event BeforeRowsDeleted As EventHandler(Of BeforeRowsDeletedEventArgs)
        Public Event AfterExitEditMode As EventHandler
        Private ReadOnly _caption As New Label() With {.Dock = DockStyle.Top, .Height = 20, .Visible = False, .TextAlign = ContentAlignment.MiddleLeft, .BackColor = SystemColors.ActiveCaption}
        Private _filter As DataGridView, _filterFocused As Boolean, _list As ComboBox

        Public Sub New()
            Controls.Add(_caption)
            AddHandler View.CellClick, AddressOf ViewCellClick
            AddHandler View.CellDoubleClick, Sub(s, e)
                                                 Dim c = CellAt(e.RowIndex, e.ColumnIndex)
                                                 If c IsNot Nothing Then RaiseEvent DoubleClickCell(Me, New DoubleClickCellEventArgs(c))
                                             End Sub
            AddHandler View.SelectionChanged, Sub()
                                                  If Not Binding Then RaiseEvent AfterSelectChange(Me, New AfterSelectChangeEventArgs())
                                              End Sub
            AddHandler View.CellBeginEdit, AddressOf ViewBeginEdit
            AddHandler View.CellEndEdit, Sub() RaiseEvent AfterExitEditMode(Me, EventArgs.Empty)
            AddHandler View.KeyDown, Sub(s, e) ViewKey(e)
            AddHandler View.KeyUp, Sub(s, e) OnKeyUp(e)
            AddHandler View.KeyPress, Sub(s, e) OnKeyPress(e)
            AddHandler View.Enter, Sub() _filterFocused = False
            AddHandler View.CellPainting, AddressOf PaintCheck
            AddHandler View.CurrentCellDirtyStateChanged, Sub()
                                                              If TypeOf View.CurrentCell Is DataGridViewCheckBoxCell Then View.CommitEdit(DataGridViewDataErrorContexts.Commit)
                                                          End Sub
            AddHandler View.EditingControlShowing, Sub(s, e)
                                                       RemoveHandler e.Control.KeyDown, AddressOf EditKeyDown
                                                       AddHandler e.Control.KeyDown, AddressOf EditKeyDown
                                                   End Sub
        End Sub
        Private Sub EditKeyDown(s As Object, e As KeyEventArgs)
            OnKeyDown(e)
        End Sub

        Protected Overrides Sub OnBound()
            RaiseEvent InitializeLayout(Me, New InitializeLayoutEventArgs(DisplayLayout))
            ApplyColumns()
        End Sub

        Public Property ActiveRow As UltraGridRow
            Get
                Dim r = View.CurrentCellAddress.Y
                Return If(r >= 0 AndAlso r < Rows.Count, Rows(r), Nothing)
            End Get
            Set(v As UltraGridRow)
                If v IsNot Nothing Then v.Activate()
            End Set
        End Property
        Public Property ActiveCell As UltraGridCell
            Get
                Dim p = View.CurrentCellAddress
                Return CellAt(p.Y, p.X)
            End Get
            Set(v As UltraGridCell)
                If v IsNot Nothing Then v.Activate()
            End Set
        End Property
        Public Sub UpdateData()
            View.EndEdit()
            If List IsNot Nothing Then List.EndEdit()
        End Sub

        Friend Overrides Sub ActivateCell(row As Integer, col As UltraGridColumn)
            If _filter IsNot Nothing AndAlso _filter.ContainsFocus Then View.Focus()
            _filterFocused = False
            MyBase.ActivateCell(row, col)
        End Sub

        ''' <summary>Carries out a keyboard-style action; returns whether it did anything.</summary>
        Public Function PerformAction(action As UltraGridAction, Optional shift As Boolean = False, Optional ctrl As Boolean = False) As Boolean
            Dim p = View.CurrentCellAddress
            ' Only the actions listed below are carried out. Any other UltraGridAction, such as
            ' the cell-to-cell moves Infragistics supports, returns False and does nothing.
            Select Case action
                Case UltraGridAction.ExitEditMode : Return View.EndEdit()
                Case UltraGridAction.EnterEditMode : Return View.BeginEdit(True)
                Case UltraGridAction.Update, UltraGridAction.AcceptRowChanges : UpdateData() : Return True
                Case UltraGridAction.AutoFitColumns : View.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells) : Return True
                Case UltraGridAction.FirstRowInBlock
                    If Rows.Count = 0 Then Return False
                    ActivateCell(0, ColumnFor(Math.Max(0, p.X))) : Return True
                Case UltraGridAction.BelowCell, UltraGridAction.BelowFromCell
                    If _filterFocused OrElse (_filter IsNot Nothing AndAlso _filter.ContainsFocus) Then
                        Dim fc = If(_filter.CurrentCell Is Nothing, Nothing, Band.Columns.FirstOrDefault(Function(c) c.Key = _filter.CurrentCell.OwningColumn.Name))
                        If Rows.Count = 0 Then Return False
                        ActivateCell(0, fc) : Return True
                    End If
                    If p.Y + 1 >= Rows.Count Then Return False
                    ActivateCell(p.Y + 1, ColumnFor(p.X)) : Return True
                Case UltraGridAction.FirstColInGroup
                    If p.Y < 0 Then Return False
                    ActivateCell(p.Y, Nothing) : Return True
                Case UltraGridAction.ToggleFilterRowOff
                    If Not FilterActive Then Return False
                    _filterFocused = False : View.Focus() : Return True
                Case UltraGridAction.ToggleCheck
                    Dim c = ActiveCell
                    If c Is Nothing OrElse Not c.IsInEditMode OrElse Not CanEdit(c) Then Return False
                    c.Value = Toggle(c.Value) : Return True
            End Select
            Return False
        End Function
        Private Shared Function Toggle(v As Object) As Object
            If TypeOf v Is Boolean Then Return Not CBool(v)
            If v Is Nothing OrElse IsDBNull(v) Then Return 1
            Return If(IsChecked(v), 0, 1)
        End Function
        Private Shared Function IsChecked(v As Object) As Boolean
            If v Is Nothing OrElse IsDBNull(v) Then Return False
            If TypeOf v Is Boolean Then Return CBool(v)
            Dim d As Double
            Return (Double.TryParse(v.ToString(), d) AndAlso d <> 0) OrElse String.Equals(v.ToString(), "True", StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>Whether the cell may be edited: the grid and band allow updates, and neither the column nor the row is set to NoEdit or Disabled.</summary>
        Private Function CanEdit(c As UltraGridCell) As Boolean
            If DisplayLayout.Resolve(Function(o) o.AllowUpdate) = DefaultableBoolean.False Then Return False
            If c.Column.CellActivation >= Activation.NoEdit OrElse c.Row.Activation >= Activation.NoEdit Then Return False
            Return True
        End Function
        Private Function ClickAction(c As UltraGridColumn) As CellClickAction
            Return If(c.CellClickAction <> 0, c.CellClickAction, DisplayLayout.Resolve(Function(o) o.CellClickAction))
        End Function

        Private Sub ViewCellClick(sender As Object, e As DataGridViewCellEventArgs)
            Dim c = CellAt(e.RowIndex, e.ColumnIndex)
            If c Is Nothing Then Return
            _filterFocused = False
            RaiseEvent ClickCell(Me, New ClickCellEventArgs(c))
            If c.Column.Style = ColumnStyle.CheckBox AndAlso Not TypeOf View.Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn Then
                If CanEdit(c) Then c.Value = Toggle(c.Value)
                Return
            End If
            Dim a = ClickAction(c.Column)
            If (a = CellClickAction.Default OrElse a = CellClickAction.Edit OrElse a = CellClickAction.EditAndSelectText) AndAlso CanEdit(c) Then View.BeginEdit(a = CellClickAction.EditAndSelectText)
        End Sub

        Private Sub ViewBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
            Dim c = CellAt(e.RowIndex, e.ColumnIndex)
            If c Is Nothing Then Return
            If Not CanEdit(c) Then e.Cancel = True : Return
            ' A check box column drawn over a text column is toggled by the click alone, never edited as text.
            If c.Column.Style = ColumnStyle.CheckBox AndAlso Not TypeOf View.Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn Then e.Cancel = True : Return
            c.Original = c.Value
            If c.Column.ValueList IsNot Nothing Then e.Cancel = True : ShowList(c)
        End Sub

        ''' <summary>Drops the column's value list over the cell; a pick is written to the cell, then AfterCellListCloseUp is raised.</summary>
        Private Sub ShowList(c As UltraGridCell)
            CloseList()
            Dim vl = c.Column.ValueList
            Dim cb As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList}
            For Each p In vl.GetPairs() : cb.Items.Add(New ValueListItem(p.Key, p.Value)) : Next
            Dim vc = c.ViewCell()
            If vc IsNot Nothing Then cb.Bounds = View.GetCellDisplayRectangle(vc.ColumnIndex, vc.RowIndex, False)
            Dim cur = c.Value
            For i = 0 To cb.Items.Count - 1
                If Object.Equals(CType(cb.Items(i), ValueListItem).DataValue, cur) Then cb.SelectedIndex = i
            Next
            AddHandler cb.SelectionChangeCommitted, Sub()
                                                        Dim it = TryCast(cb.SelectedItem, ValueListItem)
                                                        If it Is Nothing Then Return
                                                        c.Value = it.DataValue : vl.OnPicked(it.DataValue)
                                                    End Sub
            AddHandler cb.DropDownClosed, Sub()
                                              BeginInvokeSafe(AddressOf CloseList)
                                              RaiseEvent AfterCellListCloseUp(Me, New CellEventArgs(c))
                                          End Sub
            AddHandler cb.Leave, Sub() BeginInvokeSafe(AddressOf CloseList)
            _list = cb
            View.Controls.Add(cb) : cb.Focus() : cb.DroppedDown = True
        End Sub
        Private Sub CloseList()
            If _list Is Nothing Then Return
            Dim cb = _list : _list = Nothing
            View.Controls.Remove(cb) : cb.Dispose()
        End Sub
        Private Sub BeginInvokeSafe(a As Action)
            If IsHandleCreated Then BeginInvoke(a) Else a()
        End Sub

        Private Sub PaintCheck(sender As Object, e As DataGridViewCellPaintingEventArgs)
            If e.RowIndex < 0 Then Return
            Dim col = ColumnFor(e.ColumnIndex)
            If col Is Nothing OrElse col.Style <> ColumnStyle.CheckBox OrElse TypeOf View.Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn Then Return
            e.PaintBackground(e.CellBounds, True)
            Dim sz = 13, r = e.CellBounds
            ControlPaint.DrawCheckBox(e.Graphics, r.X + (r.Width - sz) \ 2, r.Y + (r.Height - sz) \ 2, sz, sz, If(IsChecked(e.Value), ButtonState.Checked, ButtonState.Normal))
            e.Handled = True
        End Sub

        ''' <summary>Delete asks BeforeRowsDeleted (and the user) before the selected rows leave the data source.</summary>
        Private Sub ViewKey(e As KeyEventArgs)
            OnKeyDown(e)
            If e.Handled OrElse e.KeyCode <> Keys.Delete OrElse View.IsCurrentCellInEditMode Then Return
            If DisplayLayout.Resolve(Function(o) o.AllowDelete) = DefaultableBoolean.False OrElse List Is Nothing Then Return
            Dim sel = View.SelectedRows.Cast(Of DataGridViewRow)().Select(Function(r) r.Index).ToList()
            If sel.Count = 0 AndAlso View.CurrentCellAddress.Y >= 0 Then sel.Add(View.CurrentCellAddress.Y)
            Dim dels = sel.Where(Function(i) i < Rows.Count).OrderBy(Function(i) i).Select(Function(i) Rows(i)).ToArray()
            If dels.Length = 0 Then Return
            Dim a As New BeforeRowsDeletedEventArgs(dels)
            RaiseEvent BeforeRowsDeleted(Me, a)
            If a.Cancel Then Return
            If a.DisplayPromptMsg AndAlso MessageBox.Show(dels.Length & " row(s) will be deleted. Continue?", "Delete Rows", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
            For Each r In dels.Reverse() : List.RemoveAt(r.Index) : Next
            e.Handled = True
        End Sub

        ' ---- caption and filter row ----
        Friend Overrides Sub SyncLayout()
            MyBase.SyncLayout()
            Dim cv = DisplayLayout.CaptionVisible = DefaultableBoolean.True OrElse (DisplayLayout.CaptionVisible = DefaultableBoolean.Default AndAlso Text <> "")
            If _caption.Visible <> cv Then _caption.Visible = cv
            If _caption.Text <> Text Then _caption.Text = Text
            Dim want = DisplayLayout.Resolve(Function(o) o.AllowRowFiltering) = DefaultableBoolean.True AndAlso DisplayLayout.Resolve(Function(o) o.FilterUIType) = FilterUIType.FilterRow
            If want AndAlso _filter Is Nothing Then MakeFilter()
            If _filter IsNot Nothing Then
                If _filter.Visible <> want Then _filter.Visible = want
                SyncFilterColumns()
            End If
        End Sub
        Private Sub MakeFilter()
            _filter = New DataGridView() With {.Dock = DockStyle.Top, .ColumnHeadersVisible = False, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
                .AllowUserToResizeRows = False, .ScrollBars = System.Windows.Forms.ScrollBars.None, .RowHeadersVisible = False, .EditMode = DataGridViewEditMode.EditOnEnter, .BackgroundColor = SystemColors.Window}
            Controls.Add(_filter) : _caption.SendToBack() : View.BringToFront()
            AddHandler _filter.Enter, Sub() _filterFocused = True
            AddHandler _filter.KeyDown, Sub(s, e) OnKeyDown(e)
            AddHandler _filter.KeyUp, Sub(s, e) OnKeyUp(e)
            AddHandler _filter.CellValueChanged, Sub() ApplyFilter(Nothing)
            AddHandler _filter.EditingControlShowing, Sub(s, e)
                                                          RemoveHandler e.Control.TextChanged, AddressOf FilterTyped
                                                          AddHandler e.Control.TextChanged, AddressOf FilterTyped
                                                          RemoveHandler e.Control.KeyDown, AddressOf EditKeyDown
                                                          AddHandler e.Control.KeyDown, AddressOf EditKeyDown
                                                      End Sub
            AddHandler View.Scroll, Sub()
                                        If _filter.Columns.Count > 0 Then _filter.HorizontalScrollingOffset = View.HorizontalScrollingOffset
                                    End Sub
        End Sub
        Private Sub FilterTyped(s As Object, e As EventArgs)
            ApplyFilter(CType(s, Control).Text)
        End Sub
        Private Sub SyncFilterColumns()
            Dim names = View.Columns.Cast(Of DataGridViewColumn)().OrderBy(Function(c) c.DisplayIndex).ToList()
            If _filter.Columns.Count <> names.Count Then
                _filter.Rows.Clear() : _filter.Columns.Clear()
                For Each c In names
                    _filter.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = c.DataPropertyName, .SortMode = DataGridViewColumnSortMode.NotSortable})
                Next
                _filter.Rows.Add()
            End If
            For i = 0 To names.Count - 1
                Dim f = _filter.Columns(i)
                If f.Visible <> names(i).Visible Then f.Visible = names(i).Visible
                If f.Width <> names(i).Width Then f.Width = names(i).Width
            Next
            If _filter.RowHeadersVisible <> View.RowHeadersVisible Then _filter.RowHeadersVisible = View.RowHeadersVisible
            If _filter.Rows.Count > 0 AndAlso _filter.Height <> _filter.Rows(0).Height + 3 Then _filter.Height = _filter.Rows(0).Height + 3
        End Sub
        ''' <summary>Shows only the rows whose values start with the texts typed into the filter row.</summary>
        Private Sub ApplyFilter(editing As String)
            If List Is Nothing OrElse Not List.SupportsFiltering OrElse _filter.Rows.Count = 0 Then Return
            Dim parts As New List(Of String)
            For Each c As DataGridViewCell In _filter.Rows(0).Cells
                Dim t = If(c Is _filter.CurrentCell AndAlso editing IsNot Nothing, editing, Convert.ToString(c.Value))
                If t = "" Then Continue For
                Dim esc = System.Text.RegularExpressions.Regex.Replace(t.Replace("'", "''"), "[\*\%\[\]]", "[$0]")
                parts.Add("CONVERT([" & c.OwningColumn.Name.Replace("]", "\]") & "], 'System.String') LIKE '" & esc & "*'")
            Next
            Try
                List.Filter = String.Join(" AND ", parts)
            Catch ex As Exception When TypeOf ex Is EvaluateException OrElse TypeOf ex Is SyntaxErrorException
            End Try
        End Sub
        Friend Overrides ReadOnly Property FilterActive As Boolean
            Get
                Return _filter IsNot Nothing AndAlso _filter.Visible AndAlso (_filterFocused OrElse _filter.ContainsFocus)
            End Get
        End Property
        Friend Overrides Sub ActivateFilter(col As UltraGridColumn)
            SyncLayout()
            If _filter Is Nothing OrElse Not _filter.Visible OrElse _filter.Rows.Count = 0 Then Return
            _filterFocused = True
            _filter.Focus()
            Dim fc = If(col Is Nothing, Nothing, _filter.Columns.Cast(Of DataGridViewColumn)().FirstOrDefault(Function(c) c.Name = col.Key))
            If fc Is Nothing OrElse Not fc.Visible Then fc = FirstVisible(_filter)
            If fc IsNot Nothing Then
                Try
                    _filter.CurrentCell = _filter.Rows(0).Cells(fc.Index)
                Catch ex As InvalidOperationException
                End Try
            End If
        End Sub
    End Class

    ''' <summary>A grid used as a column's drop-down list: offers its rows' ValueMember values with DisplayMember texts, and raises RowSelected for the picked row.</summary>
    Public Class UltraDropDown
        Inherits UltraGridBase
        Implements IValueList
        Public Event RowSelected As EventHandler(Of RowSelectedEventArgs)
        Public Property ValueMember As String
        Public Property DisplayMember As String
        Public Function GetPairs() As List(Of KeyValuePair(Of Object, String)) Implements IValueList.GetPairs
            Dim l As New List(Of KeyValuePair(Of Object, String))
            If List Is Nothing Then Return l
            Dim props = List.GetItemProperties(Nothing)
            Dim vp = props.Find(If(ValueMember, ""), True), dp = props.Find(If(DisplayMember, ""), True)
            For Each o In List
                Dim v = If(vp Is Nothing, o, vp.GetValue(o))
                l.Add(New KeyValuePair(Of Object, String)(v, Convert.ToString(If(dp Is Nothing, v, dp.GetValue(o)))))
            Next
            Return l
        End Function
        Public Sub OnPicked(value As Object) Implements IValueList.OnPicked
            Dim pairs = GetPairs()
            For i = 0 To pairs.Count - 1
                If Object.Equals(pairs(i).Key, value) Then RaiseEvent RowSelected(Me, New RowSelectedEventArgs(Rows(i))) : Return
            Next
        End Sub
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinGrid.ExcelExport
    ''' <summary>Writes a grid's shown columns and rows to a workbook and saves it.</summary>
    Public Class UltraGridExcelExporter
        ''' <summary>
        ''' The exporter writes raw cell values under a caption row, on one sheet, and skips hidden
        ''' columns. It does not export formats, appearances, summaries or value-list texts, all of
        ''' which the Infragistics exporter carries into the workbook.
        ''' </summary>
        Public Function Export(grid As UltraGrid, fileName As String) As Infragistics.Excel.Workbook
            Dim fmt = If(fileName.EndsWith(".xlsx", StringComparison.OrdinalIgnoreCase), Infragistics.Excel.WorkbookFormat.Excel2007, Infragistics.Excel.WorkbookFormat.Excel97To2003)
            Dim wb As New Infragistics.Excel.Workbook(fmt)
            Dim ws = wb.Worksheets.Add("Sheet1")
            Dim cols = grid.DisplayLayout.Bands(0).Columns.Where(Function(c) Not c.Hidden).ToList()
            For j = 0 To cols.Count - 1
                ws.Rows(0).Cells(j).Value = cols(j).Header.Caption
            Next
            For i = 0 To grid.Rows.Count - 1
                For j = 0 To cols.Count - 1
                    Dim v = grid.Rows(i).Cells(cols(j)).Value
                    If v IsNot Nothing AndAlso Not IsDBNull(v) Then ws.Rows(i + 1).Cells(j).Value = v
                Next
            Next
            wb.Save(fileName)
            Return wb
        End Function
    End Class
End Namespace
