<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMenus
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
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance2 As Infragistics.Win.Appearance
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Appearance2 = New Infragistics.Win.Appearance()
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me._mainPanel = New System.Windows.Forms.Panel()
        Me.lblbackuplog = New Infragistics.Win.Misc.UltraLabel()
        Me.lblupload = New Infragistics.Win.Misc.UltraLabel()
        Me.lblSchedule = New Infragistics.Win.Misc.UltraLabel()
        Me.lblRestore = New Infragistics.Win.Misc.UltraLabel()
        Me._progressPanel = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me._lblErrorMsg = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me._lblShowProgress = New System.Windows.Forms.Label()
        Me.imgcompanylogo = New System.Windows.Forms.PictureBox()
        Me.HelpLabel = New Infragistics.Win.Misc.UltraLabel()
        Me._mainPanel.SuspendLayout()
        Me._progressPanel.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgcompanylogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_mainPanel
        '
        Me._mainPanel.BackColor = System.Drawing.Color.Transparent
        Me._mainPanel.Controls.Add(Me.lblbackuplog)
        Me._mainPanel.Controls.Add(Me.lblupload)
        Me._mainPanel.Controls.Add(Me.lblSchedule)
        Me._mainPanel.Controls.Add(Me.lblRestore)
        Me._mainPanel.Location = New System.Drawing.Point(36, 82)
        Me._mainPanel.Name = "_mainPanel"
        Me._mainPanel.Size = New System.Drawing.Size(523, 145)
        Me._mainPanel.TabIndex = 5
        '
        'lblbackuplog
        '
        Appearance1.BackColor = System.Drawing.Color.Transparent
        Appearance1.BorderColor = System.Drawing.Color.Red
        Appearance1.TextHAlignAsString = "Center"
        Appearance1.TextVAlignAsString = "Bottom"
        Me.lblbackuplog.Appearance = Appearance1
        Me.lblbackuplog.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblbackuplog.Location = New System.Drawing.Point(139, 6)
        Me.lblbackuplog.Name = "lblbackuplog"
        Me.lblbackuplog.Size = New System.Drawing.Size(97, 133)
        Me.lblbackuplog.TabIndex = 2
        Me.lblbackuplog.UseAppStyling = False
        '
        'lblupload
        '
        Appearance3.BackColor = System.Drawing.Color.Transparent
        Appearance3.BorderColor = System.Drawing.Color.Red
        Appearance3.TextHAlignAsString = "Center"
        Appearance3.TextVAlignAsString = "Bottom"
        Me.lblupload.Appearance = Appearance3
        Me.lblupload.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblupload.Location = New System.Drawing.Point(413, 4)
        Me.lblupload.Name = "lblupload"
        Me.lblupload.Size = New System.Drawing.Size(97, 133)
        Me.lblupload.TabIndex = 4
        Me.lblupload.UseAppStyling = False
        '
        'lblSchedule
        '
        Appearance2.BackColor = System.Drawing.Color.Transparent
        Appearance2.TextHAlignAsString = "Center"
        Appearance2.TextVAlignAsString = "Bottom"
        Me.lblSchedule.Appearance = Appearance2
        Me.lblSchedule.BorderStyleOuter = Infragistics.Win.UIElementBorderStyle.None
        Me.lblSchedule.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSchedule.Location = New System.Drawing.Point(12, 4)
        Me.lblSchedule.Name = "lblSchedule"
        Me.lblSchedule.Size = New System.Drawing.Size(97, 133)
        Me.lblSchedule.TabIndex = 1
        Me.lblSchedule.UseAppStyling = False
        '
        'lblRestore
        '
        Appearance4.BackColor = System.Drawing.Color.Transparent
        Appearance4.BorderColor = System.Drawing.Color.Red
        Appearance4.TextHAlignAsString = "Center"
        Appearance4.TextVAlignAsString = "Bottom"
        Me.lblRestore.Appearance = Appearance4
        Me.lblRestore.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRestore.Location = New System.Drawing.Point(276, 5)
        Me.lblRestore.Name = "lblRestore"
        Me.lblRestore.Size = New System.Drawing.Size(97, 133)
        Me.lblRestore.TabIndex = 3
        Me.lblRestore.UseAppStyling = False
        '
        '_progressPanel
        '
        Me._progressPanel.BackColor = System.Drawing.Color.White
        Me._progressPanel.Controls.Add(Me.Panel1)
        Me._progressPanel.Controls.Add(Me.ProgressBar1)
        Me._progressPanel.Controls.Add(Me._lblShowProgress)
        Me._progressPanel.Location = New System.Drawing.Point(36, 266)
        Me._progressPanel.Name = "_progressPanel"
        Me._progressPanel.Size = New System.Drawing.Size(525, 62)
        Me._progressPanel.TabIndex = 6
        Me._progressPanel.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me._lblErrorMsg)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Location = New System.Drawing.Point(0, 15)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(523, 36)
        Me.Panel1.TabIndex = 7
        Me.Panel1.Visible = False
        '
        '_lblErrorMsg
        '
        Me._lblErrorMsg.Cursor = System.Windows.Forms.Cursors.Hand
        Me._lblErrorMsg.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblErrorMsg.ForeColor = System.Drawing.Color.Red
        Me._lblErrorMsg.Location = New System.Drawing.Point(48, 5)
        Me._lblErrorMsg.Name = "_lblErrorMsg"
        Me._lblErrorMsg.Size = New System.Drawing.Size(390, 25)
        Me._lblErrorMsg.TabIndex = 1
        Me._lblErrorMsg.Text = "Your database is not healthy. Click here to troubleshoot."
        Me._lblErrorMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.critical
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(41, 33)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(3, 35)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(519, 23)
        Me.ProgressBar1.TabIndex = 2
        '
        '_lblShowProgress
        '
        Me._lblShowProgress.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblShowProgress.Location = New System.Drawing.Point(2, 5)
        Me._lblShowProgress.Name = "_lblShowProgress"
        Me._lblShowProgress.Size = New System.Drawing.Size(520, 24)
        Me._lblShowProgress.TabIndex = 0
        Me._lblShowProgress.Text = "Backing up your database.."
        Me._lblShowProgress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'imgcompanylogo
        '
        Me.imgcompanylogo.Location = New System.Drawing.Point(48, 1)
        Me.imgcompanylogo.Name = "imgcompanylogo"
        Me.imgcompanylogo.Size = New System.Drawing.Size(177, 50)
        Me.imgcompanylogo.TabIndex = 7
        Me.imgcompanylogo.TabStop = False
        '
        'HelpLabel
        '
        Appearance5.BackColor = System.Drawing.Color.Transparent
        Appearance5.BorderColor = System.Drawing.Color.Red
        Appearance5.TextHAlignAsString = "Center"
        Appearance5.TextVAlignAsString = "Bottom"
        Me.HelpLabel.Appearance = Appearance5
        Me.HelpLabel.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpLabel.Location = New System.Drawing.Point(522, 241)
        Me.HelpLabel.Name = "HelpLabel"
        Me.HelpLabel.Size = New System.Drawing.Size(73, 19)
        Me.HelpLabel.TabIndex = 5
        Me.HelpLabel.UseAppStyling = False
        '
        'FrmMenus
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImage = My.Resources.Resources.sqlbackup
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(598, 329)
        Me.Controls.Add(Me.HelpLabel)
        Me.Controls.Add(Me.imgcompanylogo)
        Me.Controls.Add(Me._progressPanel)
        Me.Controls.Add(Me._mainPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmMenus"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me._mainPanel.ResumeLayout(False)
        Me._progressPanel.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgcompanylogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _mainPanel As System.Windows.Forms.Panel
    Friend WithEvents lblbackuplog As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lblSchedule As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lblRestore As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lblupload As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents _progressPanel As System.Windows.Forms.Panel
    Friend WithEvents _lblShowProgress As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents _lblErrorMsg As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents imgcompanylogo As System.Windows.Forms.PictureBox
    Friend WithEvents HelpLabel As Infragistics.Win.Misc.UltraLabel
End Class
