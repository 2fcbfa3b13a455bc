''' <summary>
''' Encrypts and decrypts text by shifting each character code by the code of a character of an
''' upper-cased key, masked to 0–255. fnencrypt adds the key codes and fndecript subtracts them.
''' Both fall back to the same built-in key: fnencrypt when given an empty key, fndecript when the
''' key is omitted.
''' </summary>
Module ModEncrypt
    Public Const MSGERR_ERROR = 1
    Public Const KEY_ALL_ACCESS = &H3F
    Public Const REG_DWORD As Long = 4
    Public hKey As Long
    Public strname As String
    Public cmdvalue, cmdpatch As Object
    Public dbvalue, patchvalue As Integer
    Public Clssublic As Object
    Function fndecript(ByVal strtext As String, Optional ByVal strpwd As String = "lambent")
        Dim temptext As String = ""
        Dim count, basenum As Integer
        '*** Added on 03-Sep-2009 to fix decrypting of
        '*** LocalData.INI problem (Crys#5992-2758:clsapp.decript)
        strpwd = UCase(strpwd)
        If Len(strpwd) Then
            For count = 1 To Len(strtext)
                basenum = Asc(Mid(strtext, count, 1))
                ' The key index is (count Mod length)+1. With key "AB", character 1 uses "B" (66),
                ' so "A" (65) encrypts to 131 and decrypts back to 65.
                basenum = basenum - Asc(Mid(strpwd, (count Mod Len(strpwd)) + 1, 1))
                ' And 255 wraps negative differences. For example, 10-66 = -56, which becomes 200.
                temptext = temptext & ChrW(basenum And 255)
            Next
        Else
            temptext = strtext
        End If
        fndecript = temptext
    End Function


    Function fnencrypt(ByVal strtext As String, ByVal strpwd As String)
        Dim temptext As String = ""
        Dim count, basenum As Integer
        If Len(strpwd) = 0 Then strpwd = "lambent"
        strpwd = UCase(strpwd)
        If Len(strpwd) Then
            For count = 1 To Len(strtext)
                basenum = Asc(Mid(strtext, count, 1))
                basenum = basenum + Asc(Mid(strpwd, (count Mod Len(strpwd)) + 1, 1))
                temptext = temptext + Chr(basenum And 255)
            Next
        Else
            temptext = strtext
        End If
        fnencrypt = temptext
    End Function
End Module
