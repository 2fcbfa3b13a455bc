' Stand-in for the Ray_SubscribSOLBENIA.clsLicence COM licence component: it always refuses.
Imports System.Runtime.InteropServices

<ProgId("Ray_SubscribSOLBENIA.clsLicence")>
Public Class clsLicence
    Public Function EncryptStrToBlowFish(value As String, Optional keyTag As String = "") As String
        Throw New COMException("Licence component refused: no licence on this machine.")
    End Function

    Public Function DecryptBlowFishToString(value As String, Optional keyTag As String = "") As String
        Throw New COMException("Licence component refused: no licence on this machine.")
    End Function
End Class
