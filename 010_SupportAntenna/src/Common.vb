' Starts the program and holds the state shared across modules. Main checks the command line,
' loads the application-property object through InitApplicationPrep, and records the .NET version
' and host name. It then reads SupportAntenna.config, builds the ClsAntenna kept in ObjAntenna and
' runs FrmStartup. ClsAntenna itself reads XML and stores the signal value through ObjAntenna, so
' ObjAntenna must exist before GetMessage or GetVersionMessage is called. The helpers read one XML
' value from a file, test for a network, and call encrypt or decrypt methods on a COM object.
Imports System.Xml

Imports System.IO
Module Common
    Public ObjAntenna As ClsAntenna
    Public Apppath As String
    Public Const MYGFT_EMP_TAG As String = "MySOLBENIAEmp"
    Public strVersion As String
    Public strIdentity As String
    Public strEidentity As String
    Dim cmdlinearg() As String
    Public SAMserverPath As String
    Public base_prod_name As String

    Public Sub Main()
        Try
            cmdlinearg = Environment.GetCommandLineArgs
            Dim targetCaller As String = ""
            ' GetCommandLineArgs puts the executable path at index 0. A length of 5 means four
            ' arguments (product, version and the two identity values); a length of 3 means a
            ' product plus a caller tag; any other count ends the process at once.
            If cmdlinearg.Length = 5 Then
                InitApplicationPrep(cmdlinearg(1).Trim)
                If Not initializeConnectionObject(cmdlinearg(1).Trim) Then
                    End
                End If
                strVersion = cmdlinearg(2).Trim
                strIdentity = cmdlinearg(3).Trim
                strEidentity = cmdlinearg(4).Trim
            ElseIf cmdlinearg.Length = 3 Then
                targetCaller = cmdlinearg(2).Trim
                InitApplicationPrep(cmdlinearg(1).Trim)
                If Not initializeConnectionObject(cmdlinearg(1).Trim) Then
                    End
                End If
            Else
                End
            End If
            base_prod_name = cmdlinearg(1).Trim
            Apppath = Application.StartupPath
            SAMserverPath = getLocalData("GFTSERVER", "LOCAL")
            If Not IO.File.Exists(Apppath + "\SupportAntenna.config") Then
                ErrorHandler.WriteErrorLog("SupportAntenna.config file missing in Binn directory", True, "Common", "Sub main", False, "")
                MsgBox("SupportAntenna.config file missing in Binn directory", MsgBoxStyle.Critical)
                End
            End If
            Dim dotVersion As String = getDotNetVersion()
            setLocalData("DOTNERVETSION", dotVersion, "LOCAL")
            setLocalData("HOSTNAME_FULL", getSystemName(), "LOCAL")
            ' With caller tag DOTNET, in any letter case, the process ends here, after the two
            ' values above are written and before the config is read.
            If targetCaller.ToUpper = "DOTNET" Then End
            Dim _ar(5) As String

            ' Val keeps only the leading number of the text, so an empty or missing ProductCode
            ' node becomes "0", and GetStatus then uses SupportURL unchanged.
            _ar(0) = Val(ReadXmlNode(Apppath + "\SupportAntenna.config", "/SupportAntenna/ProductCode"))
            _ar(1) = ReadXmlNode(Apppath + "\SupportAntenna.config", "/SupportAntenna/ProductName")
            _ar(2) = ReadXmlNode(Apppath + "\SupportAntenna.config", "/SupportAntenna/SupportURL")
            _ar(3) = ReadXmlNode(Apppath + "\SupportAntenna.config", "/SupportAntenna/Caption")
            _ar(4) = ReadXmlNode(Apppath + "\SupportAntenna.config", "/SupportAntenna/RefreshInterval")
            ' ConnectSAM later loads this version-check URL. In the three-argument form, identity,
            ' second identity and version are never set and add nothing to the query.
            _ar(5) = SAMserverPath + "/license_module/license_automation.php?idendity=" + strIdentity + "&eidendity=" + strEidentity + "&version=" + strVersion + "&purpose=version_check"

            ' The strings convert implicitly to the Long parameters. ProductCode is already
            ' numeric, but an empty or non-numeric RefreshInterval fails the conversion here and
            ' the catch below exits.
            ObjAntenna = New ClsAntenna(_ar(0), _ar(1), _ar(2), _ar(3), _ar(4), _ar(5))

            Windows.Forms.Application.Run(New FrmStartup())
        Catch ex As Exception
            ErrorHandler.WriteErrorLog(ex.Message, True, "Common", "Sub main", False, "")
            Application.Exit()
        End Try
    End Sub
    ''' <summary>
    ''' Loads the whole file on each call and returns the first matching node's text, or an empty
    ''' string when no node matches. A missing file is logged and the function returns Nothing; any
    ''' other error is logged and rethrown to the caller.
    ''' </summary>
    Function ReadXmlNode(ByVal FilePath As String, ByVal XmlPath As String) As String
        Try
            Dim xmlNode As XmlNode
            Dim xd As New XmlDocument
            xd.Load(FilePath)
            xmlNode = xd.SelectSingleNode(XmlPath)
            If xmlNode Is Nothing Then
                Return ""
            End If
            Return xmlNode.InnerText
        Catch ex As IO.FileNotFoundException
            ErrorHandler.WriteErrorLog(ex.Message, True, "Common", "ReadXmlNode", False, "")

        Catch ex As Exception
            ErrorHandler.WriteErrorLog(ex.Message, True, "Common", "ReadXmlNode", False, "")
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns True when any network interface is up; it does not test whether the internet or a
    ''' given server can be reached.
    ''' </summary>
    Public Function IsConnectionAvailable() As Boolean
        Try
            If System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable = False Then
                ' Networking is not available.
                Return False
            Else
                Return True
            End If
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Late-binds to a COM class whose ProgID includes objAP.pAPP_CompileType, so
    ''' InitApplicationPrep must have run first. Type "E" encrypts encStr and "D" decrypts it; any
    ''' other type, or a failure, returns Nothing.
    ''' </summary>
    Public Function get_BlowFishValue(ByVal encType As String, ByVal encStr As String) As String
        Try
            Dim rsysBlowfish As Object
            rsysBlowfish = Nothing
            rsysBlowfish = CreateObject("Ray_Subscrib" & objAP.pAPP_CompileType & ".clsLicence")
            If encType = "E" Then
                Return rsysBlowfish.EncryptStrToBlowFish(encStr)

            ElseIf encType = "D" Then
                Return rsysBlowfish.DecryptBlowFishToString(encStr)
            End If
            rsysBlowfish = Nothing
        Catch ex As Exception
            ErrorHandler.WriteErrorLog(ex.Message, True, "Common", "get_BlowFishValue", False, "")
        End Try
    End Function
    ''' <summary>
    ''' Returns the local host name only; Main stores it as HOSTNAME_FULL.
    ''' </summary>
    Public Function getSystemName() As String
        Return System.Net.Dns.GetHostName()
    End Function
End Module
