' Sends a form body read from a per-run .sdf file to a URL by HTTP POST, saves the response body
' to a local file, and reports the outcome as one comma-separated string that SaveGHMes writes to
' the registry under a value named by the run key. Cookies live in the instance's CookieContainer
' across calls, and SetIECookie also copies them into the WinINet cookie store. A 407 proxy
' challenge is answered once with configured credentials. During the read, CheckStopFlg polls the
' same registry area so another process can cancel the transfer. Any failure instead writes an
' HTML error page into the target file, so the caller always has something to show.
Imports System.Text
Imports System.Net
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Web.HttpUtility
Imports System.GC

Public Class clsNETHTTP

    ''' <summary>
    ''' Cookies kept between calls on this instance: copied into each new request and given the
    ''' request's cookies again after each response.
    ''' </summary>
    Private mobjCContainer As New CookieContainer
    ''' <summary>
    ''' Cleared at the start of PostHTTPFile and set before each jump to Exit_Function or in the
    ''' Catch block; it is the text shown in the HTML error page.
    ''' </summary>
    Private mstrErrorMessage As String = ""

    ''' <summary>
    ''' Every path that returns sets True, so success or failure is read from the registry status
    ''' string and ErrorMessage, not from the return value. RefURL is only used as the back link on
    ''' the error page.
    ''' </summary>
    Public Function PostHTTPFile(ByVal ActionURL As String, _
                                 ByRef RefURL As String, _
                                 ByVal LocalFileName As String, _
                                 ByVal AgentName As String, _
                                 ByVal ExeKey As String) As Boolean

        Dim msgData As String = ""
        Dim IsProxyAuth As Boolean = False
        Dim RedirectURL As String = ""
        Dim ContentType As String = ""
        Dim SaveFlg As Boolean = False
        Dim HeaderCacheFile As String = ""
        Dim IsLM As Boolean = False
        Dim RequestHost As String = ""
        Dim lngSPos As Integer = 0
        Dim FileExt As String = ""

        Try

            InfoErrorLog("HNSUB:NHC:PHF(")
            InfoErrorLog("              " & ActionURL)
            InfoErrorLog("              " & RefURL)
            InfoErrorLog("              " & LocalFileName)
            InfoErrorLog("              " & AgentName)
            InfoErrorLog("              " & ExeKey)
            InfoErrorLog(")")

            Dim IsConverted As Boolean
            Dim ConvertHTMLFile As String

            mstrErrorMessage = ""

            Dim SaveData() As Byte
            Dim UserNamePass() As String
            Dim ReqUri As Uri
            Dim enc As Encoding
            Dim sdf As String
            Dim sdfFile As String

            ReqUri = Nothing
            UserNamePass = Nothing

            ' ReqUri.Host is kept for building the CACHE2 registry path if the cache entry must be
            ' removed on failure.
            ReqUri = CrackURL(ActionURL)
            RequestHost = ReqUri.Host

            If ReqUri.UserInfo = "" Then
                UserNamePass = Split(":", ":")
            Else
                UserNamePass = Split(ReqUri.UserInfo, ":")
            End If

            ' The form body is a file named after ExeKey in the temp folder, so ExeKey also names
            ' the registry value that carries the stop flag and the final status.
            sdfFile = pstrHMR_TempDir & "\" & ExeKey & ".sdf"
            enc = pclsFS.CheckFileCode(sdfFile)
            ' If the encoding check returns Nothing, code page 932 is used to read the file.
            If enc Is Nothing Then enc = System.Text.Encoding.GetEncoding(932)
            sdf = pclsFS.TextFileReadAll(sdfFile, enc.CodePage)
            ' Only the ASCII form of the text is sent; any character outside ASCII becomes "?",
            ' and ContentLength below is this byte count.
            SaveData = System.Text.Encoding.ASCII.GetBytes(sdf)

            Dim resStream As Stream

            Dim req As HttpWebRequest

            ' Only the URL is set here; method, headers and cookies are set after the label, so
            ' the proxy retry request gets them too.
            req = WebRequest.Create(ActionURL)

            If req Is Nothing Then

                mstrErrorMessage = "アクセス用のセッションの作成に失敗しました。"

                GoTo Exit_Function

            End If

' This is reached again once after a 407, with a new request whose proxy has the credentials.
CREATE_RESULT:

            ' A new container is built for each request and filled only with the stored cookies
            ' that match this request's URI.
            With req

                REM 前回のアクセスで変わった cookie を格納する
                .CookieContainer = New CookieContainer()
                .CookieContainer.Add(mobjCContainer.GetCookies(.RequestUri))

                REM 接続して HTTP ストリームを受け取る.
                .Method = "POST"
                .ContentType = "application/x-www-form-urlencoded"
                .ContentLength = SaveData.Length
                ' The setting is in seconds and Timeout wants milliseconds, e.g. 30 becomes 30000.
                .Timeout = pEnvValue.HttpTimeOutTime * 1000

            End With

            ' The body must be written and the stream closed before GetResponse, or the request is
            ' not complete.
            resStream = req.GetRequestStream()

            resStream.Write(SaveData, 0, SaveData.Length)
            resStream.Close()

            Dim res As HttpWebResponse

            REM 接続して HTTP ストリームを受け取る.
            Try
                ' Other WebExceptions, such as 404 or 500, are not caught here and go to the outer
                ' Catch, which writes the error page.
                res = CType(req.GetResponse(), HttpWebResponse)
            Catch exProxy As WebException When TypeOf exProxy.Response Is HttpWebResponse AndAlso CType(exProxy.Response, HttpWebResponse).StatusCode = HttpStatusCode.ProxyAuthenticationRequired
                ' A 407 comes as an exception; its response goes on to the proxy sign-in below.
                res = CType(exProxy.Response, HttpWebResponse)
            End Try

            If res Is Nothing Then

                mstrErrorMessage = "サーバーへのリクエストでエラーが発生しました。"

                GoTo Exit_Function

            End If

            REM ブラウザにクッキーをセットする
            SetIECookie(res)

            Select res.StatusCode

                ' IsProxyAuth is False on the first 407 and True after the retry, so a second 407
                ' ends in the error page instead of looping.
                Case HttpStatusCode.ProxyAuthenticationRequired

                    REM PROXY のみ407でChallenge(PROXY認証チャレンジ)が来る
                    REM PROXYサーバーの認証再度行う
                    REM ＊PROXYサーバー認証の再処理を一回に制限するための処理*
                    If IsProxyAuth Then

                        mstrErrorMessage = "Proxyサーバーの認証に失敗しました。"

                        GoTo Exit_Function

                    End If

                    REM PROXYサーバーの認証を行う
                    REM PROXY認証
                    ' A sent request cannot be sent again: a new one goes through the same proxy,
                    ' which now has the user's credentials.
                    Dim myproxy As IWebProxy = req.Proxy
                    myproxy.Credentials = New NetworkCredential(pEnvValue.ProxyUserName, pEnvValue.ProxyPassword)
                    ' The 407 response is closed so its connection is released before the new
                    ' request is sent.
                    res.Close()
                    req = WebRequest.Create(ActionURL)
                    req.Proxy = myproxy

                    IsProxyAuth = True

                    GoTo CREATE_RESULT

                Case Else

            End Select

            ' Called on every response that gets this far, so the Last-Modified value for the URL
            ' is recorded even if the body is later skipped.
            IsLM = IsLastModified(res)
            ' ResponseUri is the address after any redirects, and it is the URL reported in the
            ' success status.
            RedirectURL = res.ResponseUri.ToString

            IsConverted = False
            ConvertHTMLFile = ""
            ContentType = res.ContentType

            If ContentType <> "" Then

                SaveFlg = False

                IsConverted = False

                ' Neither text nor image: IsLM is cleared and the body is not read; EndExample
                ' reports the content type so the caller can handle it.
                If InStr(1, ContentType, "text/", CompareMethod.Text) = 0 Then

                    If InStr(1, ContentType, "image/", CompareMethod.Text) = 0 Then

                        IsLM = False

                        GoTo EndExample

                    Else

                        ' The match is on the lower-cased type, e.g. "image/JPEG" gives ".jpg";
                        ' unknown image types leave the extension empty.
                        Select Case LCase(ContentType)
                            Case "image/bmp", _
                                 "image/x-bmp", _
                                 "image/X-MS-bmp"
                                ConvertHTMLFile = ".bmp"
                            Case "image/gif"
                                ConvertHTMLFile = ".gif"
                            Case "image/jpeg"
                                ConvertHTMLFile = ".jpg"
                            Case "image/png", _
                                 "image/x-png"
                                ConvertHTMLFile = ".png"
                            Case "image/x-icon"
                                ConvertHTMLFile = ".ico"
                            Case "image/x-wmf"
                                ConvertHTMLFile = ""
                            Case Else
                                ConvertHTMLFile = ""
                        End Select

                    End If

                Else

                    lngSPos = InStrRev(ActionURL, ".", , CompareMethod.Binary)

                    If lngSPos <> 0 Then

                        FileExt = Mid(ActionURL, lngSPos)
                        Select Case LCase(FileExt)
                            Case ".bmp", _
                                 ".gif", _
                                 ".jpg", _
                                 ".jpeg", _
                                 ".png"
                                IsConverted = True
                        End Select

                    End If

                End If

            Else

                ' ContentType is empty on this branch, so InStr finds no "text/" and control goes
                ' to EndExample without reading the body.
                If InStr(1, ContentType, "text/", CompareMethod.Text) = 0 Then

                    IsLM = False

                    GoTo EndExample

                End If

            End If

            Dim Recd As Long

            Recd = 0

            Recd = res.ContentLength
            If Recd <= 0 Then
                Recd = 0
            End If

            Dim c As CookieCollection

            ' The request's container now holds any cookies from the response, and these are
            ' merged into mobjCContainer before the read loop.
            c = req.CookieContainer.GetCookies(req.RequestUri)

            Dim ResponseStream As Stream
            ResponseStream = res.GetResponseStream()

            ' A VB array bound of 1024 gives 1025 bytes per read.
            Dim data(1024) As Byte

            Dim recvLen As Long = 0
            Dim ReadLen As Integer

            ReadLen = 0
            Dim aData() As Byte = Nothing

            mobjCContainer.Add(c)

            Do
                ReadLen = ResponseStream.Read(data, 0, data.Length)

                If ReadLen = 0 Then
                    Exit Do
                End If

                ' The result array grows by each chunk, e.g. a first read of 1025 bytes gives
                ' indexes 0 to 1024, then a read of 300 grows it to 1325 bytes with the copy
                ' starting at index 1025.
                ReDim Preserve aData(recvLen + ReadLen - 1)

                Array.Copy(data, 0, aData, recvLen, ReadLen)

                recvLen += ReadLen
                ReadLen = 0

                Array.Clear(data, 0, data.Length)

                ' Checked after each chunk; a stop request ends the download, and the partial data
                ' is not written.
                If CheckStopFlg(ExeKey) = True Then
                    GoTo EndExample
                End If

            Loop

            ResponseStream.Close()

            ' Chooses between a hidden, timestamp-named file in the temp folder with
            ' ConvertHTMLFile as its extension, and the caller's LocalFileName.
            If SaveFlg Then

                REM 画像の時の変換処理
                HeaderCacheFile = pstrHMR_TempDir & "\HEI" & Format(Now, "yyyyMMddHHmmss") & ConvertHTMLFile

                If pclsFS.CheckFile(HeaderCacheFile) Then
                    pclsFS.DeleteFile(HeaderCacheFile, clsFileSystem.FILEDELETEMODE.NoMessage)
                End If

                My.Computer.FileSystem.WriteAllBytes(HeaderCacheFile, aData, False)

                If CLng(pclsFS.GetFileInfo(HeaderCacheFile, clsFileSystem.GFIII.Length)) = 0 And _
                    ContentType = "" Then

                    GoTo Exit_Function
                End If

                If pclsFS.CheckFile(HeaderCacheFile) Then
                    SetAttr(HeaderCacheFile, FileAttribute.Hidden)
                End If

            Else

                ' Any old file is deleted first so a failed write cannot leave stale content that
                ' looks like a fresh download.
                If pclsFS.CheckFile(LocalFileName) Then
                    pclsFS.DeleteFile(LocalFileName, clsFileSystem.FILEDELETEMODE.NoMessage)
                End If

                My.Computer.FileSystem.WriteAllBytes(LocalFileName, aData, False)

                ' An empty file is treated as a failure only when the server also gave no content
                ' type.
                If CLng(pclsFS.GetFileInfo(LocalFileName, clsFileSystem.GFIII.Length)) = 0 And _
                    ContentType = "" Then

                    GoTo Exit_Function
                End If

            End If

            SaveGHMes(ExeKey, ConvMacro(RedirectURL, ",", ChrW(1)) & "," & _
                                ContentType & "," & CInt(IsLM) & "," & CInt(True) & "," & CInt(SaveFlg) & "," & _
                                ConvMacro(HeaderCacheFile, ",", ChrW(1)))

            PostHTTPFile = True

            Exit Function

' Reached for unread content types or a cancelled download; the fourth field is 0 to show that no
' file was saved.
EndExample:

            SaveGHMes(ExeKey, RedirectURL & "," & _
                                ContentType & "," & CInt(IsLM) & "," & CInt(False) & "," & CInt(SaveFlg) & "," & _
                                HeaderCacheFile)

            PostHTTPFile = True

            Exit Function

' Reached when the request could not be created, the response was Nothing, the proxy sign-in
' failed twice, or an empty file came with no content type.
Exit_Function:

            ' The CACHE2 entry for the URL is removed under the host's key, so a failed fetch does
            ' not leave it marked as current.
            If IsLM Then
                pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                pclsREG.SubKey = "Software\Evdeza\DalreLio\HTTP\" & RequestHost & "\CACHE2"

                pclsREG.DeleteKey(RedirectURL)

            End If

            msgData = ""

            msgData = "<HTML>" & vbCrLf
            msgData = msgData & "<head><META HTTP-EQUIV=""Content-type"" CONTENT=""text/html;charset=x-sjis""></head>" & vbCrLf
            msgData = msgData & "<BR>" & vbCrLf
            ' Every inserted value is HTML-encoded, so a URL or message holding "<" or quotes
            ' cannot break the page markup.
            msgData = msgData & "<P>" & System.Web.HttpUtility.HtmlEncode(AgentName) & "</P><BR><BR>" & vbCrLf
            msgData = msgData & "　指定されたURL"
            msgData = msgData & "<A HREF=""" & System.Web.HttpUtility.HtmlAttributeEncode(ActionURL) & """>" & System.Web.HttpUtility.HtmlEncode(ActionURL) & "</A>"
            msgData = msgData & "を開くことが出来ませんでした。<BR>" & vbCrLf
            msgData = msgData & "<P>" & System.Web.HttpUtility.HtmlEncode(mstrErrorMessage) & "</P>" & vbCrLf

            If RefURL <> "" Then
                msgData = msgData & "<P><A HREF=""" & System.Web.HttpUtility.HtmlAttributeEncode(RefURL) & """>戻る</A></P>" & vbCrLf
            End If

            msgData = msgData & "</HTML>"

            ContentType = "text/html"

            ' The error page replaces the target file, so the caller opens it like a normal
            ' result.
            pclsFS.TextFileWrite(LocalFileName, msgData, False, clsFileSystem.FILEENCODETYPE.UTF8)

            ' The status reports the requested URL with content type "text/html" and the completed
            ' flag -1, so the caller displays the error page.
            SaveGHMes(ExeKey, ConvMacro(ActionURL, ",", ChrW(1)) & "," & _
                                ContentType & "," & CInt(IsLM) & "," & CInt(True) & "," & CInt(SaveFlg) & "," & _
                                ConvMacro(HeaderCacheFile, ",", ChrW(1)))

            PostHTTPFile = True

        Catch ex As Exception

            ' Any exception in the request, the read or the file writing arrives here and produces
            ' the same error page as Exit_Function, with the exception text added.
            InfoErrorLog("HNSUB:NHC:PHF(ERROR" & ex.Message & ")")

            mstrErrorMessage = "syrozo.exe でエラーが発生しました。" & vbCrLf
            mstrErrorMessage = mstrErrorMessage & "ERROR=" & ex.Message

            If IsLM Then
                pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                pclsREG.SubKey = "Software\Evdeza\DalreLio\HTTP\" & RequestHost & "\CACHE2"

                pclsREG.DeleteKey(RedirectURL)

            End If

            msgData = ""

            msgData = "<HTML>" & vbCrLf
            msgData = msgData & "<head><META HTTP-EQUIV=""Content-type"" CONTENT=""text/html;charset=x-sjis""></head>" & vbCrLf
            msgData = msgData & "<BR>" & vbCrLf
            msgData = msgData & "<P>" & System.Web.HttpUtility.HtmlEncode(AgentName) & "</P><BR><BR>" & vbCrLf
            msgData = msgData & "　指定されたURL"
            msgData = msgData & "<A HREF=""" & System.Web.HttpUtility.HtmlAttributeEncode(ActionURL) & """>" & System.Web.HttpUtility.HtmlEncode(ActionURL) & "</A>"
            msgData = msgData & "を開くことが出来ませんでした。<BR>" & vbCrLf
            msgData = msgData & "<P>" & System.Web.HttpUtility.HtmlEncode(mstrErrorMessage) & "</P>" & vbCrLf

            If RefURL <> "" Then
                msgData = msgData & "<P><A HREF=""" & System.Web.HttpUtility.HtmlAttributeEncode(RefURL) & """>戻る</A></P>" & vbCrLf
            End If

            msgData = msgData & "</HTML>"

            ContentType = "text/html"

            pclsFS.TextFileWrite(LocalFileName, msgData, False, clsFileSystem.FILEENCODETYPE.UTF8)

            SaveGHMes(ExeKey, ConvMacro(ActionURL, ",", ChrW(1)) & "," & _
                                ContentType & "," & CInt(IsLM) & "," & CInt(True) & "," & CInt(SaveFlg) & "," & _
                                ConvMacro(HeaderCacheFile, ",", ChrW(1)))

            PostHTTPFile = True

        End Try

    End Function

    ''' <summary>
    ''' Returns True when another process has asked this run to stop. "END" is answered by writing
    ''' "CUT" back, and "DESTROY" removes the entry. The DoEvents calls keep the message loop
    ''' running while polling.
    ''' </summary>
    Friend Function CheckStopFlg(ByVal RegKey As String) As Boolean

        Dim REGValue As String = ""

        On Error GoTo Err_CheckStopFlg

        System.Windows.Forms.Application.DoEvents()
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        System.Windows.Forms.Application.DoEvents()
        pclsREG.SubKey = "Software\Evdeza\DalreLio\Temp"
        System.Windows.Forms.Application.DoEvents()
        ' If the read fails, the handler resumes at the next line with REGValue still "", so the
        ' result is False.
        pclsREG.GetValue(RegKey, Nothing, REGValue)
        System.Windows.Forms.Application.DoEvents()

        If REGValue = "END" Then

            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            pclsREG.SubKey = "Software\Evdeza\DalreLio\Temp"
            pclsREG.SetValue(RegKey, "CUT")
            System.Windows.Forms.Application.DoEvents()

            Return True

        ElseIf REGValue = "DESTROY" Then

            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            pclsREG.SubKey = "Software\Evdeza\DalreLio\Temp"
            pclsREG.DeleteKey(RegKey)
            System.Windows.Forms.Application.DoEvents()

            Return True

        Else

            Return False

        End If

' Resume Next continues after the failing statement, so an error in one registry call does not end
' the check early.
Err_CheckStopFlg:

        Err.Clear()
        Resume Next
        Return False

    End Function

    ''' <summary>
    ''' Writes the status string under the run key in the shared Temp registry area; errors are
    ''' ignored, so a failed write is silent.
    ''' </summary>
    Friend Sub SaveGHMes(ByVal RegKey As String, _
                          ByVal Message As String)

        On Error Resume Next
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = "Software\Evdeza\DalreLio\Temp"
        pclsREG.SetValue(RegKey, Message)

    End Sub

    ''' <summary>
    ''' Holds the last failure text set by PostHTTPFile; it is empty after a call that set no error.
    ''' </summary>
    Public ReadOnly Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
    End Property

    ''' <summary>
    ''' Copies the response's parsed cookies into the WinINet store for the response URI. Returns
    ''' False when there is no Set-Cookie header or when wininet.dll is unavailable.
    ''' </summary>
    Private Function SetIECookie(ByVal HWRCls As System.Net.HttpWebResponse) As Boolean

        Dim total As Integer = 0

        Dim IsC As Boolean = False

        Dim c As Cookie
        Dim CookieHeader As String
        Dim CookieName() As String
        Dim CookieData() As String
        Dim Headers() As String

        Dim Data As String

        Dim CookieValue As String

        ' GetValues returns Nothing when the header is absent, which the IsArray test catches.
        Headers = HWRCls.Headers.GetValues("Set-Cookie")

        CookieHeader = HWRCls.Headers.ToString()

        Data = GetIECookie(HWRCls.ResponseUri.ToString())

        InfoErrorLog("S=" & CookieHeader)
        InfoErrorLog("G=" & Data)

        If IsArray(Headers) = False Then

            Return False

        Else
            If Headers(0) = "" Then
                Return False
            End If
        End If

        CookieValue = ""

        ' Headers are joined two at a time, e.g. three headers a, b, c give "a, b c ".
        For total = 0 To Headers.Length - 1 Step 2

            If total + 1 < Headers.Length Then
                CookieValue = CookieValue & Headers(total) & ", " & Headers(total + 1) & " "
            Else
                CookieValue = CookieValue & Headers(total) & " "
            End If

        Next

        c = Nothing

        ' A size of Count gives Count+1 slots, so the last slot stays Nothing.
        ReDim CookieName(HWRCls.Cookies.Count)
        ReDim CookieData(HWRCls.Cookies.Count)

        total = 0

        For Each c In HWRCls.Cookies

            CookieName(total) = c.Name
            CookieData(total) = c.Value
            total = total + 1

        Next

        total = 0
        ' In VB a Nothing string equals "", so the loop stops at the spare last slot; a cookie
        ' with an empty name would also stop it.
        Do While (CookieName(total) <> "")

            Try
                InternetSetCookie(HWRCls.ResponseUri.ToString, CookieName(total), CookieData(total))
            Catch ex As Exception When TypeOf ex Is DllNotFoundException Or TypeOf ex Is EntryPointNotFoundException
                ' No WinINet cookie store: the cookies stay in this instance's container only.
                Return False
            End Try
            total = total + 1
        Loop

        Return True

    End Function

    Private Declare Function InternetSetCookie Lib "wininet.dll" Alias "InternetSetCookieA" (ByVal lpszUrlName As String, ByVal lpszCookieName As String, ByVal lpszCookieData As String) As Boolean
    Private Declare Function InternetGetCookie Lib "wininet.dll" Alias "InternetGetCookieA" (ByVal lpszUrlName As String, ByVal lpszCookieName As String, ByVal lpszCookieData As String, ByVal lpdwSize As Integer) As Boolean

    ''' <summary>
    ''' Reads the WinINet cookies for a URL and returns them with ";" replaced by ",", e.g. "a=1;
    ''' b=2" becomes "a=1, b=2". Returns "" when the call fails or the DLL is unavailable;
    ''' SetIECookie only logs the result.
    ''' </summary>
    Private Function GetIECookie(ByVal URL As String) As String

        Dim CookieBuffer As String
        Dim Len1 As Integer

        ' The buffer is filled with spaces, so unused space stays in the returned text.
        CookieBuffer = New String(" ", 4096)
        Len1 = Len(CookieBuffer)

        Try
            InternetGetCookie(URL, 1, CookieBuffer, Len1 + 1024)
        Catch ex As Exception When TypeOf ex Is DllNotFoundException Or TypeOf ex Is EntryPointNotFoundException
            ' No WinINet cookie store: nothing is stored for the URL.
            Return ""
        End Try
        If Not (InternetGetCookie(URL, 1, CookieBuffer, Len1 + 1024)) Then

            Return ""

        End If
        If (Len1 > 4096) Then

            CookieBuffer = ""
            CookieBuffer = New String(" ", Len1)

            If Not (InternetGetCookie(URL, Nothing, CookieBuffer, Len1)) Then

                Return ""

            End If

        End If
        GetIECookie = CookieBuffer.Replace(";", ",")

    End Function

    ''' <summary>
    ''' Compares the response's Last-Modified value with the one last stored for this exact URL
    ''' under the host's registry key. Returns True when nothing was stored or the values match, and
    ''' stores the current value in that case. A changed value returns False and leaves the old
    ''' value stored.
    ''' </summary>
    Friend Function IsLastModified(ByVal HWRCls As System.Net.HttpWebResponse) As Boolean

        Dim LastModified As Date = HWRCls.LastModified
        Dim WLastModify As String = LastModified.ToString
        Dim Url As String

        Dim RequestHost As String

        Dim LastModify As String

        ' An empty date string or host is treated as unmodified-or-new and returns True without
        ' touching the registry.
        If WLastModify = "" Then
            IsLastModified = True
            Exit Function
        End If

        Url = HWRCls.ResponseUri.ToString()

        Dim ResUri As New Uri(Url)

        RequestHost = ResUri.Host

        If RequestHost = "" Then
            IsLastModified = True
            Exit Function
        End If

        LastModify = ""

        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = "Software\Evdeza\DalreLio\HTTP\" & RequestHost & "\"

        pclsREG.GetValue(Url, "", LastModify)

        If LastModify = "" Or LastModify = WLastModify Then
            pclsREG.SetValue(Url, WLastModify)
            IsLastModified = True
            Exit Function
        Else
            IsLastModified = False
            Exit Function
        End If

    End Function

End Class
