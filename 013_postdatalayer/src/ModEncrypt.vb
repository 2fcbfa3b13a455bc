''' <summary>
''' Shifts each character of a string by a character of an uppercased key, cycling through the key,
''' so that fnencrypt adds the key codes and fndecript subtracts them, with each result masked to
''' 0–255 so the two calls undo each other. The module also holds public shared fields for the rest
''' of the program.
''' </summary>
Public Module ModEncrypt
    Public Const MSGERR_ERROR = 1
    Public Const KEY_ALL_ACCESS = &H3F
    Public Const REG_DWORD As Long = 4
    Public hKey As Long
    Public strname As String
    Public cmdvalue As Object
    Public cmdpatch As Object
    Public dbvalue As Integer
    Public patchvalue As Integer
    Public Clssublic As Object


    ''' <summary>
    ''' Function used for decryption of input string
    ''' </summary>
    ''' <param name="strtext"></param>
    ''' <param name="strpwd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function fndecript(ByVal strtext As String, Optional ByVal strpwd As String = "lambent") As Object
        Dim intlop, intasc As Integer
        Dim retstr As String = ""
        strpwd = UCase(strpwd)
        ' An empty key (passed explicitly) returns the text unchanged.
        If Len(strpwd) <> 0 Then
            For intlop = 1 To Len(strtext)
                intasc = Asc(Mid(strtext, intlop, 1))
                ' The key position is intlop Mod Len + 1, so with a 7-character key the text
                ' positions 1..6 use key characters 2..7 and position 7 wraps to key character 1.
                intasc = intasc - Asc(Mid(strpwd, intlop Mod Len(strpwd) + 1, 1))
                ' Worked example: text code 20 minus key code 76 gives -56, and -56 And 255 = 200,
                ' which reverses the encryption of 200.
                retstr = retstr & ChrW((intasc And 255))
            Next
        Else
            retstr = strtext
        End If
        fndecript = retstr
    End Function

    ''' <summary>
    ''' Function used for encryption of input string
    ''' </summary>
    ''' <param name="strtext">text need to be encrypted</param>
    ''' <param name="strpwd">password</param>
    ''' <returns>Encrypted string</returns>
    ''' <remarks></remarks>
    Public Function fnencrypt(ByVal strtext As String, ByVal strpwd As String) As Object
        Dim intlop, intasc As Integer
        Dim retstr As String = ""
        ' An empty key is replaced by the default, so here it encrypts the same way as the default
        ' key.
        If Len(strpwd) = 0 Then strpwd = "lambent"
        strpwd = UCase(strpwd)
        If Len(strpwd) <> 0 Then
            For intlop = 1 To Len(strtext)
                intasc = Asc(Mid(strtext, intlop, 1))
                ' Worked example: text code 200 plus key code 76 = 276, and 276 And 255 = 20.
                intasc = intasc + Asc(Mid(strpwd, intlop Mod Len(strpwd) + 1, 1))
                retstr = retstr & Chr((intasc And 255)).ToString
            Next
        Else
            retstr = strtext
        End If
        fnencrypt = retstr
    End Function
    
End Module
