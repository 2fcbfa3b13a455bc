' Designer-generated partial class for a Windows Forms window. It holds the references to the
' form's controls, most of them Infragistics tab, panel, label, button, check-box and combo
' editors, along with standard DateTimePicker, ImageList and PictureBox controls. It also
' overrides Dispose so the designer's component container is released before the base form tears
' itself down. One private Boolean flag sits beside the control fields, and no code in this part
' reads or sets it.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmFullScheduling
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes MyBase.Dispose run even if disposing the component container
        ' throws, so the form's window handle and child controls are still released.
        Try
            ' A disposing value of True means the call came through Dispose() rather than the
            ' finalizer, and managed objects should only be touched in that case. The Nothing
            ' check covers a form whose container was never created, because components is only
            ' assigned when the form has non-control components such as an ImageList.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base Form.Dispose destroys the handle and disposes the controls in the Controls
            ' collection. That is why the control fields below need no explicit cleanup here.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declaring the controls as Friend WithEvents makes them reachable from anywhere in the
    ''' assembly, and lets methods with Handles clauses bind to their events. Assigning a new object
    ''' to one of these fields moves those handlers from the old control to the new one.
    ''' </summary>
    Friend WithEvents UltraTabControl1 As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents UltraTabPageControl1 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents PanContainer As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents UltraLabel16 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents btnbrowse3 As Infragistics.Win.Misc.UltraButton
    ''' <summary>
    ''' An ImageList is a non-control component, so it is the kind of object that ends up in the
    ''' components container disposed above instead of in the Controls collection.
    ''' </summary>
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents lblmonthLocation As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel14 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel15 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel13 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents chkCompress As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents lblcompressDesc As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lblcompression As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ChkSecBackup As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents cmbMin As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents BtnBrowse1 As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btnbrowse2 As Infragistics.Win.Misc.UltraButton
    Friend WithEvents CmbDays As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents UltraLabel12 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel11 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel10 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel9 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel8 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel6 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel5 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lblDelDes As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel2 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel1 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ChkSch2 As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents ChkSch1 As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    ''' <summary>
    ''' DtSch2 and DtSch1 are standard WinForms DateTimePicker controls, unlike the Infragistics
    ''' editors around them. Their value is read through the Value property as a DateTime.
    ''' </summary>
    Friend WithEvents DtSch2 As System.Windows.Forms.DateTimePicker
    Friend WithEvents DtSch1 As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblsch2 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel3 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lblsch1 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lblSecondary As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lblSecDes As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel7 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ChkDBEnabled As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents lblPrimary As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lblPrmDes As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lblloc1 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ChkFBYes As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents LblFBDes As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel4 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraTabPageControl2 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents ChkDBCheck As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents UltraLabel19 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents DBCheckCombo As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents UltraLabel18 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents btnDefault As Infragistics.Win.Misc.UltraButton
    Friend WithEvents BtnCancel As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btnOk As Infragistics.Win.Misc.UltraButton
    Friend WithEvents UltraLabel20 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel17 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel21 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ChkWakeUp As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents UltraLabel22 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents chk_deletebak As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents UltraLabel23 As Infragistics.Win.Misc.UltraLabel
    ''' <summary>
    ''' FB_Timescheduler is another standard DateTimePicker, declared separately from the two DtSch
    ''' pickers.
    ''' </summary>
    Friend WithEvents FB_Timescheduler As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblcloudinfo As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents gdrive_email As Infragistics.Win.Misc.UltraLabel
    ''' <summary>
    ''' gdrive_pic is a standard PictureBox, and the labels declared next to it are plain
    ''' Infragistics labels.
    ''' </summary>
    Friend WithEvents gdrive_pic As System.Windows.Forms.PictureBox
    Friend WithEvents gdrive_uname As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents gdrive_login_label As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents gdrive_logout As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents gdrive_login As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel27 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel26 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents rb_gdrive As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents UltraLabel25 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel24 As Infragistics.Win.Misc.UltraLabel

    ''' <summary>
    ''' IsReConfig is the only field here that is not a Friend WithEvents control. It is private and
    ''' defaults to False until some code assigns it.
    ''' </summary>
    Private IsReConfig As Boolean
End Class
