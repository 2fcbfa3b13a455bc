''' <summary>
''' Lets the user block an employee or a resource for a time range, and lists, edits and deletes
''' those blocks in a grid. Choosing a type in cmbType sets the shared type field, fills cmbRes_emp
''' with the matching employees or resources and reloads the grid through LoadData, which builds its
''' query from that field. Each block is saved as two linked rows: an appointment in tblAppointments
''' and a tbl_Res_Emp_Blk row whose TREB_APP_ID holds the appointment's id. Saving, editing and
''' deleting all handle that pair together, and the appointment is inserted first so its id is
''' known.
''' </summary>
Public Class frmBlock_Resources

  Private Sub frmBlock_Resources_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    cmbType.Items.Add("Resource")
    cmbType.Items.Add("Employee")
    ' The first argument is the value read back through cmbReasonType.Value and stored as the
    ' reason code; the second is the text shown.
    cmbReasonType.Items.Add("O", "OFF")
    cmbReasonType.Items.Add("L", "LEAVE")
    cmbReasonType.Items.Add("B", "BREAK")
    cmbReasonType.SelectedIndex = 0

    'tooltips
    ToolTip.SetToolTip(cmbType, "Select Type [Employee \ Resources]")
    ToolTip.SetToolTip(cmbRes_emp, "Select Employee list")
    ToolTip.SetToolTip(cmbReasonType, "Select Reason")
    ToolTip.SetToolTip(txtComment, "Enter Reason for Blocking")
    ToolTip.SetToolTip(DTFrom, "Select FromDate with time")
    ToolTip.SetToolTip(DTTo, "Select ToDate with time")
    ToolTip.SetToolTip(UGrid_Res, "for save the modification press Enter")
    ' Selecting an item raises cmbType.ValueChanged, which fills the list combo and loads the
    ' grid; it comes last so the reason list and tooltips are already set up, and the form opens
    ' on Resource.
    cmbType.SelectedIndex = 0
  End Sub

  ''' <summary>
  ''' tblRes is the grid's data source; type holds the upper-cased type, EMPLOYEE or RESOURCE, and
  ''' is written by the type combo handler, CMDOK_Click and the grid's Enter handler.
  ''' </summary>
  Dim tblRes As DataTable
  Dim type As String
  ''' <summary>
  ''' Rebuilds the grid from the current value of type; both queries return the same eight columns
  ''' in the same order, joining blocks to the employee or resource master for the display name, so
  ''' SetGridLayout_Dtl can address columns by position.
  ''' </summary>
  Public Sub LoadData()

    Try
      Dim strSql As String = ""

      With UGrid_Res
        If type = "EMPLOYEE" Then
          strSql = "SELECT TREB_Rs_Emp_ID AS 'EMP_ID',msm_name as 'Resources_Employee',TREB_fromDate as 'From date',TREB_ToDate as 'To Date', TREB_Type as 'Type' ,TREB_ReasonType AS 'Reason Type',TREB_Comment as 'Comments',TREB_APP_ID as 'App_id' from  tbl_Res_Emp_Blk inner join  med_sales_man on TREB_Rs_Emp_ID=msm_code where TREB_type='" & type & "'"
        ElseIf type = "RESOURCE" Then
          strSql = "SELECT TREB_Rs_Emp_ID AS 'EMP_ID',mrm_name as 'Resources_Employee',TREB_fromDate as 'From date',TREB_ToDate as 'To Date', TREB_Type as 'Type',TREB_ReasonType AS 'Reason Type',TREB_Comment as 'Comments',TREB_APP_ID as 'App_id' from  tbl_Res_Emp_Blk inner join  MED_RESOURCE_MASTER on TREB_Rs_Emp_ID=mrm_id where TREB_type='" & type & "'"
        End If
        tblRes = db.GET_TABLE(strSql)
        .DataSource = tblRes
        SetGridLayout_Dtl()
      End With
    Catch ex As Exception
      MsgBox(ex.ToString())
    End Try

  End Sub

  ''' <summary>
  ''' Column positions follow the SELECT order in LoadData: 0 id, 1 name, 2 from, 3 to, 4 type, 5
  ''' reason, 6 comment, 7 appointment id. The id, type, reason and appointment id stay in the row
  ''' but are hidden, since the Enter and delete handlers read them by index.
  ''' </summary>
  Sub SetGridLayout_Dtl()
    With UGrid_Res
      Pub_Set_Grid_Layout(UGrid_Res)
      .DisplayLayout.Bands(0).Columns(0).Hidden = True
      .DisplayLayout.Bands(0).Columns(5).Hidden = True
      .DisplayLayout.Bands(0).Columns(4).Hidden = True
      .DisplayLayout.Bands(0).Columns(7).Hidden = True
      .DisplayLayout.Bands(0).Columns(1).Width = 175
      .DisplayLayout.Bands(0).Columns(2).Width = 165
      .DisplayLayout.Bands(0).Columns(3).Width = 165
      .DisplayLayout.Bands(0).Columns(4).Width = 165
      .DisplayLayout.Bands(0).Columns(6).Width = 300
      ' The name is read-only, while the dates and comment stay editable for the Enter-key update.
      .DisplayLayout.Bands(0).Columns(1).CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
      .DisplayLayout.Bands(0).Columns(2).Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DateTime
      .DisplayLayout.Bands(0).Columns(3).Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DateTime

      ' Clicking the name or a date selects the whole row instead of entering the cell.
      .DisplayLayout.Bands(0).Columns(1).CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
      .DisplayLayout.Bands(0).Columns(2).CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
      .DisplayLayout.Bands(0).Columns(3).CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect


    End With
  End Sub

  ''' <summary>
  ''' Despite its name this handles cmbType, and an empty text does nothing. Either branch rebinds
  ''' cmbRes_emp; the reason combo is enabled only for employees, but its current value is still
  ''' read and saved for resources.
  ''' </summary>
  Private Sub cmbRes_Emp_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbType.ValueChanged
    If cmbType.Text <> "" Then

      Dim strSql, valueMember, displayMember As String
      type = UCase(cmbType.Text)

      If UCase(cmbType.Text) = "EMPLOYEE" Then

        strSql = "SELECT msm_code,MSM_NAME FROM MED_SALES_MAN"
        valueMember = "MSM_code"
        displayMember = "MSM_NAME"
        Load_Employees(strSql, valueMember, displayMember, "EMPLOYEE")
        cmbReasonType.Enabled = True
      ElseIf UCase(cmbType.Text) = "RESOURCE" Then
        strSql = "SELECT MRM_ID,MRM_NAME FROM MED_RESOURCE_MASTER"
        valueMember = "MRM_ID"
        displayMember = "MRM_NAME"
        Load_Employees(strSql, valueMember, displayMember, "RESOURCE")
        cmbReasonType.Enabled = False
      End If

      lblEmp_Resource.Text = cmbType.Text
      LoadData()
    End If
  End Sub

  ''' <summary>
  ''' Binds cmbRes_emp to the rows of sql. With no rows it reports the type and closes the whole
  ''' form. For employees it tries to reselect Customer_Appointment._LAST_SELECTED_EMP_LISTINDEX,
  ''' comparing it against the value column rather than a list position.
  ''' </summary>
  Private Sub Load_Employees(ByVal sql As String, ByVal valueMember As String, ByVal displayMember As String, ByVal type As String)
    Dim tblEMployees As New DataTable
    Dim M_Customers_reader As DataTable
    Dim TableCode As String = ""

    Dim item As DataRow
    M_Customers_reader = db.GET_TABLE(sql)
    If M_Customers_reader.Rows.Count <= 0 Then
      MsgBox(type + "is not available", MsgBoxStyle.Information)
      Me.Close()
      Exit Sub
    End If
    TableCode = M_Customers_reader.TableName
    cmbRes_emp.DataSource = M_Customers_reader
    cmbRes_emp.ValueMember = valueMember
    cmbRes_emp.DisplayMember = displayMember

    ' index counts rows until a match; a match selects that position and sets index to -1, so the
    ' fallback below runs only when nothing matched. Example: codes 5, 9, 12 with a stored 9
    ' select position 1; a stored 7 leaves index at 3 and position 0 is selected.
    Dim index As Long = 0
    With Customer_Appointment
      If ._LAST_SELECTED_EMP_LISTINDEX > 0 And type = "EMPLOYEE" Then
        For Each item In M_Customers_reader.Rows
          If item(valueMember) = ._LAST_SELECTED_EMP_LISTINDEX Then
            cmbRes_emp.SelectedIndex = index
            index = -1
            Exit For
          Else
            index = index + 1
          End If
        Next
        If index > 0 Then
          cmbRes_emp.SelectedIndex = 0
        End If
      Else
        cmbRes_emp.SelectedIndex = 0
      End If
    End With
  End Sub


  ''' <summary>
  ''' Saves a new block from the form fields: it refuses when the chosen id already has an
  ''' overlapping block of the same type, then inserts the appointment, reads its id and inserts the
  ''' block row pointing to it.
  ''' </summary>
  Private Sub CMDOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMDOK.Click
    Try
      Dim App_ID, Comments As String
      Dim diff_Minutes As Integer
      Dim Res_Emp_ID As Integer
      Dim Res_Emp_Name As String
      Dim FromDate, dest_Date As DateTime
      'date
      Dim reasontype As String
      Dim from_time As DateTime
      Dim ToDate As DateTime
      'date
      Res_Emp_ID = cmbRes_emp.Value
      Res_Emp_Name = cmbRes_emp.Text
      from_time = DTFrom.DateTime
      ToDate = DTTo.DateTime
      type = UCase(cmbType.Text)
      reasontype = cmbReasonType.Value
      Comments = Replace(txtComment.Text, "'", "''")
      ' Duration in whole minutes; for example 09:30 to 11:15 gives 105.
      diff_Minutes = DateDiff(DateInterval.Minute, from_time, ToDate)


      ' Formatting as a short date and converting back drops the time, leaving midnight of the
      ' start day as the appointment date.
      dest_Date = FormatDateTime(from_time, DateFormat.ShortDate)
      If cmbRes_emp.Text = "" Then
        MsgBox("Please select Employee \ Resources first")
        Exit Sub
      End If
      ' The three BETWEEN tests catch every overlap: new start inside an existing block, new end
      ' inside it, or an existing start inside the new range, which covers a new range enclosing
      ' an old one. With a block from 10:00 to 12:00, both 11:00-13:00 and 09:00-13:00 are
      ' refused; since BETWEEN includes its ends, a block starting at 12:00 is refused too.
      If db.Get_Value_From_Table("SELECT COUNT(*) FROM tbl_Res_Emp_Blk WHERE TREB_RS_EMP_ID='" & Res_Emp_ID & "' AND TREB_TYPE='" & type & "' AND ( '" & from_time & "' BETWEEN TREB_fromDate AND TREB_ToDate or '" & ToDate & "' BETWEEN TREB_fromDate AND TREB_ToDate or TREB_fromDate BETWEEN '" & from_time & "' AND '" & ToDate & "')") <> 0 Then
        MsgBox(UCase(type) & "  alreay blocked with selected time! please verify the From and To time")
        Exit Sub
      End If

      ' The id goes into the employee or resource column according to type, with 0 in the other.
      If type = "EMPLOYEE" Then

        db.Execute_statement("insert into tblAppointments(ta_Ticket_Fk,ta_App_Employee_Fk,ta_App_Res_Fk,ta_App_date,ta_App_From_Time,ta_App_Duration,ta_App_To_Time,ta_App_Description,ta_App_Type,ta_App_Status) Values (0,'" & Res_Emp_ID & "','0','" & dest_Date & "' ,'" & from_time & "','" & diff_Minutes & "','" & ToDate & "','" & Comments & "','" & reasontype & "','')")

      ElseIf type = "RESOURCE" Then
        db.Execute_statement("insert into tblAppointments(ta_Ticket_Fk,ta_App_Employee_Fk,ta_App_Res_Fk,ta_App_date,ta_App_From_Time,ta_App_Duration,ta_App_To_Time,ta_App_Description,ta_App_Type,ta_App_Status) Values (0,'0','" & Res_Emp_ID & "','" & dest_Date & "' ,'" & from_time & "','" & diff_Minutes & "','" & ToDate & "','" & Comments & "','" & reasontype & "','')")
      End If

      ' Read right after the appointment insert; the delete and update handlers later match this
      ' stored value against ta_ID.
      App_ID = db.get_identity
      db.Execute_statement("INSERT INTO tbl_Res_Emp_Blk(TREB_RS_EMP_ID,TREB_FROMDATE,TREB_TODATE,TREB_TYPE,TREB_ReasonType,TREB_Comment,TREB_APP_ID) VALUES( '" & Res_Emp_ID & "','" & from_time & "','" & ToDate & " ','" & type & "','" & reasontype & "','" & Comments & "','" & App_ID & "')")
      LoadData()
    Catch ex As Exception
      MsgBox(ex.Message.ToString)
    End Try

  End Sub

  Private Sub UGrid_Res_AfterCellListCloseUp(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UGrid_Res.AfterCellListCloseUp

  End Sub

  ''' <summary>
  ''' Runs before the grid removes the selected rows. Each row with a positive id has its block row
  ''' and linked appointment deleted inside one transaction, and any failure rolls back all of them
  ''' and shows the message.
  ''' </summary>
  Private Sub UGrid_Res_BeforeRowsDeleted(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeRowsDeletedEventArgs) Handles UGrid_Res.BeforeRowsDeleted
    Dim AppID As Integer
    Try
      db.Begin_Tran()
      For Each row As Infragistics.Win.UltraWinGrid.UltraGridRow In e.Rows

        If row.Cells(0).Value > 0 Then
          AppID = CInt(row.Cells(7).Value.ToString)

          ' The block row is matched on id, type and appointment id, so other blocks of the same
          ' employee or resource remain.
          db.Execute_statement("DELETE FROM tbl_Res_Emp_Blk where TREB_rs_emp_id='" & row.Cells(0).Value & "' and  TREB_type='" & Replace(row.Cells(4).Value, "'", "''") & "' and TREB_APP_ID='" & AppID & "'")
          db.Execute_statement("delete from tblAppointments where ta_ID='" & AppID & "'")
        End If
      Next
      db.Commit_Tran()
    Catch ex As Exception

      db.Rollback_Tran()
      MsgBox(ex.Message.ToString)
    End Try
  End Sub

  Private Sub UGrid_Res_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles UGrid_Res.InitializeLayout
  End Sub

  ''' <summary>
  ''' Enter saves the edited row by deleting its block and appointment and inserting both again with
  ''' the grid's values, all in one transaction.
  ''' </summary>
  Private Sub UGrid_Res_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UGrid_Res.KeyDown
    'update
    If e.KeyCode = Keys.Enter Then
      Dim App_ID, Comments As String
      Dim diff_Minutes As Integer
      Dim Res_Emp_ID As Integer
      Dim Res_Emp_Name As String
      Dim FromDate, dest_Date As DateTime
      'date
      Dim reasontype As String
      Dim from_time As DateTime
      Dim ToDate As DateTime
      Try

        ' Leaving edit mode first puts a value still being typed into the cell before the cells
        ' are read.
        UGrid_Res.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
        Res_Emp_ID = UGrid_Res.ActiveCell.Row.Cells(0).Value
        Res_Emp_Name = UGrid_Res.ActiveCell.Row.Cells(1).Value
        from_time = UGrid_Res.ActiveCell.Row.Cells(2).Value
        ToDate = UGrid_Res.ActiveCell.Row.Cells(3).Value
        ' This writes the shared type field; the grid only holds rows whose type equals that
        ' field, so its value stays the same.
        type = Replace(UGrid_Res.ActiveCell.Row.Cells(4).Value, "'", "''")
        reasontype = Replace(UGrid_Res.ActiveCell.Row.Cells(5).Value, "'", "''")
        Comments = Replace(UGrid_Res.ActiveCell.Row.Cells(6).Value, "'", "''")
        diff_Minutes = DateDiff(DateInterval.Minute, from_time, ToDate)
        App_ID = UGrid_Res.ActiveCell.Row.Cells(7).Value

        dest_Date = FormatDateTime(from_time, DateFormat.ShortDate)

        db.Begin_Tran()

        '''delete appoiinments 
        With UGrid_Res
          .PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.AcceptRowChanges, False, False)
          db.Execute_statement("DELETE FROM tbl_Res_Emp_Blk WHERE TREB_TYPE='" & type & "' and TREB_rs_emp_id='" & Res_Emp_ID & "' and TREB_APP_ID='" & App_ID & "'")
          db.Execute_statement("delete from tblAppointments where ta_ID='" & App_ID & "'")
          If type = "EMPLOYEE" Then

            db.Execute_statement("insert into tblAppointments(ta_Ticket_Fk,ta_App_Employee_Fk,ta_App_Res_Fk,ta_App_date,ta_App_From_Time,ta_App_Duration,ta_App_To_Time,ta_App_Description,ta_App_Type,ta_App_Status) Values (0,'" & Res_Emp_ID & "','0','" & dest_Date & "' ,'" & from_time & "','" & diff_Minutes & "','" & ToDate & "','" & Comments & "','" & reasontype & "','')")

          ElseIf type = "RESOURCE" Then
            db.Execute_statement("insert into tblAppointments(ta_Ticket_Fk,ta_App_Employee_Fk,ta_App_Res_Fk,ta_App_date,ta_App_From_Time,ta_App_Duration,ta_App_To_Time,ta_App_Description,ta_App_Type,ta_App_Status) Values (0,'0','" & Res_Emp_ID & "','" & dest_Date & "' ,'" & from_time & "','" & diff_Minutes & "','" & ToDate & "','" & Comments & "','" & reasontype & "','')")
          End If
          ' The reinserted appointment gets a new id, written back into hidden column 7 so a later
          ' edit or delete targets it rather than the removed one.
          App_ID = db.get_identity
          UGrid_Res.ActiveCell.Row.Cells(7).Value = App_ID
          ''''insert block appointments
          db.Execute_statement("INSERT INTO tbl_Res_Emp_Blk(TREB_RS_EMP_ID,TREB_FROMDATE,TREB_TODATE,TREB_TYPE,TREB_ReasonType,TREB_Comment,TREB_APP_ID) VALUES( '" & Res_Emp_ID & "','" & from_time & "','" & ToDate & " ','" & type & "','" & reasontype & "','" & Comments & "','" & App_ID & "')")
        End With

        db.Commit_Tran()
      Catch ex As Exception
        ' A failure undoes the deletes as well, so the old pair stays in place.
        db.Rollback_Tran()
        MsgBox(ex.Message.ToString)
      End Try
    End If

  End Sub

  ''' <summary>
  ''' Typed apostrophes are intercepted here; text that still contains one, such as pasted text, has
  ''' each apostrophe doubled in CMDOK_Click before it goes into the SQL.
  ''' </summary>
  Private Sub txtComment_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtComment.KeyPress
    If e.KeyChar = "'" Then e.KeyChar = ""
  End Sub

  Private Sub txtComment_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtComment.TextChanged

  End Sub
End Class
