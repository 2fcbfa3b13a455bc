''' <summary>
''' MD5 digest of a string as postDataLayer.getMD5 and dashBoardDataLayer.getMD5 use it: the ASCII
''' bytes of the text are hashed and given back as 32 upper-case hex digits.
''' </summary>
Public Class MD5
    Public Function DigestStrToHexStr(ByVal value As String) As String
        Using md5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
            Dim hashBytes As Byte() = md5.ComputeHash(System.Text.Encoding.ASCII.GetBytes(value))
            Dim sb As New System.Text.StringBuilder()
            For Each b As Byte In hashBytes
                sb.Append(b.ToString("X2"))
            Next
            Return sb.ToString()
        End Using
    End Function
End Class
