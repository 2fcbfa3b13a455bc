' Stand-in for Infragistics.Win.Misc (button, label, panel, desktop alert), written from the callers in 003, 008 and 010.
Imports Infragistics.Win

Namespace Infragistics.Win
    ''' <summary>An appearance slot of a control: created on first read, and re-applied through the callback whenever it or its values change.</summary>
    Friend Class AppSlot
        Private _a As AppearanceBase
        Private ReadOnly _apply As Action
        Public Sub New(apply As Action)
            _apply = apply
        End Sub
        Public Property Value As AppearanceBase
            Get
                If _a Is Nothing Then Me.Value = New Appearance()
                Return _a
            End Get
            Set(v As AppearanceBase)
                If _a IsNot Nothing Then RemoveHandler _a.Changed, AddressOf Changed
                _a = If(v, New Appearance())
                AddHandler _a.Changed, AddressOf Changed
                Changed(Nothing, Nothing)
            End Set
        End Property
        Public ReadOnly Property IsSet As Boolean
            Get
                Return _a IsNot Nothing
            End Get
        End Property
        Private Sub Changed(s As Object, e As EventArgs)
            If _apply IsNot Nothing Then _apply()
        End Sub
    End Class

    Friend Module Looks
        Function ToBorder(s As UIElementBorderStyle) As BorderStyle
            Select Case s
                Case UIElementBorderStyle.Default, UIElementBorderStyle.None : Return BorderStyle.None
                Case UIElementBorderStyle.Raised, UIElementBorderStyle.Inset, UIElementBorderStyle.RaisedSoft, UIElementBorderStyle.InsetSoft, UIElementBorderStyle.Etched : Return BorderStyle.Fixed3D
                Case Else : Return BorderStyle.FixedSingle
            End Select
        End Function
        ''' <summary>Simple HTML of the callers (&lt;b&gt;, &lt;br/&gt;, &lt;font&gt;) as plain text with line breaks.</summary>
        Function StripHtml(html As String) As String
            If html Is Nothing Then Return ""
            Dim s = System.Text.RegularExpressions.Regex.Replace(html, "<\s*br\s*/?\s*>", vbCrLf, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            s = System.Text.RegularExpressions.Regex.Replace(s, "<[^>]*>", "")
            Return System.Net.WebUtility.HtmlDecode(s).Trim()
        End Function
    End Module
End Namespace

Namespace Infragistics.Win.Misc
    Public Enum DesktopAlertStyle : [Default] : Office2007 : WindowsLive : End Enum
    Public Enum MultipleWindowDisplayStyle : [Default] : Cascaded : End Enum
    Public Enum AnimationSpeed : [Default] : Fast : End Enum
    Public Enum AnimationScrollDirection : [Default] : LeftToRight : End Enum

    Public Class UltraButton
        Inherits Button
        Private ReadOnly _app As New AppSlot(Sub() Appearance.ApplyTo(Me, ImageList))
        Public Property Appearance As AppearanceBase
            Get
                Return _app.Value
            End Get
            Set(v As AppearanceBase)
                _app.Value = v
            End Set
        End Property
        ''' <summary>
        ''' HotTrackAppearance, ButtonStyle, UseFlatMode, UseOsThemes and ShowFocusRect are only
        ''' stored. This stub never applies them, unlike Infragistics, where they change how the
        ''' button is drawn and how it looks under the mouse.
        ''' </summary>
        Public Property HotTrackAppearance As AppearanceBase = New Appearance()
        Public Property ButtonStyle As UIElementButtonStyle
        Public Property UseFlatMode As DefaultableBoolean
        Public Property UseOsThemes As DefaultableBoolean
        Public Property ShowFocusRect As Boolean = True
    End Class

    Public Class UltraLabel
        Inherits Label
        Private ReadOnly _app As New AppSlot(Sub() Appearance.ApplyTo(Me))
        Private _outer As UIElementBorderStyle
        Public Property Appearance As AppearanceBase
            Get
                Return _app.Value
            End Get
            Set(v As AppearanceBase)
                _app.Value = v
            End Set
        End Property
        Public Property BorderStyleOuter As UIElementBorderStyle
            Get
                Return _outer
            End Get
            Set(v As UIElementBorderStyle)
                _outer = v
                Invalidate()
            End Set
        End Property
        ''' <summary>
        ''' BorderStyleInner and UseAppStyling are only stored, and nothing paints an inner border.
        ''' Infragistics draws the inner border inside the outer one.
        ''' </summary>
        Public Property BorderStyleInner As UIElementBorderStyle
        Public Property UseAppStyling As Boolean = True
        ''' <summary>The outer border is painted, so a change (a hover) only repaints: setting the Label's BorderStyle would recreate its window under the mouse.</summary>
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Select Case ToBorder(_outer)
                Case BorderStyle.FixedSingle
                    ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.WindowFrame, ButtonBorderStyle.Solid)
                Case BorderStyle.Fixed3D
                    ControlPaint.DrawBorder3D(e.Graphics, ClientRectangle, Border3DStyle.Sunken)
            End Select
        End Sub
    End Class

    Public Class UltraPanel
        Inherits Panel
        Public ReadOnly Property ClientArea As New Panel() With {.Dock = DockStyle.Fill}
        Private ReadOnly _app As New AppSlot(Sub() Appearance.ApplyTo(Me))
        Public Sub New()
            Controls.Add(ClientArea)
        End Sub
        ''' <summary>The client area takes the panel's size at once, not at the next layout, so the children the designer anchors in it keep their places.</summary>
        Protected Overrides Sub OnSizeChanged(e As EventArgs)
            If ClientArea IsNot Nothing Then ClientArea.Bounds = DisplayRectangle
            MyBase.OnSizeChanged(e)
        End Sub
        Public Property Appearance As AppearanceBase
            Get
                Return _app.Value
            End Get
            Set(v As AppearanceBase)
                _app.Value = v
            End Set
        End Property
    End Class

    Public Class UltraDesktopAlertShowWindowInfo
        Public Property Caption As String
        Public Property Text As String
        Public Property Pinned As Boolean
    End Class

    ''' <summary>Shows each alert as a small window at the bottom right of the screen; it closes on a click, or by itself after AutoCloseDelay unless pinned or AutoClose is False.</summary>
    Public Class UltraDesktopAlert
        Inherits Component
        Implements ISupportInitialize
        Private ReadOnly _open As New List(Of Form)
        Private ReadOnly _app, _capApp, _capAreaApp, _textApp As New AppSlot(Nothing)
        Public Sub New()
        End Sub
        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub
        Public Property Appearance As AppearanceBase
            Get
                Return _app.Value
            End Get
            Set(v As AppearanceBase)
                _app.Value = v
            End Set
        End Property
        Public Property CaptionAppearance As AppearanceBase
            Get
                Return _capApp.Value
            End Get
            Set(v As AppearanceBase)
                _capApp.Value = v
            End Set
        End Property
        Public Property CaptionAreaAppearance As AppearanceBase
            Get
                Return _capAreaApp.Value
            End Get
            Set(v As AppearanceBase)
                _capAreaApp.Value = v
            End Set
        End Property
        Public Property TextAppearance As AppearanceBase
            Get
                Return _textApp.Value
            End Get
            Set(v As AppearanceBase)
                _textApp.Value = v
            End Set
        End Property
        Public Property AutoClose As DefaultableBoolean
        Public Property AutoCloseDelay As Integer = 5000
        Public Property AllowMove As DefaultableBoolean
        ''' <summary>
        ''' The animation, window-stacking, style, image-size, border-colour and link settings are
        ''' only stored. Alerts here appear at once with no animation and stack 24 pixels apart,
        ''' unlike Infragistics, where these settings shape how each alert looks and moves.
        ''' </summary>
        Public Property AnimationSpeed As AnimationSpeed
        Public Property AnimationScrollDirectionShow As AnimationScrollDirection
        Public Property AnimationScrollDirectionAutoClose As AnimationScrollDirection
        Public Property MultipleWindowDisplayStyle As MultipleWindowDisplayStyle
        Public Property Style As DesktopAlertStyle
        Public Property Opacity As Double = 1.0
        Public Property ImageSize As Size
        Public Property CaptionAreaImageSize As Size
        Public Property MainImageAreaBorderColor As Color
        Public Property TreatCaptionAsLink As DefaultableBoolean
        Public Property TreatTextAsLink As DefaultableBoolean

        Public Sub Show(info As UltraDesktopAlertShowWindowInfo)
            _open.RemoveAll(Function(f) f.IsDisposed)
            Dim w As New Form() With {.FormBorderStyle = FormBorderStyle.FixedToolWindow, .ShowInTaskbar = False, .TopMost = True,
                .StartPosition = FormStartPosition.Manual, .Size = New Size(320, 130), .Text = StripHtml(info.Caption), .Tag = info.Caption,
                .Opacity = Math.Max(0.2, Math.Min(1.0, Opacity)), .BackColor = Color.White}
            Dim cap As New Label() With {.Dock = DockStyle.Top, .Height = 24, .Text = StripHtml(info.Caption), .TextAlign = ContentAlignment.MiddleLeft, .Font = New Font(w.Font, FontStyle.Bold)}
            Dim txt As New Label() With {.Dock = DockStyle.Fill, .Text = StripHtml(info.Text), .Padding = New Padding(6)}
            ' Caption and text are shown as plain text with their markup stripped, and any <b>
            ' makes the whole text bold. Infragistics instead renders the formatted text as
            ' written.
            If info.Text IsNot Nothing AndAlso info.Text.IndexOf("<b>", StringComparison.OrdinalIgnoreCase) >= 0 Then txt.Font = New Font(w.Font, FontStyle.Bold)
            If _capAreaApp.IsSet Then CaptionAreaAppearance.ApplyTo(cap)
            If _capApp.IsSet Then CaptionAppearance.ApplyTo(cap)
            If _textApp.IsSet Then TextAppearance.ApplyTo(txt)
            Dim img = If(_app.IsSet, Appearance.ResolveImage(Nothing), Nothing)
            If img IsNot Nothing AndAlso ImageSize.Width > 0 Then
                w.Controls.Add(New PictureBox() With {.Dock = DockStyle.Left, .Width = ImageSize.Width, .Image = img, .SizeMode = PictureBoxSizeMode.Zoom})
            End If
            w.Controls.Add(txt) : w.Controls.Add(cap) : txt.BringToFront()
            Dim area = Screen.PrimaryScreen.WorkingArea
            Dim n = _open.Count * 24
            w.Location = New Point(area.Right - w.Width - 8, Math.Max(area.Top, area.Bottom - w.Height - 8 - n))
            AddHandler cap.Click, Sub() w.Close()
            AddHandler txt.Click, Sub() w.Close()
            If AutoClose <> DefaultableBoolean.False AndAlso Not info.Pinned Then
                Dim t As New Timer() With {.Interval = Math.Max(1, AutoCloseDelay)}
                AddHandler t.Tick, Sub()
                                       t.Stop() : t.Dispose()
                                       If Not w.IsDisposed Then w.Close()
                                   End Sub
                t.Start()
            End If
            AddHandler w.FormClosed, Sub() _open.Remove(w)
            _open.Add(w)
            w.Show()
        End Sub
        ''' <summary>Whether an alert with this caption is open.</summary>
        Public Function IsOpen(caption As String) As Boolean
            Return _open.Any(Function(f) Not f.IsDisposed AndAlso String.Equals(CStr(f.Tag), caption))
        End Function
        Public Sub Close(caption As String)
            For Each f In _open.Where(Function(x) String.Equals(CStr(x.Tag), caption)).ToList() : f.Close() : Next
        End Sub
        Public Sub CloseAll()
            For Each f In _open.ToList() : f.Close() : Next
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>Text overrides for the controls' built-in strings; the stand-in's controls show none of those strings.</summary>
    Public NotInheritable Class Resources
        Public Class ResourceCustomizer
            ''' <summary>
            ''' The value is ignored here, unlike Infragistics, where it replaces the named built-in
            ''' string in the controls.
            ''' </summary>
            Public Sub SetCustomizedString(name As String, value As String)
            End Sub
        End Class
        Public Shared ReadOnly Property Customizer As New ResourceCustomizer()
    End Class
End Namespace
