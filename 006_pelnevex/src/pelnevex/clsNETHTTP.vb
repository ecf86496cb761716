' Sends HTTP GET, PUT, POST and DELETE requests through HttpWebRequest and hands back the status
' code, the response body as text or as a saved file, and chosen response headers. Each public
' request method builds the URI, applies SetProxy, writes any body and passes the request to
' GetResponse. GetResponse reads the body with ReadBinaryData, fills the caller's header
' dictionary through GetHeaderInfo, and decodes text with an encoding that CheckFileCode and
' GetCode guess from the raw bytes. On a 401 whose body mentions request_token_expired, each
' public method calls MainCode.GetAccessToken, copies MainCode.LiveParam.AccessToken into param
' and sends the request once more. All calls on one instance share mlngTransferDataSize, which is
' reset at the start of each attempt, so TransferDataSize only describes the most recent call.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Text
Imports System.IO
Imports System.Net

Namespace pelnevex
Public Class clsNETHTTP
    ''' <summary>
    ''' When True and Internet Settings name a proxy server, requests bypass it and go out directly;
    ''' see SetProxy.
    ''' </summary>
    Public ProxyOpt As Boolean = False
    Public ErrorMessage As String = ""
    ''' <summary>
    ''' Byte count for the latest attempt: file bytes written by UploadFile plus response bytes read
    ''' by ReadBinaryData. It is set back to 0 whenever GetResponse takes its error path, so a
    ''' failed call reports 0.
    ''' </summary>
    Private mlngTransferDataSize As Long = 0

    ''' <summary>
    ''' Sends PutString as a UTF-8 JSON body with a Bearer header built from param("access_token"),
    ''' so that key must exist because the Dictionary indexer throws otherwise; param is not added
    ''' to the query. ResultContent must not be Nothing, since GetResponse throws on a Nothing
    ''' contentText after a successful response. Both 200 OK and 204 NoContent count as success.
    ''' </summary>
    Public Function PutContent(ByVal RequestURL As Uri, ByVal param As Dictionary(Of String, String), ByRef ResultContent As String, ByVal PutString As String, ByVal headerInfo As Dictionary(Of String, String)) As System.Net.HttpStatusCode
        ' Set after the single token refresh, so that a second failure of any kind ends the loop
        ' instead of retrying again.
        Dim bReqErr As Boolean = False
        Dim resStatus As System.Net.HttpStatusCode

        ' Each pass builds a fresh HttpWebRequest because a request object cannot be sent twice.
        ' Continue Do runs only after a token refresh, so at most two requests go out.
        Do
            mlngTransferDataSize = 0

            Dim builder As New UriBuilder(RequestURL.AbsoluteUri)
            Dim webReq As HttpWebRequest = System.Net.WebRequest.Create(builder.Uri)

            SetProxy(webReq)

            webReq.Method = "PUT"
            ' Timeout is in milliseconds: 360000 is six minutes for the body-sending methods,
            ' against 90000 (90 seconds) for GET and DELETE.
            webReq.Timeout = 360000

            Dim textEncoding As Encoding = Encoding.UTF8
            webReq.Headers.Add(HttpRequestHeader.Authorization, "Bearer " & param("access_token"))
            webReq.ContentType = "application/json"

            Dim putText As String = PutString
            Dim buffer As Byte() = textEncoding.GetBytes(putText)
            ' ContentLength is the UTF-8 byte count, not the character count: {"a":"é"} has 9
            ' characters but sends ContentLength 10, because é takes two bytes.
            webReq.ContentLength = buffer.Length

            ' The body must be fully written and the stream closed before GetResponse is called,
            ' or the request is never completed.
            Dim reqStream As Stream = webReq.GetRequestStream()
            reqStream.Write(buffer, 0, buffer.Length)
            reqStream.Close()

            resStatus = 0

            ' An empty SaveFilename makes GetResponse decode the body into ResultContent. A status
            ' of 0 means a failure below HTTP, with ex.Message left in ResultContent.
            resStatus = GetResponse(webReq, ResultContent, "", headerInfo, False)
            Select Case resStatus
                Case HttpStatusCode.OK, HttpStatusCode.NoContent

                Case Else
                    If bReqErr = True Then
                        Exit Do
                    End If
                    ' Unauthorized or request_token_expired=401
                    Select Case resStatus
                        Case HttpStatusCode.Unauthorized
                            ' Only a 401 whose body contains both "error" and
                            ' "request_token_expired" starts a refresh. Any other 401 is returned
                            ' to the caller unchanged.
                            If ResultContent.IndexOf("error") <> -1 AndAlso ResultContent.IndexOf("request_token_expired") <> -1 Then
                                If MainCode.GetAccessToken() = False Then
                                    ' The fixed message goes in front of whatever
                                    ' MainCode.mstrErrorMessage already holds, keeping the earlier
                                    ' detail after a line break.
                                    MainCode.mstrErrorMessage = "OneDriveへのログインに失敗しました。認証（キーの取得）からやり直してください。" & vbCrLf & MainCode.mstrErrorMessage
                                    Exit Do
                                End If
                                ' Cleared so the retry's text does not mix with the expired-token
                                ' error; the empty string also keeps ResultContent non-Nothing for
                                ' GetResponse.
                                ResultContent = ""
                                bReqErr = True
                                ' The new token is written back into the caller's dictionary, so
                                ' the caller also holds the refreshed value after the call
                                ' returns.
                                param("access_token") = MainCode.LiveParam.AccessToken
                                Continue Do
                            End If
                    End Select
            End Select
            Exit Do
        Loop

        Return resStatus
    End Function

    ''' <summary>
    ''' Sends a DELETE with no body, carrying every param entry, the token included, in the query
    ''' string rather than in an Authorization header. When param is not empty, its query replaces
    ''' any query already on RequestURL. OK and NoContent count as success.
    ''' </summary>
    Public Function DeleteRequest(ByVal RequestURL As Uri, ByVal param As Dictionary(Of String, String), ByRef ResultContent As String, ByVal headerInfo As Dictionary(Of String, String)) As System.Net.HttpStatusCode
        Dim bReqErr As Boolean = False
        Dim resStatus As System.Net.HttpStatusCode

        Do
            mlngTransferDataSize = 0

            Dim builder As New UriBuilder(RequestURL.AbsoluteUri)
            If param.Count <> 0 Then
                builder.Query = CreateQueryString(param)
            End If
            Dim webReq As HttpWebRequest = System.Net.WebRequest.Create(builder.Uri)

            SetProxy(webReq)

            webReq.Method = "DELETE"
            webReq.Timeout = 90000

            resStatus = 0

            ' The DELETE response body is decoded into ResultContent as for GET, so the 401 test
            ' below can search it for the token-expiry text.
            resStatus = GetResponse(webReq, ResultContent, "", headerInfo, False)

            Select Case resStatus
                Case HttpStatusCode.OK, HttpStatusCode.NoContent

                Case Else
                    If bReqErr = True Then
                        Exit Do
                    End If
                    ' Unauthorized=401
                    Select Case resStatus
                        Case HttpStatusCode.Unauthorized
                            If ResultContent.IndexOf("error") <> -1 AndAlso ResultContent.IndexOf("request_token_expired") <> -1 Then
                                ' アクセストークン失効のため再取得
                                If MainCode.GetAccessToken() = False Then
                                    MainCode.mstrErrorMessage = "OneDriveへのログインに失敗しました。認証（キーの取得）からやり直してください。" & vbCrLf & MainCode.mstrErrorMessage
                                    Exit Do
                                End If
                                ResultContent = ""
                                bReqErr = True
                                ' アクセストークンを取得したため設定しなおしておく
                                param("access_token") = MainCode.LiveParam.AccessToken
                                Continue Do
                            End If
                    End Select
            End Select
            Exit Do
        Loop

        Return resStatus
    End Function

    ''' <summary>
    ''' Streams the file named by FileName as the PUT body. The token travels in the query built
    ''' from param, and that query always replaces RequestURL's query, even when param is empty. No
    ''' Content-Type or Authorization header is set here. Only 200 OK skips the refresh check.
    ''' </summary>
    Public Function UploadFile(ByVal RequestURL As Uri, ByVal param As Dictionary(Of String, String), ByRef ResultContent As String, ByVal FileName As String, ByVal headerInfo As Dictionary(Of String, String)) As System.Net.HttpStatusCode
        Dim bReqErr As Boolean = False
        Dim resStatus As System.Net.HttpStatusCode

        Do
            mlngTransferDataSize = 0

            Dim builder As New UriBuilder(RequestURL.AbsoluteUri)
            builder.Query = CreateQueryString(param)
            Dim webReq As HttpWebRequest = System.Net.WebRequest.Create(builder.Uri)

            SetProxy(webReq)

            webReq.Method = "PUT"
            webReq.Timeout = 360000

            ' The file is reopened on a retry, and its length sets ContentLength, so it must not
            ' change size before the send. A missing file makes FileStream throw to the caller
            ' before any request is sent.
            Using inFs As New FileStream(FileName, FileMode.Open, FileAccess.Read)
            webReq.ContentLength = inFs.Length

            Using reqStream As Stream = webReq.GetRequestStream()

            ' New Byte(4096) declares an upper bound of 4096, so the buffer holds 4097 bytes.
            Dim Dtext() As Byte = New Byte(4096) {}
            Dim rlen As Integer = 0

            Do
                ' Read returns 0 only at end of file. A 10000-byte file goes out in chunks of
                ' 4097, 4097 and 1806, which makes mlngTransferDataSize 10000 before
                ' ReadBinaryData adds the response bytes on top.
                rlen = inFs.Read(Dtext, 0, Dtext.Length)
                If (rlen = 0) Then
                    Exit Do
                End If
                '送信バイト数
                mlngTransferDataSize = mlngTransferDataSize + rlen
                reqStream.Write(Dtext, 0, rlen)
            Loop
            End Using
            End Using

            resStatus = 0
            resStatus = GetResponse(webReq, ResultContent, "", headerInfo, False)
            If resStatus = HttpStatusCode.OK Then

            Else
                If bReqErr = True Then
                    Exit Do
                End If
                ' Unauthorized=401
                Select Case resStatus
                    Case HttpStatusCode.Unauthorized
                        If ResultContent.IndexOf("error") <> -1 AndAlso ResultContent.IndexOf("request_token_expired") <> -1 Then
                            ' アクセストークン失効のため再取得
                            If MainCode.GetAccessToken() = False Then
                                MainCode.mstrErrorMessage = "OneDriveへのログインに失敗しました。認証（キーの取得）からやり直してください。" & vbCrLf & MainCode.mstrErrorMessage
                                Exit Do
                            End If
                            ResultContent = ""
                            bReqErr = True
                            ' アクセストークンを取得したため設定しなおしておく
                            param("access_token") = MainCode.LiveParam.AccessToken
                            Continue Do
                        End If
                End Select
                ' Any failure that did not lead to a refresh ends the loop here, returning that
                ' status.
                Exit Do
            End If
            Exit Do
        Loop

        Return resStatus
    End Function

    ''' <summary>
    ''' Follows the same path as PutContent but with method POST: a UTF-8 JSON body, a Bearer header
    ''' from param("access_token"), and no query from param. Unlike PutContent, only 200 OK skips
    ''' the refresh check.
    ''' </summary>
    Public Function PostContent(ByVal RequestURL As Uri, ByVal param As Dictionary(Of String, String), ByRef ResultContent As String, ByVal PostString As String, ByVal headerInfo As Dictionary(Of String, String)) As System.Net.HttpStatusCode
        Dim bReqErr As Boolean = False
        Dim resStatus As System.Net.HttpStatusCode

        Do
            mlngTransferDataSize = 0

            Dim builder As New UriBuilder(RequestURL.AbsoluteUri)
            Dim webReq As HttpWebRequest = System.Net.WebRequest.Create(builder.Uri)

            SetProxy(webReq)

            webReq.Method = "POST"
            webReq.Timeout = 360000

            Dim textEncoding As Encoding = Encoding.UTF8
            webReq.Headers.Add(HttpRequestHeader.Authorization, "Bearer " & param("access_token"))
            webReq.ContentType = "application/json"
            Dim putText As String = PostString
            Dim buffer As Byte() = textEncoding.GetBytes(putText)
            webReq.ContentLength = buffer.Length

            Dim reqStream As Stream = webReq.GetRequestStream()
            reqStream.Write(buffer, 0, buffer.Length)
            reqStream.Close()

            resStatus = 0
            resStatus = GetResponse(webReq, ResultContent, "", headerInfo, False)
            If resStatus = HttpStatusCode.OK Then

            Else
                If bReqErr = True Then
                    Exit Do
                End If
                ' Unauthorized=401
                Select Case resStatus
                    Case HttpStatusCode.Unauthorized
                        If ResultContent.IndexOf("error") <> -1 AndAlso ResultContent.IndexOf("request_token_expired") <> -1 Then
                            ' アクセストークン失効のため再取得
                            If MainCode.GetAccessToken() = False Then
                                MainCode.mstrErrorMessage = "OneDriveへのログインに失敗しました。認証（キーの取得）からやり直してください。" & vbCrLf & MainCode.mstrErrorMessage
                                Exit Do
                            End If
                            ResultContent = ""
                            bReqErr = True
                            ' アクセストークンを取得したため設定しなおしておく
                            param("access_token") = MainCode.LiveParam.AccessToken
                            Continue Do
                        End If
                End Select
                Exit Do
            End If
            Exit Do
        Loop

        Return resStatus
    End Function

    ''' <summary>
    ''' Bytes moved by the most recent request on this instance, read after the call returns. It is
    ''' 0 after an error response or a failure below HTTP.
    ''' </summary>
    Public ReadOnly Property TransferDataSize As Long
        Get
            TransferDataSize = mlngTransferDataSize
        End Get
    End Property

    ' GetのリクエストURLを渡して、レスポンスを取得する
    Public Function GetContent(ByVal RequestURL As Uri, ByVal param As Dictionary(Of String, String), ByRef ResultContent As String, ByVal Filename As String, ByVal headerInfo As Dictionary(Of String, String)) As System.Net.HttpStatusCode
        ' With Filename empty, the body is decoded into ResultContent. With a path, the body is
        ' written to that file, replacing any existing one, and on success ResultContent keeps the
        ' value it came in with. Query from param replaces RequestURL's query only when param is
        ' not empty.
        Dim bReqErr As Boolean = False
        Dim resStatus As System.Net.HttpStatusCode

        Do
            mlngTransferDataSize = 0

            Dim builder As New UriBuilder(RequestURL.AbsoluteUri)
            If param.Count <> 0 Then
                builder.Query = CreateQueryString(param)
            End If
            Dim webReq As HttpWebRequest = System.Net.WebRequest.Create(builder.Uri)

            SetProxy(webReq)

            webReq.Method = "GET"
            webReq.Timeout = 90000

            resStatus = 0
            resStatus = GetResponse(webReq, ResultContent, Filename, headerInfo, False)
            ' Success leaves the loop before the bReqErr test, so a successful retry returns OK.
            If resStatus = HttpStatusCode.OK Then
                Exit Do
            End If
            If bReqErr = True Then
                '中で２回、呼ばれている、これより上にあると２回実行されてしまう
                Exit Do
            End If
            ' Unauthorized=401
            Select Case resStatus
                Case HttpStatusCode.Unauthorized
                    If ResultContent.IndexOf("error") <> -1 AndAlso ResultContent.IndexOf("request_token_expired") <> -1 Then
                        If MainCode.GetAccessToken() = False Then
                            MainCode.mstrErrorMessage = "OneDriveへのログインに失敗しました。認証（キーの取得）からやり直してください。" & vbCrLf & MainCode.mstrErrorMessage
                            Exit Do
                        End If
                        ResultContent = ""
                        bReqErr = True
                        ' アクセストークンを取得したため設定しなおしておく
                        param("access_token") = MainCode.LiveParam.AccessToken
                        Continue Do
                    End If
            End Select
            Exit Do
        Loop

        Return resStatus
    End Function

    ' GETやPOSTのレスポンスの内、HTML(またはXML)部分を取得
    Protected Function GetResponse( _
        ByVal webRequest As HttpWebRequest, _
        ByRef contentText As String, _
        ByVal SaveFilename As String, _
        ByVal headerInfo As Dictionary(Of String, String), _
        ByVal withCookie As Boolean) As HttpStatusCode
        ' HttpWebRequest throws WebException for 4xx and 5xx responses, so the Catch below still
        ' reads headers and body from ex.Response. Exceptions of any other type, including the
        ' ArgumentNullException below, reach the caller.
        Try
            ' Responseオブジェクト(派生)をusing内で取得
            Using webResponse As HttpWebResponse = CType( _
                webRequest.GetResponse(), HttpWebResponse)
                ' ステータスコード
                Dim status As HttpStatusCode = webResponse.StatusCode
                ' ステータス取得
                Dim whead As System.Net.WebHeaderCollection
                whead = webResponse.Headers

                ' ヘッダー情報を取得
                GetHeaderInfo(webResponse, headerInfo)

                ' The check runs after headerInfo has been filled but before the body is read, so
                ' headerInfo is already updated when this throws.
                If contentText Is Nothing Then
                    Throw New ArgumentNullException("contentText")
                End If
                ' 本文を取得した後、読込
                Dim binaryData As Byte()
                Using responseStream As Stream = webResponse.GetResponseStream()
                    binaryData = ReadBinaryData(responseStream)
                End Using

                ' The bytes pass through a temporary file so that CheckFileCode can guess the
                ' encoding from the raw bytes before ReadAllText decodes them with it. The
                ' temporary file is deleted once it has been read.
                If SaveFilename = "" Then
                    ' 出来上がったファイルを削除
                    Dim TempFilename As String
                    TempFilename = My.Computer.FileSystem.GetTempFileName()
                    My.Computer.FileSystem.WriteAllBytes(TempFilename, binaryData, False)
                    ' 内容を読み込む
                    contentText = My.Computer.FileSystem.ReadAllText(TempFilename, CheckFileCode(TempFilename))
                    My.Computer.FileSystem.DeleteFile(TempFilename)
                Else
                    ' 本文を読み込みファイルで保存
                    If My.Computer.FileSystem.FileExists(SaveFilename) Then
                        My.Computer.FileSystem.DeleteFile(SaveFilename)
                    End If
                    ' The bytes are saved raw, without decoding, so binary downloads stay
                    ' byte-for-byte. contentText is not touched in this branch.
                    My.Computer.FileSystem.WriteAllBytes(SaveFilename, binaryData, False)
                End If
                Return status
            End Using
        Catch ex As WebException

            ' 本文を取得した後、読込
            contentText = ex.Message
            ' contentText receives ex.Message first, so a timeout or connection failure still
            ' leaves readable text. For a protocol error the decoded body replaces it, and an
            ' empty error body leaves an empty string.
            If ex.Status = WebExceptionStatus.ProtocolError Then
                Dim res As HttpWebResponse = CType(ex.Response, HttpWebResponse)
                Dim binaryData As Byte()

                ' ヘッダー情報を取得
                GetHeaderInfo(res, headerInfo)
                Using ResponseStream As Stream = res.GetResponseStream()
                    binaryData = ReadBinaryData(ResponseStream)
                End Using

                If Not binaryData Is Nothing Then
                    ' 出来上がったファイルを削除
                    Dim TempFilename As String
                    TempFilename = My.Computer.FileSystem.GetTempFileName()
                    My.Computer.FileSystem.WriteAllBytes(TempFilename, binaryData, False)
                    ' 内容を読み込む
                    contentText = My.Computer.FileSystem.ReadAllText(TempFilename, CheckFileCode(TempFilename))
                    My.Computer.FileSystem.DeleteFile(TempFilename)
                    ' Without a target file, the decoded error body also becomes the shared error
                    ' message.
                    If SaveFilename = "" Then MainCode.mstrErrorMessage = contentText
                End If

                ' The reset makes TransferDataSize 0 after any error, even though the error body
                ' was read.
                mlngTransferDataSize = 0
                Return res.StatusCode
            Else
                mlngTransferDataSize = 0
                ' 0 is not a named HttpStatusCode value. Callers treat it as neither success nor
                ' 401, so their loops end and return 0.
                Return CType(0, HttpStatusCode)
            End If
        End Try
    End Function

    ' Responseオブジェクトを取得
    ' PUT/DELETEなど、レスポンスが不必要なメソッドの場合
    Protected Function GetResponse( _
        ByVal webRequest As HttpWebRequest, _
        ByVal headerInfo As Dictionary(Of String, String), _
        ByVal withCookie As Boolean) As HttpStatusCode
        ' Returns the status and fills the requested headers without reading the body. A protocol
        ' error returns its status without filling headerInfo, and every other WebException is
        ' rethrown instead of being mapped to 0.
        Try
            ' Responseオブジェクト(派生)を取得
            Using webResponse As HttpWebResponse = CType( _
                webRequest.GetResponse(), HttpWebResponse)
                Dim status As HttpStatusCode = webResponse.StatusCode

                ' ヘッダー情報を取得
                GetHeaderInfo(webResponse, headerInfo)

                Return status
            End Using
        Catch ex As WebException
            If ex.Status = WebExceptionStatus.ProtocolError Then
                Dim res As HttpWebResponse = CType(ex.Response, HttpWebResponse)

                Return res.StatusCode
            Else
                Throw ex
            End If
        End Try
    End Function

    ''' <summary>
    ''' Chooses the Encoding used to read a temporary file back as text by passing the file's bytes
    ''' to GetCode.
    ''' </summary>
    Private Function CheckFileCode(ByVal Filename As String) As Encoding
        Dim data() As Byte

        ' If the file cannot be read, data stays an empty array and GetCode returns code page 932;
        ' 932 is also taken when GetCode gives Nothing.
        On Error Resume Next 'ファイルなしエラーを回避する(0バイトファイルになる)
        ' Bound -1 gives a zero-length array rather than Nothing, so GetCode can still read Length
        ' if ReadAllBytes fails.
        ReDim data(-1)
        data = My.Computer.FileSystem.ReadAllBytes(Filename)
        CheckFileCode = GetCode(data)
        If CheckFileCode Is Nothing Then CheckFileCode = System.Text.Encoding.GetEncoding(932)

    End Function

    ''' <summary>
    ''' Guesses a Japanese text encoding from raw bytes in stages. Control bytes come first and lead
    ''' to UTF-16 or no answer. ISO-2022-JP escape sequences are next. Last, competing counts for
    ''' Shift JIS, EUC-JP and UTF-8 decide the result, and the strict winner is returned. Ties or no
    ''' evidence give code page 932. Empty input skips every loop and returns 932.
    ''' </summary>
    Private Shared Function GetCode(ByVal byts As Byte()) As System.Text.Encoding
        Dim i As Integer     'ループカウンタ
        Dim c1 As Byte       'チェック中の文字コード（１バイト目）
        Dim c2 As Byte       'チェック中の文字コード（２バイト目）

        Dim cntif As Integer  'IsText フラグが立っている文字コードの数？
        Dim cntifz As Integer 'IsText フラグが立っている文字コードで若干怪しいものの数？
        Dim sjs As Integer   'シフトJIS で認識された文字
        Dim euc As Integer   'EUC で認識された文字
        Dim utf8 As Integer  'UTF-8 で認識された文字

        Dim len As Integer   '文字列の長さ

        len = byts.Length

        cntif = 0
        cntifz = 0
        ' Bytes 0–6, 127 and 255 are counted as control bytes. A 0 that follows an ASCII byte and
        ' is neither first nor last also counts toward cntifz. For 41 00 42 00 ("A\0B\0"), the 0
        ' at index 1 counts and the final 0 does not, so cntifz is 1.
        For i = 0 To len - 1
            'IsText フラグが立っている文字コード
            If byts(i) <= 6 OrElse byts(i) = 127 OrElse byts(i) = 255 Then
                cntif += 1
                If (len - 1) > i AndAlso byts(i) = 0 AndAlso i > 0 AndAlso byts(i - 1) <= &H7F Then
                    cntifz += 1
                End If
            End If
        Next

        ' Any control byte ends the guess: the result is Encoding.Unicode (UTF-16 little-endian)
        ' if cntifz is above 0, and Nothing otherwise, which CheckFileCode turns into 932.
        If cntif > 0 Then
            If cntifz > 0 Then
                Return System.Text.Encoding.Unicode
            Else
                Return Nothing
            End If
        End If

        ' An ESC (0x1B) followed by a listed ISO-2022-JP sequence, such as ESC $ B or ESC ( J,
        ' returns code page 50220 at the first match. ESC followed by a byte of 128 or more
        ' returns ASCII. The (len - n) > i tests keep byts(i + n) inside the array.
        For i = 0 To len - 2
            c1 = byts(i)
            c2 = byts(i + 1)

            'ISO-2022-JP (JIS) 漢字コードエスケープシーケンスのチェック
            If c1 = &H1B Then
                If c2 >= 128 Then
                    Return System.Text.Encoding.ASCII
                ElseIf (len - 2) > i AndAlso c2 = &H24 AndAlso byts(i + 2) = &H40 Then
                    Return System.Text.Encoding.GetEncoding(50220)
                ElseIf (len - 2) > i AndAlso c2 = &H24 AndAlso byts(i + 2) = &H42 Then
                    Return System.Text.Encoding.GetEncoding(50220)
                ElseIf (len - 5) > i AndAlso c2 = &H26 AndAlso byts(i + 2) = &H40 AndAlso byts(i + 3) = &H1B AndAlso byts(i + 4) = &H24 AndAlso byts(i + 5) = &H42 Then
                    Return System.Text.Encoding.GetEncoding(50220)
                ElseIf (len - 3) > i AndAlso c2 = &H24 AndAlso byts(i + 2) = &H28 AndAlso byts(i + 3) = &H44 Then
                    Return System.Text.Encoding.GetEncoding(50220)
                ElseIf (len - 2) > i AndAlso c2 = &H28 AndAlso (byts(i + 2) = &H42 OrElse byts(i + 2) = &H4A) Then
                    Return System.Text.Encoding.GetEncoding(50220)
                ElseIf (len - 2) > i AndAlso c2 = &H28 AndAlso byts(i + 2) = &H49 Then
                    Return System.Text.Encoding.GetEncoding(50220)
                End If
            End If
        Next

        '文字列バイト数のチェック
        For i = 0 To len - 2
            c1 = byts(i)
            c2 = byts(i + 1)

            '[SHIFT-JIS]
            ' c1 = 129～159 or 224～252
            '      1バイト目が0x81～0x9F(129～159) or 0xE0～0xFC(224～252)
            'c2 >= 64 And c2 <= 126 or c2 >= 128 And c2 <= 252
            '      2バイト目が0x40～0x7E(64～126) or 0x80～0xFC(128～252)
            If (c1 >= 129 AndAlso c1 <= 159) OrElse (c1 >= 224 AndAlso c1 <= 252) Then
                If (c2 >= 64 AndAlso c2 <= 126) OrElse (c2 >= 128 AndAlso c2 <= 252) Then
                    sjs += 2
                    i += 1
                End If
            End If
        Next

        For i = 0 To len - 2
            c1 = byts(i)
            c2 = byts(i + 1)

            '[EUC-JP]
            ' c1 >= 161 and c1 <= 254 and c2 >= 161 or c2 <= 254
            'または、
            ' c1 <= 142 and c2 >= 161 and c2 <= 223
            'または、
            ' c1 <= 143 and c2 >= 161 and c2 <= 254 and c2 >= 161 or c2 <= 254
            If (c1 >= 161 AndAlso c1 <= 254 AndAlso c2 >= 161 AndAlso c2 <= 254) _
                OrElse (c1 = 142 AndAlso c2 >= 161 AndAlso c2 <= 223) Then
                euc += 2
                i += 1
            ElseIf (len - 2) > i AndAlso c1 = 143 AndAlso (c2 >= 161 AndAlso c2 <= 254) _
                AndAlso (byts(i + 2) >= 161 AndAlso byts(i + 2) <= 254) Then
                euc += 3
                i += 2
            End If
        Next

        '[UTF-8]
        'c1 >=0x80(128) and c1 <= 0xBF(191) and c2 >= 0x80(128) and c2 <= 0xBF(191)
        For i = 0 To len - 2
            c1 = byts(i)
            c2 = byts(i + 1)
            If c1 >= &HC0 AndAlso c1 <= &HDF _
                    AndAlso c2 >= &H80 AndAlso c2 <= &HBF Then
                '（ここではc3以降も正しいかについてはチェックしていない）
                utf8 += 2
                i += 1
            ElseIf (len - 2) > i AndAlso c1 >= &HE0 AndAlso c1 <= &HEF _
                AndAlso c2 >= &H80 AndAlso c2 <= &HBF _
                AndAlso byts(i + 2) >= &H80 AndAlso byts(i + 2) <= &HBF Then
                '（ここではc4以降も正しいかについてはチェックしていない）
                utf8 += 3
                i += 2
            End If
        Next

        ' Each branch needs a count larger than both others. Any tie falls through to 932,
        ' including plain ASCII, where all three counts stay 0.
        If euc > sjs AndAlso euc > utf8 Then
            'シフトJIS に比べ、EUC でユニークに認識された文字が多い場合、EUC と見なす
            Return System.Text.Encoding.GetEncoding(51932)
        ElseIf sjs > euc AndAlso sjs > utf8 Then
            'EUC に比べ、シフトJIS でユニークに認識された文字が多い場合、シフトJIS と見なす
            Return System.Text.Encoding.GetEncoding(932)
        ElseIf utf8 > euc AndAlso utf8 > sjs Then
            'EUC とシフトJIS に比べ、UTF-8 でユニークに認識された文字が多い場合、UTF-8と見なす
            Return System.Text.Encoding.UTF8
        End If

        'デフォルトのコード
        Return System.Text.Encoding.GetEncoding(932)
    End Function

    ''' <summary>
    ''' Copies the whole stream into memory in chunks of up to 32769 bytes, since New Byte(32768)
    ''' has that length, and adds each chunk to mlngTransferDataSize. An empty stream yields a
    ''' zero-length array, not Nothing.
    ''' </summary>
    Private Function ReadBinaryData(ByVal st As Stream) As Byte()
        Dim buf As Byte() = New Byte(32768) {}
        Using ms As New MemoryStream()
            Do
                Dim readSize As Integer = st.Read(buf, 0, buf.Length)
                If readSize <= 0 Then
                    Exit Do
                End If
                ms.Write(buf, 0, readSize)
                mlngTransferDataSize = mlngTransferDataSize + readSize
            Loop

            ReadBinaryData = ms.ToArray()
        End Using
    End Function

    ' プロキシ設定
    Private Sub SetProxy(ByVal WebReq As HttpWebRequest)
        ' Two cases send the request directly: no proxy server in Internet Settings, or ProxyOpt
        ' set to True. Otherwise a request with no proxy gets WebRequest.DefaultWebProxy, and a
        ' request that already has one keeps it.
        If IsProxy() = False Then
            WebReq.Proxy = Nothing
        Else
            If ProxyOpt = True Then
                WebReq.Proxy = Nothing
            Else
                If WebReq.Proxy Is Nothing Then
                    WebReq.Proxy = WebRequest.DefaultWebProxy
                End If
            End If
        End If
    End Sub

    ' Cookie情報やヘッダー情報を取得して返す
    Private Sub GetHeaderInfo( _
        ByVal webResponse As HttpWebResponse, _
        ByVal headerInfo As Dictionary(Of String, String))
        ' Nothing means the caller wants no headers. Only keys the caller added beforehand are
        ' filled, and a header missing from the response sets its key to "".
        If headerInfo Is Nothing Then
            Return
        End If
        ' あらかじめキーだけ登録された情報をレスポンスから取得する
        If headerInfo.Count > 0 Then
            ' Keys are copied to an array first, so values can be assigned while looping without
            ' enumerating the dictionary's live key collection.
            Dim keys As String() = New String(headerInfo.Count - 1) {}
            headerInfo.Keys.CopyTo(keys, 0)
            For Each key As String In keys
                ' Array.IndexOf compares strings exactly, so a key whose letter case differs from
                ' the name in AllKeys is treated as missing and set to "".
                If Array.IndexOf(webResponse.Headers.AllKeys, key) > -1 Then
                    headerInfo(key) = webResponse.Headers(key)
                Else
                    headerInfo(key) = ""
                End If
            Next
        End If

        ' リダイレクトの場合は、ロケーションヘッダも取得すし登録しておく
        Select Case webResponse.StatusCode
            ' For 301, 302, 303 and 307 responses, Location is stored even if the caller never
            ' registered it; the key is added when absent.
            Case HttpStatusCode.MovedPermanently,
                HttpStatusCode.Found,
                HttpStatusCode.SeeOther,
                HttpStatusCode.TemporaryRedirect
                If headerInfo.ContainsKey("Location") Then
                    headerInfo("Location") = webResponse.Headers("Location")
                Else
                    headerInfo.Add("Location", webResponse.Headers("Location"))
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Reads only the ProxyServer value under the current user's Internet Settings key, and a
    ''' missing value gives "" and False. A value with no "=" names one server for every protocol
    ''' and returns True. A per-protocol list returns True only if it has an https= entry, so
    ''' "http=a;https=b" gives True and "http=a" gives False.
    ''' </summary>
    Private Function IsProxy() As Boolean
        Dim strReg As String
        Dim strServer As String
        Dim strProtcol As String

        strReg = "HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Internet Settings"
        strProtcol = "ProxyServer"
        strServer = CStr(My.Computer.Registry.GetValue(strReg, strProtcol, ""))
        If strServer = "" Then
            Return False
        Else
            If -1 = strServer.IndexOf("=") Then
                '全てのプロトコルで指定している
                Return True
            Else
                'httpsプロトコルでの指定がある場合
                If (strServer Like "*;https=*" Or strServer Like "https=*") Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ' リクエストパラメータ用の文字列を作成して返す
    Private Function CreateQueryString(ByVal param As IDictionary(Of String, String)) As String
        ' Writes key=value& for each entry, in the order param.Keys yields them, and drops the
        ' trailing & by taking Length - 1 characters. {"access_token": "a b"} gives
        ' "access_token=a%20b".
        If param Is Nothing OrElse param.Count = 0 Then
            Return String.Empty
        End If

        Dim buf As New StringBuilder()

        For Each key As String In param.Keys
            buf.AppendFormat( _
                "{0}={1}&", _
                UrlEncode(key), _
                UrlEncode(param(key)))
        Next

        Return buf.ToString(0, buf.Length - 1)
    End Function

    ' URLエンコード文字列を返す
    ''' <summary>
    ''' UrlEncode.   ''URIのデータでの「予約文字」と「記号」を了とする全ての文字をエンコードする
    ''' </summary>
    Private Function UrlEncode(ByVal stringToEncode As String) As String
        ' Encodes the UTF-8 bytes one at a time. Letters, digits and - _ . ~ are kept as they are,
        ' and every other byte becomes % plus two uppercase hex digits, so "a b/c" becomes
        ' "a%20b%2Fc".
        Dim buf As New StringBuilder()
        Dim b As Byte()
        b = Encoding.UTF8.GetBytes(stringToEncode)

        For Each value As Byte In b
            If "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789-_.~".IndexOf(Chr(value)) <> -1 Then
                buf.Append(Chr(value))
            Else
                buf.AppendFormat("%{0:X2}", value)
            End If
        Next
        Return buf.ToString()
    End Function

End Class
End Namespace
