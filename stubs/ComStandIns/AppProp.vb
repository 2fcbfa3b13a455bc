' Stand-in for the AppProp{Retail|FNB|Dist|NT|}Evvevo.clsInit COM components: the properties of a plain retail installation.
Imports System.Runtime.InteropServices

<ProgId("AppPropRetailEvvevo.clsInit")>
Public Class clsInit
    Public pAPP_CompileType As String
    Public pAPP_CompanyName As String
    Public pConn_instance As String
    Private dealerInfo As String()

    Public Sub Class_Initialize()
        pAPP_CompileType = "SOLBENIA"
        pAPP_CompanyName = "Evvevo"
        pConn_instance = "SOLBENIA"
        dealerInfo = Nothing
    End Sub

    Public Function IsDealerShipProgram() As Boolean
        Return False
    End Function

    Public Function isMarketingPartner() As Boolean
        Return False
    End Function

    Public Sub OverRideDealerContactInfo(dealerId As String, dealerName As String, contactNumber As String, contactMailId As String, website As String, helpDocumentLink As String, shortName As String)
        dealerInfo = {dealerId, dealerName, contactNumber, contactMailId, website, helpDocumentLink, shortName}
    End Sub
End Class

<ProgId("AppPropFNBEvvevo.clsInit")> Public Class clsInitFNB : Inherits clsInit : End Class
<ProgId("AppPropDistEvvevo.clsInit")> Public Class clsInitDist : Inherits clsInit : End Class
<ProgId("AppPropNTEvvevo.clsInit")> Public Class clsInitNT : Inherits clsInit : End Class
<ProgId("AppPropEvvevo.clsInit")> Public Class clsInitOther : Inherits clsInit : End Class
