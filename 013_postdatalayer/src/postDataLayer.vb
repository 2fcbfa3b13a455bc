Public Class postDataLayer

    Dim objCn As classConnection
    Public AccountsDLL
    Private maindbname, prdname As String

    Public Sub New(ByVal pname As String)
        AccountsDLL = Nothing
        Try
            prdname = pname
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "dashBoardDataLayer", "CreateAccObject", True)
        End Try
    End Sub

    ''' <summary>
    ''' Decrypts passed string
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns>Returns decrypted string</returns>
    ''' <remarks></remarks>
    Public Function decrypt(ByVal value As String) As String
        Return fndecript(value)
    End Function

    ''' <summary>
    ''' Calculates Md5 hash of passed string
    ''' </summary>
    ''' <param name="value">text to calculate MD5 hash</param>
    ''' <returns>MD5 calculated string</returns>
    ''' <remarks></remarks>
    Public Function getMD5(ByVal value As String) As String
        Dim objmd5 As New MD5

        Return objmd5.DigestStrToHexStr(value)
    End Function
End Class
