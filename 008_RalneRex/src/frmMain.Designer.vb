<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMain))
        Me.TrayIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.TmrFB = New System.Windows.Forms.Timer(Me.components)
        Me.TmrDB = New System.Windows.Forms.Timer(Me.components)
        Me.TmrErr = New System.Windows.Forms.Timer(Me.components)
        Me.TmrProgress = New System.Windows.Forms.Timer(Me.components)
        Me.TmrDBCheck = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'TrayIcon
        '
        Me.TrayIcon.Icon = CType(resources.GetObject("TrayIcon.Icon"), System.Drawing.Icon)
        '
        'TmrFB
        '
        Me.TmrFB.Interval = 1000
        '
        'TmrProgress
        '
        Me.TmrProgress.Interval = 1000
        '
        'TmrDBCheck
        '
        Me.TmrDBCheck.Interval = 1000
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(430, 309)
        Me.ControlBox = False
        Me.KeyPreview = True
        Me.Name = "FrmMain"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " "
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TrayIcon As System.Windows.Forms.NotifyIcon
    Friend WithEvents TmrFB As System.Windows.Forms.Timer
    Friend WithEvents TmrDB As System.Windows.Forms.Timer
    Friend WithEvents TmrErr As System.Windows.Forms.Timer
    Friend WithEvents TmrProgress As System.Windows.Forms.Timer
    Friend WithEvents TmrDBCheck As System.Windows.Forms.Timer
End Class
