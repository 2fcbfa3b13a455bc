<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBlock_Resources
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
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Me.UGrid_Res = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.cmbType = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.DTFrom = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
        Me.DTTo = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
        Me.cmbRes_emp = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.CMDOK = New Infragistics.Win.Misc.UltraButton
        Me.UltraDataSource1 = New Infragistics.Win.UltraWinDataSource.UltraDataSource(Me.components)
        Me.UltraDataSource2 = New Infragistics.Win.UltraWinDataSource.UltraDataSource(Me.components)
        Me.cmbReasonType = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.txtComment = New System.Windows.Forms.TextBox
        Me.lblType = New System.Windows.Forms.Label
        Me.lblEmp_Resource = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        CType(Me.UGrid_Res, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DTFrom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DTTo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbRes_emp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraDataSource1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraDataSource2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbReasonType, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'UGrid_Res
        '
        Me.UGrid_Res.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Me.UGrid_Res.DisplayLayout.EmptyRowSettings.ShowEmptyRows = True
        Me.UGrid_Res.DisplayLayout.EmptyRowSettings.Style = Infragistics.Win.UltraWinGrid.EmptyRowStyle.ExtendFirstCell
        Me.UGrid_Res.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes
        Me.UGrid_Res.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True
        Me.UGrid_Res.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
        Me.UGrid_Res.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
        Me.UGrid_Res.DisplayLayout.Scrollbars = Infragistics.Win.UltraWinGrid.Scrollbars.None
        Me.UGrid_Res.DisplayLayout.TabNavigation = Infragistics.Win.UltraWinGrid.TabNavigation.NextControl
        Me.UGrid_Res.Location = New System.Drawing.Point(12, 200)
        Me.UGrid_Res.Name = "UGrid_Res"
        Me.UGrid_Res.Size = New System.Drawing.Size(837, 280)
        Me.UGrid_Res.TabIndex = 7
        Me.UGrid_Res.UseFlatMode = Infragistics.Win.DefaultableBoolean.True
        '
        'cmbType
        '
        Me.cmbType.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2003
        Me.cmbType.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.cmbType.Location = New System.Drawing.Point(105, 12)
        Me.cmbType.Name = "cmbType"
        Me.cmbType.Size = New System.Drawing.Size(267, 21)
        Me.cmbType.TabIndex = 0
        '
        'DTFrom
        '
        Me.DTFrom.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2003
        Me.DTFrom.FormatProvider = New System.Globalization.CultureInfo("en-GB")
        Me.DTFrom.Location = New System.Drawing.Point(105, 140)
        Me.DTFrom.MaskInput = "{date} {longtime}"
        Me.DTFrom.Name = "DTFrom"
        Me.DTFrom.Size = New System.Drawing.Size(165, 21)
        Me.DTFrom.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
        Me.DTFrom.TabIndex = 4
        '
        'DTTo
        '
        Me.DTTo.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2003
        Me.DTTo.FormatProvider = New System.Globalization.CultureInfo("en-GB")
        Me.DTTo.Location = New System.Drawing.Point(105, 167)
        Me.DTTo.MaskInput = "{date} {longtime}"
        Me.DTTo.Name = "DTTo"
        Me.DTTo.Size = New System.Drawing.Size(165, 21)
        Me.DTTo.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
        Me.DTTo.TabIndex = 5
        '
        'cmbRes_emp
        '
        Me.cmbRes_emp.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2003
        Me.cmbRes_emp.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.cmbRes_emp.Location = New System.Drawing.Point(105, 39)
        Me.cmbRes_emp.Name = "cmbRes_emp"
        Me.cmbRes_emp.Size = New System.Drawing.Size(267, 21)
        Me.cmbRes_emp.TabIndex = 1
        '
        'CMDOK
        '
        Appearance1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.CMDOK.Appearance = Appearance1
        Me.CMDOK.ButtonStyle = Infragistics.Win.UIElementButtonStyle.TaskPaneButton
        Me.CMDOK.Location = New System.Drawing.Point(276, 168)
        Me.CMDOK.Name = "CMDOK"
        Me.CMDOK.Size = New System.Drawing.Size(96, 20)
        Me.CMDOK.TabIndex = 6
        Me.CMDOK.Text = "Save"
        '
        'UltraDataSource1
        '
        Me.UltraDataSource1.Band.AllowDelete = Infragistics.Win.DefaultableBoolean.True
        '
        'cmbReasonType
        '
        Me.cmbReasonType.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2003
        Me.cmbReasonType.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.cmbReasonType.Location = New System.Drawing.Point(105, 66)
        Me.cmbReasonType.Name = "cmbReasonType"
        Me.cmbReasonType.Size = New System.Drawing.Size(267, 21)
        Me.cmbReasonType.TabIndex = 2
        '
        'txtComment
        '
        Me.txtComment.BackColor = System.Drawing.Color.White
        Me.txtComment.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtComment.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.txtComment.Location = New System.Drawing.Point(105, 93)
        Me.txtComment.MaxLength = 250
        Me.txtComment.Multiline = True
        Me.txtComment.Name = "txtComment"
        Me.txtComment.Size = New System.Drawing.Size(267, 42)
        Me.txtComment.TabIndex = 3
        '
        'lblType
        '
        Me.lblType.AutoSize = True
        Me.lblType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblType.ForeColor = System.Drawing.Color.Black
        Me.lblType.Location = New System.Drawing.Point(16, 16)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(35, 13)
        Me.lblType.TabIndex = 36
        Me.lblType.Text = "Type"
        '
        'lblEmp_Resource
        '
        Me.lblEmp_Resource.AutoSize = True
        Me.lblEmp_Resource.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEmp_Resource.ForeColor = System.Drawing.Color.Black
        Me.lblEmp_Resource.Location = New System.Drawing.Point(16, 43)
        Me.lblEmp_Resource.Name = "lblEmp_Resource"
        Me.lblEmp_Resource.Size = New System.Drawing.Size(59, 13)
        Me.lblEmp_Resource.TabIndex = 37
        Me.lblEmp_Resource.Text = "Emp/Res"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(16, 74)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(78, 13)
        Me.Label1.TabIndex = 38
        Me.Label1.Text = "Reason type"
        '
        'ToolTip
        '
        Me.ToolTip.IsBalloon = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(16, 93)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 13)
        Me.Label2.TabIndex = 39
        Me.Label2.Text = "Comments"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Black
        Me.Label3.Location = New System.Drawing.Point(16, 150)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(75, 31)
        Me.Label3.TabIndex = 40
        Me.Label3.Text = "Block for the period"
        '
        'frmBlock_Resources
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(849, 485)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblEmp_Resource)
        Me.Controls.Add(Me.lblType)
        Me.Controls.Add(Me.txtComment)
        Me.Controls.Add(Me.cmbReasonType)
        Me.Controls.Add(Me.CMDOK)
        Me.Controls.Add(Me.cmbRes_emp)
        Me.Controls.Add(Me.DTTo)
        Me.Controls.Add(Me.DTFrom)
        Me.Controls.Add(Me.cmbType)
        Me.Controls.Add(Me.UGrid_Res)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBlock_Resources"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Block Resources and Employees"
        CType(Me.UGrid_Res, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DTFrom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DTTo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbRes_emp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraDataSource1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraDataSource2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbReasonType, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents UGrid_Res As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents cmbType As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents DTFrom As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Friend WithEvents DTTo As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Friend WithEvents cmbRes_emp As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents CMDOK As Infragistics.Win.Misc.UltraButton
    Friend WithEvents UltraDataSource1 As Infragistics.Win.UltraWinDataSource.UltraDataSource
    Friend WithEvents UltraDataSource2 As Infragistics.Win.UltraWinDataSource.UltraDataSource
    Friend WithEvents cmbReasonType As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents txtComment As System.Windows.Forms.TextBox
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents lblEmp_Resource As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
End Class
