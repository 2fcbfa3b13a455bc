' Computes the MD5 digest of a file read through an 8 KB buffered, read-only stream that allows
' shared reading, and returns it as 32 uppercase hex characters.
Imports System.Text
Imports System.IO

Public Class clsHashValue
    Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Public Shared Function GenerateFileMD5(ByVal filePath As String) As String
        Dim md5 As New System.Security.Cryptography.MD5CryptoServiceProvider()

        Dim stream As New FileStream(filePath, FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read, 8192)
        md5.ComputeHash(stream)
        stream.Close()
        Dim hash As Byte() = md5.Hash

        Dim sb As New StringBuilder()
        Dim b As Byte

        For Each b In hash
            ' X2 pads each byte to two digits, e.g. 10 becomes 0A.
            sb.Append(String.Format("{0:X2}", b))
        Next
        Return sb.ToString()
    End Function
End Class
