''' <summary>
''' Creates the late-bound application-property object objAP that other modules call into, and reads
''' INI-style files through the Windows GetPrivateProfileString API. InitApplicationPrep maps the
''' product argument to a component type and builds a COM ProgID from that type and the assembly's
''' company name. It then initialises the object and, when objAP reports a dealership program,
''' passes dealer details from an auth.cfg file to it through OverRideDealerinfo. prodpath, the
''' folder above the executable's folder, anchors the default auth.cfg and localdata.ini paths.
''' </summary>
Module modApplicationPropertyInit_dotNet
    ''' <summary>
    ''' Declared without a type, so it is an Object and every member call on it is late-bound.
    ''' </summary>
    Public objAP


    Private regKey As Microsoft.Win32.RegistryKey
    Private Declare Auto Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileString" (ByVal lpAppName As String, _
         ByVal lpKeyName As String, _
         ByVal lpDefault As String, _
         ByVal lpReturnedString As System.Text.StringBuilder, _
         ByVal nSize As Int32, _
         ByVal lpFileName As String) As Int32
    ''' <summary>
    ''' Drops the last five characters of the base directory: "C:\App\Binn\" becomes "C:\App\", the
    ''' parent folder.
    ''' </summary>
    Private prodpath As String = AppDomain.CurrentDomain.BaseDirectory.Substring(0, AppDomain.CurrentDomain.BaseDirectory.Length - 5)
    Public Sub InitApplicationPrep(ByVal propProdName As Object)
        Dim strCoyname As String = Trim(FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).CompanyName)
        Dim strComponenttype As String = ""
        Dim strProdname As String = ""
        ' Matching ignores case, and several aliases collapse to one product name. An unmatched
        ' name leaves both values empty, which drops the component part from the ProgID and makes
        ' OverRideDealerinfo use the auth.cfg under prodpath.
        Select Case propProdName.ToString.ToUpper
            Case "RPOS7"
                strComponenttype = "Retail"
                strProdname = "RPOS7"
            Case "RPOS6", "RPOS6.5", "RPOS"
                strComponenttype = "FNB"
                strProdname = "RPOS6"
            Case "DE", "DE6"
                strComponenttype = "Dist"
                strProdname = "DE"
            Case "NT"
                strComponenttype = "NT"
                strProdname = "NT"
        End Select
        ' CreateObject throws if no COM class is registered under the built ProgID. The exception
        ' is not caught here and reaches Main's catch, which exits.
        objAP = CreateObject("AppProp" + strComponenttype + strCoyname + ".clsInit")
        objAP.Class_Initialize()
        If objAP.IsDealerShipProgram Then
            OverRideDealerinfo(strProdname)
        End If
    End Sub
    Public Sub DestroyApplicationPrep()
        objAP = Nothing
    End Sub
    Public Function GetPrdName_AppProperty() As String
        Dim pname As String = readIniValue(prodpath & "\localdata.ini", "LOCAL", "ProductName")
        Return pname
    End Function
    ''' <summary>
    ''' Reads one value from an INI-style file into a buffer pre-filled to at least 255 characters.
    ''' A missing key or file returns the empty default, and the result is trimmed of surrounding
    ''' spaces.
    ''' </summary>
    Private Function readIniValue(ByVal iniPath As String, ByVal section As String, ByVal key As String) As String
        Dim enccounter As Int32
        Dim temp As New System.Text.StringBuilder
        temp.Append(Space(255))
        enccounter = temp.Capacity
        ' A key of PASSWORD, in any letter case, is looked up under a different key name in the
        ' file.
        If key.ToUpper = "PASSWORD" Then
            key = "pwassword"
        End If
        GetPrivateProfileString(section, key, "", temp, enccounter, iniPath)
        Return Trim(Left(temp.ToString, enccounter))
    End Function
    ''' <summary>
    ''' Chooses the auth.cfg location: prodpath for an empty product name, otherwise a folder stored
    ''' under a product-specific value in the current user's registry key named after the company.
    ''' An unknown name, a missing key or a missing file leaves AuthPath empty or non-existent, and
    ''' then nothing is passed to objAP.
    ''' </summary>
    Public Sub OverRideDealerinfo(ByVal pname As String)
        Dim AuthPath As String = ""
        Dim delerId As String
        Dim contactno As String
        Dim dealername As String
        Dim dealermailid As String
        Dim dealerHelpdocLink As String
        Dim dealerwebsite As String
        Dim dealershortname As String
        Dim CoyName As String = Trim(FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).CompanyName)
        If pname = "" Then
            AuthPath = prodpath & "\auth.cfg"
        ElseIf pname = "RPOS7" Then
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\" & CoyName, True)
            If Not regKey Is Nothing Then
                AuthPath = regKey.GetValue("RPOS7PATH") & "\auth.cfg"
            End If
        ElseIf pname = "RPOS6" Then
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\" & CoyName, True)
            If Not regKey Is Nothing Then
                AuthPath = regKey.GetValue("RPOSPATH") & "\auth.cfg"
            End If
        ElseIf pname = "NT" Then
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\" & CoyName, True)
            If Not regKey Is Nothing Then
                AuthPath = regKey.GetValue("NTPATH") & "\auth.cfg"
            End If
        ElseIf pname = "DE" Then
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\" & CoyName, True)
            If Not regKey Is Nothing Then
                AuthPath = regKey.GetValue("DEPATH") & "\auth.cfg"
            End If
        End If
        ' regKey is module-level, so the handle is released and cleared here and no stale key
        ' remains for the next call.
        If Not regKey Is Nothing Then
            regKey.Close()
            regKey = Nothing
        End If
        If IO.File.Exists(AuthPath) Then
            delerId = readIniValue(AuthPath, "DEALER", "DealerId")
            dealername = readIniValue(AuthPath, "DEALER", "DealerName")
            contactno = readIniValue(AuthPath, "DEALER", "ContactNumber")
            dealermailid = readIniValue(AuthPath, "DEALER", "ContactMailId")
            dealerwebsite = readIniValue(AuthPath, "DEALER", "Website")
            dealerHelpdocLink = readIniValue(AuthPath, "DEALER", "HelpDocumentLink")
            dealershortname = readIniValue(AuthPath, "DEALER", "ShortName")
            ' All seven DEALER values are passed together; any value absent from the file arrives
            ' as an empty string.
            objAP.OverRideDealerContactInfo(delerId, dealername, contactno, dealermailid, dealerwebsite, dealerHelpdocLink, dealershortname)
        End If
    End Sub

End Module
