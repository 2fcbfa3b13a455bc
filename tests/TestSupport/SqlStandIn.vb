' Test helper: starts the SQL Server stand-in (stubs/SqlServer) on a free 127.0.0.1 port with a fresh data folder, runs T-SQL scripts through it, and stops it on Dispose.
Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.IO
Imports System.Text.RegularExpressions

Public NotInheritable Class SqlStandIn
    Implements IDisposable

    Private proc As Process
    ''' <summary>The TCP port; instance names such as ".\SOLBENIA" reach it through the browser answer on UDP 1434.</summary>
    Public ReadOnly Property Port As Integer
    ''' <summary>The folder of the databases, one SQLite file each (master.sqlite, msdb.sqlite, ...).</summary>
    Public ReadOnly Property DataFolder As String

    ''' <summary>
    ''' Only one stand-in at a time can answer instance names on UDP 1434, so this waits (up to 10 minutes) while
    ''' another test's stand-in still holds it; a test that connects by 127.0.0.1,port passes needBrowser:=False.
    ''' </summary>
    Public Sub New(Optional needBrowser As Boolean = True)
        Dim dll As String = Repo.StandInDll("SqlServer")
        DataFolder = Path.Combine(Path.GetTempPath(), "sqlstandin-" & Guid.NewGuid().ToString("N"))
        Dim args As String = """" & dll & """ --port 0 " & If(needBrowser, "--need-browser", "--no-browser") & " --data """ & DataFolder & """ --parent " & Process.GetCurrentProcess().Id
        Dim until As Date = Date.Now.AddMinutes(10)
        Do
            proc = Process.Start(New ProcessStartInfo("dotnet", args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
            Dim line As String = proc.StandardOutput.ReadLine()
            If line IsNot Nothing AndAlso line.StartsWith("ready ") Then
                Port = CInt(Regex.Match(line, "port=(\d+)").Groups(1).Value)
                proc.BeginErrorReadLine()
                Exit Do
            End If
            proc.WaitForExit()
            If proc.ExitCode <> 3 OrElse Date.Now > until Then
                Throw New InvalidOperationException("the SQL Server stand-in did not start: " & proc.StandardError.ReadToEnd())
            End If
            Threading.Thread.Sleep(300) ' UDP 1434 is held by another stand-in
        Loop
    End Sub

    ''' <summary>A SqlClient connection string to this stand-in and one database of it.</summary>
    Public Function ConnectionString(Optional database As String = "master") As String
        Return "Data Source=127.0.0.1," & Port & ";Initial Catalog=" & database & ";User ID=sa;Password=standin"
    End Function

    ''' <summary>Runs a T-SQL script file through SqlClient, one batch per GO line, starting in the given database.</summary>
    Public Sub RunScript(scriptPath As String, Optional database As String = "master")
        Execute(File.ReadAllText(scriptPath), database)
    End Sub

    ''' <summary>Runs T-SQL text through SqlClient, one batch per GO line, starting in the given database.</summary>
    Public Sub Execute(script As String, Optional database As String = "master")
        Using c As New SqlConnection(ConnectionString(database))
            c.Open()
            For Each batch In Regex.Split(script, "^[ \t]*GO[ \t]*\r?$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                If batch.Trim() <> "" Then
                    Using cmd As New SqlCommand(batch, c)
                        cmd.ExecuteNonQuery()
                    End Using
                End If
            Next
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SqlConnection.ClearAllPools()
        If proc IsNot Nothing AndAlso Not proc.HasExited Then
            proc.Kill()
            proc.WaitForExit()
        End If
        If Directory.Exists(DataFolder) Then Directory.Delete(DataFolder, True)
    End Sub
End Class
