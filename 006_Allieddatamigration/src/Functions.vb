' Converts a fixed-width product text file into a spreadsheet copied from a template workbook.
' readline drives the run: getlengthofcolumns loads column widths from an INI file and shapes the
' shared DataTable, processline slices each line into a row, and convert_dt_tosql bulk copies the
' rows into a SQL Server staging table and pushes them into the workbook. The module-level table,
' width list and export path are shared state, so getlengthofcolumns must run before any
' processline call. Each method reports failures in a message box instead of throwing.
Imports System.Data.SqlClient
Imports System.IO
Imports Microsoft.Win32
Imports System.Text
Imports System.Runtime.InteropServices

Module Functions
    Dim sql_password = "<sql_password>"
    Dim dt_allied As New DataTable
    Dim length_of_column As New List(Of String)
    Dim export_path As String
    ''' <summary>
    ''' Column order here sets the INI key order, the DataTable column order and the positional
    ''' mapping used by the bulk copy into the staging table.
    ''' </summary>
    Dim list_of_columns_product As New List(Of String) From {"NAME", "EANCODE", "SUPPLIERNAME", "GENERICCATEGORY", "GENERICNAME", "UOM", "IU"}
    Private Declare Auto Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileString" (ByVal lpAppName As String, _
                                          ByVal lpKeyName As String, ByVal lpDefault As String, _
                                         ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    Public Function readline(filename As String, exportpath As String)
        Try
            export_path = exportpath
            ' Rows are cleared before the columns are rebuilt, so a repeated run starts from an
            ' empty table.
            dt_allied.Clear()
            getlengthofcolumns()
            Dim currentLine As String
            Using reader As StreamReader = New System.IO.StreamReader(filename)
                While Not reader.EndOfStream
                    currentLine = reader.ReadLine()
                    ' Get next line from file
                    processline(currentLine)
                End While
            End Using
            ' Runs only after the whole file is parsed; a line that failed to parse has already
            ' been reported and left out.
            convert_dt_tosql()
        Catch ex As Exception
            MsgBox(ex.Message & "Function : readline")
        End Try
    End Function

    Public Function getlengthofcolumns()
        Try
            Dim start_length As Integer = 1
            length_of_column.Clear()
            dt_allied.Columns.Clear()
            For Each items In list_of_columns_product
                ' Widths are kept as strings from the PRODUCT section, in the same order as the
                ' columns, and are converted with CInt only when lines are sliced.
                length_of_column.Add(read_Ini_Value(Application.StartupPath & "\allied_product.ini", "PRODUCT", items))
                start_length = start_length + 1
                dt_allied.Columns.Add(items, Type.GetType("System.String"))
            Next
        Catch ex As Exception
            MsgBox(ex.Message & "Function : getlengthofcolumns")
        End Try
    End Function

    Private Function read_Ini_Value(ByVal iniPath As String, _
                                 ByVal section As String, _
                                 ByVal key As String) As String
        Try
            Dim sb As New StringBuilder(255)
            ' Filling 255 spaces gives the API a sized buffer, and the capacity of 255 is passed
            ' as its maximum length.
            sb.Append(Space(255))
            ' Important provide allocated spaceded  
            ' string else garbage will be  
            ' returnd.  
            Dim nSize As Integer = sb.Capacity
            GetPrivateProfileString(section, key, "", sb, nSize, _
            iniPath)
            ' Trim strips the padding and any trailing spaces, so a value such as "50" reaches
            ' CInt cleanly.
            Return Trim(Left(sb.ToString(), nSize))
        Catch ex As Exception
            MsgBox(ex.Message & "Function : read_Ini_Value")
        End Try
    End Function

    Public Function processline(eachline As String)
        Try
            Dim each_line As New List(Of String)
            Dim start As Integer = 0
            Dim end_length As Integer = 0
            Dim individual_column As String
            ' Each width moves the cursor along the line; with widths 3 and 2 and the line
            ' "ABCDE", the first column is "ABC" from 0, the second is "DE" from 3, and start ends
            ' at 5.
            For Each items In length_of_column
                end_length = start + CInt(items)
                ' Substring throws when the line ends before start plus width, which sends the
                ' whole line to the catch and adds no row for it.
                individual_column = eachline.Substring(start, CInt(items))
                each_line.Add(individual_column)
                individual_column = ""
                start = start + CInt(items)
                If start > eachline.Length Then
                    Exit For
                End If
            Next
            ' Needs at least seven sliced values; a line that produced fewer fails on the index
            ' and is skipped.
            dt_allied.Rows.Add(each_line(0), each_line(1), each_line(2), each_line(3), each_line(4), each_line(5), each_line(6))
        Catch ex As Exception
            MsgBox(ex.Message & "Function : processline")
        End Try
    End Function

    Public Function convert_dt_tosql()
        Try
            Dim sSQLCommand As SqlCommand
            Dim ConnString As String = "User id=sa;password=" & sql_password & ";Initial Catalog=RAY_MIGRATION;data source=.\SOLBENIA"
            Using connection As SqlConnection = New SqlConnection(ConnString)
                connection.Open()
                ' Dropping any leftover table first lets the create below succeed on reruns.
                Dim sSql As String = "IF  EXISTS(SELECT * FROM SYS.tables WHERE Name = 'tempalliedmigration' ) drop TABLE tempalliedmigration"
                sSQLCommand = New SqlCommand(sSql, connection)
                sSQLCommand.ExecuteNonQuery()
                Using sqlBulk As New SqlBulkCopy(connection)
                    sSql = "create table tempalliedmigration (NAME VARCHAR(50),EANCODE VARCHAR(25),SUPPLIERNAME VARCHAR(30),GENERICCATEGORY VARCHAR(30),GENERICNAME VARCHAR(60),UOM VARCHAR(10),IU VARCHAR(4))"
                    sSQLCommand = New SqlCommand(sSql, connection)
                    sSQLCommand.ExecuteNonQuery()
                    sqlBulk.DestinationTableName = "tempalliedmigration"
                    ' With no column mappings set, columns are matched by position, so the
                    ' DataTable order must follow the create statement.
                    sqlBulk.WriteToServer(dt_allied)
                End Using
                Dim RPOS7_path
                Dim key As Microsoft.Win32.RegistryKey
                ' The install path comes from the current user's registry; if the key is absent
                ' the path stays unset.
                key = Registry.CurrentUser.OpenSubKey("Software\EvveVo", True)
                If Not key Is Nothing Then
                    RPOS7_path = key.GetValue("RPOS7PATH")
                End If
                ' File.Copy does not overwrite, so an existing workbook of the same name in the
                ' export folder makes the copy fail.
                File.Copy(RPOS7_path & "\MIT\Source\Original\Migration_Template_Retail_Pharmacy.xls", export_path & "\Migration_Template_Retail_Pharmacy.xls")
                ' Doubling single quotes keeps the export folder valid inside the quoted
                ' OPENROWSET string; rows fill the Item sheet by column position.
                sSql = "INSERT INTO OPENROWSET('Microsoft.ACE.OLEDB.12.0','Excel 12.0;Database=" & export_path.Replace("'", "''") & "\Migration_Template_Retail_Pharmacy.xls;','SELECT Item_Name,UPCEANCODE,DistributorName,GenericCategory,GenericName,UOM,IU FROM [Item$]') SELECT NAME ,EANCODE ,SUPPLIERNAME ,GENERICCATEGORY ,GENERICNAME ,UOM ,IU  FROM tempalliedmigration"
                sSQLCommand = New SqlCommand(sSql, connection)
                sSQLCommand.ExecuteNonQuery()
                MsgBox("Export completed successfully")
                File.Open(export_path & "\Migration_Template_Retail_Pharmacy.xls", FileMode.Open)
                ' The staging table is dropped after the export, and the End that follows
                ' terminates the application instead of returning to readline.
                sSql = "IF  EXISTS(SELECT * FROM SYS.tables WHERE Name = 'tempalliedmigration' ) drop TABLE tempalliedmigration"
                sSQLCommand = New SqlCommand(sSql, connection)
                sSQLCommand.ExecuteNonQuery()
                End
            End Using
        Catch ex As Exception
            ' Errors are told apart by matching their message text; both recognised cases end the
            ' application after the prompt.
            If ex.Message.Contains("Cannot open database ""RAY_MIGRATION"" ") Then
                MsgBox("Kindly install AccessDatabaseEngine and try again. Click Ok to download the same.", MsgBoxStyle.Exclamation)
                End
            ElseIf ex.Message.Contains("""Microsoft.ACE.OLEDB.12.0"" has not been registered") Then
                MsgBox("Kindly install AccessDatabaseEngine from this link and try again", MsgBoxStyle.Exclamation)
                System.Diagnostics.Process.Start("https://www.microsoft.com/en-us/download/details.aspx?id=13255")
                End
            Else
                MsgBox(ex.Message & "Function : convert_dt_tosql")
            End If
        End Try
    End Function
End Module
