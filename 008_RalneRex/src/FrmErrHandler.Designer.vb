<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmErrHandler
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmErrHandler))
        Me.lblerrhdr = New System.Windows.Forms.Label
        Me.lblmsg = New System.Windows.Forms.Label
        Me.btnexit = New System.Windows.Forms.Button
        Me.btnresume = New System.Windows.Forms.Button
        Me.lblcaption = New System.Windows.Forms.Label
        Me.PanContainer = New Infragistics.Win.Misc.UltraPanel
        Me.Panbuttons = New Infragistics.Win.Misc.UltraPanel
        Me.PanContainer.ClientArea.SuspendLayout()
        Me.PanContainer.SuspendLayout()
        Me.Panbuttons.ClientArea.SuspendLayout()
        Me.Panbuttons.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblerrhdr
        '
        Me.lblerrhdr.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblerrhdr.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblerrhdr.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblerrhdr.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblerrhdr.Location = New System.Drawing.Point(0, 0)
        Me.lblerrhdr.Name = "lblerrhdr"
        Me.lblerrhdr.Size = New System.Drawing.Size(628, 20)
        Me.lblerrhdr.TabIndex = 0
        Me.lblerrhdr.Text = "Error occurred while running full backup"
        '
        'lblmsg
        '
        Me.lblmsg.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblmsg.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblmsg.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblmsg.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblmsg.Location = New System.Drawing.Point(0, 33)
        Me.lblmsg.Name = "lblmsg"
        Me.lblmsg.Size = New System.Drawing.Size(628, 100)
        Me.lblmsg.TabIndex = 1
        Me.lblmsg.Text = "There is no enough disk space inj specifed drive.Please make room in the specifie" & _
            "d drive. Or configure alternate path."
        '
        'btnexit
        '
        Me.btnexit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnexit.BackColor = System.Drawing.Color.White
        Me.btnexit.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnexit.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnexit.Location = New System.Drawing.Point(550, 10)
        Me.btnexit.Name = "btnexit"
        Me.btnexit.Size = New System.Drawing.Size(75, 23)
        Me.btnexit.TabIndex = 2
        Me.btnexit.Text = "Exit"
        Me.btnexit.UseVisualStyleBackColor = False
        '
        'btnresume
        '
        Me.btnresume.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnresume.BackColor = System.Drawing.Color.White
        Me.btnresume.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnresume.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnresume.Location = New System.Drawing.Point(3, 10)
        Me.btnresume.Name = "btnresume"
        Me.btnresume.Size = New System.Drawing.Size(75, 23)
        Me.btnresume.TabIndex = 3
        Me.btnresume.Text = "Resume"
        Me.btnresume.UseVisualStyleBackColor = False
        '
        'lblcaption
        '
        Me.lblcaption.AutoSize = True
        Me.lblcaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblcaption.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblcaption.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblcaption.Location = New System.Drawing.Point(0, 20)
        Me.lblcaption.Name = "lblcaption"
        Me.lblcaption.Size = New System.Drawing.Size(56, 13)
        Me.lblcaption.TabIndex = 4
        Me.lblcaption.Text = "Details:"
        '
        'PanContainer
        '
        '
        'PanContainer.ClientArea
        '
        Me.PanContainer.ClientArea.Controls.Add(Me.Panbuttons)
        Me.PanContainer.ClientArea.Controls.Add(Me.lblmsg)
        Me.PanContainer.ClientArea.Controls.Add(Me.lblcaption)
        Me.PanContainer.ClientArea.Controls.Add(Me.lblerrhdr)
        Me.PanContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanContainer.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.PanContainer.Location = New System.Drawing.Point(0, 0)
        Me.PanContainer.Name = "PanContainer"
        Me.PanContainer.Size = New System.Drawing.Size(628, 178)
        Me.PanContainer.TabIndex = 5
        '
        'Panbuttons
        '
        '
        'Panbuttons.ClientArea
        '
        Me.Panbuttons.ClientArea.Controls.Add(Me.btnresume)
        Me.Panbuttons.ClientArea.Controls.Add(Me.btnexit)
        Me.Panbuttons.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panbuttons.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Panbuttons.Location = New System.Drawing.Point(0, 133)
        Me.Panbuttons.Name = "Panbuttons"
        Me.Panbuttons.Size = New System.Drawing.Size(628, 45)
        Me.Panbuttons.TabIndex = 5
        '
        'FrmErrHandler
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(628, 178)
        Me.ControlBox = False
        Me.Controls.Add(Me.PanContainer)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmErrHandler"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = objAP.pAPP_CompanyName & " Database Backup - Error"
        Me.TopMost = True
        Me.PanContainer.ClientArea.ResumeLayout(False)
        Me.PanContainer.ClientArea.PerformLayout()
        Me.PanContainer.ResumeLayout(False)
        Me.Panbuttons.ClientArea.ResumeLayout(False)
        Me.Panbuttons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblerrhdr As System.Windows.Forms.Label
    Friend WithEvents lblmsg As System.Windows.Forms.Label
    Friend WithEvents btnexit As System.Windows.Forms.Button
    Friend WithEvents btnresume As System.Windows.Forms.Button
    Friend WithEvents lblcaption As System.Windows.Forms.Label
    Friend WithEvents PanContainer As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents Panbuttons As Infragistics.Win.Misc.UltraPanel
End Class
