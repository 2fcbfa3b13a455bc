''' <summary>
''' Encrypts or decrypts a string with Blowfish by handing it and an optional key tag to a licence
''' COM object, chosen by encType, and also defines a holder for server details.
''' </summary>
Public Class solbeniaBlowFishEncFromLic

   Public Shared Function getBlowFishValue(ByVal encType As String, ByVal encStr As String, Optional keyTag As String = "") As String
   Dim encStrNew As String
       Try
           'Key Tag can be Blank/ or MP or SOLBENIA 
           Dim retObj As Object = Nothing

           ' The object is created late-bound, so both methods below are resolved by name at run
           ' time.
           retObj = CreateObject("Ray_SubscribSOLBENIA.clsLicence")

           ' An encType other than "E" or "D" leaves encStrNew unset, so Nothing is returned.
           If encType = "E" Then
               encStrNew = retObj.EncryptStrToBlowFish(encStr, keyTag)
           ElseIf encType = "D" Then
               encStrNew = retObj.DecryptBlowFishToString(encStr, keyTag)
           End If

           retObj = Nothing

       Catch ex As Exception

   End Try
   Return encStrNew


End Function

End Class

Public Class serverinfo
Public Property serverName As String
Public Property env As String
Public Property websyncURL As String
Public Property upgradeURL As String
End Class
