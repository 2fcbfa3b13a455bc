' Holds one product's support settings and two XML documents fetched over the network. GetStatus
' loads the support status document into xd and GetMessage reads signal, reason and remarks from
' it; ConnectSAM loads the version-check document from InputFile into xd1 and GetVersionMessage
' reads its LICENSE_RESPONSE fields. Each loader must run before its reader, otherwise the reader
' sees the empty document the field starts with and gets empty strings. Failures are logged
' through ErrorHandler rather than thrown, so callers see trouble only as empty results. Wrequest
' is a separate HTTP GET helper that applies the user's proxy setting and appends successful
' exchanges to WEBREQ.txt.
Imports System.Xml
Public Class ClsAntenna
#Region "private variables"
    Dim ProductName As String
    ''' <summary>
    ''' Zero means no code, and GetStatus then loads SupportURL unchanged instead of appending the
    ''' code to it.
    ''' </summary>
    Dim ProductCode As Long
    Dim Caption As String
    Dim SupportURL As String
    Dim RefreshInterval As Long
    ''' <summary>
    ''' Location of the version-check document that ConnectSAM loads; Main passes a built URL here,
    ''' which XmlDocument.Load accepts just like a file path.
    ''' </summary>
    Dim InputFile As String

    ''' <summary>
    ''' Support status document: filled by GetStatus, read by GetMessage, and set to Nothing when
    ''' GetStatus finds no network.
    ''' </summary>
    Dim xd As New XmlDocument
    ''' <summary>
    ''' Version-check document: filled by ConnectSAM and read by GetVersionMessage.
    ''' </summary>
    Dim xd1 As New XmlDocument
    ''' <summary>
    ''' GetMessage sets this through Common.ObjAntenna, so the value changes on the shared instance
    ''' rather than on whichever instance ran GetMessage.
    ''' </summary>
    Dim LastSignalStrength As Integer
#End Region

#Region "constructor"
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Assigns through the properties, which only copy each value into its private field.
    ''' </summary>
    Public Sub New(ByVal Pcode As Long, ByVal pname As String, ByVal URL As String, ByVal caption As String, ByVal RefreshInterval As Long, ByVal InputFile As String)
        _ProductCode = Pcode
        _productName = pname
        _SupportURL = URL
        _Caption = caption
        _RefreshInterval = RefreshInterval
        _InputFile = InputFile
    End Sub
#End Region

#Region "properties"
    Public Property _productName() As String
        Get
            Return ProductName
        End Get
        Set(ByVal value As String)
            ProductName = value
        End Set
    End Property
    ''' <summary>
    ''' _ProductCode and _SupportURL are private, so outside code can set these two values only
    ''' through the constructor.
    ''' </summary>
    Private Property _ProductCode() As Long
        Get
            Return ProductCode
        End Get
        Set(ByVal value As Long)
            ProductCode = value
        End Set
    End Property
    Private Property _SupportURL() As String
        Get
            Return SupportURL
        End Get
        Set(ByVal value As String)
            SupportURL = value
        End Set
    End Property
    Public Property _Caption() As String
        Get
            Return Caption
        End Get
        Set(ByVal value As String)
            Caption = value
        End Set
    End Property
    Public Property _LastSignalStrength() As Integer
        Get
            Return LastSignalStrength
        End Get
        Set(ByVal value As Integer)
            LastSignalStrength = value
        End Set
    End Property
    Public Property _RefreshInterval() As Long
        Get
            Return RefreshInterval
        End Get
        Set(ByVal value As Long)
            RefreshInterval = value
        End Set
    End Property
    Public Property _InputFile() As String
        Get
            Return InputFile
        End Get
        Set(ByVal value As String)
            InputFile = value
        End Set
    End Property

#End Region

#Region "methods"
    ''' <summary>
    ''' Creates a new xd on each call. When the network check fails, xd becomes Nothing, which
    ''' GetMessage treats as no data. When loading fails, xd keeps the document created above and is
    ''' not set to Nothing, so GetMessage still reads from it.
    ''' </summary>
    Public Sub GetStatus()
        xd = New XmlDocument
        Try
            If IsConnectionAvailable() Then
                If ProductCode <> 0 Then
                    ' The code is appended as text: a SupportURL ending in "code=" with
                    ' ProductCode 42 loads "...code=42".
                    xd.Load(_SupportURL & _ProductCode)
                Else
                    xd.Load(_SupportURL)
                End If
            Else
                xd = Nothing
                ErrorHandler.WriteErrorLog("Internet connection not available", True, "ClsAntenna", "GetStatus", False, "")
                Exit Sub
            End If
        Catch ex As Exception
            ' Messages containing "503" are logged with the second WriteErrorLog argument False;
            ' all other errors are logged with True.
            If ex.Message.Contains("503") Then
                ErrorHandler.WriteErrorLog(ex.Message, False, "ClsAntenna", "GetStatus", False, "")
            Else
                ErrorHandler.WriteErrorLog(ex.Message, True, "ClsAntenna", "GetStatus", False, "")
            End If

            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Reloads xd1 from InputFile on every call. A failed load leaves the fresh document in xd1, so
    ''' GetVersionMessage then returns empty strings. A refused connection is logged with the flag
    ''' False and other errors with True.
    ''' </summary>
    Public Sub ConnectSAM()
        xd1 = New XmlDocument
        Try
            xd1.Load(InputFile)
        Catch ex As Exception
            If ex.Message.Contains("Unable to connect to the remote server") Then
                ErrorHandler.WriteErrorLog(ex.Message, False, "ClsAntenna", "ConnectSAM", False, "")
            Else
                ErrorHandler.WriteErrorLog(ex.Message, True, "ClsAntenna", "ConnectSAM", False, "")
            End If
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Returns keys VerUpdStat, NewVersion, ReleaseNotes, DownloadLink and Description. Each holds
    ''' the text of the matching LICENSE_RESPONSE child, or an empty string when that node is
    ''' absent. An exception part-way returns only the keys added so far.
    ''' </summary>
    Public Function GetVersionMessage() As Hashtable

        Dim hst As New Hashtable
        Try
            If xd1 Is Nothing Then
                Return hst
            End If
            hst.Add("VerUpdStat", Common.ObjAntenna.ReadXmlNode(xd1, "LICENSE_RESPONSE/STATUS"))
            hst.Add("NewVersion", Common.ObjAntenna.ReadXmlNode(xd1, "LICENSE_RESPONSE/LATEST_VERSION"))
            hst.Add("ReleaseNotes", Common.ObjAntenna.ReadXmlNode(xd1, "LICENSE_RESPONSE/RELEASE_NOTES"))
            hst.Add("DownloadLink", Common.ObjAntenna.ReadXmlNode(xd1, "LICENSE_RESPONSE/DOWNLOAD_LINK"))
            hst.Add("Description", Common.ObjAntenna.ReadXmlNode(xd1, "LICENSE_RESPONSE/DESCRIPTION"))
            Return hst

        Catch ex As Exception
            ErrorHandler.WriteErrorLog(ex.Message, True, "ClsAntenna", "GetVersionMessage", False, "")
            Return hst
        End Try
    End Function
    ''' <summary>
    ''' Returns keys signal, reason and remarks from the first ajax-response/response/item. A
    ''' Nothing xd, left by GetStatus when no network was found, gives an empty table, which callers
    ''' can tell apart from a table of empty strings.
    ''' </summary>
    Public Function GetMessage() As Hashtable
        Dim hst As New Hashtable
        Try
            If xd Is Nothing Then
                Return hst
            End If

            Dim Signal As String
            Dim Reason As String
            Dim Remarks As String

            ' Val takes the leading number of the text: "-60" gives -60, while an empty string (a
            ' missing node) or "abc" gives 0.
            Signal = Common.ObjAntenna.ReadXmlNode(xd, "ajax-response/response/item/signal")

            '#SIGNALSTRENGTH VALUE COLLECTED FOR COMPARISON IN SUBSEQUENT REQUEST 
            Common.ObjAntenna._LastSignalStrength = Val((Signal))

            hst.Add("signal", Signal)

            '#REASON VALUE COLLECTED FOR COMPARISON IN SUBSEQUENT REQUEST APART FROM SIGNAL STRENGTH

            Reason = Common.ObjAntenna.ReadXmlNode(xd, "ajax-response/response/item/reason")
            hst.Add("reason", Reason)
            Remarks = Common.ObjAntenna.ReadXmlNode(xd, "ajax-response/response/item/remarks")
            hst.Add("remarks", Remarks)
            Return hst
        Catch ex As Exception
            ErrorHandler.WriteErrorLog(ex.Message, True, "ClsAntenna", "GetMessage", False, "")
            Return hst
        End Try
    End Function

    ''' <summary>
    ''' Returns the inner text of the first node matching the XPath. It returns an empty string when
    ''' the document is Nothing, when no node matches, or when the XPath itself is invalid; only the
    ''' last case is logged.
    ''' </summary>
    Private Function ReadXmlNode(ByVal xd As XmlDocument, ByVal XmlPath As String) As String
        Try
            If xd Is Nothing Then
                Return ""
            End If

            Dim xmlNode As XmlNode
            xmlNode = xd.SelectSingleNode(XmlPath)
            If xmlNode Is Nothing Then
                Return ""
            End If
            Return xmlNode.InnerText
        Catch ex As Exception
            ErrorHandler.WriteErrorLog(ex.Message, True, "ClsAntenna", "ReadXmlNode", False, "")
            Return ""
        End Try
    End Function


    ''' <summary>
    ''' Sends a GET to msg and returns the whole response body as text. On any failure it returns
    ''' "error occurred: " followed by the exception message instead of throwing, so callers have to
    ''' check for that prefix.
    ''' </summary>
    Public Function Wrequest(ByVal msg As String) As String
        Dim request As Net.HttpWebRequest = Nothing
        Dim response As Net.HttpWebResponse
        Dim ServerData As String

        Dim sw, sw1 As IO.StreamWriter
        sw1 = Nothing

        ServerData = Nothing
        Dim newDP As New ArrayList
        Dim serverResults As String = String.Empty
        Dim strServerres As String = "something"
        Try
            request = TryCast(System.Net.WebRequest.Create(msg), System.Net.HttpWebRequest)

            request.Method = "GET"
            request.ServicePoint.Expect100Continue = False

            request.ContentType = "application/xml"
            request.UserAgent = "Mozilla/5.0 (Windows; U; Windows NT 5.1; en-US; rv:1.9.2.6) Gecko/20100625 Firefox/3.6.6 GTB7.1 ( .NET CLR 3.5.30729; .NET4.0E)"

            request.KeepAlive = True
            If request Is Nothing Then
                Throw New System.NullReferenceException("request is not a http request")
            End If

            Dim gftproxyenable As String = ""
            Dim gftproxyserver As String = ""
            Dim RegKey As Microsoft.Win32.RegistryKey
            ' Reads the current user's Internet Settings. A proxy is set only when ProxyEnable is
            ' "1" and ProxyServer has a whole-number port after its first colon.
            RegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Internet Settings", True)
            If Not RegKey Is Nothing Then
                gftproxyenable = RegKey.GetValue("ProxyEnable")
                gftproxyserver = RegKey.GetValue("ProxyServer")
                RegKey.Close()
                Dim proxyPort As Integer
                ' "proxyhost:8080" becomes WebProxy("proxyhost", 8080). For "http=a:1;https=b:2",
                ' the text after the first colon is "1;https=b:2", which fails TryParse, so no
                ' explicit proxy is set.
                If gftproxyenable = "1" AndAlso gftproxyserver.Contains(":") AndAlso Integer.TryParse(Right(gftproxyserver, gftproxyserver.Length - gftproxyserver.IndexOf(":") - 1), proxyPort) Then
                    Dim proxy As System.Net.WebProxy = New System.Net.WebProxy(Left(gftproxyserver, gftproxyserver.IndexOf(":")), _
                                                                proxyPort)
                    ' Set the proxy object into the WebRequest object. 
                    request.Proxy = proxy
                End If
            End If
            request.ServicePoint.Expect100Continue = False

            response = TryCast(request.GetResponse(), System.Net.HttpWebResponse)

            Using dataStream As IO.Stream = response.GetResponseStream()

                Using reader As New IO.StreamReader(dataStream)
                    ServerData = reader.ReadToEnd()
                End Using

                dataStream.Dispose()

            End Using

            strServerres = ServerData
            ' Appends the request URL and the full response to WEBREQ.txt in the application
            ' folder, creating the file on first use.
            sw = New IO.StreamWriter(My.Application.Info.DirectoryPath + "\WEBREQ.txt", True)
            sw.WriteLine("Req = " & msg & "  == Res=" & ServerData)
            sw.Close()

            response.Close()

            strServerres = ServerData
            request = Nothing
            Return strServerres

        Catch ex As Exception
            sw = New IO.StreamWriter(My.Application.Info.DirectoryPath + "\WEBREQ.txt", True)
            ServerData = "error occurred: " + ex.Message
            ErrorHandler.WriteErrorLog(ex.Message, True, "ClsAntenna", "Wrequest", False, "")

            sw.Close()
            Return ServerData

        Finally
            response = Nothing
            request = Nothing
            sw1 = Nothing
            sw = Nothing
        End Try
    End Function

#End Region
End Class
