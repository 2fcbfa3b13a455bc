Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.IO
Imports log4net

''' <summary>
''' Static HTTP helpers. Each call builds its own client or request, blocks until the reply arrives,
''' and returns a KeyValuePair that holds the response object and either its body text or a reader
''' over the body. When a call fails it returns a default pair whose Key and Value are both Nothing,
''' so callers must check Key before they use it.
''' </summary>
Public NotInheritable Class FormUpload
    ''' <summary>
    ''' Used only by the HttpWebRequest-based methods, to turn a string body into bytes. Those bytes
    ''' also give the ContentLength.
    ''' </summary>
    Private Shared ReadOnly defaultEncoding As Encoding = System.Text.Encoding.UTF8
    Private Shared log As ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' Streams a file as one multipart part named "file" and returns the response with the whole
    ''' body already read into a string. If anything throws, the Catch only logs and control falls
    ''' out of the function, so the caller receives a default pair (Nothing, Nothing).
    ''' </summary>
    Public Shared Function UploadFile(ByVal URI As String, ByVal filePath As String, ByVal fileName As String, ByVal api_token As String, ByVal MD5hashValue As String) As KeyValuePair(Of Object, String)

        Dim responseText = String.Empty
        Dim uploadWatch As System.Diagnostics.Stopwatch = New System.Diagnostics.Stopwatch()

        uploadWatch.Start()

        Try
            URI = URI & "?file_name=" & System.Uri.EscapeDataString(fileName) & "&md5=" & System.Uri.EscapeDataString(MD5hashValue)
            ' The file stream is owned by this content, which is added to formData. It is
            ' therefore disposed when formData leaves its Using block. A missing or locked file
            ' throws here and is logged by the Catch.
            Dim stringContent As HttpContent = New StreamContent(File.OpenRead(filePath))
            ' This setting is process-wide, so it also applies to later HttpWebRequest calls in
            ' the application, not just this upload.
            System.Net.ServicePointManager.Expect100Continue = False

            Using client As New HttpClient()
                Using formData As New MultipartFormDataContent()
                    formData.Add(stringContent, "file", fileName)
                    client.DefaultRequestHeaders.ExpectContinue = False
                    ' 1,000,000 ms is 1,000 seconds, about 16.7 minutes, which allows for large
                    ' files. The other HttpClient methods here use the same timeout.
                    client.Timeout = System.TimeSpan.FromMilliseconds(1000000)
                    client.DefaultRequestHeaders.Add("X-User-Authentication-Token", api_token)
                    ' .Result blocks the calling thread. A failure arrives wrapped in an
                    ' AggregateException, which the general Catch handles. An HTTP error status
                    ' does not throw, so the caller has to inspect the returned response.
                    Dim response = client.PostAsync(URI, formData).Result
                    ' The body is read to the end while the client is still alive, so the returned
                    ' text stays valid after both Using blocks dispose their objects.
                    responseText = New StreamReader(response.Content.ReadAsStreamAsync().Result, System.Text.Encoding.UTF8).ReadToEnd()
                    Dim result = New KeyValuePair(Of Object, String)(response, responseText)
                    uploadWatch.Stop()
                    ' Elapsed milliseconds are divided by 1000 to give seconds. For example, 2500
                    ' ms is logged as "2.5".
                    log.Info("Part No : " & fileName & " Time taken : " & CStr(uploadWatch.ElapsedMilliseconds / 1000))
                    Return result
                End Using
            End Using
        Catch ex As System.Exception
            uploadWatch.Stop()

            log.Error("Part No : " & fileName & " Time taken : " & CStr(uploadWatch.ElapsedMilliseconds / 1000))
            log.Error(URI)
            log.Error(ex.ToString())
            ' The null-conditional operator logs Nothing instead of throwing when there is no
            ' inner exception.
            log.Error(ex.InnerException?.Message)
            log.Error(ex.StackTrace)
        End Try

    End Function

    ''' <summary>
    ''' Posts form-encoded content and returns the response together with an unread StreamReader
    ''' over its body. Reading and disposing the reader is left to the caller. A WebException
    ''' returns the empty pair without logging. Any other exception is logged and then reaches the
    ''' final Return, which gives the same empty pair.
    ''' </summary>
    Public Shared Function postRequest(ByVal URI As String, ByVal api_token As String, ByVal content As FormUrlEncodedContent) As KeyValuePair(Of Object, StreamReader)
        Dim responseText = String.Empty

        Try
            Using client As New HttpClient()
                client.Timeout = System.TimeSpan.FromMilliseconds(1000000)
                client.DefaultRequestHeaders.ExpectContinue = False
                client.DefaultRequestHeaders.Add("X-User-Authentication-Token", api_token)
                Dim response = client.PostAsync(URI, content).Result
                Dim reader As StreamReader = New StreamReader(response.Content.ReadAsStreamAsync().Result, System.Text.Encoding.UTF8)
                Return New KeyValuePair(Of Object, StreamReader)(response, reader)
            End Using
        Catch ex As WebException
            Return New KeyValuePair(Of Object, StreamReader)()
        Catch ex As System.Exception
            log.Error(URI)
            log.Error(ex.Message)
            log.Error(ex.ToString())
            log.Error(ex.InnerException?.Message)
            log.Error(ex.StackTrace)
        End Try

        ' A default KeyValuePair, with both Key and Value set to Nothing.
        Return New KeyValuePair(Of Object, StreamReader)()
    End Function

    ''' <summary>
    ''' Sends a request with HttpWebRequest and a 10-second timeout. Only a "POST" sends POSTdata,
    ''' as UTF-8 XML. HttpWebRequest throws for error status codes, so those responses also end in
    ''' the Catch: only the message is logged, and the function returns the default pair.
    ''' </summary>
    Public Shared Function connectWebRequest(ByVal URL As String, ByVal method As String, ByVal POSTdata As String) As KeyValuePair(Of Object, StreamReader)
        'Declare local objects/variables
        Dim objRequest As System.Net.HttpWebRequest
        Dim objResponse As System.Net.HttpWebResponse
        Dim reader As System.IO.StreamReader
        Dim responseData As String = String.Empty

        Try
            'create Request
            objRequest = CType(System.Net.WebRequest.Create(URL), System.Net.HttpWebRequest)

            objRequest.Accept = "*/*"
            objRequest.AllowAutoRedirect = True
            objRequest.UserAgent = "http_requester/0.1"
            objRequest.Timeout = 10000
            objRequest.Method = method

            objRequest.ServicePoint.Expect100Continue = False
            ' The comparison is case-sensitive, so a method passed as "post" sends no body.
            If objRequest.Method = "POST" Then
                objRequest.ContentType = "application/xml"
                Dim data1 As Byte() = defaultEncoding.GetBytes(POSTdata)

                ' ContentLength must be the byte count, not the character count. For example, "é"
                ' is one character but two UTF-8 bytes.
                objRequest.ContentLength = data1.Length
                Using newStream As Stream = objRequest.GetRequestStream()
                    newStream.Write(data1, 0, data1.Length)
                    newStream.Close()
                End Using
            End If

            'Get response
            objResponse = CType(objRequest.GetResponse(), System.Net.HttpWebResponse)

            ' The response stays open because the returned reader depends on it. The caller is
            ' responsible for closing it.
            reader = New StreamReader(objResponse.GetResponseStream())

            Return New KeyValuePair(Of Object, StreamReader)(objResponse, reader)
        Catch ex As System.Exception
            log.Error(ex.Message)
        Finally
            ' Clears only the local variables. The response still reaches the caller through the
            ' returned pair.
            objRequest = Nothing
            objResponse = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Overload that posts a JSON string with HttpWebRequest and a 100-second timeout. It logs the
    ''' URI and the body but masks the token. Because error status codes throw, every non-success
    ''' reply is logged and returns (Nothing, Nothing).
    ''' </summary>
    Public Shared Function postRequest(ByVal URI As String, ByVal api_token As String, ByVal content As String) As KeyValuePair(Of Object, StreamReader)
        Dim responseText = String.Empty

        Try
            Dim objRequest As System.Net.HttpWebRequest = CType(System.Net.WebRequest.Create(URI), System.Net.HttpWebRequest)

            log.Info("URI - " & URI & vbCrLf & "JSON - " & content)
            log.Info("API KEY - ********")

            objRequest.Accept = "*/*"
            objRequest.AllowAutoRedirect = True
            objRequest.UserAgent = "http_requester/0.1"
            objRequest.Timeout = 100000
            objRequest.Method = "POST"
            objRequest.ServicePoint.Expect100Continue = False
            objRequest.Headers.Add("X-User-Authentication-Token", api_token)
            objRequest.ContentType = "application/json"

            ' Method was set to "POST" just above, so this branch always runs.
            If objRequest.Method = "POST" Then
                Dim data1 As Byte() = defaultEncoding.GetBytes(content)
                objRequest.ContentLength = data1.Length
                Using newStream As Stream = objRequest.GetRequestStream()
                    newStream.Write(data1, 0, data1.Length)
                    newStream.Close()
                End Using
            End If

            ' The timer starts after the body has been written, so the logged time covers only the
            ' wait for the response.
            Dim responseWatch = New System.Diagnostics.Stopwatch()
            responseWatch.Start()

            ' GET RESPONSE
            Dim objResponse = CType(objRequest.GetResponse(), System.Net.HttpWebResponse)
            Dim reader = New StreamReader(objResponse.GetResponseStream())
            Dim statusCode = objResponse.StatusCode

            responseWatch.Stop()

            log.Info("Response Time taken " & CStr(responseWatch.ElapsedMilliseconds / 1000))

            Return New KeyValuePair(Of Object, StreamReader)(objResponse, reader)
        Catch ex As System.Exception
            log.Error(URI)
            log.Error(ex.Message)
            log.Error(ex.ToString())
            log.Error(ex.InnerException?.Message)
            log.Error(ex.StackTrace)
        End Try

        Return New KeyValuePair(Of Object, StreamReader)(Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Same pattern as the form-content postRequest, but sends a PUT.
    ''' </summary>
    Public Shared Function putRequest(ByVal URI As String, ByVal api_token As String, ByVal content As FormUrlEncodedContent) As KeyValuePair(Of Object, StreamReader)
        Dim responseText = String.Empty

        Try
            Using client As New HttpClient()
                client.Timeout = System.TimeSpan.FromMilliseconds(1000000)
                client.DefaultRequestHeaders.ExpectContinue = False
                client.DefaultRequestHeaders.Add("X-User-Authentication-Token", api_token)
                Dim response = client.PutAsync(URI, content).Result

                Dim reader As StreamReader = New StreamReader(response.Content.ReadAsStreamAsync().Result, System.Text.Encoding.UTF8)
                Return New KeyValuePair(Of Object, StreamReader)(response, reader)
            End Using
        Catch ex As WebException
            Return New KeyValuePair(Of Object, StreamReader)()
        Catch ex As System.Exception
            log.Error(URI)
            log.Error(ex.Message)
            log.Error(ex.ToString())
            log.Error(ex.InnerException?.Message)
            log.Error(ex.StackTrace)
        End Try

        Return New KeyValuePair(Of Object, StreamReader)()
    End Function

    ''' <summary>
    ''' Same pattern as the form-content postRequest, but sends a DELETE with no body.
    ''' </summary>
    Public Shared Function deleteRequest(ByVal URI As String, ByVal api_token As String) As KeyValuePair(Of Object, StreamReader)
        Dim responseText = String.Empty

        Try
            Using client As New HttpClient()
                client.Timeout = System.TimeSpan.FromMilliseconds(1000000)
                client.DefaultRequestHeaders.ExpectContinue = False
                client.DefaultRequestHeaders.Add("X-User-Authentication-Token", api_token)
                Dim response = client.DeleteAsync(URI).Result

                Dim reader As StreamReader = New StreamReader(response.Content.ReadAsStreamAsync().Result, System.Text.Encoding.UTF8)
                Return New KeyValuePair(Of Object, StreamReader)(response, reader)
            End Using
        Catch ex As WebException
            Return New KeyValuePair(Of Object, StreamReader)()
        Catch ex As System.Exception
            log.Error(URI)
            log.Error(ex.Message)
            log.Error(ex.ToString())
            log.Error(ex.InnerException?.Message)
            log.Error(ex.StackTrace)
        End Try

        Return New KeyValuePair(Of Object, StreamReader)()
    End Function

    ''' <summary>
    ''' Like the other HttpClient methods, except the Key is typed as HttpResponseMessage and the
    ''' authentication header is optional.
    ''' </summary>
    Public Shared Function GetRequest(ByVal URI As String, Optional ByVal api_token As String = "") As KeyValuePair(Of HttpResponseMessage, StreamReader)
        Dim responseText = String.Empty

        Try
            Using client As New HttpClient()
                client.Timeout = System.TimeSpan.FromMilliseconds(1000000)
                client.DefaultRequestHeaders.ExpectContinue = False
                ' The header is added only when a token is supplied, which allows unauthenticated
                ' GET calls.
                If api_token <> "" Then
                    client.DefaultRequestHeaders.Add("X-User-Authentication-Token", api_token)
                End If
                Dim response = client.GetAsync(URI).Result
                Dim reader As StreamReader = New StreamReader(response.Content.ReadAsStreamAsync().Result, System.Text.Encoding.UTF8)
                Return New KeyValuePair(Of HttpResponseMessage, StreamReader)(response, reader)
            End Using
        Catch ex As WebException
            Return New KeyValuePair(Of HttpResponseMessage, StreamReader)()
        Catch ex As System.Exception
            log.Error(URI)
            log.Error(ex.Message)
            log.Error(ex.ToString())
            log.Error(ex.InnerException?.Message)
            log.Error(ex.StackTrace)
        End Try

        Return New KeyValuePair(Of HttpResponseMessage, StreamReader)()
    End Function
End Class
