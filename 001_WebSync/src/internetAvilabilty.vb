' Checks internet availability by trying to open the web sync server URL for the current product.
Imports System.Net
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports log4net
Imports System.IO

Module internetAvilabilty

    Public isInterNetException As [Boolean]
    <DllImport("wininet", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Private Function InternetGetConnectedState(ByRef dwflags As Integer, ByVal dwReserved As Integer) As Integer
    End Function
    Private ReadOnly log As ILog = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType)

    Public Function IsInternetOn() As Boolean
        Try

            ' The ##PROD## token in the URL template is replaced with the product name, so
            ' webSyncServerPath must already have been set by InitPoSConnector.
            Dim serverurl As String = webSyncServerPath.Replace("##PROD##", solbenia_productName)
            Using client = New WebClient()
                ' Success only needs the response stream to open; the stream is closed at once
                ' without being read.
                Using stream = client.OpenRead(serverurl)
                    Return True
                End Using
            End Using
        Catch ex As Exception
            'A 404 reply still means the server was reached, so the internet connection is treated as available.
            If ex.ToString.Contains("(404) Not Found") Then
                Return True
            End If
            ' Any other failure, such as a timeout or name lookup error, is logged and reported as
            ' offline.
            log.Info("Internet check Exception")
            log.Info(ex.ToString)
            Return False
        End Try
    End Function

End Module
