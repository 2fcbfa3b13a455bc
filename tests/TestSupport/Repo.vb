' Test helper: the repository's folder, and the stand-in servers' programs built in it.
Imports System.IO

Public Module Repo
    ''' <summary>The repository's root folder, found above the test's own folder.</summary>
    Public Function Root() As String
        Dim d As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until Directory.Exists(Path.Combine(d, "stubs"))
            d = Path.GetDirectoryName(d.TrimEnd(Path.DirectorySeparatorChar))
            If String.IsNullOrEmpty(d) Then Throw New InvalidOperationException("stubs/ not found above " & AppDomain.CurrentDomain.BaseDirectory)
        Loop
        Return d
    End Function

    ''' <summary>stubs/&lt;name&gt;/bin/Debug/&lt;name&gt;.dll, built first when it is missing.</summary>
    Public Function StandInDll(name As String) As String
        Dim dll As String = Path.Combine(Root(), "stubs", name, "bin", "Debug", name & ".dll")
        If Not File.Exists(dll) Then
            Using b = Process.Start(New ProcessStartInfo("dotnet", "build """ & Path.Combine(Root(), "stubs", name, name & ".csproj") & """ -v q") With {.UseShellExecute = False})
                b.WaitForExit()
            End Using
        End If
        Return dll
    End Function
End Module
