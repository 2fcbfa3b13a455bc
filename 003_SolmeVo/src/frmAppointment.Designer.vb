<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAppointment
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
        Dim DayOfWeek1 As Infragistics.Win.UltraWinSchedule.DayOfWeek = New Infragistics.Win.UltraWinSchedule.DayOfWeek(System.DayOfWeek.Sunday)
        Dim DayOfWeek2 As Infragistics.Win.UltraWinSchedule.DayOfWeek = New Infragistics.Win.UltraWinSchedule.DayOfWeek(System.DayOfWeek.Saturday)
        Dim Appearance17 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAppointment))
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Me.UltraCalendarInfo1 = New Infragistics.Win.UltraWinSchedule.UltraCalendarInfo(Me.components)
        Me.UltraCalendarLook1 = New Infragistics.Win.UltraWinSchedule.UltraCalendarLook(Me.components)
        Me.UltraDayView1 = New Infragistics.Win.UltraWinSchedule.UltraDayView
        Me.UltraMonthViewMulti1 = New Infragistics.Win.UltraWinSchedule.UltraMonthViewMulti
        Me.UltraPictureBox1 = New Infragistics.Win.UltraWinEditors.UltraPictureBox
        Me.UltraComboEditor1 = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.chkworkweekview = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.lblemployeename = New Infragistics.Win.Misc.UltraLabel
        CType(Me.UltraDayView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraMonthViewMulti1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraComboEditor1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkworkweekview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'UltraCalendarInfo1
        '
        '
        'UltraCalendarInfo1.DataBindingsForAppointments
        '
        Me.UltraCalendarInfo1.DataBindingsForAppointments.BindingContextControl = Me
        '
        'UltraCalendarInfo1.DataBindingsForOwners
        '
        Me.UltraCalendarInfo1.DataBindingsForOwners.BindingContextControl = Me
        DayOfWeek1.IsWorkDay = True
        DayOfWeek2.IsWorkDay = True
        Me.UltraCalendarInfo1.DaysOfWeek.Add(DayOfWeek1)
        Me.UltraCalendarInfo1.DaysOfWeek.Add(DayOfWeek2)
        Me.UltraCalendarInfo1.FirstDayOfWeek = Infragistics.Win.UltraWinSchedule.FirstDayOfWeek.Sunday
        '
        'UltraCalendarLook1
        '
        Appearance17.FontData.BoldAsString = "True"
        Me.UltraCalendarLook1.TodayAppearance = Appearance17
        Me.UltraCalendarLook1.ViewStyle = Infragistics.Win.UltraWinSchedule.ViewStyle.Office2007
        '
        'UltraDayView1
        '
        Me.UltraDayView1.CalendarInfo = Me.UltraCalendarInfo1
        Me.UltraDayView1.CalendarLook = Me.UltraCalendarLook1
        Me.UltraDayView1.Location = New System.Drawing.Point(189, 41)
        Me.UltraDayView1.Name = "UltraDayView1"
        Me.UltraDayView1.Size = New System.Drawing.Size(374, 584)
        Me.UltraDayView1.TabIndex = 0
        Me.UltraDayView1.Text = "UltraDayView1"
        '
        'UltraMonthViewMulti1
        '
        Me.UltraMonthViewMulti1.BackColor = System.Drawing.SystemColors.Window
        Me.UltraMonthViewMulti1.CalendarInfo = Me.UltraCalendarInfo1
        Me.UltraMonthViewMulti1.CalendarLook = Me.UltraCalendarLook1
        Me.UltraMonthViewMulti1.Location = New System.Drawing.Point(22, 311)
        Me.UltraMonthViewMulti1.MonthDimensions = New System.Drawing.Size(1, 2)
        Me.UltraMonthViewMulti1.MonthOrientation = Infragistics.Win.UltraWinSchedule.MonthOrientation.AcrossThenDown
        Me.UltraMonthViewMulti1.Name = "UltraMonthViewMulti1"
        Me.UltraMonthViewMulti1.Size = New System.Drawing.Size(142, 248)
        Me.UltraMonthViewMulti1.TabIndex = 1
        '
        'UltraPictureBox1
        '
        Me.UltraPictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.UltraPictureBox1.BorderShadowColor = System.Drawing.Color.Black
        Me.UltraPictureBox1.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Me.UltraPictureBox1.DrawBorderShadow = True
        Me.UltraPictureBox1.Image = CType(resources.GetObject("UltraPictureBox1.Image"), Object)
        Me.UltraPictureBox1.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.UltraPictureBox1.Location = New System.Drawing.Point(22, 12)
        Me.UltraPictureBox1.Name = "UltraPictureBox1"
        Me.UltraPictureBox1.Size = New System.Drawing.Size(152, 128)
        Me.UltraPictureBox1.TabIndex = 2
        Me.UltraPictureBox1.UseFlatMode = Infragistics.Win.DefaultableBoolean.True
        '
        'UltraComboEditor1
        '
        Me.UltraComboEditor1.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.WindowsVista
        Me.UltraComboEditor1.Font = New System.Drawing.Font("Verdana", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UltraComboEditor1.Location = New System.Drawing.Point(189, 12)
        Me.UltraComboEditor1.Name = "UltraComboEditor1"
        Me.UltraComboEditor1.Size = New System.Drawing.Size(374, 25)
        Me.UltraComboEditor1.TabIndex = 3
        Me.UltraComboEditor1.Text = "UltraComboEditor1"
        '
        'chkworkweekview
        '
        Me.chkworkweekview.Location = New System.Drawing.Point(22, 608)
        Me.chkworkweekview.Name = "chkworkweekview"
        Me.chkworkweekview.Size = New System.Drawing.Size(115, 17)
        Me.chkworkweekview.TabIndex = 4
        Me.chkworkweekview.Text = "Work week view"
        Me.chkworkweekview.UseFlatMode = Infragistics.Win.DefaultableBoolean.True
        '
        'lblemployeename
        '
        Appearance7.TextHAlignAsString = "Center"
        Me.lblemployeename.Appearance = Appearance7
        Me.lblemployeename.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblemployeename.Location = New System.Drawing.Point(12, 136)
        Me.lblemployeename.Name = "lblemployeename"
        Me.lblemployeename.Size = New System.Drawing.Size(171, 15)
        Me.lblemployeename.TabIndex = 5
        Me.lblemployeename.Text = "Employee"
        '
        'frmAppointment
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(568, 637)
        Me.Controls.Add(Me.lblemployeename)
        Me.Controls.Add(Me.chkworkweekview)
        Me.Controls.Add(Me.UltraComboEditor1)
        Me.Controls.Add(Me.UltraPictureBox1)
        Me.Controls.Add(Me.UltraMonthViewMulti1)
        Me.Controls.Add(Me.UltraDayView1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAppointment"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Appointment"
        CType(Me.UltraDayView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraMonthViewMulti1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraComboEditor1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkworkweekview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents UltraCalendarInfo1 As Infragistics.Win.UltraWinSchedule.UltraCalendarInfo
    Friend WithEvents UltraCalendarLook1 As Infragistics.Win.UltraWinSchedule.UltraCalendarLook
    Friend WithEvents UltraDayView1 As Infragistics.Win.UltraWinSchedule.UltraDayView
    Friend WithEvents UltraMonthViewMulti1 As Infragistics.Win.UltraWinSchedule.UltraMonthViewMulti
    Friend WithEvents UltraPictureBox1 As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents UltraComboEditor1 As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents chkworkweekview As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents lblemployeename As Infragistics.Win.Misc.UltraLabel

End Class
