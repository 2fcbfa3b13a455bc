' Test helper: starts the maker's web-server stand-in (stubs/WebServer) on a free 127.0.0.1 port with a fresh state folder, and stops it on Dispose.
Imports System.Diagnostics
Imports System.IO

Public NotInheritable Class WebStandIn
    Implements IDisposable

    Private ReadOnly proc As Process
    ''' <summary>http://127.0.0.1:port of the stand-in; a GFTSERVER value can be this plus any path, e.g. "/samtest".</summary>
    Public ReadOnly Property BaseUrl As String
    ''' <summary>The folder where the stand-in keeps what it receives (support/, websync/, environment/, notices.log ...).</summary>
    Public ReadOnly Property StateDir As String

    ''' <param name="alsoPorts">extra ports to listen on too, e.g. 8778 for 001's notice to the product window.</param>
    Public Sub New(ParamArray alsoPorts As Integer())
        Dim dll As String = Repo.StandInDll("WebServer")
        StateDir = Path.Combine(Path.GetTempPath(), "webstandin-" & Guid.NewGuid().ToString("N"))
        Dim args As String = """" & dll & """ --port 0 --data """ & StateDir & """ --parent " & Process.GetCurrentProcess().Id
        For Each p In alsoPorts
            args &= " --also " & p
        Next
        proc = Process.Start(New ProcessStartInfo("dotnet", args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim first = proc.StandardOutput.ReadLineAsync()
        If Not first.Wait(30000) OrElse first.Result Is Nothing OrElse Not first.Result.StartsWith("listening ") Then
            Dispose()
            Throw New InvalidOperationException("the web stand-in did not start: " & If(first.IsCompleted, first.Result, "no answer in 30 s"))
        End If
        BaseUrl = first.Result.Split(" "c)(1)
    End Sub

    ''' <summary>Text of a file the stand-in kept, by its path under StateDir (e.g. "support/1/post-1.xml").</summary>
    Public Function Kept(relativePath As String) As String
        Dim f = Path.Combine(StateDir, relativePath)
        Return If(File.Exists(f), File.ReadAllText(f), Nothing)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If Not proc.HasExited Then proc.Kill()
            proc.WaitForExit(5000)
        Catch ex As InvalidOperationException
        End Try
        proc.Dispose()
        Try
            Directory.Delete(StateDir, True)
        Catch ex As IOException
        End Try
    End Sub
End Class
