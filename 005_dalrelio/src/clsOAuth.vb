' Sends HTTP requests that carry a bearer token and returns the status code, optionally reading
' the response body as text or saving it to a file. GetContent and PostFile each build an
' HttpWebRequest, either through CreateRequest or directly, and choose a proxy with SetProxy. They
' add the Authorization and parameter headers with AppendOAuthInfo before opening the request
' stream, write any body, and pass the request to one of the two GetResponse overloads. Response
' text is decoded by writing the bytes to a temporary file and guessing its Japanese or Unicode
' encoding with CheckFileCode and GetCode. Helpers that build OAuth 1.0 parameters, a nonce and an
' HMAC-SHA1 signature share the key fields.
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web
Imports System.IO

Public Class clsOAuth


    ''' <summary>
    ''' GetContent and GetOAuthHeader turn these values into the verbs "GET" and "POST" for
    ''' CreateRequest.
    ''' </summary>
    Public Enum HTTPMethodMode
        HTTPGET = 1
        HTTPPOST
    End Enum

    ''' <summary>
    ''' In the shown code, ConsumerKey and ConsumerSecretKey are read only by GetOAuthParameter and
    ''' CreateSignature.
    ''' </summary>
    Public ConsumerKey As String = ""
    Public ConsumerSecretKey As String = ""
    ''' <summary>
    ''' GetContent, PostFile and GetOAuthHeader pass OAuthToken and OAuthAccessToken to
    ''' AppendOAuthInfo. Both must be non-empty for any header to be added, and the access token is
    ''' the value sent after "Bearer".
    ''' </summary>
    Public OAuthToken As String = ""
    Public OAuthAccessToken As String = ""
    ''' <summary>
    ''' When True, SetProxy sends requests without a proxy even when the user's Internet settings
    ''' name an HTTPS-capable proxy.
    ''' </summary>
    Public ProxyOpt As Boolean = False
    Private OAuthParam As String = ""

    ''' <summary>
    ''' The shared NonceRandom decides which kind of character CreateNonce adds next, and the
    ''' per-instance mrndX picks the character itself.
    ''' </summary>
    Private Shared ReadOnly NonceRandom As Random = New Random()
    ''' <summary>
    ''' Subtracting from DateTime.UtcNow ignores Kind, so GetOAuthParameter gets whole seconds since
    ''' 1970-01-01 treated as UTC.
    ''' </summary>
    Private Shared ReadOnly UnixEpoch As DateTime = New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Unspecified)
    Private mrndX As Random = New Random()
    ''' <summary>
    ''' Holds the response bytes counted by ReadBinaryData. It is reset at the start of PostFile and
    ''' GetContent and on the error paths of the five-argument GetResponse.
    ''' </summary>
    Private mlngTransferDataSize As Long = 0
    ''' <summary>
    ''' Only its UseUnsafeHeaderParsing value is read, in the first InfoErrorLog call of GetContent.
    ''' </summary>
    Private mobjWebElement As System.Net.Configuration.HttpWebRequestElement

    Public Sub New()
        mobjWebElement = New System.Net.Configuration.HttpWebRequestElement()
        mobjWebElement.UseUnsafeHeaderParsing = True
    End Sub

    ''' <summary>
    ''' Decides from the current user's Internet settings whether a proxy applies to HTTPS traffic.
    ''' </summary>
    Private Function IsProxy() As Boolean
        Dim keyPath As String = "HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Internet Settings"
        Dim keyValue As String = "ProxyServer"
        ' A missing value gives the default "", and a missing key gives Nothing. VB compares
        ' Nothing = "" as True, so both cases mean no proxy.
        Dim proxyVal As String = My.Computer.Registry.GetValue(keyPath, keyValue, "")
        If proxyVal = "" Then
            Return False
        ElseIf -1 = proxyVal.IndexOf("=") Then
            Return True
        ElseIf proxyVal Like ("*;https=*") Or proxyVal Like ("https=*") Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' With no HTTPS proxy configured, or with ProxyOpt set, the request goes direct. Otherwise a
    ''' request whose proxy was cleared gets the system default back.
    ''' </summary>
    Public Sub SetProxy(ByVal webReq As System.Net.HttpWebRequest)
        If IsProxy() = False Then
            webReq.Proxy = Nothing
        Else
            If Me.ProxyOpt = True Then
                webReq.Proxy = Nothing
            Else
                If webReq.Proxy Is Nothing Then
                    webReq.Proxy = WebRequest.DefaultWebProxy()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' After GetContent reads a body, this is its byte count. It stays 0 after PostFile, whose
    ''' response body is not read.
    ''' </summary>
    Public ReadOnly Property TransferDataSize() As Long
        Get
            Return mlngTransferDataSize
        End Get
    End Property

    ''' <summary>
    ''' Uploads a file as the raw POST body. The headers are added before the request stream is
    ''' opened, because HttpWebRequest rejects header changes after that point.
    ''' </summary>
    Public Function PostFile(ByVal RequestURL As Uri, _
                      ByVal param As Dictionary(Of String, String), _
                      ByRef ResultContent As String, _
                      ByVal PostFilename As String, _
                      ByVal headerInfo As Dictionary(Of String, String)) As System.Net.HttpStatusCode


        mlngTransferDataSize = 0

        Dim ub As UriBuilder = New UriBuilder(RequestURL.AbsoluteUri)
        Dim webReq As HttpWebRequest = DirectCast(WebRequest.Create(ub.Uri), HttpWebRequest)

        SetProxy(webReq)

        webReq.Method = "POST"
        ' 360000 ms is six minutes, against the 20 seconds that CreateRequest sets, which gives
        ' large uploads time to finish.
        webReq.Timeout = 360000

        Me.AppendOAuthInfo(webReq, param, Me.OAuthToken, Me.OAuthAccessToken)

        'ファイルを読み込むFileStreamの作成
        Using fs As New System.IO.FileStream(PostFilename, System.IO.FileMode.Open, System.IO.FileAccess.Read)

        'POST送信するデータの長さを指定

        webReq.ContentType = "application/octet-stream"
        ' ContentLength must equal the number of bytes written to the stream, so the file length
        ' is used before any byte is sent.
        webReq.ContentLength = fs.Length


        'Stream取得
        Using newStream As System.IO.Stream = webReq.GetRequestStream()
        'ファイルを読み込みながら送信
        Dim readBytes(8191) As Byte
        ' Copies the file in chunks of up to 8192 bytes until Read returns 0 at end of file.
        While True
            Dim readSize As Integer = fs.Read(readBytes, 0, readBytes.Length)
            If readSize = 0 Then Exit While
            newStream.Write(readBytes, 0, readSize)
        End While
        End Using
        End Using

        ' The three-argument GetResponse returns only the status and fills headerInfo. The
        ' response body is never read here.
        Return GetResponse(webReq, headerInfo, False)

    End Function


    ''' <summary>
    ''' Sends a GET or POST and returns the status. Query parameters go into the URL for GET, and
    ''' for POST they go into the body unless postData replaces them.
    ''' </summary>
    Public Function GetContent(ByVal HTTPMethod As HTTPMethodMode, _
                      ByVal RequestURL As Uri, _
                      ByVal param As Dictionary(Of String, String), _
                      ByRef ResultContent As String, _
                      ByVal SaveFilename As String, _
                      ByVal headerInfo As Dictionary(Of String, String), _
                      ByVal postData As String) As System.Net.HttpStatusCode
        'クラスを使ってコンテンツを取得
        Dim strMethod As String = ""

        mlngTransferDataSize = 0

        Select HTTPMethod
            Case HTTPMethodMode.HTTPGET
                strMethod = "GET"
            Case HTTPMethodMode.HTTPPOST
                strMethod = "POST"
        End Select
        InfoErrorLog("OACLS:GC(CHECK1(" & mobjWebElement.UseUnsafeHeaderParsing & "))")


        ' For POST, param is withheld from CreateRequest so that it writes no body. The body is
        ' written below, after AppendOAuthInfo has added the headers.
        Dim webReq As System.Net.HttpWebRequest = CreateRequest(strMethod, RequestURL, If(HTTPMethod = HTTPMethodMode.HTTPPOST, Nothing, param), False)
        If HTTPMethod = HTTPMethodMode.HTTPPOST And postData IsNot Nothing Then
            ' The JSON content type is set only when raw postData is sent with POST. A param-built
            ' form body gets no explicit content type here.
            webReq.ContentType = "application/json"
        End If
        InfoErrorLog("OACLS:GC(CHECK2)")

        Me.AppendOAuthInfo(webReq, param, Me.OAuthToken, Me.OAuthAccessToken)

        ' postData takes precedence over param. For example, a POST with param {a:1, b:2} and no
        ' postData sends the body "a=1&b=2".
        If postData IsNot Nothing Then
            WritePostData(webReq, postData)
        ElseIf HTTPMethod = HTTPMethodMode.HTTPPOST AndAlso param IsNot Nothing AndAlso param.Count > 0 Then
            WritePostData(webReq, Me.CreateQueryString(param))
        End If
        InfoErrorLog("OACLS:GC(CHECK3)")

        ' Nothing selects the status-only path. Any other value, even "", reads the body into
        ' ResultContent or into SaveFilename.
        If ResultContent Is Nothing Then
            InfoErrorLog("OACLS:GC(CHECK4)")
            Return Me.GetResponse(webReq, headerInfo, False)
        Else
            InfoErrorLog("OACLS:GC(CHECK5)")
            Return Me.GetResponse(webReq, ResultContent, SaveFilename, headerInfo, False)
        End If

    End Function

    ''' <summary>
    ''' Returns the status code and fills headerInfo. It either decodes the body into contentText,
    ''' or writes the raw bytes to SaveFilename and leaves contentText unchanged.
    ''' </summary>
    Protected Function GetResponse(
        ByVal webRequest As System.Net.HttpWebRequest,
        ByRef contentText As String,
        ByVal SaveFilename As String,
        ByVal headerInfo As Generic.Dictionary(Of String, String),
        ByVal withCookie As Boolean) As System.Net.HttpStatusCode

        Dim bin() As Byte
        Try
            Using webResponse As System.Net.HttpWebResponse = DirectCast(webRequest.GetResponse(), System.Net.HttpWebResponse)
                InfoErrorLog("OACLS:GR(CHECK1)")
                Dim statusCode As System.Net.HttpStatusCode = webResponse.StatusCode
                Dim header As System.Net.WebHeaderCollection = webResponse.Headers
                GetHeaderInfo(webResponse, headerInfo)
                ' This exception is not a WebException, so it passes the catch below and reaches
                ' the caller after the headers have been copied.
                If contentText Is Nothing Then Throw New ArgumentNullException("contentText")

                Using s As System.IO.Stream = webResponse.GetResponseStream
                    bin = ReadBinaryData(s)
                End Using
                ' Nothing also compares equal to "" in VB, so a Nothing file name also selects
                ' text decoding.
                If SaveFilename = "" Then
                    ' CheckFileCode needs a file, so the bytes are written to a temporary file
                    ' first. Finally deletes that file even when reading or decoding fails.
                    Dim Tempfilename As String = My.Computer.FileSystem.GetTempFileName
                    Try
                        My.Computer.FileSystem.WriteAllBytes(Tempfilename, bin, False)
                        contentText = My.Computer.FileSystem.ReadAllText(Tempfilename, Me.CheckFileCode(Tempfilename))
                    Finally
                        My.Computer.FileSystem.DeleteFile(Tempfilename)
                    End Try
                Else
                    If My.Computer.FileSystem.FileExists(SaveFilename) Then
                        My.Computer.FileSystem.DeleteFile(SaveFilename)
                    End If
                    My.Computer.FileSystem.WriteAllBytes(SaveFilename, bin, False)
                End If
                Return statusCode
            End Using
        Catch ex As WebException
            InfoErrorLog("OACLS:GR(CHECK2(" & ex.Message & "))")
            contentText = ex.Message
            ' ProtocolError means the server answered with an error status, such as 404. Its body
            ' is read the same way. If it is saved to a file, contentText keeps the exception
            ' message.
            If ex.Status = WebExceptionStatus.ProtocolError Then
                Dim httpRes As HttpWebResponse = DirectCast(ex.Response, HttpWebResponse)
                GetHeaderInfo(httpRes, headerInfo)
                Using s As IO.Stream = httpRes.GetResponseStream
                    bin = ReadBinaryData(s)
                End Using
                If SaveFilename = "" Then
                    Dim Tempfilename As String = My.Computer.FileSystem.GetTempFileName
                    Try
                        My.Computer.FileSystem.WriteAllBytes(Tempfilename, bin, False)
                        contentText = My.Computer.FileSystem.ReadAllText(Tempfilename, Me.CheckFileCode(Tempfilename))
                    Finally
                        My.Computer.FileSystem.DeleteFile(Tempfilename)
                    End Try
                Else
                    If My.Computer.FileSystem.FileExists(SaveFilename) Then
                        My.Computer.FileSystem.DeleteFile(SaveFilename)
                    End If
                    My.Computer.FileSystem.WriteAllBytes(SaveFilename, bin, False)
                End If
                InfoErrorLog("OACLS:GR(ERROR:" & contentText & "))")
                ' The counter is cleared even though ReadBinaryData counted the error body, so
                ' TransferDataSize reports 0 after any failure.
                mlngTransferDataSize = 0
                Return httpRes.StatusCode
            Else
                mlngTransferDataSize = 0
                ' With no HTTP reply, for example after a timeout or name-resolution failure,
                ' Nothing becomes HttpStatusCode 0 rather than an HTTP status.
                Return Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' The buffer has 32769 elements, because VB array bounds are inclusive. Each chunk read is
    ''' appended and added to mlngTransferDataSize until Read returns 0 or less.
    ''' </summary>
    Private Function ReadBinaryData(ByVal st As IO.Stream) As Byte()
        Dim data(32768) As Byte

        Using ms As New IO.MemoryStream
            While True
                Dim size As Integer = st.Read(data, 0, data.Length)
                If size <= 0 Then Exit While
                ms.Write(data, 0, size)
                mlngTransferDataSize += size
            End While
            Return ms.ToArray
        End Using
    End Function

    ''' <summary>
    ''' Builds the request and adds the headers, but never calls GetResponse. It returns the current
    ''' OAuthParam value.
    ''' </summary>
    Public Function GetOAuthHeader(ByVal HTTPMethod As HTTPMethodMode, _
                              ByVal RequestURL As Uri, _
                              ByVal param As Dictionary(Of String, String), _
                              ByRef ResultContent As String, _
                              ByVal headerInfo As Dictionary(Of String, String)) As String

        'クラスを使ってコンテンツを取得
        Dim strMethod As String = ""

        Select HTTPMethod
            Case HTTPMethodMode.HTTPGET
                strMethod = "GET"
            Case HTTPMethodMode.HTTPPOST
                strMethod = "POST"
        End Select


        Dim webReq As System.Net.HttpWebRequest = CreateRequest(strMethod, RequestURL, param, False)

        Me.AppendOAuthInfo(webReq, param, Me.OAuthToken, Me.OAuthAccessToken)

        Return OAuthParam

    End Function


    ''' <summary>
    ''' Creates the request, applies the proxy setting and the verb, puts param in the query string
    ''' or in a form body depending on the verb, and sets a 20-second timeout.
    ''' </summary>
    Private Function CreateRequest(ByVal HTTPMethod As String, ByVal RequestURL As Uri, ByVal param As Dictionary(Of String, String), ByVal withCookie As Boolean) As System.Net.HttpWebRequest
        'Requestオブジェクトの作成

        InfoErrorLog("OACLS:CR(CHECK1)")
        Dim ub As UriBuilder = New UriBuilder(RequestURL.AbsoluteUri)
        ' Setting Query replaces any query already in RequestURL, even with "" when param is
        ' empty. For example, "/p?x=1" with {a:1} becomes "/p?a=1".
        If UCase(HTTPMethod) = "GET" Or UCase(HTTPMethod) = "DELETE" Or UCase(HTTPMethod) = "HEAD" Then
            ub.Query = Me.CreateQueryString(param)
        End If
        Dim webReq As HttpWebRequest = DirectCast(WebRequest.Create(ub.Uri), HttpWebRequest)

        SetProxy(webReq)

        webReq.Method = HTTPMethod

        ' The body is written right away for POST and PUT. After this the headers can no longer
        ' change, which is why GetContent passes Nothing as param for POST.
        If UCase(HTTPMethod) = "POST" Or UCase(HTTPMethod) = "PUT" Then
            InfoErrorLog("OACLS:CR(CHECK2)")
            ' Errors while writing the body are logged and then passed on to the caller.
            Try
                Dim strBODY As String = Me.CreateQueryString(param)
                InfoErrorLog("OACLS:CR(CHECK3A(" & strBODY.Length & "))")
                ' An empty body leaves the request stream unopened, so headers can still be added
                ' afterwards.
                If strBODY = "" Then
                Else
                    InfoErrorLog("OACLS:CR(CHECK3B)")

                    ' Disposing the StreamWriter closes the request stream and finishes the body.
                    Using strm As System.IO.StreamWriter = New IO.StreamWriter(webReq.GetRequestStream())
                        InfoErrorLog("OACLS:CR(CHECK3C)")
                        strm.Write(strBODY)
                        InfoErrorLog("OACLS:CR(CHECK3D)")
                    End Using

                End If
            Catch wex As System.Net.WebException
                InfoErrorLog("OACLS:CR(CHECK3E(" & wex.Message & "))")
                InfoErrorLog("OACLS:CR(CHECK3F(" & wex.Status & "))")
                Throw
            Catch ex As Exception
                InfoErrorLog("OACLS:CR(CHECK3G(" & ex.Message & "))")
                Throw
            End Try
        End If


        InfoErrorLog("OACLS:CR(CHECK4)")
        ' Set after the body is written, this limit bounds the later GetResponse call.
        webReq.Timeout = 20000
        InfoErrorLog("OACLS:CR(CHECK5)")


        Return webReq
    End Function

    ''' <summary>
    ''' Joins pairs as key=value with "&amp;" in the dictionary's enumeration order, encoding both
    ''' sides with UrlEncode. Nothing or an empty dictionary gives "".
    ''' </summary>
    Private Function CreateQueryString(ByVal param As IDictionary(Of String, String)) As String
        If param Is Nothing OrElse param.Count = 0 Then
            Return String.Empty
        Else
            Dim query As StringBuilder = New StringBuilder
            Dim key As String

            For Each key In param.Keys
                query.AppendFormat("{0}={1}&", Me.UrlEncode(key), Me.UrlEncode(param(key)))
            Next

            ' Drops the trailing "&". For example, "a=1&b=x%20y&" becomes "a=1&b=x%20y".
            Return query.ToString(0, query.Length - 1)
        End If
    End Function

    ''' <summary>
    ''' Percent-encodes each UTF-8 byte outside letters, digits and "-_.~" as two uppercase hex
    ''' digits. For example, a space becomes "%20" and "é" (C3 A9) becomes "%C3%A9".
    ''' </summary>
    Private Function UrlEncode(ByVal stringToEncode As String) As String
        Dim sb As StringBuilder = New StringBuilder
        Dim theBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(stringToEncode)
        Dim b As Byte
        Dim sOK As String = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789-_.~"
        For Each b In theBytes
            If sOK.IndexOf(Chr(b)) <> -1 Then
                sb.Append(Chr(b))
            Else
                sb.AppendFormat("%{0:X2}", b)
            End If
        Next
        Return sb.ToString

    End Function

    Private Sub AppendOAuthInfo(ByVal webRequest As System.Net.HttpWebRequest, ByVal query As Dictionary(Of String, String), ByVal token As String, ByVal tokenSecret As String)
        ' Because Or is used, both tokens are tested. If either is empty, not even the parameter
        ' headers are added.
        If token = "" Or tokenSecret = "" Then Exit Sub

        webRequest.Headers.Add(System.Net.HttpRequestHeader.Authorization, "Bearer " & tokenSecret)
        ' Every param entry is also sent as a request header, on top of its query use in
        ' CreateRequest or its POST body in GetContent.
        If Not query Is Nothing Then
            For Each q As KeyValuePair(Of String, String) In query
                webRequest.Headers.Add(q.Key, q.Value)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Collects the OAuth 1.0 protocol parameters. For example, UtcNow 1970-01-02 00:00:00 gives
    ''' oauth_timestamp "86400". oauth_token is added only for a non-empty token.
    ''' </summary>
    Private Function GetOAuthParameter(ByVal token As String) As Dictionary(Of String, String)
        Dim parameters As New Dictionary(Of String, String)

        parameters.Add("oauth_consumer_key", ConsumerKey)
        parameters.Add("oauth_signature_method", "HMAC-SHA1")
        parameters.Add("oauth_timestamp", Convert.ToInt64((DateTime.UtcNow - UnixEpoch).TotalSeconds).ToString)
        parameters.Add("oauth_nonce", Me.CreateNonce)
        parameters.Add("oauth_version", "1.0")
        If Not String.IsNullOrEmpty(token) Then
            parameters.Add("oauth_token", token)
        End If

        Return parameters
    End Function


    ''' <summary>
    ''' Returns ten characters, each chosen by a draw from 0 to 99.
    ''' </summary>
    Private Function CreateNonce() As String

        'Generates a random 10-character string:
        ' A generated string described as Base64 might contain URL-unfriendly characters.

        Dim iCode As Integer = 0
        Dim i As Integer = 0
        Dim strCode As String = ""

        For i = 0 To 9

            iCode = NonceRandom.Next(0, 100)
            ' Odd draws add an upper-case letter. Even draws add a lower-case letter, except
            ' multiples of 10 (0, 10 through 90), which add a digit.
            If iCode Mod 2 <> 0 Then 'Even or Odd
                'Odd -> next character will be an upper case letter
                If iCode Mod 10 <> 0 Then
                    strCode = strCode & Chr(mrndX.Next(65, 90))
                Else
                    strCode = strCode & mrndX.Next(0, 9).ToString
                End If
            Else
                If iCode Mod 10 <> 0 Then
                    'Even -> next character will be a lower case letter
                    strCode = strCode & Chr(mrndX.Next(97, 122))
                Else
                    'Every 10th, a number
                    strCode = strCode & mrndX.Next(0, 9).ToString
                End If
            End If

        Next i

        CreateNonce = strCode

    End Function

    ''' <summary>
    ''' Signs method&amp;encoded(resource)&amp;encoded(sorted query) with HMAC-SHA1 under the key
    ''' encoded(consumer secret)&amp;encoded(token secret), and returns the hash in Base64.
    ''' </summary>
    Private Function CreateSignature(ByVal tokenSecret As String, ByVal method As String, ByVal uri As Uri, ByVal parameter As Dictionary(Of String, String)) As String

        ' Sorting by key makes the signature independent of the order in which the caller filled
        ' the dictionary.
        Dim parameters As New SortedDictionary(Of String, String)(parameter)
        Dim queryString As String = Me.CreateQueryString(parameters)
        ' The signature is based on the HTTP method; the OAuth parameters;
        ' and the resource where the action is being taken. 
        ' This requires reconstructing the resource URL without any form data.
        Dim resource As String = String.Format("{0}://{1}{2}", uri.Scheme, uri.Host, _
          uri.AbsolutePath)
        ' Next, build the OAuth signature base string. 
        Dim signatureBase As String = String.Format("{0}&{1}&{2}", method, _
                           Me.UrlEncode(resource), Me.UrlEncode(queryString))

        ' Last, use the HMAC-SHA1 algorithm and the Consumer Secret 
        ' key as the key for the hash. The Consumer SecretKey needs to be combined
        ' with an ampersand (&) character.

        Dim signingKey As String = Me.UrlEncode(ConsumerSecretKey) & "&"
        ' With no token secret, the key stays as the encoded consumer secret followed by a lone
        ' "&".
        If Not String.IsNullOrEmpty(tokenSecret) Then
            signingKey += Me.UrlEncode(tokenSecret)
        End If
        Dim hasher As New HMACSHA1(System.Text.Encoding.ASCII.GetBytes(signingKey))

        ' The signature is a Base64 string.
        Return Convert.ToBase64String(hasher.ComputeHash( _
          System.Text.Encoding.ASCII.GetBytes(signatureBase)))

    End Function

    ''' <summary>
    ''' Returns the status and fills headerInfo without reading the body. On a protocol error it
    ''' returns that status without copying headers. Other WebExceptions are rethrown, whereas the
    ''' five-argument overload returns 0 for them.
    ''' </summary>
    Protected Function GetResponse( _
        ByVal webRequest As System.Net.HttpWebRequest, _
        ByVal headerInfo As Generic.Dictionary(Of String, String), _
        ByVal withCookie As Boolean) As System.Net.HttpStatusCode
        Try
            Using webResponse As System.Net.HttpWebResponse = DirectCast(webRequest.GetResponse(), System.Net.HttpWebResponse)
                Dim statusCode As System.Net.HttpStatusCode = webResponse.StatusCode
                GetHeaderInfo(webResponse, headerInfo)

                Return statusCode
            End Using
        Catch ex As WebException
            If ex.Status = WebExceptionStatus.ProtocolError Then
                Using httpRes As HttpWebResponse = DirectCast(ex.Response, HttpWebResponse)
                    Return httpRes.StatusCode
                End Using
            Else
                Throw ex
            End If
        End Try
    End Function

    ''' <summary>
    ''' The caller seeds headerInfo with the names it wants. Each one is set to the response value,
    ''' or to "" when that header is absent.
    ''' </summary>
    Private Sub GetHeaderInfo(ByVal webResponse As System.Net.HttpWebResponse, ByVal headerInfo As Dictionary(Of String, String))
        If headerInfo IsNot Nothing Then
            If headerInfo.Count > 0 Then
                Dim keys(headerInfo.Count - 1) As String
                ' The keys are copied first, because assigning a value while enumerating Keys
                ' would throw InvalidOperationException.
                headerInfo.Keys.CopyTo(keys, 0)
                For Each key As String In keys
                    If webResponse.Headers(key) IsNot Nothing Then
                        headerInfo(key) = webResponse.Headers(key)
                    Else
                        headerInfo(key) = ""
                    End If
                Next key
            End If

            Select Case webResponse.StatusCode
                ' For 301, 302, 303 and 307, Location is stored even if the caller did not ask for
                ' it. Its value may be Nothing.
                Case HttpStatusCode.MovedPermanently, HttpStatusCode.Found, HttpStatusCode.SeeOther, HttpStatusCode.TemporaryRedirect
                    'Get Redirect URL
                    If headerInfo.ContainsKey("Location") Then
                        headerInfo("Location") = webResponse.Headers("Location")
                    Else
                        headerInfo.Add("Location", webResponse.Headers("Location"))
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Returns GetCode's guess for the file's bytes, falling back to code page 932 (Shift_JIS) when
    ''' GetCode returns Nothing.
    ''' </summary>
    Private Function CheckFileCode(ByVal Filename As String) As System.Text.Encoding
        ' If the read fails, byts stays empty. GetCode then scores nothing and returns 932.
        On Error Resume Next
        Dim byts As Byte() = New Byte() {}

        byts = My.Computer.FileSystem.ReadAllBytes(Filename)
        CheckFileCode = Me.GetCode(byts)
        If CheckFileCode Is Nothing Then CheckFileCode = System.Text.Encoding.GetEncoding(932)
    End Function

    ''' <summary>
    ''' Passes run in this order: control bytes, escape sequences, then Shift_JIS, EUC-JP and UTF-8
    ''' byte-pair scores. The first two passes can return early.
    ''' </summary>
    Private Shared Function GetCode(ByVal byts As Byte()) As System.Text.Encoding

        Dim Max As Integer = byts.Length

        Dim CtrlCode As Integer = 0     'コントロールコードの数
        Dim NullCode As Integer = 0     'NULLコードの数
        Dim ESCSeqs As Integer = 0     'ESCシーケンス文字列の数
        Dim SJIS As Integer = 0     'SJIS文字列の数
        Dim EUCJP As Integer = 0     'EUC文字列の数
        Dim UTF8 As Integer = 0     '一応UTF8も

        Dim byte1 As Byte
        Dim byte2 As Byte
        Dim i As Integer

        For i = 0 To Max - 1
            ' Only bytes 0 to 6, 127 and 255 count, so tab, CR, LF and ESC (&H1B) do not stop text
            ' detection.
            If byts(i) <= 6 OrElse byts(i) = 127 OrElse byts(i) = 255 Then      '制御文字の出現回数を記録
                CtrlCode += 1
                ' A zero byte that is neither first nor last and follows an ASCII byte signals
                ' UTF-16 little-endian. For example, 41 00 42 00 has such a zero at index 1.
                If Max - 1 > i AndAlso byts(i) = 0 AndAlso i > 0 AndAlso byts(i - 1) <= 127 Then
                    NullCode += 1
                End If
            End If
        Next

        If CtrlCode > 0 Then    '制御文字が1つでも出現した場合

            If NullCode > 0 Then
                Return System.Text.Encoding.Unicode     '制御文字の一部としてNULLがでてきた = UCS-2なので.
            End If


            ' Any other control byte returns Nothing, and CheckFileCode turns that into 932.
            Return Nothing     'それ以外の場合は、バイナリファイルとして判定不能とする
            'UCS-2以外のUnicode(16bit Unicode,UTF-32,UTF-5,UTF-6,UTF-7など)には未対応
        End If


        ' The first recognised ESC sequence decides the result. Each "Max - k > i" test keeps
        ' byts(i + k) inside the array.
        For i = 0 To Max - 2
            byte1 = byts(i)
            byte2 = byts(i + 1)

            If byte1 = &H1B Then
                'JIS
                '日本語として、ISO-2022-JPエスケープシーケンスとして使用されるのは以下のバイト配列
                'ESC + $ + @
                'ESC + $ + B
                'ESC + & + @ + ESC + $ + B
                'ESC + $ + ( + D
                'ESC + ( + B
                'ESC + ( + J
                'ESC + $ + A 
                'ESC + ( + I
                'このうち、よく使われると思われるエスケープ シーケンスの処理を入れた

                If byte2 >= &H80 Then
                    'ESCの後にシフトJISの範囲以外の文字が来たら(=0x80以上) EUC か UTF-8のハズ
                    Return System.Text.Encoding.ASCII       'EUCはとりあえず除外(ASCII扱い)
                ElseIf (Max - 2 > i AndAlso _
                    byte2 = &H24 AndAlso byts(i + 2) = &H40) Then
                    'JIS
                    Return System.Text.Encoding.GetEncoding(50220)
                ElseIf (Max - 2 > i AndAlso _
                        byte2 = &H24 AndAlso byts(i + 2) = &H42) Then
                    'JIS
                    Return System.Text.Encoding.GetEncoding(50220)
                ElseIf (Max - 5 > i AndAlso byte2 = &H26 AndAlso byts(i + 2) = &H40 _
                AndAlso byts(i + 3) = &H1B AndAlso byts(i + 4) = &H24 AndAlso byts(i + 5) = &H42) Then
                    'JIS
                    Return System.Text.Encoding.GetEncoding(50220)
                ElseIf (Max - 3 > i AndAlso byte2 = &H24 AndAlso byts(i + 2) = &H28 AndAlso byts(i + 3) = &H44) Then
                    'JIS
                    Return System.Text.Encoding.GetEncoding(50220)
                ElseIf (Max - 2 > i AndAlso byte2 = &H28 AndAlso (byts(i + 2) = &H42 OrElse byts(i + 2) = &H4A)) Then
                    'JIS
                    Return System.Text.Encoding.GetEncoding(50220)
                ElseIf (Max - 2 > i AndAlso byte2 = &H28 AndAlso byts(i + 2) = &H49) Then
                    'JIS
                    Return System.Text.Encoding.GetEncoding(50220)
                End If
            End If
        Next

        For i = 0 To Max - 2    'SHIFT_JISコードと思われるものの出現をカウント

            byte1 = byts(i)
            byte2 = byts(i + 1)

            ' A lead byte in 81-9F or E0-FC followed by a trail byte in 40-7E or 80-FC scores 2.
            ' Then i += 1 skips the trail byte, since VB lets the body advance the For counter.
            If (byte1 >= &H81 AndAlso byte1 <= &H9F) OrElse (byte1 >= &HE0 AndAlso byte1 <= &HFC) Then
                'If(文字コードの1Byte目がSHIFT JISのコード範囲にあるか調査)
                If (byte2 >= &H40 AndAlso byte2 <= &H7E) OrElse (byte2 >= &H80 AndAlso byte2 <= &HFC) Then
                    'If(文字コードの2Byte目がSHIFT JISのコード範囲にあるか調査)
                    SJIS += 2
                    i += 1
                End If
            End If
        Next

        For i = 0 To Max - 2
            byte1 = byts(i)
            byte2 = byts(i + 1)

            ' Two bytes A1-FE, or 8E with A1-DF, score 2. 8F followed by two bytes in A1-FE scores
            ' 3.
            If ((byte1 >= &HA1 AndAlso byte1 <= &HFE) AndAlso _
            (byte2 >= &HA1 AndAlso byte2 <= &HFE)) OrElse _
            (byte1 = &H8E AndAlso (byte2 >= &HA1 AndAlso byte2 <= &HDF)) Then
                EUCJP += 2
                i += 1
            ElseIf Max - 2 > i AndAlso byte1 = &H8F AndAlso byte2 >= &HA1 AndAlso byte2 <= &HFE _
            AndAlso (byts(i + 2) >= &HA1 AndAlso byts(i + 2) <= &HFE) Then
                EUCJP += 3
                i += 2
            End If

        Next
        For i = 0 To Max - 2

            byte1 = byts(i)
            byte2 = byts(i + 1)

            ' Two-byte (C0-DF) and three-byte (E0-EF) UTF-8 sequences are scored. Four-byte
            ' sequences add nothing.
            If (byte1 >= &HC0 AndAlso byte1 <= &HDF) AndAlso (byte2 >= &H80 AndAlso byte2 <= &HBF) Then
                'If(文字コードがUTF-8の1バイト目と2バイト目のコード範囲にあるか調査)
                UTF8 += 2
                i += 1
            ElseIf Max - 2 > i AndAlso byte1 >= &HE0 AndAlso byte1 <= &HEF AndAlso _
            byte2 >= &H80 AndAlso byte2 <= &HBF AndAlso (byts(i + 2) >= &H80 AndAlso byts(i + 2) <= &HBF) Then
                UTF8 += 3
                i += 2
            End If
        Next

        ' A strict maximum wins, and ties fall to 932. For example, E3 81 82 scores SJIS 2, EUCJP
        ' 0 and UTF8 3, so UTF-8 is chosen.
        If EUCJP > SJIS AndAlso EUCJP > UTF8 Then
            Return System.Text.Encoding.GetEncoding(51932)      '判別された漢字コードがEUCだった場合の処理
        ElseIf SJIS > EUCJP AndAlso SJIS > UTF8 Then
            Return System.Text.Encoding.GetEncoding(932)      '判別された漢字コードがSJISだった場合の処理
        ElseIf UTF8 > EUCJP AndAlso UTF8 > SJIS Then
            Return System.Text.Encoding.UTF8                  '判別された漢字コードがUTF-8だった場合の処理
        Else
            Return System.Text.Encoding.GetEncoding(932)        '判別不能だった場合の処理
        End If

    End Function

    ''' <summary>
    ''' POSTメソッドでデータを送信する
    ''' </summary>
    ''' <param name="webReq">通信に使用するWebRequest</param>
    ''' <param name="postData">送信するデータ</param>
    Public Sub WritePostData(ByRef webReq As System.Net.HttpWebRequest, ByVal postData As String)
        ' ContentLength counts the encoded bytes. It must be set before GetRequestStream, and
        ' UTF-8 may give several bytes per character.
        Dim sendBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(postData)

        'Requestを書き込む
        webReq.ContentLength = sendBytes.Length
        ' Headers cannot change once the stream is obtained, so GetContent calls AppendOAuthInfo
        ' before this method.
        Dim sendStream As System.IO.Stream = webReq.GetRequestStream()
        sendStream.Write(sendBytes, 0, sendBytes.Length)
        ' Closing the stream completes the body before the caller runs GetResponse.
        sendStream.Close()
    End Sub

End Class
