Public Module ErrorHandler

    ''' <summary>
    ''' Writes Error Message into Log File
    ''' </summary>
    ''' <param name="Msg">Message to be Writtern to Log.</param>
    ''' <param name="isError">True for Class/Library function Message</param>
    ''' <param name="logname">Log file name in the logs folder; "" writes to &lt;assembly&gt;_log.txt.</param>
    ''' <remarks></remarks>
    Public Sub WriteErrorLog(ByVal Msg As String, Optional ByVal isError As Boolean = False, Optional ByVal Formname As String = "", Optional ByVal methodname As String = "", Optional ByVal stoprun As Boolean = False, Optional ByVal logname As String = "")
        Try
            Dim assume As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name

            Dim logFile As String = System.AppDomain.CurrentDomain.BaseDirectory & "\logs\" & IIf(logname = "", assume & "_log.txt", logname)
            Dim fInfo As IO.FileInfo = New IO.FileInfo(logFile)
            fInfo.Directory.Create() ' If the directory already exists, this method does nothing.
            Using strw As New IO.StreamWriter(IO.File.Open(logFile, IO.FileMode.Append, IO.FileAccess.Write))
                With strw
                    Dim sb As New System.Text.StringBuilder
                    sb.AppendLine("Date : " & My.Computer.Clock.LocalTime.ToString)
                    If isError Then
                        sb.AppendLine("Form/Module :" & Formname & vbCrLf & "Procedure/Function : " & methodname)
                    End If
                    sb.AppendLine(Msg)
                    sb.AppendLine("*********************************************************")
                    sb.AppendLine()
                    .WriteLine(sb.ToString)
                End With
            End Using
            If isError Then
                If System.IO.File.Exists(System.AppDomain.CurrentDomain.BaseDirectory & "\showAlert.exe") Then
                    Msg = """" & Replace(Msg, """", "'") & """"
                    assume = """" & assume & """"
                    Shell("""" & System.AppDomain.CurrentDomain.BaseDirectory & "\showAlert.exe" & """ " & Msg & " " & assume & " 1 1", AppWinStyle.MinimizedFocus)
                End If
            End If


        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & Msg)
            Exit Sub
        End Try
    End Sub

End Module
