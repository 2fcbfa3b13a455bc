<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Resolutions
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
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel
        Me.lblProblem = New System.Windows.Forms.Label
        Me.lblProbDesc = New System.Windows.Forms.Label
        Me.lblRecSoln = New System.Windows.Forms.Label
        Me.lblRecSolnDesc = New System.Windows.Forms.Label
        Me.lblReasons = New System.Windows.Forms.Label
        Me.lblReasonsDesc = New System.Windows.Forms.Label
        Me.lblRisks = New System.Windows.Forms.Label
        Me.lblRisksDesc = New System.Windows.Forms.Label
        Me.lblSteps = New System.Windows.Forms.Label
        Me.lblStepsDesc = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Button1 = New System.Windows.Forms.Button
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(239, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.FlowLayoutPanel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FlowLayoutPanel1.Controls.Add(Me.lblProblem)
        Me.FlowLayoutPanel1.Controls.Add(Me.lblProbDesc)
        Me.FlowLayoutPanel1.Controls.Add(Me.lblRecSoln)
        Me.FlowLayoutPanel1.Controls.Add(Me.lblRecSolnDesc)
        Me.FlowLayoutPanel1.Controls.Add(Me.lblReasons)
        Me.FlowLayoutPanel1.Controls.Add(Me.lblReasonsDesc)
        Me.FlowLayoutPanel1.Controls.Add(Me.lblRisks)
        Me.FlowLayoutPanel1.Controls.Add(Me.lblRisksDesc)
        Me.FlowLayoutPanel1.Controls.Add(Me.lblSteps)
        Me.FlowLayoutPanel1.Controls.Add(Me.lblStepsDesc)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Padding = New System.Windows.Forms.Padding(3)
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(504, 458)
        Me.FlowLayoutPanel1.TabIndex = 0
        Me.FlowLayoutPanel1.WrapContents = False
        '
        'lblProblem
        '
        Me.lblProblem.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(74, Byte), Integer), CType(CType(74, Byte), Integer))
        Me.lblProblem.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProblem.ForeColor = System.Drawing.Color.White
        Me.lblProblem.Location = New System.Drawing.Point(3, 8)
        Me.lblProblem.Margin = New System.Windows.Forms.Padding(0, 5, 3, 0)
        Me.lblProblem.MinimumSize = New System.Drawing.Size(504, 0)
        Me.lblProblem.Name = "lblProblem"
        Me.lblProblem.Size = New System.Drawing.Size(504, 18)
        Me.lblProblem.TabIndex = 0
        Me.lblProblem.Text = "Problem"
        Me.lblProblem.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblProbDesc
        '
        Me.lblProbDesc.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(74, Byte), Integer), CType(CType(74, Byte), Integer))
        Me.lblProbDesc.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProbDesc.ForeColor = System.Drawing.Color.White
        Me.lblProbDesc.Location = New System.Drawing.Point(3, 26)
        Me.lblProbDesc.Margin = New System.Windows.Forms.Padding(0, 0, 3, 5)
        Me.lblProbDesc.Name = "lblProbDesc"
        Me.lblProbDesc.Size = New System.Drawing.Size(106, 0)
        Me.lblProbDesc.TabIndex = 1
        Me.lblProbDesc.Text = "dfvsfgsfdgsfd"
        '
        'lblRecSoln
        '
        Me.lblRecSoln.AutoSize = True
        Me.lblRecSoln.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRecSoln.Location = New System.Drawing.Point(3, 36)
        Me.lblRecSoln.Margin = New System.Windows.Forms.Padding(0, 5, 3, 0)
        Me.lblRecSoln.Name = "lblRecSoln"
        Me.lblRecSoln.Size = New System.Drawing.Size(179, 16)
        Me.lblRecSoln.TabIndex = 2
        Me.lblRecSoln.Text = "Recommended Solution"
        Me.lblRecSoln.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRecSolnDesc
        '
        Me.lblRecSolnDesc.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRecSolnDesc.Location = New System.Drawing.Point(3, 52)
        Me.lblRecSolnDesc.Margin = New System.Windows.Forms.Padding(0, 0, 3, 5)
        Me.lblRecSolnDesc.Name = "lblRecSolnDesc"
        Me.lblRecSolnDesc.Size = New System.Drawing.Size(91, 14)
        Me.lblRecSolnDesc.TabIndex = 3
        Me.lblRecSolnDesc.Text = "dfvsfgsfdgsfd"
        '
        'lblReasons
        '
        Me.lblReasons.AutoSize = True
        Me.lblReasons.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReasons.Location = New System.Drawing.Point(3, 76)
        Me.lblReasons.Margin = New System.Windows.Forms.Padding(0, 5, 3, 0)
        Me.lblReasons.Name = "lblReasons"
        Me.lblReasons.Size = New System.Drawing.Size(69, 16)
        Me.lblReasons.TabIndex = 4
        Me.lblReasons.Text = "Reasons"
        Me.lblReasons.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblReasonsDesc
        '
        Me.lblReasonsDesc.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReasonsDesc.Location = New System.Drawing.Point(3, 92)
        Me.lblReasonsDesc.Margin = New System.Windows.Forms.Padding(0, 0, 3, 5)
        Me.lblReasonsDesc.Name = "lblReasonsDesc"
        Me.lblReasonsDesc.Size = New System.Drawing.Size(91, 14)
        Me.lblReasonsDesc.TabIndex = 5
        Me.lblReasonsDesc.Text = "dfvsfgsfdgsfd"
        '
        'lblRisks
        '
        Me.lblRisks.AutoSize = True
        Me.lblRisks.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRisks.Location = New System.Drawing.Point(3, 116)
        Me.lblRisks.Margin = New System.Windows.Forms.Padding(0, 5, 3, 0)
        Me.lblRisks.Name = "lblRisks"
        Me.lblRisks.Size = New System.Drawing.Size(45, 16)
        Me.lblRisks.TabIndex = 6
        Me.lblRisks.Text = "Risks"
        Me.lblRisks.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRisksDesc
        '
        Me.lblRisksDesc.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRisksDesc.Location = New System.Drawing.Point(3, 132)
        Me.lblRisksDesc.Margin = New System.Windows.Forms.Padding(0, 0, 3, 5)
        Me.lblRisksDesc.Name = "lblRisksDesc"
        Me.lblRisksDesc.Size = New System.Drawing.Size(91, 14)
        Me.lblRisksDesc.TabIndex = 7
        Me.lblRisksDesc.Text = "dfvsfgsfdgsfd"
        '
        'lblSteps
        '
        Me.lblSteps.AutoSize = True
        Me.lblSteps.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSteps.Location = New System.Drawing.Point(3, 156)
        Me.lblSteps.Margin = New System.Windows.Forms.Padding(0, 5, 3, 0)
        Me.lblSteps.Name = "lblSteps"
        Me.lblSteps.Size = New System.Drawing.Size(49, 16)
        Me.lblSteps.TabIndex = 8
        Me.lblSteps.Text = "Steps"
        Me.lblSteps.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblSteps.Visible = False
        '
        'lblStepsDesc
        '
        Me.lblStepsDesc.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStepsDesc.Location = New System.Drawing.Point(3, 172)
        Me.lblStepsDesc.Margin = New System.Windows.Forms.Padding(0, 0, 3, 5)
        Me.lblStepsDesc.Name = "lblStepsDesc"
        Me.lblStepsDesc.Padding = New System.Windows.Forms.Padding(3)
        Me.lblStepsDesc.Size = New System.Drawing.Size(91, 25)
        Me.lblStepsDesc.TabIndex = 9
        Me.lblStepsDesc.Text = "dfvsfgsfdgsfd"
        Me.lblStepsDesc.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 464)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(504, 33)
        Me.Panel1.TabIndex = 1
        '
        'Button1
        '
        Me.Button1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Button1.BackColor = System.Drawing.Color.FromArgb(CType(CType(86, Byte), Integer), CType(CType(176, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button1.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(86, Byte), Integer), CType(CType(176, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Font = New System.Drawing.Font("Georgia", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.ForeColor = System.Drawing.Color.White
        Me.Button1.Location = New System.Drawing.Point(213, 0)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 26)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "Ok"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'Resolutions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(504, 497)
        Me.ControlBox = False
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Resolutions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Warning"
        Me.TopMost = True
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents lblProblem As System.Windows.Forms.Label
    Friend WithEvents lblProbDesc As System.Windows.Forms.Label
    Friend WithEvents lblRecSoln As System.Windows.Forms.Label
    Friend WithEvents lblRecSolnDesc As System.Windows.Forms.Label
    Friend WithEvents lblReasons As System.Windows.Forms.Label
    Friend WithEvents lblReasonsDesc As System.Windows.Forms.Label
    Friend WithEvents lblRisks As System.Windows.Forms.Label
    Friend WithEvents lblRisksDesc As System.Windows.Forms.Label
    Friend WithEvents lblSteps As System.Windows.Forms.Label
    Friend WithEvents lblStepsDesc As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Button1 As System.Windows.Forms.Button
End Class
