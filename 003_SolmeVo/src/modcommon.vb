' Shared module holding application-wide state and helper routines: one data object, db, serves
' every database call here, and the printing and alert settings must be set before the routines
' that read them run. PrintBill picks a print profile for the current counter and queues a print
' request row in the printserver database. AlertNotification queues a wrapped alert message row.
' SocketInfo reads registry values, decodes them with fndecript to get a host name, then opens and
' closes a TCP connection to that host. Pub_Set_Grid_Layout applies a fixed visual style to an
' Infragistics grid.
Imports System.Net

Module modcommon

    ''' <summary>
    ''' Created when the module is first used, and shared by PrintBill and AlertNotification for all
    ''' reads and writes.
    ''' </summary>
    Public db As New clsData
    ''' <summary>
    ''' Written into the queued print row's ConnectionString column with single quotes doubled, so
    ''' it must be set before PrintBill runs.
    ''' </summary>
    Public PrintConnection As String
    Public IsAlerts_Installed As Boolean
    Public Customer_Appointment As typAppointment

    Public Search_Filter As SearchSelection
    ''' <summary>
    ''' Selects the print profile row in PrintBill. If it is empty or matches no profile, PrintBill
    ''' shows the configuration message and queues nothing.
    ''' </summary>
    Public COUNTER_NAME As String
    Public App_Task_Pk As Long
    Public Structure SearchSelection
        Dim _Return_Code As Long
        Dim _Return_Name As String
        Dim _Search_Code_Field As String
        Dim _Search_Name_Field As String
        Dim _Search_table_name As String
        Dim _datatable As DataTable
    End Structure
    Public Structure typAppointment

        Dim _Lineitem_PK As Long
        Dim _AppointmentTime As Date
        Dim _AppointmentEndTime As Date
        Dim _AppointmentDuration As Integer '--IN MINUTES
        Dim _Emp_Fk As Long
        Dim _Emp_Name As String
        Dim _setAppointment As Boolean
        Dim _LineItem_row_number As Integer
        Dim _Emp_or_Resource As String
        Dim _Service_Name As String
        Dim _LAST_SELECTED_EMP_LISTINDEX As Long
        Dim _Service_fk As Long
    End Structure

#Region " Printing  Procedures "
    ''' <summary>
    ''' Looks up a profile id with two queries, then inserts one request row that identifies this
    ''' machine, the connection string, the profile and the bill number.
    ''' </summary>
    Public Sub PrintBill(ByVal Bno As Long)
        Dim Host_Name As String
        Dim ExeFile As Integer
        Dim str, strSQL As String
        Host_Name = get_HostName()
        ExeFile = 0
        ' GST is on only when the GST_ENABLE row holds exactly 2. A missing or non-numeric value
        ' goes through Val as 0, so the plain SOT profile is used.
        Dim IsGSTEnabled As Boolean = Val(db.Get_Value_From_Table("select msqm_tran_slno from med_seq_mast where msqm_tran_type = 'GST_ENABLE'")) = 2
        str = db.Get_Value_From_Table("select MPP_PROFILE_ID from MED_PRINT_PROFILES WHERE mpp_profile_type ='" & IIf(IsGSTEnabled = True, "SOT_GST", "SOT") & "' AND MPP_COUNTER_CODE = '" & Replace(COUNTER_NAME, "'", "''") & "'")

        ' Val turns an empty or non-numeric lookup result into 0, which is treated as no profile,
        ' and the routine returns before any insert.
        If Val(str) = 0 Then
            MsgBox("Please configure SOT print profile in RPOS - Tools\Config\Device settings", MsgBoxStyle.Information)
            Exit Sub
        End If

        ' Every column except system name, connection, profile and bill number is fixed at 0. For
        ' example, bill 1052 with profile 3 queues ProfileId 3 and PrintNo '1052'.
        strSQL = "insert into printserver..PPTStatus(SystemName,ConnectionString,ProfileId,LocalLanguageNo,PrintPriview,PrintNo,SingleArg,Server,ExeFile) values ('" & Host_Name & "','" & Replace(PrintConnection, "'", "''") & "'," & Val(str) & "," & 0 & ",0,'" & Bno & "',0,'0'," & ExeFile & ")"
        db.Execute_statement(strSQL)

    End Sub

#End Region

    Public Function get_HostName() As String
        get_HostName = Dns.GetHostName
    End Function
    Public Sub AlertNotification(ByVal alertstr As String)
        ' An empty message does nothing, so no bare tags are ever queued.
        If alertstr <> "" Then
            alertstr = "<ALERTS>" & alertstr & "</ALERTS>"
            If IsAlerts_Installed Then
                ' Rows go in with status 'P' and the database server's current time, not the
                ' client clock.
                db.Execute_statement("insert into alert_product_notify(apn_message,apn_submit_time,apn_status) values('" & Replace(alertstr, "'", "''") & "',getdate(),'P')")
            End If
        End If
    End Sub
    Public Sub SocketInfo()
        Dim strservername As String
        Try
            Dim rkey As Microsoft.Win32.RegistryKey

            '----This is to read from HKCU
            rkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Immaculate7", True)
            ' A missing key means no product setting, so the host falls back to localhost.
            If rkey Is Nothing = False Then
                strservername = rkey.GetValue("product", "")
                rkey.Close()
                strservername = fndecript(strservername)
                ' Only a decoded product value equal to "client", in any letter case, leads to
                ' reading a server path. Every other value uses localhost.
                If strservername.ToLower = "client" Then
                    '-----This is to read from HKCu
                    rkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Harmonious7", True)
                    ' If this key is absent, rkey is Nothing, and the resulting exception is
                    ' swallowed by the empty Catch, so no connection is attempted.
                    strservername = rkey.GetValue("ServerPath", "")
                    rkey.Close()
                    strservername = strservername.Trim
                    strservername = fndecript(strservername)
                    strservername = strservername.ToUpper
                    ' Upper-casing first lets this replacement match any casing, for example
                    ' "srv01\solbenia" becomes "SRV01".
                    strservername = strservername.Replace("\SOLBENIA", "")
                Else
                    strservername = "localhost"
                End If
            Else
                strservername = "localhost"
            End If
            If strservername.Trim.Length = 0 Then
                strservername = "localhost"
            End If
            Using client As New System.Net.Sockets.TcpClient()
            ' The connection is closed as soon as it opens and nothing is returned. Any connect
            ' failure ends silently in the Catch.
            client.Connect(strservername, 6868)
            client.Close()
            End Using
        Catch ex As Exception
        End Try
    End Sub
    Public Function fndecript(ByVal strtext As String) As String
        Dim Temp, charon As Integer
        Dim strkey As String
        Dim strstore As String
        Dim i As Integer

        strkey = "LAMBENT"
        strstore = ""
        If Len(strkey) Then
            ' The key index is (i Mod 7)+1, so character 1 uses key character 2 and character 7
            ' wraps to key character 1. Masking with And 255 wraps negative results, for example
            ' 65-77=-12 gives 244.
            For i = 1 To Len(strtext)
                'Loop for everycharacter of password 
                Temp = Asc(Mid(strtext, i, 1))
                ' Get the ASCII value of character 
                charon = Asc(Mid(strkey, (i Mod Len(strkey)) + 1, 1))
                'Get the ASCII value for password character 
                Temp = Temp - charon
                'Subtract the ASCII value of password character from the original value 
                strstore += Chr(Temp And 255)
            Next
        Else
            ' With an empty key the input would be returned unchanged.
            strstore = strtext
        End If

        fndecript = strstore

    End Function
    Public Sub Pub_Set_Grid_Layout(ByVal grd As Infragistics.Win.UltraWinGrid.UltraGrid)
        With grd
            .DisplayLayout.Scrollbars = Infragistics.Win.UltraWinGrid.Scrollbars.Vertical
            .DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
            .DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
            .DisplayLayout.EmptyRowSettings.ShowEmptyRows = True
            .DisplayLayout.EmptyRowSettings.Style = Infragistics.Win.UltraWinGrid.EmptyRowStyle.AlignWithDataRows
            .DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn
            ' Cell border, font, filter-cell and header settings apply to band 0 only, so child
            ' bands keep their defaults.
            .DisplayLayout.Bands(0).Override.CellAppearance.BorderAlpha = Infragistics.Win.Alpha.UseAlphaLevel
            .DisplayLayout.Bands(0).Override.CellAppearance.BorderColor = Color.White
            .DisplayLayout.Bands(0).Override.RowAppearance.BorderColor = Color.White

            .DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Default
            .DisplayLayout.Override.BorderStyleHeader = Infragistics.Win.UIElementBorderStyle.Raised
            .UseOsThemes = Infragistics.Win.DefaultableBoolean.False

            .DisplayLayout.Bands(0).Override.HeaderAppearance.BackColor = Color.Aqua
            ''''''Set Hot tracking HighLight
            .DisplayLayout.Override.HotTrackRowAppearance.BackColor = Color.WhiteSmoke
            .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False
            .DisplayLayout.Override.SelectedRowAppearance.BackColor = Color.LightBlue
            .DisplayLayout.Override.SelectedRowAppearance.ForeColor = Color.Black
            .DisplayLayout.Bands(0).Override.ColumnAutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.AllRowsInBand
            .DisplayLayout.Bands(0).Override.CellAppearance.FontData.Name = "Verdana"
            .DisplayLayout.Bands(0).Override.CellAppearance.FontData.SizeInPoints = 10
            .DisplayLayout.Bands(0).Override.CellAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.False
            .DisplayLayout.Bands(0).Override.FilterCellAppearance.BorderAlpha = Infragistics.Win.Alpha.Default
            .DisplayLayout.Bands(0).Override.FilterCellAppearance.BorderColor = Color.Black
            ' A fixed 30-pixel row height applies to all bands through the layout-level Override.
            .DisplayLayout.Override.DefaultRowHeight = 30
        End With
    End Sub
End Module
