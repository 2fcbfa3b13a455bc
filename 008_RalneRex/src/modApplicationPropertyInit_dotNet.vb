' Picks a late-bound COM initializer for the running product and, for dealership builds, gives it
' dealer contact details read from an auth.cfg INI file. InitApplicationPrep must run first,
' because it creates objAP, which OverRideDealerinfo calls into. DestroyApplicationPrep drops that
' reference. Paths come either from the install folder in prodpath or from per-product values
' under the current user's registry key named after the assembly's company.
Imports System.Data.SqlClient
Imports System.Text
Imports Microsoft.Win32
Module modApplicationPropertyInit_dotNet
    Public objAP
    Private regKey As RegistryKey
    Private Declare Auto Function GetPrivateProfileString Lib "kernel32" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Int32, ByVal lpFileName As String) As Int32
    ''' <summary>
    ''' Drops the last five characters of the base directory, so a base of C:\App\bin\ gives C:\App.
    ''' File names are then appended with a leading backslash.
    ''' </summary>
    Dim prodpath As String = AppDomain.CurrentDomain.BaseDirectory().Substring(0, AppDomain.CurrentDomain.BaseDirectory().Length() - 5)
    Public Sub InitApplicationPrep(ByVal propProdName As Object)
        Dim strCompanyName As String = Trim(FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).CompanyName)
        Dim ApplyPatching As String
        Dim CompanyNetwork As String = ""
        Dim ApplyProductName As String = ""
        ApplyPatching = ""
        ' For example, RPOS6.5 maps to network FNB and product RPOS6. An unlisted name leaves both
        ' empty, so the ProgID becomes AppProp plus the company name plus .clsInit, and the dealer
        ' lookup falls back to auth.cfg in prodpath.
        Select Case propProdName.ToString().ToUpper()
            Case "RPOS7"
                CompanyNetwork = "Retail"
                ApplyProductName = "RPOS7"
            Case "RPOS6", "RPOS6.5", "RPOS"
                CompanyNetwork = "FNB"
                ApplyProductName = "RPOS6"
            Case "DE", "DE6"
                CompanyNetwork = "Dist"
                ApplyProductName = "DE"
            Case "NT"
                CompanyNetwork = "NT"
                ApplyProductName = "NT"
        End Select
        objAP = CreateObject("AppProp" & CompanyNetwork & strCompanyName & ".clsInit")
        objAP.Class_Initialize()
        If objAP.IsDealerShipProgram Then
            OverRideDealerinfo(ApplyProductName)
        End If
    End Sub
    Public Sub DestroyApplicationPrep()
        objAP = Nothing
    End Sub
    Public Function GetPrdName_AppProperty() As String
        Dim strProductname As String
        strProductname = readIniValue(prodpath & "\localdata.ini", "LOCAL", "ProductName")
        Return strProductname
    End Function
    Private Function readIniValue(ByVal iniPath As String, ByVal section As String, ByVal key As String) As String
        Dim r_value As New StringBuilder
        Dim siz As Integer
        ' The builder is padded to 255 spaces so the API has room to write into it, and its
        ' capacity is passed as the buffer size. A missing key returns the empty default, and
        ' trimming removes any leftover padding.
        r_value.Append(Space(255))
        siz = r_value.Capacity
        ' A key of PASSWORD, in any letter case, is looked up as pwassword instead.
        If key.ToUpper = "PASSWORD" Then key = "pwassword"
        GetPrivateProfileString(section, key, "", r_value, siz, iniPath)
        Return (Trim(Left(r_value.ToString, siz)))
    End Function

    Public Sub OverRideDealerinfo(ByVal pname As String)
        Dim ihfileName As String = ""
        Dim DealerId, DealerName, DealerPhone, Website, aboutretro, aboutDealer, DHelpfile, DealerMail, ShortName As String
        Dim strCompanyName As String = Trim(FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).CompanyName)
        If pname = "" Then
            ihfileName = prodpath & "\auth.cfg"
        ElseIf pname = "RPOS7" Then
            ' If the registry value is missing, GetValue gives Nothing, which concatenates as an
            ' empty string, so the path becomes just \auth.cfg.
            regKey = Registry.CurrentUser.OpenSubKey("Software\" & strCompanyName, True)
            If regKey IsNot Nothing Then ihfileName = regKey.GetValue("RPOS7PATH") & "\auth.cfg"
        ElseIf pname = "RPOS6" Then
            regKey = Registry.CurrentUser.OpenSubKey("Software\" & strCompanyName, True)
            If regKey IsNot Nothing Then ihfileName = regKey.GetValue("RPOSPATH") & "\auth.cfg"
        ElseIf pname = "NT" Then
            regKey = Registry.CurrentUser.OpenSubKey("Software\" & strCompanyName, True)
            If regKey IsNot Nothing Then ihfileName = regKey.GetValue("NTPATH") & "\auth.cfg"
        ElseIf pname = "DE" Then
            regKey = Registry.CurrentUser.OpenSubKey("Software\" & strCompanyName, True)
            If regKey IsNot Nothing Then ihfileName = regKey.GetValue("DEPATH") & "\auth.cfg"
        End If
        If regKey IsNot Nothing Then
            regKey.Close()
            regKey = Nothing
        End If
        ' When no registry key was found or pname matched no branch, ihfileName is empty and
        ' File.Exists returns False, so no override is made.
        If System.IO.File.Exists(ihfileName) Then
            DealerId = readIniValue(ihfileName, "DEALER", "DealerId")
            DealerName = readIniValue(ihfileName, "DEALER", "DealerName")
            DealerPhone = readIniValue(ihfileName, "DEALER", "ContactNumber")
            DealerMail = readIniValue(ihfileName, "DEALER", "ContactMailId")
            Website = readIniValue(ihfileName, "DEALER", "Website")
            DHelpfile = readIniValue(ihfileName, "DEALER", "HelpDocumentLink")
            ShortName = readIniValue(ihfileName, "DEALER", "ShortName")

            objAP.OverRideDealerContactInfo(DealerId, DealerName, DealerPhone, DealerMail, Website, DHelpfile, ShortName)

        End If
    End Sub
End Module
