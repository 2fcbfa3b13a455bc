' Stand-in for Infragistics.Win.UltraWinTabControl, UltraWinTabs, UltraWinToolTip and UltraWinDataSource, written from the callers in 003 and 008.
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinTabs
    Public Enum TabLayoutStyle : [Default] : SingleRowAutoSize : SingleRowFixed : SingleRowTabsPerRow : SingleRowSizeToFit : MultiRowAutoSize : MultiRowFixed : MultiRowTabsPerRow : MultiRowSizeToFit : SingleRowCompressed : End Enum
End Namespace

Namespace Infragistics.Win.UltraWinTabControl
    Public Class UltraTabPageControl
        Inherits Panel
        Public Property Tab As UltraTab
    End Class
    Public Class UltraTabSharedControlsPage
        Inherits Panel
    End Class

    Public Class UltraTab
        Friend Owner As UltraTabControl
        Private _text As String
        Public Property Key As String
        Public Property TabPage As UltraTabPageControl
        Public Property FixedWidth As Integer
        Public Property Text As String
            Get
                Return _text
            End Get
            Set(v As String)
                _text = v
                If Owner IsNot Nothing Then Owner.Refresh()
            End Set
        End Property
        Public Property Selected As Boolean
            Get
                Return Owner IsNot Nothing AndAlso Owner.SelectedTab Is Me
            End Get
            Set(v As Boolean)
                If v AndAlso Owner IsNot Nothing Then Owner.SelectedTab = Me
            End Set
        End Property
    End Class

    Public Class UltraTabsCollection
        Inherits System.Collections.ObjectModel.Collection(Of UltraTab)
        Private ReadOnly _owner As UltraTabControl
        Friend Sub New(owner As UltraTabControl)
            _owner = owner
        End Sub
        Public Sub AddRange(tabs As UltraTab())
            For Each t In tabs : Add(t) : Next
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As UltraTab)
            item.Owner = _owner : MyBase.InsertItem(index, item) : _owner.TabsChanged()
        End Sub
    End Class

    ''' <summary>Tab headers over the tab pages; the selected tab's page fills the rest.</summary>
    Public Class UltraTabControl
        Inherits Panel
        Implements ISupportInitialize
        Public Event SelectedTabChanged As EventHandler
        Private ReadOnly _strip As New TabControl() With {.Dock = DockStyle.Top, .Height = 24}
        Private _selected As UltraTab, _sync As Boolean
        Public ReadOnly Property Tabs As UltraTabsCollection
        Public Property SharedControlsPage As UltraTabSharedControlsPage
        ''' <summary>
        ''' TabLayoutStyle is only stored, and so is UltraTab.FixedWidth. The header strip keeps
        ''' WinForms tab sizing, unlike Infragistics, where these settings decide how tabs are sized
        ''' and wrapped.
        ''' </summary>
        Public Property TabLayoutStyle As UltraWinTabs.TabLayoutStyle
        Public Sub New()
            Tabs = New UltraTabsCollection(Me)
            Controls.Add(_strip)
            AddHandler _strip.SelectedIndexChanged, Sub()
                                                        If Not _sync AndAlso _strip.SelectedIndex >= 0 AndAlso _strip.SelectedIndex < Tabs.Count Then SelectedTab = Tabs(_strip.SelectedIndex)
                                                    End Sub
        End Sub
        Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            If TypeOf e.Control Is UltraTabPageControl Then e.Control.Dock = DockStyle.Fill : e.Control.Visible = False : e.Control.BringToFront()
            ' The shared controls page is simply hidden, so its controls appear on no tab.
            ' Infragistics shows them on every tab.
            If TypeOf e.Control Is UltraTabSharedControlsPage Then e.Control.Visible = False
        End Sub
        Friend Sub TabsChanged()
            _sync = True
            Try
                _strip.TabPages.Clear()
                For Each t In Tabs
                    _strip.TabPages.Add(New TabPage(If(t.Text, "")))
                    If t.TabPage IsNot Nothing Then t.TabPage.Tab = t
                Next
            Finally
                _sync = False
            End Try
            If _selected Is Nothing AndAlso Tabs.Count > 0 Then SelectedTab = Tabs(0) Else ShowSelected()
        End Sub
        Public Overrides Sub Refresh()
            For i = 0 To Math.Min(Tabs.Count, _strip.TabPages.Count) - 1 : _strip.TabPages(i).Text = Tabs(i).Text : Next
            MyBase.Refresh()
        End Sub
        Public Property SelectedTab As UltraTab
            Get
                Return _selected
            End Get
            Set(v As UltraTab)
                If v Is _selected Then Return
                _selected = v : ShowSelected()
                RaiseEvent SelectedTabChanged(Me, EventArgs.Empty)
            End Set
        End Property
        Private Sub ShowSelected()
            For Each t In Tabs
                If t.TabPage IsNot Nothing Then t.TabPage.Visible = t Is _selected
            Next
            Dim i = If(_selected Is Nothing, -1, Tabs.IndexOf(_selected))
            If i >= 0 AndAlso i < _strip.TabCount AndAlso _strip.SelectedIndex <> i Then
                _sync = True : _strip.SelectedIndex = i : _sync = False
            End If
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinToolTip
    Public Class UltraToolTipInfo
        Public Property ToolTipText As String
        Public Property ToolTipTitle As String
        Public Property ToolTipImage As ToolTipImage
        Public Property Enabled As DefaultableBoolean
        Public Sub New()
        End Sub
        Public Sub New(text As String, image As ToolTipImage, title As String, enabled As DefaultableBoolean)
            ToolTipText = text : ToolTipImage = image : ToolTipTitle = title : Me.Enabled = enabled
        End Sub
    End Class

    ''' <summary>Shows each control's tool tip (title above the text) through a WinForms ToolTip.</summary>
    Public Class UltraToolTipManager
        Inherits Component
        Private ReadOnly _tip As New ToolTip()
        Public Property ContainingControl As ContainerControl
        Public Sub New()
        End Sub
        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub
        Public Sub SetUltraToolTip(c As Control, info As UltraToolTipInfo)
            If info Is Nothing OrElse info.Enabled = DefaultableBoolean.False Then _tip.SetToolTip(c, Nothing) : Return
            ' The title becomes the first line of plain text and ToolTipImage is ignored.
            ' Infragistics draws the title as a separate heading with the image beside it.
            _tip.SetToolTip(c, If(String.IsNullOrEmpty(info.ToolTipTitle), "", info.ToolTipTitle & vbCrLf) & info.ToolTipText)
        End Sub
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then _tip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinDataSource
    Public Class UltraDataBand
        Public Property AllowDelete As DefaultableBoolean
    End Class
    Public Class UltraDataSource
        Inherits Component
        Implements ISupportInitialize
        ''' <summary>
        ''' The band holds only AllowDelete, and the component has no rows or columns, unlike
        ''' Infragistics, where UltraDataSource holds data for bound controls.
        ''' </summary>
        Public ReadOnly Property Band As New UltraDataBand()
        Public Sub New()
        End Sub
        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
