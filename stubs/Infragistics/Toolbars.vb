' Stand-in for Infragistics.Win.UltraWinToolbars (toolbars manager, tools, dock areas) on WinForms menu and tool strips, written from the callers in 003 and 008.
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinToolbars
    Public Enum DockedPosition : Top : Bottom : Left : Right : End Enum
    Public Enum StateButtonMenuDisplayStyle : [Default] : DisplayCheckmark : End Enum
    Public Enum ToolbarStyle : [Default] : Office2003 : VisualStudio2005 : WindowsXP : Office2007 : End Enum
    Public Enum ToolDisplayStyle : [Default] : ImageOnlyOnToolbars : TextOnlyAlways : ImageAndText : End Enum

    Public Class ToolEventArgs
        Inherits EventArgs
        Public ReadOnly Property Tool As ToolBase
        Public Sub New(tool As ToolBase)
            Me.Tool = tool
        End Sub
    End Class
    Public Class ToolClickEventArgs
        Inherits ToolEventArgs
        Public Sub New(tool As ToolBase)
            MyBase.New(tool)
        End Sub
    End Class

    Public Class SharedProps
        Public Property Caption As String
        Public Property DisplayStyle As ToolDisplayStyle
        Public Property ToolTipText As String
        Public Property Width As Integer
        Public Property Enabled As Boolean = True
    End Class
    Public Class InstanceProps
        Public Property IsFirstInGroup As Boolean
        Public Property Width As Integer
    End Class

    Public MustInherit Class ToolBase
        ''' <summary>Raised when state shown on the strips changes (checked, text, items).</summary>
        Friend Event UiChanged As EventHandler
        Public ReadOnly Property Key As String
        Public ReadOnly Property SharedPropsInternal As New SharedProps()
        Public ReadOnly Property InstanceProps As New InstanceProps()
        Protected Sub New(key As String)
            Me.Key = key
        End Sub
        Friend Sub Changed()
            RaiseEvent UiChanged(Me, EventArgs.Empty)
        End Sub
    End Class
    Public Class ButtonTool
        Inherits ToolBase
        Public Sub New(key As String)
            MyBase.New(key)
        End Sub
    End Class
    Public Class PopupMenuTool
        Inherits ToolBase
        Public ReadOnly Property Tools As New ToolsCollection()
        Public Sub New(key As String)
            MyBase.New(key)
        End Sub
    End Class
    Public Class StateButtonTool
        Inherits ToolBase
        Private _checked As Boolean
        Public Property OptionSetKey As String
        Public Property MenuDisplayStyle As StateButtonMenuDisplayStyle
        Public Sub New(key As String, Optional optionSetKey As String = Nothing)
            MyBase.New(key) : Me.OptionSetKey = optionSetKey
        End Sub
        Public Property Checked As Boolean
            Get
                Return _checked
            End Get
            Set(v As Boolean)
                _checked = v : Changed()
            End Set
        End Property
    End Class
    Public Class TextBoxTool
        Inherits ToolBase
        Private _text As String = ""
        Public Sub New(key As String)
            MyBase.New(key)
        End Sub
        Public Property Text As String
            Get
                Return _text
            End Get
            Set(v As String)
                _text = If(v, "") : Changed()
            End Set
        End Property
    End Class
    Public Class ComboBoxTool
        Inherits TextBoxTool
        Private _list As ValueList
        Public Property DropDownStyle As DropDownStyle
        Public Property SelectedItem As Object
        Public Sub New(key As String)
            MyBase.New(key) : ValueList = New ValueList()
        End Sub
        Public Property ValueList As ValueList
            Get
                Return _list
            End Get
            Set(v As ValueList)
                If _list IsNot Nothing Then RemoveHandler _list.ValueListItems.Changed, AddressOf ItemsChanged
                _list = If(v, New ValueList())
                AddHandler _list.ValueListItems.Changed, AddressOf ItemsChanged
                Changed()
            End Set
        End Property
        Private Sub ItemsChanged(s As Object, e As EventArgs)
            Changed()
        End Sub
    End Class

    Public Class ToolsCollection
        Inherits System.Collections.ObjectModel.Collection(Of ToolBase)
        Public Sub AddRange(tools As ToolBase())
            For Each t In tools : Add(t) : Next
        End Sub
        Default Public Overloads ReadOnly Property Item(key As String) As ToolBase
            Get
                Return Me.FirstOrDefault(Function(t) t.Key = key)
            End Get
        End Property
    End Class

    Public Class OptionSet
        Public ReadOnly Property Key As String
        Public Property AllowAllUp As Boolean = True
        Public Sub New(key As String)
            Me.Key = key
        End Sub
    End Class
    Public Class OptionSetsCollection
        Inherits List(Of OptionSet)
    End Class

    Public Class UltraToolbar
        Public ReadOnly Property Key As String
        Public ReadOnly Property NonInheritedTools As New ToolsCollection()
        Public Property DockedColumn As Integer
        Public Property DockedRow As Integer
        Public Property IsMainMenuBar As Boolean
        Public Property Text As String
        Public Property Visible As Boolean = True
        Public Sub New(key As String)
            Me.Key = key
        End Sub
    End Class
    Public Class UltraToolbarsCollection
        Inherits System.Collections.ObjectModel.Collection(Of UltraToolbar)
        Public Sub AddRange(bars As UltraToolbar())
            For Each b In bars : Add(b) : Next
        End Sub
    End Class

    ''' <summary>Shows its toolbars as a menu strip and tool strips in the top dock area and raises ToolClick and ToolValueChanged for their tools.</summary>
    Public Class UltraToolbarsManager
        Inherits Component
        Implements ISupportInitialize
        Public Event ToolClick As EventHandler(Of ToolClickEventArgs)
        Public Event ToolValueChanged As EventHandler(Of ToolEventArgs)
        Friend ReadOnly DockAreas As New List(Of UltraToolbarsDockArea)
        Private _style As ToolbarStyle, _strips As New List(Of ToolStrip)
        Public ReadOnly Property Tools As New ToolsCollection()
        Public ReadOnly Property Toolbars As New UltraToolbarsCollection()
        Public ReadOnly Property OptionSets As New OptionSetsCollection()
        Public Property DesignerFlags As Integer
        Public Property DockWithinContainer As Control
        Public Property DockWithinContainerBaseType As Type
        Public Property ImageTransparentColor As Color
        Public Property ShowFullMenusDelay As Integer
        Public Sub New()
        End Sub
        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub
        Public Property Style As ToolbarStyle
            Get
                Return _style
            End Get
            Set(v As ToolbarStyle)
                _style = v
                For Each s In _strips : ApplyStyle(s) : Next
            End Set
        End Property
        Private Sub ApplyStyle(s As ToolStrip)
            ' Every style except WindowsXP gets the same Professional renderer here, whereas the
            ' real manager draws Office2003, VisualStudio2005 and Office2007 each in its own look.
            s.RenderMode = If(_style = ToolbarStyle.WindowsXP, ToolStripRenderMode.System, ToolStripRenderMode.Professional)
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ' The strips are built only here, so tools or toolbars added after EndInit do not
            ' appear until EndInit runs again; the real manager shows such changes at run time.
            Build()
        End Sub

        Private Function Root(t As ToolBase) As ToolBase
            Return If(Tools(t.Key), t)
        End Function
        Private Function Caption(t As ToolBase) As String
            Return If(Root(t).SharedPropsInternal.Caption, If(t.SharedPropsInternal.Caption, t.Key))
        End Function

        ''' <summary>Makes the strips, one a toolbar in DockedRow order, in the top dock area (or the container).</summary>
        Private Sub Build()
            For Each s In _strips : s.Parent?.Controls.Remove(s) : s.Dispose() : Next
            _strips.Clear()
            Dim host As Control = DockAreas.FirstOrDefault(Function(d) d.DockedPosition = DockedPosition.Top)
            If host Is Nothing Then host = DockWithinContainer
            If host Is Nothing Then Return
            ' Every visible toolbar goes into the top dock area, stacked by DockedRow, and
            ' DockedColumn is ignored; the real manager can dock toolbars on all four sides and
            ' place several side by side in one row.
            For Each bar In Toolbars.Where(Function(b) b.Visible).OrderBy(Function(b) b.DockedRow).Reverse()
                Dim strip As ToolStrip = If(bar.IsMainMenuBar, New MenuStrip(), New ToolStrip())
                strip.Dock = DockStyle.Top : strip.Text = bar.Text : ApplyStyle(strip)
                For Each t In bar.NonInheritedTools
                    If t.InstanceProps.IsFirstInGroup AndAlso strip.Items.Count > 0 Then strip.Items.Add(New ToolStripSeparator())
                    strip.Items.Add(MakeItem(t, Not bar.IsMainMenuBar))
                Next
                _strips.Add(strip) : host.Controls.Add(strip)
            Next
            If TypeOf host Is UltraToolbarsDockArea Then host.Height = _strips.Sum(Function(s) s.PreferredSize.Height)
        End Sub

        Private Function MakeItem(inst As ToolBase, onToolbar As Boolean) As ToolStripItem
            Dim t = Root(inst), it As ToolStripItem
            If TypeOf inst Is StateButtonTool AndAlso CType(inst, StateButtonTool).Checked AndAlso TypeOf t Is StateButtonTool Then CType(t, StateButtonTool).Checked = True
            If TypeOf t Is PopupMenuTool Then
                Dim children = If(CType(t, PopupMenuTool).Tools.Count > 0, CType(t, PopupMenuTool).Tools, If(TryCast(inst, PopupMenuTool)?.Tools, New ToolsCollection()))
                Dim dd As ToolStripDropDownItem = If(onToolbar, CType(New ToolStripDropDownButton(Caption(inst)), ToolStripDropDownItem), New ToolStripMenuItem(Caption(inst)))
                For Each c In children
                    If c.InstanceProps.IsFirstInGroup AndAlso dd.DropDownItems.Count > 0 Then dd.DropDownItems.Add(New ToolStripSeparator())
                    dd.DropDownItems.Add(MakeItem(c, False))
                Next
                it = dd
            ElseIf TypeOf t Is ComboBoxTool Then
                Dim ct = CType(t, ComboBoxTool), cb As New ToolStripComboBox()
                If inst.InstanceProps.Width > 0 Then cb.Size = New Size(inst.InstanceProps.Width, cb.Height)
                cb.DropDownStyle = If(ct.DropDownStyle = DropDownStyle.DropDownList, ComboBoxStyle.DropDownList, ComboBoxStyle.DropDown)
                Dim refill = Sub()
                                 cb.Items.Clear()
                                 For Each v In ct.ValueList.ValueListItems : cb.Items.Add(v) : Next
                                 If cb.DropDownStyle <> ComboBoxStyle.DropDownList Then cb.Text = ct.Text
                             End Sub
                refill()
                AddHandler ct.UiChanged, Sub() refill()
                AddHandler cb.ComboBox.SelectionChangeCommitted, Sub()
                                                                     ct.SelectedItem = cb.SelectedItem
                                                                     RaiseEvent ToolValueChanged(Me, New ToolEventArgs(ct))
                                                                 End Sub
                it = cb
            ElseIf TypeOf t Is TextBoxTool Then
                Dim tt = CType(t, TextBoxTool), tb As New ToolStripTextBox() With {.Text = tt.Text}
                AddHandler tt.UiChanged, Sub() If tb.Text <> tt.Text Then tb.Text = tt.Text
                AddHandler tb.TextChanged, Sub()
                                               If tb.Text = tt.Text Then Return
                                               tt.Text = tb.Text : RaiseEvent ToolValueChanged(Me, New ToolEventArgs(tt))
                                           End Sub
                it = tb
            Else
                it = If(onToolbar, CType(New ToolStripButton(Caption(inst)), ToolStripItem), New ToolStripMenuItem(Caption(inst)))
                Dim sb = TryCast(t, StateButtonTool)
                If sb IsNot Nothing Then
                    Dim show = Sub()
                                   If TypeOf it Is ToolStripButton Then CType(it, ToolStripButton).Checked = sb.Checked Else CType(it, ToolStripMenuItem).Checked = sb.Checked
                               End Sub
                    show()
                    AddHandler sb.UiChanged, Sub() show()
                End If
                AddHandler it.Click, Sub() Clicked(t)
            End If
            it.ToolTipText = If(t.SharedPropsInternal.ToolTipText, inst.SharedPropsInternal.ToolTipText)
            ' Enabled is copied once when the item is made, so later changes to SharedProps
            ' Enabled do not reach the strip item; in the real manager such changes take effect on
            ' the tool.
            it.Enabled = t.SharedPropsInternal.Enabled
            Return it
        End Function

        ''' <summary>A state button of an option set becomes the one checked (or, where all may be up, toggles); then ToolClick.</summary>
        Private Sub Clicked(t As ToolBase)
            Dim sb = TryCast(t, StateButtonTool)
            If sb IsNot Nothing Then
                Dim os = OptionSets.FirstOrDefault(Function(o) o.Key = sb.OptionSetKey)
                If os Is Nothing Then
                    sb.Checked = Not sb.Checked
                ElseIf sb.Checked Then
                    If os.AllowAllUp Then sb.Checked = False
                Else
                    For Each other In Tools.OfType(Of StateButtonTool)().Where(Function(x) x IsNot sb AndAlso x.OptionSetKey = sb.OptionSetKey) : other.Checked = False : Next
                    sb.Checked = True
                End If
            End If
            RaiseEvent ToolClick(Me, New ToolClickEventArgs(t))
        End Sub
    End Class

    ''' <summary>The strip along one side of the form where the manager puts its toolbars.</summary>
    Public Class UltraToolbarsDockArea
        Inherits Panel
        Private _pos As DockedPosition, _mgr As UltraToolbarsManager
        Public Property DockedPosition As DockedPosition
            Get
                Return _pos
            End Get
            Set(v As DockedPosition)
                _pos = v
                Dock = If(v = DockedPosition.Bottom, DockStyle.Bottom, If(v = DockedPosition.Left, DockStyle.Left, If(v = DockedPosition.Right, DockStyle.Right, DockStyle.Top)))
            End Set
        End Property
        Public Property ToolbarsManager As UltraToolbarsManager
            Get
                Return _mgr
            End Get
            Set(v As UltraToolbarsManager)
                If _mgr IsNot Nothing Then _mgr.DockAreas.Remove(Me)
                _mgr = v
                If v IsNot Nothing Then v.DockAreas.Add(Me)
            End Set
        End Property
    End Class
End Namespace
