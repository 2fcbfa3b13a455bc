Imports Infragistics.Win.UltraWinSchedule

Public Class frmOwners
    ' Private instance field to hold on to the UltraCalendarInfo object that gets passed to us via
    ' the constructor.
    Private _calendarInfo As UltraCalendarInfo = Nothing

    ' Initialization flag. We use this to tell us when we're in the process of populating
    ' the edit fields with values from an owner.
    Private isInitializing As Boolean = False

    ''' <summary>
    ''' Requires calendarInfo. owner may be Nothing, in which case the first owner in the list is
    ''' shown.
    ''' </summary>
    Public Sub New(ByVal calendarInfo As UltraCalendarInfo, ByVal owner As Owner)

        If calendarInfo Is Nothing Then
            Throw New ArgumentNullException()
        End If
        ' Populate the private calendarInfo field so that we can access it wherever
        ' we need to
        _calendarInfo = calendarInfo

        ' Initialize the form's components
        InitializeComponent()

        ' Populate the list
        PopulateList(True)

        ' Hook the propertyvaluechanged event for each property grid
        AddHandler propGridDayAppearance.PropertyValueChanged, AddressOf propGrid_PropertyValueChanged
        AddHandler propGridAlternateMonthDayAppearance.PropertyValueChanged, AddressOf propGrid_PropertyValueChanged
        AddHandler propGridHeaderAppearance.PropertyValueChanged, AddressOf propGrid_PropertyValueChanged
        AddHandler propGridNonWorkingTimeSlotAppearance.PropertyValueChanged, AddressOf propGrid_PropertyValueChanged
        AddHandler propGridSelectedTimeSlotAppearance.PropertyValueChanged, AddressOf propGrid_PropertyValueChanged
        AddHandler propGridWorkingHourTimeSlotAppearance.PropertyValueChanged, AddressOf propGrid_PropertyValueChanged

        ' Hook the check state events
        AddHandler chkVisible.CheckStateChanged, AddressOf chk_CheckStateChanged
        AddHandler chkLocked.CheckStateChanged, AddressOf chk_CheckStateChanged
        AddHandler chkAppointmentActionsEnabled.CheckStateChanged, AddressOf chk_CheckStateChanged

        ' Hook the text change events
        AddHandler txtName.TextChanged, AddressOf txt_TextChanged
        AddHandler txtEmailAddress.TextChanged, AddressOf txt_TextChanged
        AddHandler txtKey.TextChanged, AddressOf txt_TextChanged

        ' Hook the command button click events
        AddHandler cmdOk.Click, AddressOf cmd_Click
        AddHandler cmdCancel.Click, AddressOf cmd_Click
        AddHandler cmdApply.Click, AddressOf cmd_Click

        ' Initialize the selected owner
        If Not owner Is Nothing Then
            ' Called directly on a match because if owner is already at index 0, the SelectedIndex
            ' assignment below changes nothing and raises no event. Otherwise the assignment re-runs
            ' InitializeEditPanel through the event.
            Dim i As Integer
            For i = 0 To lstOwners.Items.Count - 1
                Dim temp As OwnerListItem = CType(lstOwners.Items(i), OwnerListItem)
                ' Matched by reference, so an owner that is not in CalendarInfo.Owners leaves the
                ' first item selected.
                If Not temp Is Nothing AndAlso temp.Owner Is owner Then
                    InitializeEditPanel(owner)
                    lstOwners.SelectedIndex = i
                    Exit For
                End If
            Next
        End If
    End Sub

#Region "Form Appearance"

    ' Accessor for the calendar info property.
    Public ReadOnly Property CalendarInfo() As UltraCalendarInfo
        Get
            Return _calendarInfo
        End Get
    End Property

    Private ReadOnly Property SelectedOwner() As Owner
        Get
            ' SelectedIndex is -1 when the list is empty or nothing is selected. In that case
            ' SaveItem does nothing.
            If lstOwners.SelectedIndex = -1 Then
                Return Nothing
            End If

            Dim item As OwnerListItem = CType(lstOwners.SelectedItem, OwnerListItem)
            Return IIf(Not item Is Nothing, item.Owner, Nothing)
        End Get
    End Property

    Private Sub lstOwners_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstOwners.SelectedIndexChanged
        InitializeEditPanel(SelectedOwner)
    End Sub

    Private Sub propGrid_PropertyValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs)
        SetCommandButtonsEnabledState(True)
    End Sub

    Private Sub chk_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs)
        SetCommandButtonsEnabledState(True)
    End Sub

    Private Sub txt_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        SetCommandButtonsEnabledState(True)
    End Sub

    Private Sub cmd_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim clickedButton As Infragistics.Win.Misc.UltraButton = CType(sender, Infragistics.Win.Misc.UltraButton)

        If clickedButton Is cmdOk Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        ElseIf clickedButton Is cmdCancel Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If

        ' Apply saves but keeps the dialog's state. OK saves, then closes.
        If clickedButton Is cmdOk OrElse clickedButton Is cmdApply Then
            SaveItem()
            If clickedButton Is cmdOk Then
                Me.Close()
            Else
                ' Rebuilt so each item's text reflects the saved values. Passing False means this
                ' call does not reselect index 0.
                Dim selectedIndex As Integer = lstOwners.SelectedIndex
                PopulateList(False)
                lstOwners.SelectedIndex = selectedIndex
            End If
        ElseIf clickedButton Is cmdCancel Then
            Me.Close()
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
    End Sub

    Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdApply.Click
    End Sub

    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOk.Click
    End Sub

#End Region ' Form Appearance

#Region "Private Methods"

    ''' <summary>
    ''' An empty Owners collection leaves the list empty with no selection.
    ''' </summary>
    Private Sub PopulateList(ByVal resetSelectedIndex As Boolean)
        ' Clear the items collection
        lstOwners.Items.Clear()

        ' Add an item to the list for each owner in the Owners collection
        Dim i As Integer
        For i = 0 To CalendarInfo.Owners.Count - 1
            Dim owner As Owner = CalendarInfo.Owners(i)
            ' Add the owner to the list
            Dim olistItem As OwnerListItem

            olistItem = New OwnerListItem(owner)

            lstOwners.Items.Add(olistItem)
        Next
        If lstOwners.Items.Count > 0 Then
            ' Select the first item in the list
            If resetSelectedIndex Then
                lstOwners.SelectedIndex = 0
            End If
        End If

    End Sub

    ''' <summary>
    ''' A Nothing owner clears the fields and sets the check boxes to Indeterminate. The property
    ''' grids edit the objects returned by the owner's appearance properties, and SaveItem never
    ''' writes appearances.
    ''' </summary>
    Private Sub InitializeEditPanel(ByVal [owner] As Owner)
        Try
            ' Set the initializing flag to True
            isInitializing = True

            If Not [owner] Is Nothing Then
                ' Populate the text fields
                txtName.Text = [owner].Name
                txtEmailAddress.Text = [owner].EmailAddress
                txtKey.Text = [owner].Key

                ' Populate the checkboxes
                chkVisible.Checked = [owner].Visible
                chkLocked.Checked = [owner].Locked
                ' Reads the resolved value, but SaveItem writes an explicit True or False. Saving
                ' therefore replaces a Default setting with a fixed one.
                chkAppointmentActionsEnabled.Checked = [owner].AppointmentActionsEnabledResolved

                ' Populate appearances
                propGridAlternateMonthDayAppearance.SelectedObject = [owner].AlternateMonthDayAppearance
                propGridDayAppearance.SelectedObject = [owner].DayAppearance
                propGridHeaderAppearance.SelectedObject = [owner].HeaderAppearance
                propGridNonWorkingTimeSlotAppearance.SelectedObject = [owner].NonWorkingHourTimeSlotAppearance
                propGridSelectedTimeSlotAppearance.SelectedObject = [owner].SelectedTimeSlotAppearance
                propGridWorkingHourTimeSlotAppearance.SelectedObject = [owner].WorkingHourTimeSlotAppearance
            Else
                ' Clear the text fields
                txtName.Text = String.Empty
                txtEmailAddress.Text = String.Empty
                txtKey.Text = String.Empty

                ' Reset the checkboxes
                chkVisible.CheckState = CheckState.Indeterminate
                chkLocked.CheckState = CheckState.Indeterminate
                chkAppointmentActionsEnabled.CheckState = CheckState.Indeterminate

                ' Clear appearances
                propGridAlternateMonthDayAppearance.SelectedObject = Nothing
                propGridDayAppearance.SelectedObject = Nothing
                propGridHeaderAppearance.SelectedObject = Nothing
                propGridNonWorkingTimeSlotAppearance.SelectedObject = Nothing
                propGridSelectedTimeSlotAppearance.SelectedObject = Nothing
                propGridWorkingHourTimeSlotAppearance.SelectedObject = Nothing
            End If
        Finally
            ' Runs even if loading throws, so the flag never stays set. The buttons are then
            ' disabled because the fields now match the owner.
            isInitializing = False
            SetCommandButtonsEnabledState(False)
        End Try
    End Sub

    Private Sub SaveItem()
        Dim currentOwner As Owner = SelectedOwner

        If Not currentOwner Is Nothing Then
            ' Store the text fields
            currentOwner.Name = txtName.Text
            currentOwner.EmailAddress = txtEmailAddress.Text
            currentOwner.Key = txtKey.Text

            ' Store the checkboxes
            currentOwner.Visible = chkVisible.Checked
            currentOwner.Locked = chkLocked.Checked
            ' Only True or False is ever stored, never DefaultableBoolean.Default.
            currentOwner.AppointmentActionsEnabled = IIf(chkAppointmentActionsEnabled.Checked, Infragistics.Win.DefaultableBoolean.True, Infragistics.Win.DefaultableBoolean.False)

            SetCommandButtonsEnabledState(False)
        End If
    End Sub

    ''' <summary>
    ''' OK and Apply are toggled together, so OK stays disabled until something is edited after a
    ''' load or save.
    ''' </summary>
    Private Sub SetCommandButtonsEnabledState(ByVal enabled As Boolean)
        If isInitializing Then
            Return
        End If

        cmdApply.Enabled = enabled
        cmdOk.Enabled = enabled
    End Sub

#End Region ' Private Methods

End Class
