Option Explicit On

Imports System.Text
Imports Microsoft.Win32
Imports System.IO

Public Module modApplicationPropertyInit_dotNet

    Public objAP As Object
    Private Declare Auto Function GetPrivateProfileString Lib "kernel32" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Drops the last five characters of the base directory. For example, "C:\Prod\bin\" becomes
    ''' "C:\Prod", and the ini and cfg file names are appended to that.
    ''' </summary>
    Private prodpath As String = System.AppDomain.CurrentDomain.BaseDirectory.Substring(0, System.AppDomain.CurrentDomain.BaseDirectory.Length - 5)
    Dim regKey As RegistryKey

    Public Sub InitApplicationPrep(ByVal propProdName As Object)

        Dim companyName As String = Trim(FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).CompanyName)
        Dim appPrefix As String = ""
        Dim regkeyname As String = ""

        ' An unlisted product name leaves both strings empty. The object ID then becomes "AppProp"
        ' & companyName & ".clsInit", and the dealer override reads auth.cfg under prodpath.
        Select Case propProdName.ToString.ToUpper
            Case "RPOS7"
                appPrefix = "Retail"
                regkeyname = "RPOS7"
            Case "RPOS6", "RPOS6.5", "RPOS"
                appPrefix = "FNB"
                regkeyname = "RPOS6"
            Case "DE", "DE6"
                appPrefix = "Dist"
                regkeyname = "DE"
            Case "NT"
                appPrefix = "NT"
                regkeyname = "NT"
        End Select

        ' The COM object is created late-bound from the prefix and the assembly's company name. It
        ' is stored in the shared objAP, which OverRideDealerinfo uses, so this must run first.
        objAP = CreateObject("AppProp" & appPrefix & companyName & ".clsInit")
        objAP.Class_Initialize()
        ' Dealer details are overridden only when the created object reports a dealership program.
        If objAP.IsDealerShipProgram() Then
            OverRideDealerinfo(regkeyname)
        End If

    End Sub


    Public Sub DestroyApplicationPrep()
        objAP = Nothing
    End Sub

    'Name this function as "GetPrdName_AppProperty()" FOR REFERENCE TO other dlls
    Public Function GetPrdName_AppProperty() As String
        Dim tmpStr As String
        ' Reads ProductName from the LOCAL section of localdata.ini under prodpath.
        tmpStr = readIniValue(prodpath + "\localdata.ini", "LOCAL", "ProductName")
        GetPrdName_AppProperty = tmpStr
    End Function


    Private Function readIniValue(ByVal iniPath As String, ByVal section As String, ByVal key As String) As String
        ' String builder to collect data returned by function.
        Dim sb As StringBuilder = New StringBuilder(255)
        ' Provide string filler
        sb.Append(Space(255))
        ' Determine length of string returned by function
        Dim nSize As Integer = sb.Capacity

        ' A key of "password", in any letter case, is looked up under the name "pwassword"
        ' instead.
        If key.ToUpper = "PASSWORD" Then
            key = "pwassword"
        End If

        ' Call function to read data into string builder
        GetPrivateProfileString(section, key, "", sb, nSize, iniPath)
        ' Return value from ini file for given key and section
        readIniValue = Trim(Left$(sb.ToString, nSize))

    End Function

    Public Sub OverRideDealerinfo(ByVal pname As String)

        Dim sinipath As String = ""
        Dim dealerid, dealername, ContactNumber, ContactMailId, Website, HelpDocumentLink, sShortName As String

        Dim companyName As String = Trim(FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).CompanyName)

        ' With an empty product key, auth.cfg is read from prodpath. Otherwise its folder comes
        ' from a per-product value under the company's HKCU Software key.
        If pname = "" Then
            sinipath = prodpath + "\auth.cfg"
        Else
            If pname = "RPOS7" Then
                ' The key is opened writable and kept in the module-level regKey. If the key is
                ' absent, sinipath stays "", File.Exists returns False, and nothing is overridden.
                regKey = Registry.CurrentUser.OpenSubKey("Software\" & companyName, True)

                If Not regKey Is Nothing Then
                    sinipath = regKey.GetValue("RPOS7PATH") & "\auth.cfg"
                End If
            ElseIf pname = "RPOS6" Then
                regKey = Registry.CurrentUser.OpenSubKey("Software\" & companyName, True)

                If Not regKey Is Nothing Then
                    sinipath = regKey.GetValue("RPOSPATH") & "\auth.cfg"
                End If

            ElseIf pname = "NT" Then
                regKey = Registry.CurrentUser.OpenSubKey("Software\" & companyName, True)

                If Not regKey Is Nothing Then
                    sinipath = regKey.GetValue("NTPATH") & "\auth.cfg"
                End If
            ElseIf pname = "DE" Then
                regKey = Registry.CurrentUser.OpenSubKey("Software\" & companyName, True)

                If Not regKey Is Nothing Then
                    sinipath = regKey.GetValue("DEPATH") & "\auth.cfg"
                End If
            End If
            ' Closing and clearing the shared field keeps a handle from staying open between
            ' calls.
            If Not regKey Is Nothing Then
                regKey.Close()
                regKey = Nothing
            End If
        End If

        ' The seven DEALER values are read, missing ones coming back as "", and passed to objAP.
        ' That object must already exist from InitApplicationPrep, because calling it late-bound
        ' while it is Nothing fails.
        If File.Exists(sinipath) Then
            dealerid = readIniValue(sinipath, "DEALER", "DealerId")
            dealername = readIniValue(sinipath, "DEALER", "DealerName")
            ContactNumber = readIniValue(sinipath, "DEALER", "ContactNumber")
            ContactMailId = readIniValue(sinipath, "DEALER", "ContactMailId")
            Website = readIniValue(sinipath, "DEALER", "Website")
            HelpDocumentLink = readIniValue(sinipath, "DEALER", "HelpDocumentLink")
            sShortName = readIniValue(sinipath, "DEALER", "ShortName")
            objAP.OverRideDealerContactInfo(dealerid, dealername, ContactNumber, ContactMailId, Website, HelpDocumentLink, sShortName)

        End If
    End Sub

End Module
