' Holds the shared state and helpers for signing in to a OneDrive account through OAuth 2.0 and
' for reading API replies. LiveParam carries the client settings and tokens between steps:
' CheckLiveParam validates it and can fill missing tokens from the current user's registry.
' GetOAuthToken obtains an authorization code through the OAuthWin dialog or a manual-entry
' fallback, and GetAccessToken trades that code or a refresh token for new tokens. Tokens are
' stored per account under REGSUBKEY_ACCOUNT, then the mail address, then ClientIDKey, always
' passed through ConvPassword2. SetJSONParam flattens a JSON reply into a key-to-value dictionary,
' using ConvJSONText and ConvJSONName so punctuation inside name values cannot split fields.
Imports System.IO
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Net
Imports System.Security.Cryptography

Namespace pelnevex
Module MainCode


    ''' <summary>
    ''' Dialog reference shared across sign-ins; GetOAuthToken replaces it with a new OAuthWin
    ''' before each display.
    ''' </summary>
    Public pfrmOAuthWin As OAuthWin
    ''' <summary>
    ''' Single shared parameter set that the OAuth methods here read and update in place;
    ''' InitLiveParam resets it.
    ''' </summary>
    Public LiveParam As OAuthParam

    'レジストリキー(REGSUBKEY_BASE:共通設定用/REGSUBKEY_ACCOUNT:アカウント設定用)
    Public Const REGSUBKEY_BASE As String = "Software\Evdeza\PelneVex"
    ''' <summary>
    ''' Token values live in a per-account subkey built as this path plus the mail address and
    ''' ClientIDKey, for example ...\Account\&lt;mail&gt;\&lt;32 hex digits&gt;.
    ''' </summary>
    Public Const REGSUBKEY_ACCOUNT As String = "Software\Evdeza\PelneVex\Account"

    'JSON用文字列状態(Converted)変換キー
    Public Const ESC0 As String = Chr(0)
    ''' <summary>
    ''' Each ESCn stands in for the STRn with the same index, and ConvJSONName swaps them in both
    ''' directions, so the two sets must stay aligned by index.
    ''' </summary>
    Public Const ESC1 As String = Chr(1)
    Public Const ESC2 As String = Chr(2)
    Public Const ESC3 As String = Chr(3)
    Public Const ESC4 As String = Chr(4)
    '括弧類文字列
    Public Const STR0 As String = "{"
    Public Const STR1 As String = "}"
    Public Const STR2 As String = "["
    Public Const STR3 As String = "]"
    Public Const STR4 As String = ","

    'One Drive API接続用URL: values LiveAPIURL, OAuthURL and OAuthLogoutURL under HKCU\REGSUBKEY_BASE,
    'by default the real addresses
    Public ReadOnly Property LIVEAPIURL As String
        Get
            ' The registry is read on every property access, and the listed address is passed as
            ' the default for when no value is stored.
            Return GetBaseSetting("LiveAPIURL", "https://graph.microsoft.com/v1.0/")
        End Get
    End Property
    Public ReadOnly Property OAUTH_URL As String
        Get
            Return GetBaseSetting("OAuthURL", "https://login.microsoftonline.com/common/oauth2/v2.0/")
        End Get
    End Property
    Public ReadOnly Property OAUTH_LOGOUTURL As String
        Get
            Return GetBaseSetting("OAuthLogoutURL", "https://login.live.com/oauth20_logout.srf")
        End Get
    End Property

    ''' <summary>
    ''' Uses its own clsRegistory instance rather than pclsREG, so reading a setting does not change
    ''' the HKEY and SubKey another method has set on the shared object. objValue starts as
    ''' DefValue, and CStr turns whatever GetValue leaves there into the result.
    ''' </summary>
    Private Function GetBaseSetting(ByVal Name As String, ByVal DefValue As String) As String
        Dim objValue As Object = DefValue
        Dim clsREG As New clsRegistory
        clsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        clsREG.SubKey = REGSUBKEY_BASE
        clsREG.GetValue(Name, DefValue, objValue)
        Return CStr(objValue)
    End Function


    ''' <summary>
    ''' Shared helper objects; pclsREG keeps HKEY and SubKey between calls, so each method here sets
    ''' both right before reading or writing.
    ''' </summary>
    Public pclsREG As New clsRegistory
    Public pclsSYS As New clsSystem
    Public pclsCTL As New clsControl
    Public pclsNETHTTP As New clsNETHTTP
    Public pclsFS As New clsFileSystem
    Public pclsHM As New clsHidemaru

    Public mstrErrorMessage As String = ""
    Public pstrHelpFilePath As String = ""
    Public pstrHelpContent_OAuth As String = ""
    Public pbolRunFlg As Boolean = False
    Public pstrAppTitle As String = ""
    ''' <summary>
    ''' When True, GetOAuthToken neither deletes nor stores registry tokens and returns True even
    ''' without a code.
    ''' </summary>
    Public pbolDropboxAuth As Boolean = False

    'OAuth認証用パラメーター
    Public Structure OAuthParam
        ''' <summary>
        ''' ClientID, ClientSecret, RedirectURL, Scope, MailAddress and ClientIDKey are all required
        ''' by CheckLiveParam; the three token fields are filled by sign-in, refresh or the
        ''' registry.
        ''' </summary>
        Public ClientID As String
        Public ClientSecret As String
        Public RedirectURL As String
        Public Scope As String
        Public MailAddress As String
        Public OAuthToken As String
        Public AccessToken As String
        Public RefreshToken As String
        Public SaveTokenFlg As Boolean
        ''' <summary>
        ''' Result of MakeClientIDKey; it names the registry subkey that holds this client's tokens.
        ''' </summary>
        Public ClientIDKey As String
        Public ParentHWnd As Integer
        Public IsAccessFlg As Boolean
    End Structure


    ''' <summary>
    ''' Hashes the UTF-8 bytes of ClientID with MD5 and formats the 16 bytes as 32 lowercase hex
    ''' digits: BitConverter gives pairs such as 3F-A0-..., which become 3fa0.... Equal client IDs
    ''' always give equal keys, so tokens saved in one run are found again in the next.
    ''' </summary>
    Public Function MakeClientIDKey(ByVal ClientID As String) As String

        Dim wkClientID As String = ClientID
        Dim wkClientIDkey As String
        Dim data As Byte() = System.Text.Encoding.UTF8.GetBytes(wkClientID)
        Dim md5CryptSrvc As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
        Dim result As Byte() = md5CryptSrvc.ComputeHash(data)
        md5CryptSrvc.Clear()
        wkClientIDkey = System.BitConverter.ToString(result).ToLower().Replace("-", "")

        Return wkClientIDkey

    End Function

    Public Sub InitLiveParam()

        LiveParam.ClientID = ""
        LiveParam.ClientSecret = ""
        LiveParam.RedirectURL = ""
        LiveParam.Scope = ""
        LiveParam.MailAddress = ""
        LiveParam.OAuthToken = ""
        LiveParam.AccessToken = ""
        LiveParam.RefreshToken = ""
        LiveParam.SaveTokenFlg = False
        LiveParam.ClientIDKey = ""
        LiveParam.ParentHWnd = 0
        LiveParam.IsAccessFlg = False
        pbolRunFlg = False

        With pclsNETHTTP
            .ProxyOpt = False
        End With
    End Sub

    ''' <summary>
    ''' Returns False at the first empty required field, leaving ErrorMessage set to the
    ''' parameter-missing text. With TokenCheckFlg, each token still empty in LiveParam is read from
    ''' the account subkey and decoded; a missing stored value fails the check with the token
    ''' message, while tokens already set are kept. ErrorMessage is cleared only on success.
    ''' </summary>
    Public Function CheckLiveParam(ByVal TokenCheckFlg As Boolean, ByRef ErrorMessage As String) As Boolean


        ErrorMessage = "認証用の基本パラメータの指定が不足しています。"

        'OAuth認証用基本パラメータのチェック
        If LiveParam.ClientID = "" Then Return False
        If LiveParam.ClientSecret = "" Then Return False
        If LiveParam.RedirectURL = "" Then Return False
        If LiveParam.Scope = "" Then Return False
        If LiveParam.MailAddress = "" Then Return False
        If LiveParam.ClientIDKey = "" Then Return False

        'ここからはトークン取得用関数でのみ有効
        'AccessToken用パラメーターが指定範囲外の場合、レジストリから取得する
        If TokenCheckFlg = True Then
            ErrorMessage = "OAuth認証用のパラメータが取得できていません。"
            Dim wkstrValue As String = ""

            With pclsREG
                .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                ' Same subkey layout that GetAccessToken and GetOAuthToken write to, so tokens
                ' saved with SaveTokenFlg are found here in a later run.
                .SubKey = REGSUBKEY_ACCOUNT & "\" & LiveParam.MailAddress & "\" & LiveParam.ClientIDKey
                If LiveParam.OAuthToken = "" Then
                    .GetValue("OAuthToken", "", wkstrValue)
                    If wkstrValue = "" Then Return False
                    LiveParam.OAuthToken = pclsSYS.ConvPassword2(wkstrValue, clsSystem.CPCM.DECODE)
                End If

                If LiveParam.AccessToken = "" Then
                    .GetValue("AccessToken", "", wkstrValue)
                    If wkstrValue = "" Then Return False
                    LiveParam.AccessToken = pclsSYS.ConvPassword2(wkstrValue, clsSystem.CPCM.DECODE)
                End If
                If LiveParam.RefreshToken = "" Then
                    .GetValue("RefreshToken", "", wkstrValue)
                    If wkstrValue = "" Then Return False
                    LiveParam.RefreshToken = pclsSYS.ConvPassword2(wkstrValue, clsSystem.CPCM.DECODE)
                End If
            End With
        End If

        ErrorMessage = ""
        Return True
    End Function


    ''' <summary>
    ''' Posts a form to the token endpoint and, on HTTP 200 with both tokens in the reply, replaces
    ''' LiveParam.AccessToken and RefreshToken. The first exchange needs LiveParam.OAuthToken from
    ''' GetOAuthToken or the registry; once both tokens exist, the refresh grant is sent instead.
    ''' </summary>
    Public Function GetAccessToken() As Boolean

        Dim strURL As String = ""
        Dim reqHTTP As HttpWebRequest
        Dim dicPostData As Dictionary(Of String, String)
        Dim bytPostData As Byte()
        Dim enc As Encoding
        Dim statusCode As HttpStatusCode

        strURL = OAUTH_URL & "token"

        dicPostData = New Dictionary(Of String, String)
        Dim strAccessToken As String = ""
        Dim strPostData As String

        '認証コード(access_code)からアクセストークンを取得
        reqHTTP = CType(WebRequest.Create(strURL), HttpWebRequest)
        '送信方法をPOST形式に指定
        reqHTTP.Method = "POST"
        ' Timeout is in milliseconds, so 360000 is six minutes.
        reqHTTP.Timeout = 360000
        reqHTTP.Headers.Add(HttpRequestHeader.Authorization, "Bearer " & LiveParam.AccessToken)
        'ContentTypeプロパティを設定
        reqHTTP.ContentType = "application/x-www-form-urlencoded"

        strPostData = "client_id=" & LiveParam.ClientID & "&redirect_uri=" & LiveParam.RedirectURL & "&code=" & LiveParam.OAuthToken & "&scope=" & LiveParam.Scope
        ' Grant choice: when both tokens are present, for example after CheckLiveParam(True)
        ' loaded them, refresh_token is sent; otherwise only the authorization code is exchanged.
        If (LiveParam.AccessToken <> "") And (LiveParam.RefreshToken <> "") Then
            strPostData = strPostData & "&grant_type=refresh_token&refresh_token=" & LiveParam.RefreshToken
        Else
            strPostData = strPostData & "&grant_type=authorization_code"
        End If

        enc = Encoding.UTF8
        bytPostData = enc.GetBytes(strPostData)

        'ContentLengthプロパティを設定
        reqHTTP.ContentLength = bytPostData.Length
        ' Only WebException is handled below; any other exception leaves this method.
        Try
            'データをPOST送信するためのStreamを取得
            Using stReqst As Stream = reqHTTP.GetRequestStream()
                '送信するデータを書き込む
                stReqst.Write(bytPostData, 0, bytPostData.Length)
            End Using

            'サーバーからの応答を受信するためのWebResponseオブジェクトを取得
            Using resHTTP As HttpWebResponse = CType(reqHTTP.GetResponse(), HttpWebResponse)
                ' statusCode is set only from a response; a network failure without one leaves it
                ' at its default of zero, which makes the OK check below fail.
                statusCode = resHTTP.StatusCode
                'データを受信するためのStreamを取得
                Using respS As Stream = resHTTP.GetResponseStream()
                    Using sr As New StreamReader(respS, Encoding.UTF8)
                        'データを読み取る
                        strAccessToken = sr.ReadToEnd()
                    End Using
                    '閉じる
                End Using
                '閉じる
            End Using
        Catch ex As Net.WebException

            'HTTPエラーの内容確認
            If ex.Status = WebExceptionStatus.ProtocolError Then
                'HTTPステータスを取得
                Dim errResp As HttpWebResponse = CType(ex.Response, HttpWebResponse)
                statusCode = errResp.StatusCode
            End If

            'HTTPエラーでもデータがある場合は取得しておく
            Try
                ' Reads an error body when there is one; a Nothing response or a read failure is
                ' swallowed, and the status check below still decides the result.
                Using resHTTP As HttpWebResponse = CType(ex.Response, HttpWebResponse)
                    Using respS As Stream = resHTTP.GetResponseStream()
                        Using sr As New StreamReader(respS, Encoding.UTF8)
                            'データを読み取る
                            strAccessToken = sr.ReadToEnd()
                        End Using
                        '閉じる
                    End Using
                    '閉じる
                End Using
            Catch eex As Exception
                'エラー内容を確認して処理を分岐させる場合は、ここでチェックする.
            End Try
        End Try

        '取得データ処理
        '成功した場合 = 200
        '失敗した場合 = 400 or 401(expired_token)
        If statusCode <> HttpStatusCode.OK Then Return False

        ' Old tokens are cleared before parsing, so a 200 reply that lacks a token leaves
        ' LiveParam with empty tokens rather than the previous ones.
        LiveParam.AccessToken = ""
        LiveParam.RefreshToken = ""

        Try

            Dim jsonRes As JObject = CType(JsonConvert.DeserializeObject(strAccessToken), JObject)
            ' A missing key yields Nothing, which VB string comparison treats as equal to "", so
            ' the check below catches it.
            LiveParam.AccessToken = CType(jsonRes("access_token"), String)
            LiveParam.RefreshToken = CType(jsonRes("refresh_token"), String)
        Catch ex As Exception

        End Try

        ' Also reached when the body is not a JSON object, because the parse exception above is
        ' swallowed.
        If (LiveParam.AccessToken = "") Or (LiveParam.RefreshToken = "") Then Return False

        'レジストリに保存しない場合はここで終了
        If LiveParam.SaveTokenFlg = True Then
            'レジストリへの書き込みがある場合はアカウント＞ClientIDKeyのフォルダを新規追加してから書き込む
            With pclsREG
                .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                .SubKey = REGSUBKEY_ACCOUNT & "\" & LiveParam.MailAddress & "\" & LiveParam.ClientIDKey
                ' Tokens are stored only in the ConvPassword2 ENCODE form; CheckLiveParam reverses
                ' it with DECODE.
                .SetValue("AccessToken", pclsSYS.ConvPassword2(LiveParam.AccessToken, clsSystem.CPCM.ENCODE))
                .SetValue("RefreshToken", pclsSYS.ConvPassword2(LiveParam.RefreshToken, clsSystem.CPCM.ENCODE))
            End With
        End If
        Return True
    End Function

    ''' <summary>
    ''' Makes the browser emulation value for the process named in strProsess, under the current
    ''' user's FeatureControl key, at least 11000. Values already 11000 or higher are left
    ''' untouched, and a value read as 0 because none is stored gets set.
    ''' </summary>
    Public Sub CheckIEEmulation()

        Dim intValue As Integer = 0
        Dim strProsess As String = "hidemaru.exe"

        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "SOFTWARE\Microsoft\Internet Explorer\MAIN\FeatureControl\FEATURE_BROWSER_EMULATION"
            .GetValue(strProsess, 0, intValue)
            If intValue < 11000 Then
                .SetValue(strProsess, 11000)
            End If
        End With

    End Sub

    ''' <summary>
    ''' Starts a fresh sign-in: clears the three tokens in LiveParam and, unless pbolDropboxAuth is
    ''' set, their stored copies, then shows OAuthWin modally. If LiveParam.OAuthToken is still
    ''' empty afterwards, OAuthManual is shown with the authorize URL, and its AccessCode is used
    ''' instead. Returns False only when no code was obtained outside the pbolDropboxAuth path.
    ''' </summary>
    Function GetOAuthToken() As Boolean

        Dim frmOAuthManual As OAuthManual
        Dim uniOAuthURL As Uri

        'ここでWindows表示されれば、既存のAccess Token、Refresh TokenからOK

        LiveParam.OAuthToken = ""
        LiveParam.AccessToken = ""
        LiveParam.RefreshToken = ""

        If pbolDropboxAuth = False Then
            With pclsREG
                .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                .SubKey = REGSUBKEY_ACCOUNT & "\" & LiveParam.MailAddress & "\" & LiveParam.ClientIDKey
                .DeleteKey("OAuthToken")
                .DeleteKey("AccessToken")
                .DeleteKey("RefreshToken")
            End With
        End If

        ' Runs before the OAuthWin instance is created, so the emulation setting is already in
        ' place when that window is shown.
        CheckIEEmulation()

        pfrmOAuthWin = Nothing
        pfrmOAuthWin = New OAuthWin

        With pfrmOAuthWin
            .Width = 800
            .Height = 600
            .ShowDialog()
        End With

        If pbolDropboxAuth = False Then
            If LiveParam.OAuthToken = "" Then
                'ここから手入力画面
                frmOAuthManual = New OAuthManual
                ' Query values are joined exactly as given, so ClientID, Scope, RedirectURL and
                ' MailAddress must already be in URL-safe form.
                uniOAuthURL = New Uri(OAUTH_URL & "authorize?client_id=" & LiveParam.ClientID & "&scope=" & LiveParam.Scope & _
                            "&response_type=code&redirect_uri=" & LiveParam.RedirectURL & _
                            "&login_hint=" & LiveParam.MailAddress)
                frmOAuthManual.AuthorizationURL = uniOAuthURL
                frmOAuthManual.ShowDialog()
                LiveParam.OAuthToken = frmOAuthManual.AccessCode
                frmOAuthManual = Nothing
            End If

            If LiveParam.OAuthToken = "" Then Return False


            'レジストリに保存しない場合はここで終了
            If LiveParam.SaveTokenFlg = True Then
                'レジストリへの書き込みがある場合はアカウント＞ClientIDKeyのフォルダを新規追加してから書き込む
                With pclsREG
                    .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                    .SubKey = REGSUBKEY_ACCOUNT & "\" & LiveParam.MailAddress & "\" & LiveParam.ClientIDKey
                    ' Only the code is stored here; the access and refresh tokens are written
                    ' later by GetAccessToken.
                    .SetValue("OAuthToken", pclsSYS.ConvPassword2(LiveParam.OAuthToken, clsSystem.CPCM.ENCODE))
                End With
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Flattens the reply with ConvJSONText, then splits it by its shape. A reply starting with
    ''' data:[ becomes one entry per item, keyed data0, data1 and so on. A reply starting with [
    ''' gives an empty dictionary, and both of these set MultiFlg True. Otherwise the top-level
    ''' key:value pairs are taken in order and MultiFlg is False.
    ''' </summary>
    Public Function SetJSONParam(ByVal JSON As String, ByRef MultiFlg As Boolean) As Dictionary(Of String, String)

        Dim strSrcText As String = ConvJSONText(JSON)
        Dim dicJSON As New Dictionary(Of String, String)
        Dim intPos1 As Integer
        Dim intPos2 As Integer
        Dim strKey As String = ""
        Dim strValue As String = ""
        Dim aryData As String()

        intPos1 = 0
        intPos2 = 0

        '最優先はdata:[{}]の繰り返し形式用
        If "data:[" = Mid(strSrcText, 1, 6) Then
            strSrcText = Mid(strSrcText, 7)
            strSrcText = Trim(Mid(strSrcText, 1, Len(strSrcText) - 1))
            '1件区切りだけで行分割
            aryData = Split(strSrcText, ("},{id:"))
            For intPos1 = 0 To aryData.Length - 1
                If intPos1 < aryData.Length - 1 Then
                    aryData(intPos1) = aryData(intPos1) & "}"
                End If
                If intPos1 > 0 Then
                    aryData(intPos1) = "{id:" & aryData(intPos1)
                End If

            Next
            For intPos1 = 0 To aryData.Length - 1
                dicJSON.Add("data" & intPos1, aryData(intPos1))
            Next

            MultiFlg = True
            Return dicJSON
        End If

        '二番目はValueなしの配列式{[]},{[]}...,{[]}
        If "[" = Mid(strSrcText, 1, 1) Then
            MultiFlg = True
            Return dicJSON
        End If

        ' Each pass takes the text before the first colon as the key. A value starting with { or [
        ' runs through the next }, or ], and keeps its closing bracket; any other value stops at
        ' the next comma. Example: id:a,folder:{c:2},x:1 gives id=a, folder={c:2} and x=1. A
        ' repeated key makes Dictionary.Add throw.
        Do
            'キー=Valueの区間を切り出し
            intPos1 = InStr(1, strSrcText, ":", vbTextCompare)
            'データがある場合は処理開始
            If intPos1 <> 0 Then
                'キー=データの1行を取り出す
                If "{" = Mid(strSrcText, intPos1 + 1, 1) Then
                    strKey = Mid(strSrcText, 1, intPos1 - 1)
                    strSrcText = Mid(strSrcText, intPos1 + 1)
                    intPos2 = InStr(1, strSrcText, "},", vbTextCompare)
                    If intPos2 = 0 Then
                        strValue = strSrcText
                        strSrcText = ""
                    Else
                        strValue = Mid(strSrcText, 1, intPos2)
                        strSrcText = Mid(strSrcText, intPos2 + 2)
                    End If
                ElseIf "[" = Mid(strSrcText, intPos1 + 1, 1) Then
                    strKey = Mid(strSrcText, 1, intPos1 - 1)
                    strSrcText = Mid(strSrcText, intPos1 + 1)
                    intPos2 = InStr(1, strSrcText, "],", vbTextCompare)
                    If intPos2 = 0 Then
                        strValue = strSrcText
                        strSrcText = ""
                    Else
                        strValue = Mid(strSrcText, 1, intPos2)
                        strSrcText = Mid(strSrcText, intPos2 + 2)
                    End If
                Else
                    strKey = Mid(strSrcText, 1, intPos1 - 1)
                    strSrcText = Mid(strSrcText, intPos1 + 1)
                    intPos2 = InStr(1, strSrcText, ",", vbTextCompare)
                    If intPos2 = 0 Then
                        strValue = strSrcText
                        strSrcText = ""
                    Else
                        strValue = Mid(strSrcText, 1, intPos2 - 1)
                        strSrcText = Mid(strSrcText, intPos2 + 1)
                    End If
                End If

                If strKey = "name" Then
                    ' Name values are turned back from the escaped form, so the caller sees the
                    ' original braces, brackets and commas.
                    dicJSON.Add(strKey, ConvJSONName(strValue, 1))
                Else
                    dicJSON.Add(strKey, strValue)
                End If

                'データがもうない場合は終了
                If strSrcText = "" Then
                    Exit Do
                End If
            Else
                ' No colon remains, so any leftover text without a key is dropped.
                Exit Do
            End If
        Loop

        MultiFlg = False
        Return dicJSON

    End Function

    ''' <summary>
    ''' Turns raw JSON into the compact, quote-free text that SetJSONParam parses. Every quoted
    ''' value after "name": first goes through ConvJSONName mode 0. Then CRs, the outer braces,
    ''' spaces before quotes and braces, spaces after colons and finally all double quotes are
    ''' removed. Example: {"id": "a", "name": "x,y"} becomes id:a,name:x then ESC4 then y.
    ''' </summary>
    Private Function ConvJSONText(ByVal OrgJSON As String) As String

        Dim strJSON As String = OrgJSON
        Dim intPos1 As Integer = 0
        Dim wkStr As String

        If strJSON = "" Then Return ""

        wkStr = ""
        Do
            intPos1 = InStr(1, strJSON, """name"": ", vbTextCompare)
            If intPos1 = 0 Then
                wkStr = wkStr + strJSON
                strJSON = wkStr
                Exit Do
            End If
            wkStr = wkStr & Mid(strJSON, 1, intPos1 + """name"": ".Length - 1)
            strJSON = Mid(strJSON, intPos1 + """name"": ".Length)
            ' Searching from position 2 skips the opening quote. A result of 2 means an empty
            ' name, which is left in place and copied unchanged by the next pass.
            intPos1 = InStr(2, strJSON, """", vbTextCompare)
            If intPos1 <> 2 Then
                ' Takes the name together with both its quotes, so the escaped text keeps its
                ' quotes until the final quote removal.
                Dim wkstrConv As String = Mid(strJSON, 1, intPos1)
                strJSON = Mid(strJSON, intPos1 + 1)
                wkStr = wkStr & ConvJSONName(wkstrConv, 0)
            End If
        Loop

        strJSON = Trim(strJSON.Replace(vbCr, ""))
        If "{" = Mid(strJSON, 1, 1) Then
            strJSON = Trim(Mid(strJSON, 2))
        End If
        If "}" = Mid(strJSON, Len(strJSON), 1) Then
            strJSON = Trim(Mid(strJSON, 1, Len(strJSON) - 1))
        End If


        ' Repeated until none remain, because one Replace pass still leaves a space when several
        ' spaces come before the character.
        Do Until (-1 = strJSON.IndexOf(" """))
            strJSON = strJSON.Replace(" """, """")
        Loop


        Do Until (-1 = strJSON.IndexOf(" {"))
            strJSON = strJSON.Replace(" {", "{")
        Loop

        Do Until (-1 = strJSON.IndexOf(" }"))
            strJSON = strJSON.Replace(" }", "}")
        Loop

        Do Until (-1 = strJSON.IndexOf(": "))
            strJSON = strJSON.Replace(": ", ":")
        Loop

        ' Quotes are removed last because the spacing rules above match on them; after this, keys
        ' and values are bare text.
        strJSON = strJSON.Replace("""", "")
        Return strJSON

    End Function

    ''' <summary>
    ''' Mode 0 maps {, }, [, ] and the comma to ESC0 through ESC4, and mode 1 maps them back. A
    ''' round trip returns the input when it held none of those control characters, and any other
    ''' mode returns the text unchanged.
    ''' </summary>
    Public Function ConvJSONName(ByVal NameString As String, ByVal CmdMode As Integer) As String

        Dim wkstrConv As String = NameString

        Select Case CmdMode
            Case 0
                'JSON書式用文字列を特殊文字に変換
                wkstrConv = wkstrConv.Replace(STR0, ESC0)
                wkstrConv = wkstrConv.Replace(STR1, ESC1)
                wkstrConv = wkstrConv.Replace(STR2, ESC2)
                wkstrConv = wkstrConv.Replace(STR3, ESC3)
                wkstrConv = wkstrConv.Replace(STR4, ESC4)

            Case 1
                '特殊文字をJSON書式用文字列に変換
                wkstrConv = wkstrConv.Replace(ESC0, STR0)
                wkstrConv = wkstrConv.Replace(ESC1, STR1)
                wkstrConv = wkstrConv.Replace(ESC2, STR2)
                wkstrConv = wkstrConv.Replace(ESC3, STR3)
                wkstrConv = wkstrConv.Replace(ESC4, STR4)
        End Select

        Return wkstrConv

    End Function

End Module
End Namespace
