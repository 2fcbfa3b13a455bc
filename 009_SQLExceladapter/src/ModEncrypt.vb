Imports Microsoft.Win32
Imports System.Text
''' <summary>
''' Reversibly scrambles strings with a repeating key and appends diagnostic records to a log file.
''' fnencrypt adds each key character's code to the matching text character's code, and fndecript
''' subtracts it. Both work modulo 256, so decrypting with the same key restores text whose
''' character codes are below 256. WriteErrorLog is the shared error sink that the adapter class
''' calls from its Catch blocks.
''' </summary>
Module ModEncrypt
    Public Const MSGERR_ERROR = 1
    Public Const KEY_ALL_ACCESS = &H3F
    Public Const REG_DWORD As Long = 4
    Public hKey As Long
    Public strname As String
    Public cmdvalue, cmdpatch As Object
    Public dbvalue As Integer
    Public patchvalue As Integer


    Public Clssublic As Object

    ''' <summary>
    ''' The key is upper-cased first, so keys differing only in case give the same result. An
    ''' explicitly empty key returns the text unchanged.
    ''' </summary>
    Public Function fndecript(ByVal strtext As String, Optional ByVal strpwd As String = "lambent") As Object
        Dim intasc, intloop As Integer
        Dim strReturn As String = ""
        strpwd = UCase(strpwd)
        If Len(strpwd) Then
            For intloop = 1 To Len(strtext)
                intasc = Asc(Mid(strtext, intloop, 1))
                ' Key position is intloop Mod keylength plus 1, so with a 7-character key the
                ' first text character uses key character 2 and the seventh uses key character 1.
                intasc = intasc - Asc(Mid(strpwd, intloop Mod Len(strpwd) + 1, 1))
                ' Masking keeps only the low byte, so a negative difference wraps: 65 minus 80
                ' gives -15, and -15 And &HFF is 241.
                strReturn = strReturn & ChrW(intasc And &HFF)
            Next
        Else

            strReturn = strtext
        End If

        fndecript = strReturn

    End Function

    Public Function fnencrypt(ByVal strtext As String, ByVal strpwd As String) As Object
        Dim intasc, intloop As Integer
        Dim strReturn As String = ""
        ' An empty key is replaced by the built-in default here, unlike fndecript, which returns
        ' the text as is for an empty key.
        If Len(strpwd) = 0 Then strpwd = "lambent"
        strpwd = UCase(strpwd)
        If Len(strpwd) Then
            For intloop = 1 To Len(strtext)
                intasc = Asc(Mid(strtext, intloop, 1))
                intasc = intasc + Asc(Mid(strpwd, intloop Mod Len(strpwd) + 1, 1))
                ' The sum wraps the same way: 200 plus 80 is 280, and 280 And &HFF is 24.
                strReturn = strReturn & Chr(intasc And &HFF).ToString
            Next
        Else
            strReturn = strtext
        End If

        fnencrypt = strReturn

    End Function

    ''' <summary>
    ''' Appends a dated record to logs\&lt;assembly name&gt;_log.txt under the startup folder. The
    ''' form and method names are added only when isError is True.
    ''' </summary>
    Public Sub WriteErrorLog(ByVal Msg As String, Optional ByVal isError As Boolean = False, Optional ByVal Formname As String = "", Optional ByVal methodname As String = "", Optional ByVal stoprun As Boolean = False)
        Try
            Dim apname As String = System.Reflection.Assembly.GetExecutingAssembly.GetName().Name
            Dim filename As String = Application.StartupPath & "\logs\" & apname & "_log.txt"
            Dim fi As IO.FileInfo = New IO.FileInfo(filename)
            ' Creates the logs folder if it is absent, so the append on the next line cannot fail
            ' for a missing directory.
            fi.Directory.Create()
            fi = Nothing
            Dim filestream As IO.FileStream = IO.File.Open(filename, IO.FileMode.Append, IO.FileAccess.Write)
            Using sw As IO.StreamWriter = New IO.StreamWriter(filestream)
                Dim sb As StringBuilder = New StringBuilder
                sb.AppendLine("Date : " & My.Computer.Clock.LocalTime.ToString)
                If isError Then
                    sb.AppendLine("Form/Module :" & Formname & vbNewLine & "Procedure/Function : " & methodname)
                End If
                sb.AppendLine(Msg)
                sb.AppendLine("*********************************************************")
                sb.AppendLine()
                sw.WriteLine(sb.ToString)
            End Using

            If isError Then
                Dim alertpath As String = Application.StartupPath & "\showAlert.exe"
                If IO.File.Exists(alertpath) Then
                    ' Double quotes inside the message become single quotes and the whole message
                    ' is wrapped in quotes, so it reaches the command line as one argument.
                    Msg = """" & Replace(Msg, """", "'") & """"
                    apname = """" & apname & """"
                    ' Shell is called with wait set to False, so logging returns without waiting
                    ' for the alert program to close.
                    Shell(Application.StartupPath & "\showAlert.exe " & Msg & " " & apname & " 1 1", AppWinStyle.MinimizedFocus, False)
                End If
            End If
        Catch ex As Exception
            ' By this point Msg may already hold the quoted form built for the alert program.
            MsgBox(ex.Message & vbCrLf & Msg)
        Finally
        End Try

    End Sub


End Module
