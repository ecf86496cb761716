' Wraps a OneDrive account, reached through Microsoft Graph, as a COM-visible object that lists,
' uploads, downloads, renames, deletes and shares files and folders addressed by slash paths.
' Every public operation first passes IsAccess, which checks the configuration, obtains or
' refreshes tokens and resolves the drive root ID. Paths are turned into Graph item IDs through a
' per-account registry cache (GetFDIC, SaveFDIC, DeleteFDIC). FolderExists and FileExists fill
' that cache by listing parent folders with GetFiles, which also replaces the arrays behind
' FileList and FolderList. Raw HTTP goes through the V450 helpers, which report any WebException
' as status 0, and errors surface through ErrorMessage and an optional size-capped log file.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.IO
Imports System.Text
Imports System.Net


Namespace pelnevex

''' <summary>
''' The three GUIDs fix the class, interface and event identities seen by COM clients. They must
''' stay equal to the ClassId, InterfaceId and EventsId constants below, and changing any of them
''' breaks clients registered against the old values.
''' </summary>
<ComClass("580586b8-5529-445b-a266-3593201cd91a", "a7ee78ef-b4b3-4567-bd87-2fb848217980", "76edefc2-595b-436b-a1dc-ccb43c04f16b")>
Public Class SkyDrive
    Public Const ClassId As String = "580586b8-5529-445b-a266-3593201cd91a"
    Public Const InterfaceId As String = "a7ee78ef-b4b3-4567-bd87-2fb848217980"
    Public Const EventsId As String = "76edefc2-595b-436b-a1dc-ccb43c04f16b"

    ''' <summary>
    ''' Drive root item ID, either last resolved by GetRootID or read from its registry cache;
    ''' IsAccess fails whenever it ends up empty.
    ''' </summary>
    Private mstrRootID As String = ""
    ''' <summary>
    ''' Current folder in normalized form, starting and ending with "/" once set through
    ''' CurrentFolder and empty until then. RefreshList works on this value.
    ''' </summary>
    Private mstrCurrentFolder As String = ""
    ''' <summary>
    ''' Parent of the current folder, derived in the CurrentFolder setter; it is "/" both for the
    ''' root and for first-level folders.
    ''' </summary>
    Private mstrParentFolder As String = ""
    ''' <summary>
    ''' Folder entries of the most recent GetFiles listing. Every GetFiles call that receives a 200
    ''' reply resets it before refilling, including the calls made inside FolderExists and
    ''' FileExists, so it is not tied to CurrentFolder.
    ''' </summary>
    Private marrSDDI() As SkyDriveFolderItem
    ''' <summary>
    ''' File entries from the same listing as marrSDDI, grown one slot at a time with ReDim
    ''' Preserve. It stays Nothing when the listed folder holds no files.
    ''' </summary>
    Private marrSDFI() As SkyDriveFileItem
    ''' <summary>
    ''' Minutes a cached root ID stays valid in GetRootID before Graph is asked again.
    ''' </summary>
    Private mintRootIDSafeTime As Integer = 20
    ''' <summary>
    ''' Minutes a path-to-ID cache entry stays valid in GetFDIC. DateDiff counts minute boundaries
    ''' crossed, so with 1 only an entry stamped in the current clock minute is trusted.
    ''' </summary>
    Private mintEtcIDSafeTime As Integer = 1
    Private mstrErrorLogFileName As String = ""
    Private mstrDefErrorLogFileName As String = ""
    ''' <summary>
    ''' Logging is off by default; PutErrorLog writes nothing until OutputLog is set True.
    ''' </summary>
    Private mbolOutputLogFlg As Boolean = False
    ''' <summary>
    ''' TickCount at the last access-token fetch made by IsAccess. The value 0 is reserved to mean
    ''' no fetch has happened yet, which is why IsAccess bumps a zero reading to 1.
    ''' </summary>
    Private tickAccessTokenRetrieved As Integer = 0
    ''' <summary>
    ''' Mail address the current access token was fetched for; if LiveParam.MailAddress differs from
    ''' it, IsAccess fetches a new token.
    ''' </summary>
    Private strMailAddressTokenRetrieved As String = ""

    ''' <summary>
    ''' Builds the default log path under the user's application-data folder, creating the folder if
    ''' needed. A copy is kept so that the ErrorLogFileName setter can fall back to it when given an
    ''' empty string.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'ログファイルの既定の出力先
        mstrErrorLogFileName = pclsSYS.GetSpecialFolder(clsSystem.GSF.ApplicationData, True) & "\Evdeza\pelnevex"
        If Not pclsFS.CheckFolder(mstrErrorLogFileName) Then
            pclsFS.CreateFolder(mstrErrorLogFileName)
        End If
        mstrErrorLogFileName &= "\pelnevex.err"
        mstrDefErrorLogFileName = mstrErrorLogFileName
    End Sub

    ''' <summary>
    ''' Sharing level of an item. GetFiles maps the Graph shared.scope values user, organization and
    ''' anonymous onto these members, and an unshared item or an unknown scope stays JustMeMode.
    ''' </summary>
    Public Enum SDSHAREMODE
        JustMeMode    'OneDriveのルート直下(自分のみ)
        SharedMode    '任意の組織(社内)共有
        PublicMode    '外部への公開
    End Enum

    ''' <summary>SkyDriveフォルダアイテム</summary>
    Public Structure SkyDriveFolderItem
        Public Name As String                   '//フォルダ名
        Public FullName As String               '//フォルダフルパス
        Public ID As String                     '//フォルダID
        Public LastDate As DateTime             '//更新日付
        Public ShareMode As SDSHAREMODE         '//共有設定
    End Structure

    ''' <summary>SkyDriveファイルアイテム</summary>
    Public Structure SkyDriveFileItem
        Public Name As String                   '//ファイル名
        Public FullName As String               '//ファイルフルパス
        Public ID As String                     '//ファイルID
        Public Size As Long                     '//ファイル長
        Public LastDate As DateTime             '//更新日付
        Public ShareMode As SDSHAREMODE         '//共有設定
    End Structure

    ''' <summary>現在のトークンをレジストリに保存</summary>
    Public Sub SaveNowToken(ByVal ClientID As String, ByVal MailAddress As String)
        Dim clsREG As clsRegistory

        ' Tokens are written only for the account and client currently configured in LiveParam. A
        ' call that names another mail address or client ID returns without touching the registry.
        If LiveParam.MailAddress <> MailAddress Then
            Return
        End If

        If LiveParam.ClientID <> ClientID Then
            Return
        End If

        ' pclsREG is a shared helper, so its hive and subkey are set right before use. Tokens go
        ' under the same per-account client key that GetRootID uses and that holds the FDIC cache.
        clsREG = pclsREG
        clsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        With LiveParam
            clsREG.SubKey = "Software\Evdeza\PelneVex\Account\" & .MailAddress _
                & "\" & LiveParam.ClientIDKey
            If LiveParam.OAuthToken <> "" Then
                clsREG.SetValue("OAuthToken", pclsSYS.ConvPassword2(.OAuthToken, clsSystem.CPCM.ENCODE))
            End If

            '取得したトークンをレジストリに記録
            If LiveParam.AccessToken <> "" And LiveParam.RefreshToken <> "" Then
                ' The access token and refresh token are written as a pair, and only when both are
                ' non-empty. A half-filled LiveParam therefore never replaces a stored pair with
                ' just one of them.
                clsREG.SetValue("AccessToken", pclsSYS.ConvPassword2(.AccessToken, clsSystem.CPCM.ENCODE))
                clsREG.SetValue("RefreshToken", pclsSYS.ConvPassword2(.RefreshToken, clsSystem.CPCM.ENCODE))
            End If
        End With

        'リソースの解放
        clsREG = Nothing
    End Sub

    ''' <summary>レジストリのフォルダIDキャッシュをクリア</summary>
    ''' <param name="TargetPath">クリア対象のパス（SkyDrive上）</param>
    Private Sub ClearFDIC(ByVal TargetPath As String)

        PutErrorLog("SK:ClearFDIC(" & TargetPath & ")")

        Dim clsREG As clsRegistory
        Dim arrKeys() As String
        Dim lngKeys As Integer
        Dim i As Integer
        Dim strEncode As String
        Dim bytConv() As Byte

        ' Clearing "/" removes the whole FDIC subkey in one step instead of matching every entry
        ' by prefix.
        If TargetPath = "/" Then

            '全てクリア
            clsREG = pclsREG
            clsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            With LiveParam
                clsREG.SubKey = "Software\Evdeza\PelneVex\Account\" & .MailAddress _
                    & "\" & LiveParam.ClientIDKey
                clsREG.DeleteSubKey("FDIC")
            End With

            'リソースの解放
            clsREG = Nothing
            Return
        End If

        arrKeys = Nothing
        clsREG = pclsREG
        clsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER

        '一旦FDICノードを全て取得
        With LiveParam
            clsREG.SubKey = "Software\Evdeza\PelneVex\Account\" & .MailAddress _
                & "\" & LiveParam.ClientIDKey & "\FDIC"
            ' Getkeys fills arrKeys with the cached value names and returns their count, so the
            ' loop below runs zero times on an empty cache.
            lngKeys = clsREG.Getkeys(arrKeys)
        End With

        For i = 0 To lngKeys - 1
            bytConv = pclsSYS.Base64Decode(arrKeys(i))
            strEncode = Encoding.GetEncoding(65001).GetString(bytConv)

            ' Each name is decoded from Base64 back to the lowercase UTF-8 path it was stored
            ' under, then compared with the target as a prefix: "/a/" removes "/a/" and "/a/b.txt"
            ' but not "/ab/". An empty TargetPath matches every entry, because both sides of the
            ' comparison are then empty.
            If LCase(TargetPath) = Mid$(strEncode, 1, Len(TargetPath)) Then

                'FDIC キー削除
                clsREG.DeleteKey(arrKeys(i))

            End If
        Next

        'リソースの解放
        clsREG = Nothing
    End Sub

    ''' <summary>ファイルシェア解除</summary>
    ''' <param name="FileName">共有解除するファイル名</param>
    ''' <remarks>
    ''' <para>サブフォルダ内にあるファイルについては、「/」区切りで指定。</para>
    ''' </remarks>
    Public Function DeleteShare(ByVal FileName As String) As Boolean

        Dim lngStartTime As Integer = System.Environment.TickCount     '処理時間計測用
        Dim dictReq As Dictionary(Of String, String)
        Dim strFileID As String = ""    '//ファイルID
        Dim strURL As String
        Dim stcCode As HttpStatusCode
        Dim strJSON_Set As String
        Dim strPutResult As String

        PutErrorLog("SK:DeleteShare1(" & FileName & "):" &
                    (System.Environment.TickCount - lngStartTime))

        mstrErrorMessage = ""

        ' IsAccess(True) may show the registration prompt and fetch tokens; when it returns False,
        ' its own ErrorMessage is left in place.
        If IsAccess(True) = False Then
            Return False
        End If

        PutErrorLog("SK:DeleteShare2:" & (System.Environment.TickCount - lngStartTime))

        If FileName = "" Then
            mstrErrorMessage = "パラメータの指定がおかしいです。"
            Return False
        End If

        ' A missing leading "/" is added, so "x.txt" and "/x.txt" name the same file. A trailing
        ' "/" marks a folder and is refused.
        If "/" <> Mid(FileName, 1, 1) Then
            FileName = "/" & FileName
        End If

        If "/" = Mid(FileName, Len(FileName), 1) Then
            mstrErrorMessage = "ファイル名が指定されていません。"
            Return False
        End If

        PutErrorLog("SK:DeleteShare3:" & (System.Environment.TickCount - lngStartTime))

        ' FileExists resolves the path to a Graph item ID through the cache, listing the parent
        ' folder first when the cache has no entry.
        If FileExists(FileName, strFileID) = False Then
            mstrErrorMessage = "指定ファイルが見つかりません。"
            Return False
        End If

        PutErrorLog("SK:DeleteShare4:" & (System.Environment.TickCount - lngStartTime))

        strURL = LIVEAPIURL & strFileID
        dictReq = New Dictionary(Of String, String)
        dictReq.Add("access_token", LiveParam.AccessToken)
        strJSON_Set = ""

        strJSON_Set = "{" & vbCrLf
        strJSON_Set &= """shared_with"": {""access"": ""Just me""}" & vbCrLf
        strJSON_Set &= "}" & vbCrLf

        strPutResult = ""
        ' This request goes through pclsNETHTTP.PutContent, with the token handed over in dictReq
        ' under access_token, instead of through the V450 helpers. The body sets shared_with
        ' access to "Just me", and both 200 and 204 count as success.
        stcCode = pclsNETHTTP.PutContent(New Uri(strURL), dictReq, strPutResult, strJSON_Set, Nothing)

        PutErrorLog("SK:DeleteShare5:" & (System.Environment.TickCount - lngStartTime))

        Select Case stcCode
            Case HttpStatusCode.OK,
                HttpStatusCode.NoContent
                '「No Content 204」が正常終了コード
            Case Else
                mstrErrorMessage = "指定ファイルの共有を削除できませんでした。"
                Return False
        End Select

        PutErrorLog("SK:DeleteShare6:" & (System.Environment.TickCount - lngStartTime))

        Return True

    End Function

    ''' <summary>ログアウトするで～</summary>
    Public Sub LogOut()

        Dim lngStartTime As Integer = System.Environment.TickCount     '処理時間計測用
        Dim dictReq As Dictionary(Of String, String)
        Dim strResult As String
        Dim stcCode As HttpStatusCode
        Dim strURL As String

        PutErrorLog("SK:LogOut1:" & (System.Environment.TickCount - lngStartTime))

        strResult = ""
        ' The sign-out URL carries the client ID and redirect URL as query parameters. The
        ' response body is read but not used, and no stored token or cache entry is cleared here.
        strURL = OAUTH_LOGOUTURL & "?client_id=" &
            LiveParam.ClientID & "&redirect_uri=" & LiveParam.RedirectURL
        dictReq = New Dictionary(Of String, String)
        stcCode = pclsNETHTTP.GetContent(New Uri(strURL), dictReq, strResult, "", Nothing)

        PutErrorLog("SK:LogOut2:" & (System.Environment.TickCount - lngStartTime))

        If stcCode <> HttpStatusCode.OK Then
            Return
        End If

    End Sub

    ''' <summary>指定ファイルの転送リンクURLを返す</summary>
    ''' <param name="TargetName">転送リンク取得対象のファイルパス ("/"始まり)</param>
    ''' <returns>正常終了:転送可能なURL / 異常終了:空文字</returns>
    Public Function GetLinkURL(ByVal TargetName As String, Optional ScopeFlg As Integer = 0) As String

        Dim stcCode As HttpStatusCode
        Dim strFileID As String = ""            '//ファイルID
        Dim strTarget As String                 '//取得対象
        Dim lngStartTime As Integer = System.Environment.TickCount     '処理時間計測用
        Dim strURL As String
        Dim strJSON_Set As String
        Dim strPostResult As String

        PutErrorLog("SK:GetLinkURL1(" & TargetName & "):" &
                    (System.Environment.TickCount - lngStartTime))

        strTarget = TargetName

        ' An empty path returns Nothing, while an unresolvable path or a failed request returns
        ' "". VB's = "" comparison treats Nothing as equal to an empty string, so callers
        ' comparing with "" see both results alike.
        If strTarget = "" Then
            Return Nothing
        End If

        If "/" <> Mid(strTarget, 1, 1) Then
            strTarget = "/" & strTarget
        End If

        '最後が「/」なら、フォルダ情報を取得
        '取得できない場合は「NO IDかぁ？」って感じ
        If "/" = Mid(strTarget, Len(strTarget), 1) Then
            ' A trailing "/" selects folder lookup: "/docs/" links the folder, and "/docs" looks
            ' for a file of that name. FolderExists and FileExists call IsAccess(False), so no
            ' registration prompt appears here even without tokens.
            If Not FolderExists(strTarget, strFileID) Then
                Return ""
            End If
        Else
            If Not FileExists(strTarget, strFileID) Then
                Return ""
            End If
        End If

        PutErrorLog("SK:GetLinkURL2:" & (System.Environment.TickCount - lngStartTime))

        'サーバーデータを取得
        strPostResult = ""
        strURL = LIVEAPIURL & "/me/drive/items/" & strFileID & "/createLink"

        ' ScopeFlg 0, the default, asks for a read-only link that anyone can open; any other value
        ' asks for an editable link limited to the user's organization. Both 200 and 201 are
        ' accepted below.
        If ScopeFlg = 0 Then
            strJSON_Set = "{""type"":""view"",""scope"":""anonymous""}"
        Else
            strJSON_Set = "{""type"":""edit"",""scope"":""organization""}"
        End If

        stcCode = PostV450(strURL, strPostResult, strJSON_Set)

        PutErrorLog("SK:GetLinkURL3:" & (System.Environment.TickCount - lngStartTime))

        '成功ではない場合
        If (stcCode <> HttpStatusCode.OK) And (stcCode <> HttpStatusCode.Created) Then
            Return ""
        End If

        'とれてない場合
        If strPostResult = "" Then
            Return Nothing
        End If

        Dim jsn_obj As JObject

        Try
            ' The URL is read from link.webUrl in the reply. A reply without that field, or text
            ' that does not parse as a JSON object, falls through to the empty-string return.
            jsn_obj = JsonConvert.DeserializeObject(strPostResult)
            Dim link_obj As JObject
            Dim jsn_item As String
            link_obj = jsn_obj("link")

            If (link_obj IsNot Nothing) Then
                jsn_item = link_obj("webUrl")
                If (jsn_item IsNot Nothing) Then
                    PutErrorLog("SK:GetFileLinkURL WebLink= " & jsn_item)
                    Return jsn_item
                End If
            End If

        Catch ex As Exception
            PutErrorLog("SK:GetFileLinkURL: Exception " & ex.Message())
        End Try

        Return ""
    End Function

    ''' <summary>指定ファイルのファイル情報を返す</summary>
    ''' <param name="FileName">ファイル情報を返す対象のファイルパス("/"始まり)</param>
    Private Function GetFilePro(ByVal FileName As String) As SkyDriveFileItem
        ' Returning Nothing from a function typed as a structure yields a default
        ' SkyDriveFileItem. Every failure path here therefore gives Size 0 with Nothing strings,
        ' and GetFileLen passes that on as a length of 0.
        Dim stcCode As HttpStatusCode
        Dim strFileID As String = ""    '//ファイルID
        Dim strTarget As String         '//取得対象ファイルパス
        Dim sfiResult As SkyDriveFileItem
        Dim lngStartTime As Integer = System.Environment.TickCount     '処理時間計測用
        Dim strURL As String
        Dim strGetResult As String

        PutErrorLog("SK:GetFilePro1(" & FileName & "):" &
                    (System.Environment.TickCount - lngStartTime))

        strTarget = FileName

        If strTarget = "" Then
            Return Nothing
        End If

        If Not FileExists(strTarget, strFileID) Then
            Return Nothing
        End If

        PutErrorLog("SK:GetFilePro2:" & (System.Environment.TickCount - lngStartTime))

        'サーバーデータを取得
        strGetResult = ""
        ' Fetches the item's metadata by its ID; only the name and the size are taken from the
        ' reply.
        strURL = LIVEAPIURL & "me/drive/items/" & strFileID

        stcCode = GetContentV450(strURL, strGetResult)

        PutErrorLog("SK:GetFilePro3:" & (System.Environment.TickCount - lngStartTime))

        '成功ではない場合
        If stcCode <> HttpStatusCode.OK Then
            Return Nothing
        End If

        'とれてない場合
        If strGetResult = "" Then
            Return Nothing
        End If

        sfiResult = New SkyDriveFileItem
        Dim jsn_obj As JObject

        Try
            jsn_obj = JsonConvert.DeserializeObject(strGetResult)
            sfiResult.Name = jsn_obj("name")
            sfiResult.Size = jsn_obj("size")            'Sizeは数値が返ってくる
            sfiResult.FullName = FileName

        Catch ex As Exception
            PutErrorLog("SK:GetFilePro: Exception " & ex.Message())
            Return Nothing
        End Try

        Return sfiResult
    End Function

    ''' <summary>スカイドライブ上のファイルを削除</summary>
    ''' <param name="FileName">スカイドライブ上の削除したいファイル名</param>
    ''' <returns>
    ''' <para>正常終了:True / 異常終了:False</para>
    ''' </returns>
    Public Function DeleteFile(ByVal FileName As String) As Boolean

        Dim strFileID As String = ""    '//ファイルID
        Dim strURL As String
        Dim stcCode As HttpStatusCode
        Dim lngStartTime As Integer = System.Environment.TickCount     '処理時間計測用

        PutErrorLog("SK:DeleteFile1(" & FileName & "):" &
            (System.Environment.TickCount - lngStartTime))

        mstrErrorMessage = ""

        If IsAccess(True) = False Then
            Return False
        End If

        PutErrorLog("SK:DeleteFile2:" & (System.Environment.TickCount - lngStartTime))

        If FileName = "" Then
            mstrErrorMessage = "対象となるファイル名が指定されていません。"
            Return False
        End If

        If "/" <> Mid(FileName, 1, 1) Then
            FileName = "/" & FileName
        End If

        If "/" = Mid(FileName, Len(FileName), 1) Then
            mstrErrorMessage = "対象となるファイル名が指定されていません。"
            Return False
        End If

        If FileExists(FileName, strFileID) = False Then
            mstrErrorMessage = "指定ファイルが見つかりません。"
            Return False
        End If

        PutErrorLog("SK:DeleteFile3:" & (System.Environment.TickCount - lngStartTime))

        'ファイルID を要求
        strURL = LIVEAPIURL & "/me/drive/items/" & strFileID
        stcCode = 0
        ' The DELETE is built here instead of through DeleteV450 but behaves the same way: a
        ' Bearer token header, a 360000 ms (six-minute) timeout, and any WebException, including
        ' an HTTP error status, reported as code 0.
        Dim request As HttpWebRequest = CType(WebRequest.Create(strURL), HttpWebRequest)
        request.Method = "DELETE"
        request.Timeout = 360000 'タイムアウト値を設定
        request.Headers.Add(HttpRequestHeader.Authorization, "Bearer " & LiveParam.AccessToken)

        Try
            Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
                stcCode = response.StatusCode
            End Using
        Catch ex As WebException
            stcCode = 0
        End Try

        PutErrorLog("SK:DeleteFile4:" & (System.Environment.TickCount - lngStartTime))

        Select Case stcCode
            Case HttpStatusCode.OK, HttpStatusCode.NoContent
                ' Only the file's own cache entry is dropped (FolderFlg False); entries for other
                ' paths are left untouched.
                DeleteFDIC(FileName, False)
                Return True
            Case Else
                mstrErrorMessage = "指定ファイルが削除できませんでした。"
                Return False
        End Select

    End Function

    ''' <summary>ファイルが存在するか返す</summary>
    ''' <param name="FileName">存在確認したいファイル名</param>
    ''' <returns>
    ''' <para>FileID = ファイルID</para>
    ''' <para>ファイルが存在する場合True、存在しない場合False</para>
    ''' </returns>
    Public Function FileExists(ByVal FileName As String, ByRef FileID As String) As Boolean

        Dim strFileName As String
        Dim strPath As String
        Dim strFID As String
        Dim strFolName As String
        Dim intP As Integer
        Dim lngStartTime As Integer = System.Environment.TickCount     '処理時間計測用

        PutErrorLog("SK:FileExists1(" & FileName & "):" &
            (System.Environment.TickCount - lngStartTime))

        mstrErrorMessage = ""

        ' IsAccess(False) never prompts. An account without tokens therefore simply reports the
        ' file as missing, with IsAccess's message.
        If IsAccess(False) = False Then
            Return False
        End If

        PutErrorLog("SK:FileExists2:" & (System.Environment.TickCount - lngStartTime))

        strFileName = FileName

        If strFileName = "" Then
            mstrErrorMessage = "パラメータの指定がおかしいです。"
            Return False
        End If

        '/のみの場合はエラー
        If strFileName = "/" Then
            mstrErrorMessage = "ファイル名が指定されていません。"
            Return False
        End If

        If "/" <> Mid(strFileName, 1, 1) Then
            strFileName = "/" & strFileName
        End If

        If "/" = Mid(strFileName, Len(strFileName), 1) Then
            mstrErrorMessage = "ファイル名が指定されていません。"
            Return False
        End If

        PutErrorLog("SK:FileExists3:" & (System.Environment.TickCount - lngStartTime))

        'レジストリ検索
        strFID = GetFDIC(strFileName)

        strPath = ""
        strFolName = ""

        PutErrorLog("SK:FileExists4:" & (System.Environment.TickCount - lngStartTime))

        '存在しない場合
        If strFID = "" Then

            ' On a cache miss the slow path runs: resolve the parent folder, list it with GetFiles
            ' so the ID of every child is cached, then look the file up again. As a side effect,
            ' FileList and FolderList now describe that parent folder.
            PutErrorLog("SK:FileExists5:" & (System.Environment.TickCount - lngStartTime))

            '最終の/位置記録
            intP = InStrRev(strFileName, "/")

            ' For "/a/b.txt", intP is 3, strPath is "/a/" and strFolName is "b.txt". For "/b.txt",
            ' intP is 1 and strPath is "/".
            If intP = 1 Then

                'ルート直下
                strPath = "/"

                'ファイル名取り出し
                strFolName = Mid(strFileName, intP + 1)

            Else

                'パスのみ抜き出し (the trailing "/" kept: folder keys of the cache end in "/")
                strPath = Mid(strFileName, 1, intP)

                'ファイル名取り出し
                strFolName = Mid(strFileName, intP + 1)

            End If

            'フォルダIDの取得
            If Not FolderExists(strPath, strFID) Then
                mstrErrorMessage = "指定されたファイルが見つかりません。"
                Return False
            End If

            ' GetFiles rewrites the cache entries for all children of strPath with fresh
            ' timestamps. If the file exists, the second GetFDIC below therefore normally finds it
            ' without another server check.
            PutErrorLog("SK:FileExists6:" & (System.Environment.TickCount - lngStartTime))

            'フォルダデータの更新
            GetFiles(strPath)

            'レジストリ検索しなおす
            strFID = GetFDIC(strFileName)

            '存在しない場合
            If strFID = "" Then
                mstrErrorMessage = "指定されたファイルが見つかりません。"
                Return False
            End If
        End If

        '見つかった場合
        FileID = strFID

        PutErrorLog("SK:FileExists7:" & (System.Environment.TickCount - lngStartTime))

        Return True
    End Function

    ''' <summary>スカイドライブ上のファイル名を変更</summary>
    ''' <param name="OldFileName">変更したいスカイドライブ上のファイル名</param>
    ''' <param name="NewFileName">変更後のスカイドライブ上のファイル名</param>
    ''' <returns>
    ''' <para>正常終了:True / 異常終了:False</para>
    ''' </returns>
    Public Function RenameFile(ByVal OldFileName As String, ByVal NewFileName As String) As Boolean

        Dim strFileID As String = ""    '//ファイルID
        Dim intP As Integer
        Dim strOldTarget As String
        Dim strNewTarget As String
        Dim lngStartTime As Integer = System.Environment.TickCount     '処理時間計測用
        Dim dictReq As Dictionary(Of String, String)
        Dim objReq As Object
        Dim strReq As String
        Dim stcCode As HttpStatusCode
        Dim strPatchContent As String = ""    '//取得コンテンツ
        Dim strResumeContent As String = ""    '//取得コンテンツ
        Dim strPatchURL As String

        PutErrorLog("SK:RenameFile1(" & OldFileName & ":" & NewFileName & "):" &
                    (System.Environment.TickCount - lngStartTime))

        mstrErrorMessage = ""

        If IsAccess(True) = False Then
            Return False
        End If

        PutErrorLog("SK:RenameFile2:" & (System.Environment.TickCount - lngStartTime))

        ' Either name being empty is rejected before any normalization.
        If OldFileName = "" Or NewFileName = "" Then
            mstrErrorMessage = "パラメータの指定がおかしいです。"
            Return False
        End If

        strOldTarget = OldFileName
        strNewTarget = NewFileName

        If "/" <> Mid(strOldTarget, 1, 1) Then
            strOldTarget = "/" & strOldTarget
        End If

        If "/" = Mid(strOldTarget, Len(strOldTarget), 1) Then
            mstrErrorMessage = "元のファイル名が指定されていません。"
            Return False
        End If

        If "/" <> Mid(strNewTarget, 1, 1) Then
            strNewTarget = "/" & strNewTarget
        End If

        If "/" = Mid(strNewTarget, Len(strNewTarget), 1) Then
            mstrErrorMessage = "新しいファイル名が指定されていません。"
            Return False
        End If

        PutErrorLog("SK:RenameFile3:" & (System.Environment.TickCount - lngStartTime))

        '同名のファイルがないか確認
        strPatchContent = ""
        ' The new path must not resolve, so FileExists on it has to fail first. strPatchContent is
        ' the output of both checks; after the second one succeeds, it holds the old file's item
        ' ID that the PATCH URL needs. Cache keys are lowercase, so a rename that only changes
        ' letter case finds the old file here and is refused.
        If FileExists(strNewTarget, strPatchContent) Then
            mstrErrorMessage = "指定されたファイル名と同名のファイルが存在します。"
            Return False
        End If

        '元ファイルの存在確認
        If FileExists(strOldTarget, strPatchContent) = False Then
            mstrErrorMessage = "指定ファイルが見つかりません。"
            Return False
        End If

        PutErrorLog("SK:RenameFile4:" & (System.Environment.TickCount - lngStartTime))

        strPatchURL = LIVEAPIURL & "/me/drive/items/" & strPatchContent

        strReq = ""
        ' Only the text after the last "/" of the new path is sent as the new name, so the item
        ' stays in its current parent folder. For a new path "/a/y.txt" the body is
        ' {"name":"y.txt"}.
        intP = InStrRev(strNewTarget, "/")
        strReq = Mid(strNewTarget, intP + 1)

        dictReq = New Dictionary(Of String, String)
        dictReq.Add("name", strReq)
        objReq = JsonConvert.SerializeObject(dictReq)

        strResumeContent = ""
        stcCode = PatchV450(strPatchURL, strResumeContent, CStr(objReq))

        PutErrorLog("SK:RenameFile5:" & (System.Environment.TickCount - lngStartTime))

        Select Case stcCode
            Case HttpStatusCode.OK, HttpStatusCode.NoContent
                ' The cache entry is moved rather than refreshed: the old path entry is removed,
                ' and the new path is stored with the same item ID.
                DeleteFDIC(strOldTarget, False)
                SaveFDIC(strNewTarget, strPatchContent)
            Case Else
                mstrErrorMessage = "指定ファイルの名前を変更できませんでした。"
                Return False
        End Select

        PutErrorLog("SK:RenameFile6:" & (System.Environment.TickCount - lngStartTime))

        Return True
    End Function

    ''' <summary>ファイルをアップロード</summary>
    ''' <param name="FileName">アップロード先ファイルのパス("/"始まり)</param>
    ''' <param name="UpFileName">アップロードするローカルファイル</param>
    Public Function PutFile(ByVal FileName As String, ByVal UpFileName As String) As Boolean

        Dim lngStartTime As Integer = System.Environment.TickCount     '処理時間計測用
        Dim stcCode As HttpStatusCode

        Dim strUpTarget As String 'Live.com上のアップロード先
        Dim strTarget_Path As String 'Live.com上のフォルダパス
        Dim strTarget_File As String 'Live.com上のファイル名
        Dim strPutURL As String
        Dim strPutResult As String
        Dim strRootPath As String '親フォルダID
        Dim lngP As Integer

        PutErrorLog("SK:PutFile1(" & FileName & ":" & UpFileName & "):" &
                    (System.Environment.TickCount - lngStartTime))

        mstrErrorMessage = ""

        If IsAccess(True) = False Then
            Return False
        End If

        PutErrorLog("SK:PutFile2:" & (System.Environment.TickCount - lngStartTime))

        strUpTarget = FileName

        If strUpTarget = "" Then
            mstrErrorMessage = "ファイル名が指定されていません。"
            Return False
        End If

        If "/" <> Mid(strUpTarget, 1, 1) Then
            strUpTarget = "/" & strUpTarget
        End If

        If "/" = Mid(strUpTarget, Len(strUpTarget), 1) Then
            mstrErrorMessage = "ファイル名が指定されていません。"
            Return False
        End If

        ' The local file is checked before any path splitting, so a missing source fails without
        ' network calls beyond IsAccess.
        If Not pclsFS.CheckFile(UpFileName) Then
            mstrErrorMessage = "アップロードファイルが見つかりません。"
            Return False
        End If

        PutErrorLog("SK:PutFile3:" & (System.Environment.TickCount - lngStartTime))

        strRootPath = ""    '親フォルダID
        strTarget_Path = "" 'フォルダパス
        strTarget_File = "" 'ファイル名

        ' Splitting on "/" gives one more element than there are slashes, so UBound 1 means the
        ' path has a single slash. "/a.txt" splits into "" and "a.txt" and is uploaded straight
        ' under the root ID.
        If 1 = UBound(Split(strUpTarget, "/")) Then

            'ルート直下にあるファイルの場合

            strTarget_Path = "/"
            strTarget_File = Mid(strUpTarget, 2)
            strRootPath = GetRootID()

        Else

            ' For "/x/y/a.txt", lngP is 5, the folder path is "/x/y" without its trailing slash
            ' (FolderExists and CreateFolder add it), and the file name is "a.txt".
            lngP = InStrRev(strUpTarget, "/")
            strTarget_Path = Mid(strUpTarget, 1, lngP - 1)
            strTarget_File = Mid(strUpTarget, lngP + 1)

            ' A missing folder chain is created on the fly. CreateFolder returns False if any
            ' segment fails, and the extra empty-ID check covers a reply whose ID could not be
            ' read.
            If Not FolderExists(strTarget_Path, strRootPath) Then

                If Not CreateFolder(strTarget_Path, strRootPath) Then
                    mstrErrorMessage = "ファイルをアップロードできませんでした。"
                    Return False
                End If

                If strRootPath = "" Then
                    mstrErrorMessage = "ファイルをアップロードできませんでした。"
                    Return False
                End If

            End If

        End If

        PutErrorLog("SK:PutFile4:" & (System.Environment.TickCount - lngStartTime))

        strPutResult = ""
        ' The URL addresses the target by parent folder ID followed by the file name rather than
        ' by an item ID, so no ID of the file itself is needed beforehand.
        strPutURL = LIVEAPIURL & "/me/drive/items/" & strRootPath & _
            ":/" & strTarget_File & ":/content"

        ' The whole file goes up in a single PUT request with a six-minute timeout.
        stcCode = UploadFileV450(strPutURL, strPutResult, UpFileName)

        PutErrorLog("SK:PutFile5:" & (System.Environment.TickCount - lngStartTime))

        Select Case stcCode
            Case HttpStatusCode.OK, HttpStatusCode.Created
                Dim jsn_obj As JObject
                Dim jsn_item As String

                Try
                    jsn_obj = JsonConvert.DeserializeObject(strPutResult)
                    ' The new item's ID is cached under the full upload path, so later calls on it
                    ' skip the folder listing. If the reply cannot be parsed, the upload still
                    ' counts as successful.
                    jsn_item = jsn_obj("id")
                    If (jsn_item IsNot Nothing) Then
                        SaveFDIC(strUpTarget, jsn_item)
                    End If

                Catch ex As Exception
                    PutErrorLog("SK:PutFile: Json failed " & ex.Message())
                End Try

            Case Else
                mstrErrorMessage = "ファイルのアップロードに失敗しました。"
                Return False
        End Select

        PutErrorLog("SK:PutFile6:" & (System.Environment.TickCount - lngStartTime))

        Return True

    End Function


    ''' <summary>ファイルのダウンロード</summary>
    ''' <param name="FileName">取得対象のパス</param>
    ''' <param name="SaveFileName">ダウンロード先のファイル</param>
    Public Function GetFile(ByVal FileName As String, ByVal SaveFileName As String) As Boolean

        Dim lngStartTime As Integer = System.Environment.TickCount     '処理時間計測用
        Dim stcCode As HttpStatusCode
        Dim strFID As String
        Dim strURL As String
        Dim btrData() As Byte

        PutErrorLog("SK:GetFile1(" & FileName & ":" & SaveFileName & "):" &
                    (System.Environment.TickCount - lngStartTime))

        mstrErrorMessage = ""

        If IsAccess(True) = False Then
            Return False
        End If

        PutErrorLog("SK:GetFile2:" & (System.Environment.TickCount - lngStartTime))

        If FileName = "" Then
            mstrErrorMessage = "ファイル名が指定されていません。"
            Return False
        End If

        If "/" <> Mid(FileName, 1, 1) Then
            FileName = "/" & FileName
        End If

        If "/" = Mid(FileName, Len(FileName), 1) Then
            mstrErrorMessage = "ファイル名が指定されていません。"
            Return False
        End If

        '指定ファイルの情報を取得
        strFID = ""
        ' FileExists sets its own ErrorMessage when it fails; the extra empty-ID check guards the
        ' success path.
        If Not FileExists(FileName, strFID) Then Return False
        If strFID = "" Then
            mstrErrorMessage = "指定のファイルが見つかりませんでした。"
            Return False
        End If

        PutErrorLog("SK:GetFile3:" & (System.Environment.TickCount - lngStartTime))
        ' The content is downloaded by item ID into memory first. The local file is replaced only
        ' once the whole body has arrived with status 200.
        strURL = LIVEAPIURL & "/me/drive/items/" & strFID & "/content"

        btrData = Nothing
        stcCode = GetFileContentV450(strURL, btrData)

        If stcCode = HttpStatusCode.OK Then
            If My.Computer.FileSystem.FileExists(SaveFileName) Then
                My.Computer.FileSystem.DeleteFile(SaveFileName)
            End If
            My.Computer.FileSystem.WriteAllBytes(SaveFileName, btrData, False)
        Else
            ' The code shown is the numeric HTTP status. It is 0 when GetFileContentV450 caught a
            ' WebException, so an HTTP error such as 404 from the service also shows as 0.
            mstrErrorMessage = "Microsoft Graph APIからエラーが返りました。応答コード = " & CInt(stcCode)
            Return False
        End If

        PutErrorLog("SK:GetFile4:" & (System.Environment.TickCount - lngStartTime))

        Return True
    End Function


    ''' <summary>スカイドライブ上のファイルフォルダの存在を返す</summary>
    ''' <param name="FolderName"> フルパスのディレクトリまたはファイルパス</param>
    ''' <param name="FolderID">処理成功時、ディレクトリ（またはファイル）IDを返す</param>
    ''' <returns>存在した場合、True / 存在していない場合、False </returns>
    Public Function FolderExists(ByVal FolderName As String, ByRef FolderID As String) As Boolean

        Dim strFolderPath As String
        Dim strPath As String
        Dim strFID As String
        Dim arrFolder() As String
        Dim i As Integer
        Dim lngStartTime As Integer = System.Environment.TickCount     '処理時間計測用

        PutErrorLog("SK:FolderExists1(" & FolderName & "):" & (System.Environment.TickCount - lngStartTime))

        mstrErrorMessage = ""

        '初期化
        If IsAccess(False) = False Then
            Return False
        End If

        PutErrorLog("SK:FolderExists2:" & (System.Environment.TickCount - lngStartTime))

        strFolderPath = FolderName

        If strFolderPath = "" Then
            mstrErrorMessage = "パラメータの指定がおかしいです。"
            Return False
        End If

        'ルートの場合
        If strFolderPath = "/" Then
            ' The root needs no cache lookup: whatever GetRootID returns is handed back, and the
            ' check reports True.
            FolderID = GetRootID()
            Return True
        End If

        PutErrorLog("SK:FolderExists3:" & (System.Environment.TickCount - lngStartTime))

        ' Folder paths are put into the form with a leading and a trailing "/" because folder
        ' cache keys carry the trailing slash; "a/b" becomes "/a/b/".
        If "/" <> Mid(strFolderPath, 1, 1) Then
            strFolderPath = "/" & strFolderPath
        End If
        If "/" <> Mid(strFolderPath, Len(strFolderPath), 1) Then
            strFolderPath = strFolderPath & "/"
        End If

        'レジストリ検索
        strFID = GetFDIC(strFolderPath)

        PutErrorLog("SK:FolderExists4:" & (System.Environment.TickCount - lngStartTime))

        'レジストリにフォルダキャッシュがない場合（初回起動など）
        If strFID = "" Then

            ' On a cache miss, the code walks the path from the root and lists each level with
            ' GetFiles so that its children's IDs are cached. The walk stops at the first segment
            ' that cannot be found.
            PutErrorLog("SK:FolderExists5:" & (System.Environment.TickCount - lngStartTime))

            '一旦左右の「/」を除去
            If "/" = Mid(strFolderPath, 1, 1) Then
                strFolderPath = Mid(strFolderPath, 2)
            End If
            If "/" = Mid(strFolderPath, Len(strFolderPath), 1) Then
                strFolderPath = Mid(strFolderPath, 1, Len(strFolderPath) - 1)
            End If

            '一旦パスを分解
            arrFolder = Split(strFolderPath, "/")

            ' Trace for "/a/b/": the trimmed path "a/b" splits into "a" and "b", and GetFiles("/")
            ' caches "/a/". The first pass finds "/a/" and lists it, caching "/a/b/"; the second
            ' pass finds "/a/b/" and lists that too. If "a" were missing, the loop would end on
            ' the first pass and the final lookup would fail.
            strPath = ""
            i = 0

            'レジストリにフォルダキャッシュがない場合でも
            'ルートID（/user/drive/root）は最初に取得
            GetFiles("/")
            strFID = GetRootID()

            PutErrorLog("SK:FolderExists6:" & (System.Environment.TickCount - lngStartTime))

            '配列の数分、処理を繰り返す
            For i = 0 To arrFolder.Length - 1

                'パスを生成
                strPath = strPath & "/" & arrFolder(i)

                'パスに付属するIDを取得
                strFID = GetFDIC(strPath & "/")

                'フォルダIDの取得ができない場合は終わり
                If strFID = "" Then
                    Exit For
                End If

                'ファイル一覧を更新
                GetFiles(strPath & "/")

            Next

            ' The final lookup uses the trimmed path with both slashes restored. The last loop
            ' pass has normally just cached it, so it returns without a server round trip.
            PutErrorLog("SK:FolderExists7:" & (System.Environment.TickCount - lngStartTime))

            'フォルダ検索し直し
            strFID = GetFDIC("/" & strFolderPath & "/")

            'レジストリに記録されていない場合、
            '見つからない、ということでFALSEを返すにぃ
            If strFID = "" Then
                ' FolderID is cleared explicitly when the folder is not found, whereas the early
                ' parameter failures above leave it untouched. CreateFolder relies on this to
                ' detect a missing segment.
                FolderID = ""
                mstrErrorMessage = "指定されたフォルダが見つかりません。"
                Return False
            End If
        End If

        FolderID = strFID

        PutErrorLog("SK:FolderExists8:" & (System.Environment.TickCount - lngStartTime))

        '処理完了
        Return True
    End Function

    ''' <summary>スカイドライブ上のフォルダを削除</summary>
    ''' <param name="FolderName">スカイドライブ上の削除したいフォルダ名</param>
    ''' <returns>
    ''' <para>正常終了:True / 異常終了:False</para>
    ''' </returns>
    Public Function DeleteFolder(ByVal FolderName As String) As Boolean

        Dim lngStartTime As Integer = System.Environment.TickCount     '処理時間計測用
        Dim stcCode As HttpStatusCode
        Dim strFID As String
        Dim strURL As String

        PutErrorLog("SK:DeleteFolder1(" & FolderName & "):" &
                    (System.Environment.TickCount - lngStartTime))

        mstrErrorMessage = ""

        If IsAccess(True) = False Then
            Return False
        End If

        PutErrorLog("SK:DeleteFolder2:" & (System.Environment.TickCount - lngStartTime))

        ' An empty name normalizes to "/": it gets a leading "/" and then already ends with one.
        ' Like "/" itself, it is refused, so the drive root can never be deleted through this
        ' call.
        If "/" <> Mid(FolderName, 1, 1) Then
            FolderName = "/" & FolderName
        End If

        If "/" <> Mid(FolderName, Len(FolderName), 1) Then
            FolderName = FolderName & "/"
        End If

        If FolderName = "/" Then
            mstrErrorMessage = "指定されたフォルダは削除できません。"
            Return False
        End If

        '指定フォルダの情報を取得
        strFID = ""
        If Not FolderExists(FolderName, strFID) Then
            mstrErrorMessage = "指定フォルダが見つかりません。"
            Return False
        End If

        PutErrorLog("SK:DeleteFolder3:" & (System.Environment.TickCount - lngStartTime))

        strURL = LIVEAPIURL & "/me/drive/items/" & strFID
        ' A folder's contents go with it, so after success DeleteFDIC runs in folder mode and also
        ' drops every cached path beneath it.
        stcCode = DeleteV450(strURL)

        PutErrorLog("SK:DeleteFolder4:" & (System.Environment.TickCount - lngStartTime))

        Select Case stcCode
            Case HttpStatusCode.OK, HttpStatusCode.NoContent
                DeleteFDIC(FolderName, True)
                Return True
            Case Else
                mstrErrorMessage = "指定ファイルが削除できませんでした。"
                Return False
        End Select

    End Function

    ''' <summary>アクセストークンを取得する</summary>
    ''' <returns> 成功した場合はTrue</returns>
    Public Function GetAccessTokenBypass() As Boolean
        mstrErrorMessage = ""
        ' Skips the run-flag check, the prompt and the root lookup that IsAccess performs; only
        ' CheckLiveParam(True) has to pass before a new access token is fetched.
        If CheckLiveParam(True, mstrErrorMessage) = False Then Return False
        Return GetAccessToken()
    End Function

    ''' <summary>IsAccess関数では、スカイドライブへの登録がされているかを調べる</summary>
    ''' <param name="SetOAuthFlg"> 未登録の場合、登録処理を行うかのフラグ</param>
    ''' <returns> 登録が完了している場合、True / 未登録でそのまま処理終了した場合、False</returns>
    ''' <remarks>SetOAuthFlg が True でも、ユーザーが登録しない選択をした場合は、False を返します。</remarks>
    Public Function IsAccess(ByVal SetOAuthFlg As Boolean) As Boolean
        Dim lngStartTime As Integer = System.Environment.TickCount     '処理時間計測用
        PutErrorLog("SK:IsAccess:Start(" & SetOAuthFlg & "):" &
            (System.Environment.TickCount - lngStartTime))

        mstrErrorMessage = ""
        ' The order of checks matters. The configuration must pass CheckLiveParam(False) first,
        ' and then pbolRunFlg, which the ClientID setter raises once a client ID key exists, must
        ' be True. Only after that is the token state examined.
        If CheckLiveParam(False, mstrErrorMessage) = False Then Return False
        If pbolRunFlg = False Then
            'ActiveXコントロール経由でない場合
            mstrErrorMessage = "pelnevex.dllが正常に動作できない呼び出しです。"
            PutErrorLog(mstrErrorMessage)
            Return False
        End If

        PutErrorLog("SK:IsAccess2:" & (System.Environment.TickCount - lngStartTime))

        ' When CheckLiveParam(True) fails, tokens are obtained from scratch. With SetOAuthFlg
        ' False the call stops here; otherwise the user is asked, and then an OAuth token and an
        ' access token are fetched in that order. ErrorMessage is set before each step, so a
        ' failing step leaves the matching text.
        If CheckLiveParam(True, mstrErrorMessage) = False Then
            PutErrorLog("SK:IsAccess3:" & (System.Environment.TickCount - lngStartTime))
            If SetOAuthFlg = False Then Return False
            If ShowMessage() = False Then
                mstrErrorMessage = "OneDriveアカウントへの登録処理がキャンセルされました。"
                Return False
            End If

            PutErrorLog("SK:IsAccess4:" & (System.Environment.TickCount - lngStartTime))

            mstrErrorMessage = "OAuthトークンを取得できませんでした。"
            If GetOAuthToken() = False Then Return False

            PutErrorLog("SK:IsAccess5:" & (System.Environment.TickCount - lngStartTime))

            mstrErrorMessage = "アクセストークンを取得できませんでした。"
            If GetAccessToken() = False Then Return False

            PutErrorLog("SK:IsAccess6:" & (System.Environment.TickCount - lngStartTime))
        Else
            'MS Graph APIのトークンタイムアウト値を超えている場合には再度取得
            Dim nowTick As Integer = System.Environment.TickCount
            ' A new access token is fetched when this object has not fetched one yet, when 3480000
            ' ms (58 minutes) have passed since the last fetch, or when the mail address has
            ' changed. For example, a fetch at tick 1000000 is repeated by any call at tick
            ' 4480000 or later.
            If (tickAccessTokenRetrieved = 0) _
              Or ((nowTick - tickAccessTokenRetrieved) >= 3480000) _
              Or (strMailAddressTokenRetrieved <> LiveParam.MailAddress) Then
                tickAccessTokenRetrieved = nowTick
                If tickAccessTokenRetrieved = 0 Then tickAccessTokenRetrieved = 1
                strMailAddressTokenRetrieved = LiveParam.MailAddress
                mstrErrorMessage = "OAuthトークンを取得できませんでした。"
                If GetAccessToken() = False Then Return False
            End If
        End If

        'ルート配下チェック
        mstrRootID = GetRootID()

        PutErrorLog("SK:IsAccess:End:" & (System.Environment.TickCount - lngStartTime))

        ' A successful IsAccess always ends with a resolved root ID, refreshed from the server at
        ' most every 20 minutes. An empty root ID fails the call even when the tokens are valid.
        If mstrRootID = "" Then Return False

        Return True
    End Function

    ''' <summary>フォルダ名を変更</summary>
    ''' <param name="OldFolderName">変更したいスカイドライブ上のフォルダ名</param>
    ''' <param name="NewFolderName">変更後のスカイドライブ上のフォルダ名</param>
    ''' <returns>
    ''' <para>正常終了:True / 異常終了:False</para>
    ''' </returns>
    Public Function RenameFolder(ByVal OldFolderName As String, ByVal NewFolderName As String) As Boolean

        Dim intP As Integer
        Dim strOldTarget As String
        Dim strNewTarget As String
        Dim lngStartTime As Integer = System.Environment.TickCount     '処理時間計測用
        Dim dictReq As Dictionary(Of String, String)
        Dim objReq As Object
        Dim strReq As String
        Dim stcCode As HttpStatusCode
        Dim strPatchContent As String = ""    '//取得コンテンツ
        Dim strResumeContent As String = ""    '//取得コンテンツ
        Dim strPatchURL As String

        PutErrorLog("SK:RenameFolder1(" & OldFolderName & ":" & NewFolderName & "):" &
                    (System.Environment.TickCount - lngStartTime))

        mstrErrorMessage = ""

        If IsAccess(True) = False Then
            Return False
        End If

        PutErrorLog("SK:RenameFolder2:" & (System.Environment.TickCount - lngStartTime))

        strOldTarget = OldFolderName
        strNewTarget = NewFolderName

        ' Both paths are put into folder form with a leading and a trailing "/", so "a/b" and
        ' "/a/b/" mean the same folder. The root is refused as either source or target.
        If "/" <> Mid(strOldTarget, 1, 1) Then
            strOldTarget = "/" & strOldTarget
        End If
        If "/" <> Mid(strOldTarget, Len(strOldTarget), 1) Then
            strOldTarget = strOldTarget & "/"
        End If
        If "/" <> Mid(strNewTarget, 1, 1) Then
            strNewTarget = "/" & strNewTarget
        End If
        If "/" <> Mid(strNewTarget, Len(strNewTarget), 1) Then
            strNewTarget = strNewTarget & "/"
        End If

        If strOldTarget = "/" Or strNewTarget = "/" Then
            mstrErrorMessage = "指定されたフォルダのフォルダ名は変更できません。"
            Return False
        End If

        PutErrorLog("SK:RenameFolder3:" & (System.Environment.TickCount - lngStartTime))

        '同名のフォルダがないか確認
        strPatchContent = ""
        ' The target must not resolve. The second FolderExists then leaves the source folder's
        ' item ID in strPatchContent for the PATCH URL.
        If FolderExists(strNewTarget, strPatchContent) Then
            mstrErrorMessage = "指定されたフォルダ名と同名のフォルダが存在します。"
            Return False
        End If

        PutErrorLog("SK:RenameFolder4:" & (System.Environment.TickCount - lngStartTime))

        '元フォルダの存在確認
        If FolderExists(strOldTarget, strPatchContent) = False Then
            mstrErrorMessage = "指定フォルダが見つかりません。"
            Return False
        End If

        PutErrorLog("SK:RenameFolder5:" & (System.Environment.TickCount - lngStartTime))

        'フォルダは末尾が「/」なので取り除く
        strReq = Mid(strNewTarget, 1, Len(strNewTarget) - 1)
        ' For a new path "/a/new/", trimming gives "/a/new", intP is 3 and the name sent is "new".
        ' The parent part is ignored, so the folder keeps its location.
        intP = InStrRev(strReq, "/")

        'パスから「/」までの文字列に変換
        strReq = Mid(strReq, intP + 1)

        strResumeContent = ""
        strPatchURL = LIVEAPIURL & "/me/drive/items/" & strPatchContent
        dictReq = New Dictionary(Of String, String)
        dictReq.Add("name", strReq)
        objReq = JsonConvert.SerializeObject(dictReq)

        stcCode = PatchV450(strPatchURL, strResumeContent, CStr(objReq))

        PutErrorLog("SK:RenameFolder6:" & (System.Environment.TickCount - lngStartTime))

        Select Case stcCode
            Case HttpStatusCode.OK, HttpStatusCode.NoContent
                ' Folder mode also drops the cached IDs of everything beneath the old path, since
                ' those paths have changed. Only the folder itself is cached again under the new
                ' path; its children are cached the next time they are listed.
                DeleteFDIC(strOldTarget, True)
                SaveFDIC(strNewTarget, strPatchContent)
            Case Else
                mstrErrorMessage = "指定フォルダの名前を変更できませんでした。"
                Return False
        End Select

        PutErrorLog("SK:RenameFolder7:" & (System.Environment.TickCount - lngStartTime))

        Return True
    End Function

    ''' <summary>フォルダを作成する</summary>
    ''' <param name="NewFolderName">作成したいフォルダ名</param>
    ''' <param name="FolderID">作成したフォルダIDを返す</param>
    ''' <returns>
    ''' <para>FolderID = フォルダID</para>
    ''' <para>フォルダを作成した場合True 作成失敗、既に存在する場合または指定の名前がスカイドライブ上のフォルダでなかった場合、False</para>
    ''' </returns>
    Public Function CreateFolder(ByVal NewFolderName As String, ByRef FolderID As String) As Boolean
        '----------------------------------------
        ' フォルダ名を元にスカイドライブ上にフォルダーを作成する
        '----------------------------------------

        ' //変数宣言
        Dim strFolderPath As String        ' //作成したいフォルダパス
        Dim arrFolderDiv() As String       ' //フォルダパス分解用
        Dim lngLoop As Integer             ' //分割したフォルダ数
        Dim strPath As String              ' //作成中のフォルダパス
        Dim strParentID As String          ' //親となるフォルダID
        Dim strWk As String                ' //作業用
        Dim strFID As String               ' //取得したフォルダID
        Dim lngStartTime As Integer = System.Environment.TickCount     '処理時間計測用
        Dim dictReq As Dictionary(Of String, String)
        Dim objReq As Object
        Dim stcCode As HttpStatusCode
        Dim strResponseContent As String = ""   '//取得コンテンツ
        Dim strCreatePostURL As String
        Dim strGetURL As String
        Dim jsn_obj As JObject

        PutErrorLog("SK:CreateFolder1(" & NewFolderName & "):" & (System.Environment.TickCount - lngStartTime))

        '初期化
        mstrErrorMessage = ""
        ' IsAccess(False) is used here, so this call never prompts the user.
        If IsAccess(False) = False Then
            Return False
        End If

        PutErrorLog("SK:CreateFolder2:" & (System.Environment.TickCount - lngStartTime))

        '指定フォルダが既に存在するか確認
        strFolderPath = NewFolderName
        If strFolderPath = "" Then
            mstrErrorMessage = "フォルダ名が指定されていません。"
            Return False
        ElseIf strFolderPath = "/" Then
            mstrErrorMessage = "ルートフォルダです。"
            ' The root is reported as a failure, but FolderID still receives the root ID.
            FolderID = GetRootID()
            Return False
        End If

        PutErrorLog("SK:CreateFolder3:" & (System.Environment.TickCount - lngStartTime))

        If Mid$(strFolderPath, 1, 1) <> "/" Then
            strFolderPath = "/" & strFolderPath
        End If
        If Mid(strFolderPath, Len(strFolderPath), 1) <> "/" Then
            strFolderPath = strFolderPath & "/"
        End If

        ' An existing folder returns False with FolderID set to its ID, so a caller that only
        ' needs the ID can still read it.
        If FolderExists(strFolderPath, FolderID) Then
            mstrErrorMessage = "指定されたフォルダは既に存在しています。"
            Return False
        End If

        PutErrorLog("SK:CreateFolder4:" & (System.Environment.TickCount - lngStartTime))

        If "/" = Mid(strFolderPath, 1, 1) Then
            strFolderPath = Mid(strFolderPath, 2)
        End If
        If "/" = Mid(strFolderPath, Len(strFolderPath), 1) Then
            strFolderPath = Mid(strFolderPath, 1, Len(strFolderPath) - 1)
        End If
        arrFolderDiv = Split(strFolderPath, "/")

        'アップロード先フォルダの確認
        'フォルダの存在を確認
        strPath = "/"                  '//最初はルートパスを指定
        ' The walk starts at the root. strParentID holds the ID of the last segment confirmed or
        ' created and becomes the parent for the next POST.
        strParentID = GetRootID()      '//親となるフォルダID
        strWk = ""                     '//作業用クリア
        lngLoop = 0

        PutErrorLog("SK:CreateFolder5:" & (System.Environment.TickCount - lngStartTime))

        '分割されている数だけ確認を繰り返す
        For lngLoop = 0 To arrFolderDiv.Length - 1

            PutErrorLog("SK:CreateFolder5A(" & strPath & arrFolderDiv(lngLoop) & "/):" & (System.Environment.TickCount - lngStartTime))

            ' FolderExists clears strWk when the segment is missing, which selects the create
            ' branch; for an existing segment it leaves that segment's ID there.
            FolderExists(strPath & arrFolderDiv(lngLoop) & "/", strWk)

            '親IDが返れば、そのフォルダIDは存在している
            'それ以外は存在していないので新規に作成する
            If strWk = "" Then

                PutErrorLog("SK:CreateFolder5B:" & (System.Environment.TickCount - lngStartTime))

                'URL登録
                strGetURL = ""
                strGetURL = LIVEAPIURL & "me/drive/items/" & strParentID & "/children"

                'Postするデータを指定
                dictReq = New Dictionary(Of String, String)
                dictReq.Add("name", arrFolderDiv(lngLoop))
                objReq = JsonConvert.SerializeObject(dictReq)
                strCreatePostURL = CStr(objReq)
                ' The serialized {"name":"x"} has its closing brace cut off and extra members
                ' appended, giving
                ' {"name":"x","folder":{},"@microsoft.graph.conflictBehavior":"rename"}. The empty
                ' folder member makes the new item a folder, and rename has the service choose
                ' another name on a clash instead of failing.
                strCreatePostURL = Left$(strCreatePostURL, strCreatePostURL.Length - 1) & ",""folder"":{},""@microsoft.graph.conflictBehavior"":""rename""}"
                strResponseContent = ""

                stcCode = PostV450(strGetURL, strResponseContent, strCreatePostURL)

                PutErrorLog("SK:CreateFolder5C:" & (System.Environment.TickCount - lngStartTime))

                Select Case stcCode
                    Case HttpStatusCode.OK, HttpStatusCode.Created
                        PutErrorLog("SK:CreateFolder5D:" & (System.Environment.TickCount - lngStartTime))

                        '正しく作成できた
                        Try
                            jsn_obj = JsonConvert.DeserializeObject(strResponseContent)
                            ' The new ID is cached under the intended path, so the next pass's
                            ' FolderExists finds it without a listing, and it becomes the parent
                            ' of the next segment.
                            strFID = jsn_obj("id")
                            If (strFID IsNot Nothing) Then
                                SaveFDIC(strPath & arrFolderDiv(lngLoop) & "/", strFID)
                                strWk = strFID
                            End If

                        Catch ex As Exception
                            ' A reply that cannot be parsed leaves strWk empty, so FolderID also
                            ' ends up empty for this segment.
                            PutErrorLog("SK:CreateFolder: Json failed " & ex.Message())
                            mstrErrorMessage = "フォルダの作成に失敗しました。"
                            FolderID = ""
                        End Try

                    Case Else
                        PutErrorLog("SK:CreateFolder5E:" & (System.Environment.TickCount - lngStartTime))

                        '作成に失敗した
                        mstrErrorMessage = "フォルダの作成に失敗しました。"
                        FolderID = ""
                        Return False
                End Select
            End If

            'パスを伸ばしていく
            strPath = strPath & arrFolderDiv(lngLoop) & "/"
            ' Every pass extends strPath and moves both the parent and the returned FolderID on to
            ' this segment's ID, so after the loop FolderID is the deepest folder's ID.
            strParentID = strWk
            FolderID = strWk

        Next lngLoop

        PutErrorLog("SK:CreateFolder6:" & (System.Environment.TickCount - lngStartTime))

        If FolderID = "" Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>指定フォルダ以下のファイル一覧を取得する（内部呼び出し）</summary>
    ''' <param name="TargetPath">データを取得したいパス("/"始まり)</param>
    ''' <returns>
    ''' <para>取得成功:True / 失敗:False</para>
    ''' </returns>
    Private Function GetFiles(ByVal TargetPath As String) As Boolean
        Dim stcCode As HttpStatusCode
        Dim strFolderID As String
        Dim lngStartTime As Integer = System.Environment.TickCount     '処理時間計測用
        Dim strGetURL As String
        Dim strGetResult As String = ""

        PutErrorLog("SK:GetFiles1(" & TargetPath & "):" &
                    (System.Environment.TickCount - lngStartTime))

        ' GetFiles works only from the cache: the folder's ID must already be known to GetFDIC.
        ' This is why FolderExists lists each level from the root down before asking for the next
        ' one.
        If TargetPath = "" Then
            Return False
        End If

        'パスからIDを逆引き
        strFolderID = GetFDIC(TargetPath)
        If strFolderID = "" Then
            Return False
        End If

        PutErrorLog("SK:GetFiles2:" & (System.Environment.TickCount - lngStartTime))

        'サーバーデータを取得
        strGetURL = LIVEAPIURL & "me/drive/items/" & strFolderID & "/children"
        ' Only the folder's direct children are listed; nothing is fetched recursively.
        stcCode = GetContentV450(strGetURL, strGetResult)

        PutErrorLog("SK:GetFiles3:" & (System.Environment.TickCount - lngStartTime))

        '成功ではない場合
        If stcCode <> HttpStatusCode.OK Then
            Return False
        End If

        '情報初期化
        marrSDDI = Nothing
        ' The arrays are cleared only after a 200 reply, so a failed request leaves the previous
        ' listing in place, while an exception during parsing leaves a partial one.
        marrSDFI = Nothing

        '-------------------------------------------
        'JSONデータ処理
        Dim jsn_obj As JObject

        Try
            jsn_obj = JsonConvert.DeserializeObject(strGetResult)
            ' A folder with more children than one page holds is listed over several pages, each
            ' naming the next in @odata.nextLink: their "value" arrays are joined to the first.
            Dim jsn_page As JObject = jsn_obj
            Do While jsn_page("@odata.nextLink") IsNot Nothing
                ' A failed page request abandons the whole listing with False. The arrays then
                ' stay Nothing and no cache entry is written, because items are processed only
                ' after all pages have been merged.
                If GetContentV450(CStr(jsn_page("@odata.nextLink")), strGetResult) <> HttpStatusCode.OK Then Return False
                jsn_page = JsonConvert.DeserializeObject(strGetResult)
                CType(jsn_obj("value"), JArray).Merge(jsn_page("value"))
            Loop
            If ((jsn_obj("value") IsNot Nothing) And (jsn_obj("value").Type = JTokenType.Array)) Then
                For Each jsn_item As JToken In jsn_obj("value")
                    Dim strItemID As String
                    Dim strItemName As String
                    Dim strItemDispName As String
                    Dim objFolder As Object
                    Dim objFile As Object
                    Dim eShareMode As SDSHAREMODE = SDSHAREMODE.JustMeMode
                    Dim objWork As Object
                    Dim strWork As String
                    Dim strTStamp As String
                    Dim dtTStamp As DateTime
                    Dim strNewFullPath As String

                    'ファイル名処理
                    strItemID = jsn_item("id")
                    strItemName = jsn_item("name")
                    strItemDispName = jsn_item("displayName")           '含絵文字のときはこっちに文字列が入っている
                    objFolder = jsn_item("folder")                      'フォルダ情報
                    objFile = jsn_item("file")                          'ファイル情報
                    'ShareModeチェック
                    objWork = jsn_item("shared")                        '共有情報
                    If (objWork IsNot Nothing) Then
                        ' The Do While True loop serves only as a block that Exit Do can leave
                        ' early; a scope other than the three known values keeps JustMeMode. An
                        ' item whose shared object has no scope throws here, which ends the whole
                        ' listing through the Catch below.
                        Do While True
                            strWork = objWork("scope").Value
                            strWork = strWork.ToLower
                            If (strWork = "user") Then
                                eShareMode = SDSHAREMODE.JustMeMode
                                Exit Do
                            End If
                            If (strWork = "organization") Then
                                eShareMode = SDSHAREMODE.SharedMode
                                Exit Do
                            End If
                            If (strWork = "anonymous") Then
                                eShareMode = SDSHAREMODE.PublicMode
                                Exit Do
                            End If
                            Exit Do
                        Loop
                    End If

                    strTStamp = jsn_item("lastModifiedDateTime")        '最終更新時刻
                    If (strTStamp IsNot Nothing) Then
                        ' DateTime.Parse turns the ISO 8601 timestamp, which carries a UTC marker,
                        ' into local time.
                        dtTStamp = System.DateTime.Parse(strTStamp)
                    End If

                    'フルパスを作成
                    If "/" = Right$(TargetPath, 1) Then
                        ' Child paths are built from the listed folder's path: "/a/" plus "b.txt"
                        ' gives "/a/b.txt", and "/a" without a trailing slash gets one inserted.
                        ' The Replace then collapses any doubled slash.
                        strNewFullPath = TargetPath & strItemName
                    Else
                        strNewFullPath = TargetPath & "/" & strItemName
                    End If
                    strNewFullPath = strNewFullPath.Replace("//", "/")

                    'ファイル/フォルダの識別
                    If objFile IsNot Nothing Then
                        'ファイル情報の場合
                        If (IsArray(marrSDFI) = False) Then
                            ' marrSDFI starts as Nothing after the reset above, so the first file
                            ' creates a one-slot array and each later file adds one slot; the new
                            ' entry is always the last element.
                            ReDim Preserve marrSDFI(0)
                        Else
                            ReDim Preserve marrSDFI(marrSDFI.Length)
                        End If

                        ' Each file's ID is cached under its full path as soon as it is listed;
                        ' this is how FileExists finds a file after listing its parent.
                        With marrSDFI(marrSDFI.Length - 1)
                            .FullName = strNewFullPath
                            .LastDate = dtTStamp
                            .Name = strItemName
                            .Size = jsn_item("size")            'Sizeは数値が返ってくる
                            .ShareMode = eShareMode
                            'IDキャッシュ書き込み
                            SaveFDIC(.FullName, strItemID)
                        End With
                    ElseIf objFolder IsNot Nothing Then
                        'フォルダ情報の場合
                        If (IsArray(marrSDDI) = False) Then
                            ReDim Preserve marrSDDI(0)
                        Else
                            ReDim Preserve marrSDDI(marrSDDI.Length)
                        End If

                        With marrSDDI(marrSDDI.Length - 1)

                            ' Folder paths get a trailing "/" before they are stored and cached,
                            ' matching the folder form that FolderExists uses; "/a/docs" becomes
                            ' "/a/docs/".
                            If "/" <> Right$(strNewFullPath, 1) Then
                                strNewFullPath = strNewFullPath & "/"
                            End If

                            .FullName = strNewFullPath
                            .LastDate = dtTStamp
                            .Name = strItemName
                            .ShareMode = eShareMode
                            'IDキャッシュ書き込み
                            SaveFDIC(.FullName, strItemID)
                        End With
                    Else
                        '特になにもしない
                    End If
                Next
            End If

        Catch ex As Exception
            PutErrorLog("SK:GetFiles: Exception " & ex.Message())
            Return False
        End Try
        '-------------------------------------------

        PutErrorLog("SK:GetFiles6:" & (System.Environment.TickCount - lngStartTime))

        Return True
    End Function

    ''' <summary>現在のスカイドライブのカレントフォルダを返す</summary>
    <DispId(16)>
    Public Property CurrentFolder() As String
        Get
            Return mstrCurrentFolder
        End Get
        Set(ByVal value As String)
            '//スカイドライブのカレントフォルダ更新
            Dim lngStartTime As Integer = System.Environment.TickCount     '処理時間計測用
            PutErrorLog("SK:CurrentFolder(Set)1(" & value & "):" &
                (System.Environment.TickCount - lngStartTime))

            ' The value is put into folder form first: "docs" is stored as "/docs/", and an empty
            ' string becomes "/".
            If "/" <> Mid(value, 1, 1) Then
                value = "/" & value
            End If
            If "/" <> Mid(value, Len(value), 1) Then
                value = value & "/"
            End If

            ' Setting the same folder again, in any letter case, does nothing and does not refresh
            ' the listing. A new folder is taken over only when GetFiles succeeds; otherwise
            ' CurrentFolder and ParentFolder keep their old values.
            If LCase(mstrCurrentFolder) <> LCase(value) Then
                If GetFiles(value) = True Then
                    '一旦保持
                    mstrCurrentFolder = value

                    '親ディレクトリを記録
                    Dim strWk As String
                    Dim lngPos As Integer
                    strWk = mstrCurrentFolder
                    lngPos = 0

                    If strWk = "" Or strWk = "/" Then
                        mstrParentFolder = "/"
                    Else
                        ' Example: "/a/b/" is trimmed to "/a/b", the last "/" is at position 3,
                        ' and the parent becomes "/a" with the slash restored, "/a/". For "/a/"
                        ' the last "/" is at position 1, so the parent is "/".
                        If InStrRev(strWk, "/") = Len(strWk) Then
                            strWk = Mid(strWk, 1, Len(strWk) - 1)
                        End If
                        lngPos = InStrRev(strWk, "/")

                        If lngPos <= 1 Then
                            mstrParentFolder = "/"
                        Else
                            mstrParentFolder = Mid(strWk, 1, lngPos - 1)
                            If "/" <> Mid(mstrParentFolder, Len(mstrParentFolder), 1) Then
                                mstrParentFolder = mstrParentFolder & "/"
                            End If
                        End If
                    End If
                End If
            End If

            PutErrorLog("SK:CurrentFolder(Set)2(" & value & "):" &
                    (System.Environment.TickCount - lngStartTime))
        End Set
    End Property

    ''' <summary>フォルダID取得（内部呼び出し）</summary>
    ''' <param name="FName">フォルダパス</param>
    ''' <returns>フォルダID</returns>
    ''' <remarks>レジストリを参照し、キャッシュ情報の有効期限を確認する。</remarks>
    Private Function GetFDIC(ByVal FName As String) As String

        ' Cache layout: HKCU\Software\Evdeza\PelneVex\Account\<MailAddress>\<ClientIDKey>\FDIC
        ' holds one value per path. The value name is the Base64 of the lowercase UTF-8 path, and
        ' the data is "yyyy/MM/dd HH:mm,<ID>". Folder paths end in "/" and file paths do not, so
        ' "/a" and "/a/" are separate entries.
        Dim arrStrage() As String
        Dim bolIsSafe As Boolean
        Dim lngStartTime As Integer
        Dim strC As String
        Dim strResult As String
        Dim bytConv() As Byte
        Dim strLName As String

        'パス名小文字化
        strLName = LCase(FName)
        strC = ""

        '処理時間計測用
        lngStartTime = System.Environment.TickCount

        PutErrorLog("SK:GetFDIC1(" & FName & "):" &
                    (System.Environment.TickCount - lngStartTime))
        mstrErrorMessage = ""

        ' Lowercasing makes lookups case-insensitive, so "/Docs/" and "/docs/" share a single
        ' entry.
        If strLName = "" Then
            Return ""
        End If

        'ファイル名をBase64変換
        strResult = ""
        ' The value name is the Base64 of the path's UTF-8 bytes, so every path maps to a name
        ' made only of Base64 characters.
        bytConv = pclsSYS.StringToBytes(strLName, clsSystem.STRINGENCODETYPE.UTF8)
        strResult = pclsSYS.Base64Encode(bytConv)

        'レジストリからフォルダID取得
        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\PelneVex\Account\" & LiveParam.MailAddress _
                & "\" & LiveParam.ClientIDKey & "\FDIC"
            .GetValue(strResult, "", strC)
        End With

        'ルートの場合の緊急対策
        '取得できない場合が稀にあったので
        If strC = "" And FName = "/" Then
            ' A missing root entry is rebuilt through GetRootID, which also writes "/" back into
            ' this cache whenever it has to ask the server.
            strC = GetRootID()
            If strC = "" Then
                Return ""
            End If
            Return strC
        End If

        PutErrorLog("SK:GetFDIC2:" & (System.Environment.TickCount - lngStartTime))

        'データがある場合、保持しているデータが有効期限内かを判断
        bolIsSafe = False

        ' A valid entry splits into exactly two parts, a timestamp and an ID. It counts as fresh
        ' only when the stamp has the "yyyy/MM/dd HH:mm" shape and fewer than mintEtcIDSafeTime
        ' minutes have passed. With 1, an entry stamped at 10:15 is fresh until the clock reaches
        ' 10:16, when DateDiff returns 1.
        arrStrage = Split(strC, ",")
        If arrStrage.Length = 2 Then
            PutErrorLog("SK:GetFDIC3:" & (System.Environment.TickCount - lngStartTime))

            '時刻データあり
            strC = arrStrage(1)
            '有効期限が↓の範囲内であればOK
            If arrStrage(1) <> "" Then
                If arrStrage(0) Like "20[0-9][0-9]/[0-1][0-9]/[0-3][0-9] [0-2][0-9]:[0-5][0-9]" Then
                    If mintEtcIDSafeTime > DateDiff(DateInterval.Minute, CDate(arrStrage(0)), Now) Then
                        bolIsSafe = True
                    End If
                End If
            End If

        End If

        'データがない、または有効期限外の場合
        PutErrorLog("SK:GetFDIC4:" & (System.Environment.TickCount - lngStartTime))
        ' A stale or malformed entry is checked against the server by fetching the item by ID. A
        ' 200 renews its timestamp; anything else, including a network failure reported as 0,
        ' removes the entry and returns "". A plain miss also ends in "", since strC is then empty
        ' and SaveFDIC ignores an empty ID.
        If bolIsSafe = False Then

            PutErrorLog("SK:GetFDIC5:" & (System.Environment.TickCount - lngStartTime))

            'サーバーに存在を確認する

            Dim strGetURL As String
            Dim stcCode As HttpStatusCode

            strGetURL = LIVEAPIURL & "me/drive/items/" & strC
            strResult = ""
            stcCode = GetContentV450(strGetURL, strResult)

            If stcCode = HttpStatusCode.OK Then
                '再度キャッシュに保存
                SaveFDIC(strLName, strC)
            Else
                PutErrorLog("SK:GetFDIC6:" & (System.Environment.TickCount - lngStartTime))

                'URLが取得できない場合
                '物理的に削除されているという扱い
                DeleteFDIC(strLName, False)
                strC = ""
            End If
        End If

        PutErrorLog("SK:GetFDIC7:" & (System.Environment.TickCount - lngStartTime))

        Return strC

    End Function

    ''' <summary>フォルダIDキャッシュをクリア</summary>
    ''' <param name="StringName">クリアする対象のパス（SkyDrive上）</param>
    ''' <param name="FolderFlg"> このパスがフォルダの場合、True/ファイルならFalse</param>
    Private Sub DeleteFDIC(ByVal StringName As String, ByVal FolderFlg As Boolean)
        Dim strKey As String
        Dim arrKeys() As String
        Dim lngKeys As Integer
        Dim i As Integer
        Dim bytConv() As Byte

        PutErrorLog("SK:DeleteFDIC(" & StringName & "=" & pclsSYS.Base64Encode(pclsSYS.StringToBytes(LCase(StringName), clsSystem.STRINGENCODETYPE.UTF8)) & ")")

        If StringName = "" Then
            Return
        End If

        '該当の名前を持つID要素をキャッシュから削除
        'パス名小文字化
        With pclsREG
            strKey = pclsSYS.Base64Encode(pclsSYS.StringToBytes(LCase(StringName), clsSystem.STRINGENCODETYPE.UTF8))
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\PelneVex\Account\" & LiveParam.MailAddress _
                & "\" & LiveParam.ClientIDKey & "\FDIC"

            'キー削除
            .DeleteKey(strKey)

            ' In folder mode, every entry whose decoded path starts with the given path, compared
            ' case-insensitively, is removed as well. For "/a/" that covers "/a/b/" and
            ' "/a/b/c.txt" but not "/ab.txt", and passing "/" empties the whole cache.
            If FolderFlg Then
                'フォルダの場合
                'フォルダIDの場合配下にぶら下がっている
                'すべてを消さないと駄目
                arrKeys = Nothing
                lngKeys = .Getkeys(arrKeys)
                If lngKeys <> 0 Then
                    For i = 0 To arrKeys.Length - 1
                        'base64でデコード
                        bytConv = pclsSYS.Base64Decode(arrKeys(i))
                        strKey = Encoding.GetEncoding(65001).GetString(bytConv)
                        If StringName.Length <= strKey.Length Then
                            'pathと部分一致なら
                            If LCase(StringName) = LCase(Mid(strKey, 1, StringName.Length)) Then
                                '削除
                                .DeleteKey(arrKeys(i))
                            End If
                        End If
                    Next
                End If
            End If
        End With
    End Sub

    ''' <summary>フォルダID追加（内部呼び出し）</summary>
    ''' <param name="StringName">フォルダパス</param>
    ''' <param name="ID">フォルダ配下ID(/の場合はRootID)</param>
    ''' <remarks>レジストリにID情報を保存する。</remarks>
    Private Sub SaveFDIC(ByVal StringName As String, ByVal ID As String)
        Dim strConv As String
        Dim bytConv() As Byte

        ' Empty paths and empty IDs are ignored, which lets callers pass a possibly empty ID
        ' without checking it first.
        If StringName = "" Or ID = "" Then
            Return
        End If

        bytConv = pclsSYS.StringToBytes(LCase(StringName), clsSystem.STRINGENCODETYPE.UTF8)
        strConv = pclsSYS.Base64Encode(bytConv)

        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\PelneVex\Account\" & LiveParam.MailAddress _
                & "\" & LiveParam.ClientIDKey & "\FDIC"

            ' The stored value is the current local time to the minute, a comma and the ID, which
            ' is exactly the shape GetFDIC parses. Saving an existing path overwrites its entry
            ' and renews its stamp.
            .SetValue(strConv, Format(Now, "yyyy/MM/dd HH:mm") & "," & ID)
        End With
    End Sub

    ''' <summary>ログインIDより、スカイドライブのRootフォルダへの配下確認</summary>
    ''' <returns> 取得できたID文字列</returns>
    Private Function GetRootID() As String
        Dim arrStrage() As String
        Dim lngStartTime As Integer = System.Environment.TickCount     '処理時間計測用
        Dim bolSafe As Boolean
        Dim strGetResult As String = ""
        Dim strGetURL As String
        Dim stcCode As HttpStatusCode

        PutErrorLog("SK:GetRootID:Start:" & (System.Environment.TickCount - lngStartTime))

        mstrErrorMessage = ""

        ' The root ID lives in its own RootID value on the account key. It is stamped the same way
        ' as cache entries but trusted for mintRootIDSafeTime (20) minutes.
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = "Software\Evdeza\PelneVex\Account\" &
            MailAddress & "\" & LiveParam.ClientIDKey

        strGetResult = ""
        bolSafe = False

        pclsREG.GetValue("RootID", "", strGetResult)
        PutErrorLog("SK:GetRootID2:" & (System.Environment.TickCount - lngStartTime))

        If strGetResult <> "" Then
            arrStrage = Split(strGetResult, ",")
            ' mstrRootID takes the cached ID even when it has expired; an expired value is
            ' replaced below, or "" is returned if the request fails.
            If arrStrage.Length = 2 Then
                '時刻データあり
                mstrRootID = arrStrage(1)

                '有効期限が↓の範囲内であればOK
                If arrStrage(1) <> "" Then
                    If arrStrage(0) Like "20[0-9][0-9]/[0-1][0-9]/[0-3][0-9] [0-2][0-9]:[0-5][0-9]" Then
                        If mintRootIDSafeTime > DateDiff(DateInterval.Minute, CDate(arrStrage(0)), Now) Then
                            bolSafe = True
                        End If
                    End If
                End If
            End If
        End If

        PutErrorLog("SK:GetRootID3:" & (System.Environment.TickCount - lngStartTime))

        If bolSafe = False Then
            '(RootIDがない or 有効期限がすぎてる)

            PutErrorLog("SK:GetRootID5:" & (System.Environment.TickCount - lngStartTime))

            strGetURL = LIVEAPIURL & "me/drive/root"
            ' Asks Graph for the drive root item, whose id field is the root ID.
            stcCode = GetContentV450(strGetURL, strGetResult)

            '成功ではない場合
            If stcCode <> HttpStatusCode.OK Then
                Return ""
            End If

            If strGetResult = "" Then
                Return ""
            End If

            PutErrorLog("SK:GetRootID6:" & (System.Environment.TickCount - lngStartTime))

            Dim jsn_obj As JObject
            Dim strRootID As String = ""

            Try
                jsn_obj = JsonConvert.DeserializeObject(strGetResult)
                strRootID = jsn_obj("id")

            Catch ex As Exception
                PutErrorLog("SK:GetRootID: Exception" & ex.Message())
            End Try

            PutErrorLog("SK:GetRootID7:" & (System.Environment.TickCount - lngStartTime))

            If strRootID <> "" Then

                '取得したRootIDを記録
                mstrRootID = strRootID
                ' The root is also cached under the path "/", so GetFiles("/") can resolve it
                ' through GetFDIC.
                SaveFDIC("/", mstrRootID)

                ' SaveFDIC has just pointed the shared pclsREG at the FDIC subkey, so the account
                ' key must be set again before RootID is written.
                pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                pclsREG.SubKey = "Software\Evdeza\PelneVex\Account\" &
                        MailAddress & "\" & LiveParam.ClientIDKey
                pclsREG.SetValue("RootID", Format(Now, "yyyy/MM/dd HH:mm") & "," & mstrRootID)

                Return mstrRootID
            Else
                ' A 200 reply without a readable id drops the whole path cache (a folder-mode
                ' delete of "/" matches every entry) together with the RootID value. A failed
                ' request has already returned "" above without touching the cache.
                PutErrorLog("SK:GetRootID8:" & (System.Environment.TickCount - lngStartTime))

                'だめだった時には一回消す
                DeleteFDIC("/", True)
                pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                pclsREG.SubKey = "Software\Evdeza\PelneVex\Account\" &
                        MailAddress & "\" & LiveParam.ClientIDKey
                pclsREG.DeleteKey("RootID")
                Return ""
            End If
        End If

        PutErrorLog("SK:GetRootID:End:" & (System.Environment.TickCount - lngStartTime))

        Return mstrRootID
    End Function

    ''' <summary>保存していたアカウント情報を削除する</summary>
    ''' <param name="RegClearFlg">アカウント情報を削除する場合、Trueをセットする。</param>
    ''' <returns>登録されているトークン と メールアドレスを消す。正常にクリアした場合はTrue</returns>
    Public Function ClearAccountInfo(ByVal RegClearFlg As Boolean) As Boolean
        Dim clsREG As clsRegistory

        ' With RegClearFlg set, the account's client subkey is deleted, taking the stored tokens,
        ' the RootID value and the path cache with it. ErrorMessage is set before each check, so a
        ' missing setting leaves the matching text.
        If RegClearFlg Then
            mstrErrorMessage = "MailAddressプロパティが指定されていません。"
            If LiveParam.MailAddress = "" Then Return False
            mstrErrorMessage = "ClientIDプロパティが指定されていません。"
            If LiveParam.ClientID = "" Then Return False

            clsREG = pclsREG
            clsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            With LiveParam
                clsREG.SubKey = "Software\Evdeza\PelneVex\Account\" & .MailAddress
                clsREG.DeleteSubKey(LiveParam.ClientIDKey)
            End With
            clsREG = Nothing
        End If

        '初期化
        mstrErrorMessage = ""

        ' The in-memory state is reset whether or not the registry was cleared, including the
        ' application title, the cached lists, and LiveParam through InitLiveParam.
        mstrRootID = ""
        mstrAppTitle = ""
        pstrAppTitle = ""
        InitLiveParam()
        mstrCurrentFolder = ""
        marrSDDI = Nothing
        marrSDFI = Nothing

        Return True
    End Function

    ''' <summary>エラー発生時、ログを記録するか</summary>
    Public Property OutputLog() As Boolean

        Get
            Return mbolOutputLogFlg
        End Get

        Set(ByVal value As Boolean)
            mbolOutputLogFlg = value
        End Set

    End Property

    ''' <summary>エラー発生時、ログファイル名。未設定の場合デフォルトファイル名</summary>
    <DispId(19)>
    Public Property ErrorLogFileName() As String

        Get
            Return mstrErrorLogFileName
        End Get

        Set(ByVal value As String)
            mstrErrorLogFileName = value
            ' An empty value restores the default path built in the constructor.
            If mstrErrorLogFileName = "" Then
                mstrErrorLogFileName = mstrDefErrorLogFileName
            End If
        End Set
    End Property

    ''' <summary>ログファイルへの出力処理（内部呼び出し）</summary>
    ''' <param name="Message">ログ出力メッセージ</param>
    Private Sub PutErrorLog(ByVal Message As String)

        ' Every method logs step labels with the milliseconds elapsed since it started, but
        ' nothing is written unless OutputLog is True.
        If mbolOutputLogFlg = False Then Return

        'ログは5MBを超えるとクリア
        If pclsFS.CheckFile(mstrErrorLogFileName) Then
            ' Once the file grows past 5242880 bytes (5 MB), it is deleted and restarted with a
            ' marker line, so the log stays near that size.
            If pclsFS.GetFileInfo(mstrErrorLogFileName, clsFileSystem.GFIII.Length) > 5242880 Then
                pclsFS.DeleteFile(mstrErrorLogFileName, clsFileSystem.FILEDELETEMODE.NoMessage)
                pclsFS.TextFileWrite(mstrErrorLogFileName,
                        "----- これより前のログは削除されました -----" & vbCrLf,
                        True, clsFileSystem.FILEENCODETYPE.UTF8)
            End If
        End If

        'ファイル出力処理
        pclsFS.TextFileWrite(mstrErrorLogFileName,
                Format(Now, "yyyy/MM/dd HH:mm:ss") & " " & Message & vbCrLf,
            True, clsFileSystem.FILEENCODETYPE.UTF8)
    End Sub

    ''' <summary> 直前に発生したエラーメッセージを返す</summary>
    <DispId(20)>
    Public ReadOnly Property ErrorMessage() As String
        Get
            Return mstrErrorMessage
        End Get
    End Property

    ''' <summary> 正常取得済みトークンのレジストリ保存の有無（初期値：True）</summary>
    <DispId(21)>
    Public Property SaveTokenFlg() As Boolean
        Get
            Return LiveParam.SaveTokenFlg
        End Get
        Set(ByVal value As Boolean)
            LiveParam.SaveTokenFlg = value
        End Set
    End Property

    ''' <summary> [設定値] 取得したいアクセス権限スコープ </summary>
    <DispId(22)>
    Public Property Scope() As String
        Get
            Return LiveParam.Scope
        End Get
        Set(ByVal value As String)
            Dim strWk As String
            strWk = value
            ' Spaces become %20 so the scope list can go straight into a URL query: "a b" is
            ' stored as "a%20b", and the getter returns the encoded form.
            strWk = strWk.Replace(" ", "%20")
            LiveParam.Scope = strWk
        End Set
    End Property
    ''' <summary> [設定値] Redirect URL </summary>
    <DispId(23)>
    Public Property RedirectURL() As String
        Get
            Return LiveParam.RedirectURL
        End Get
        Set(ByVal value As String)
            LiveParam.RedirectURL = value
        End Set
    End Property

    ''' <summary> [設定値] Client Secret </summary>
    <DispId(24)>
    Public Property ClientSecret() As String
        Get
            Return LiveParam.ClientSecret
        End Get
        Set(ByVal value As String)
            LiveParam.ClientSecret = value
        End Set
    End Property

    ''' <summary> [設定値] Client ID </summary>
    <DispId(25)>
    Public Property ClientID() As String
        Get
            Return LiveParam.ClientID
        End Get
        Set(ByVal value As String)
            LiveParam.ClientID = value
            ' A client ID key is derived only for a non-empty ID, and once a key exists pbolRunFlg
            ' is set, which IsAccess requires. Setting an empty ID keeps the previous key.
            If LiveParam.ClientID <> "" Then LiveParam.ClientIDKey = MakeClientIDKey(LiveParam.ClientID)
            If LiveParam.ClientIDKey <> "" Then pbolRunFlg = True
        End Set
    End Property

    ''' <summary> [設定値] メールアドレス </summary>
    <DispId(26)>
    Public Property MailAddress() As String
        Get
            Return LiveParam.MailAddress
        End Get
        Set(ByVal value As String)
            LiveParam.MailAddress = value
        End Set
    End Property

    ''' <summary> [プロパティ] スカイ・ドライブ上のルートID </summary>
    <DispId(27)>
    Public ReadOnly Property RootID() As String
        Get
            ' Reading this property may query the server when the cached root ID is older than 20
            ' minutes.
            Return GetRootID()
        End Get
    End Property

    ''' <summary> [プロパティ] OAuthヘルプの参照コンテキスト </summary>
    <DispId(28)>
    Public Property OAuthHelpContent() As String
        Get
            Return pstrHelpContent_OAuth
        End Get
        Set(value As String)
            pstrHelpContent_OAuth = value
        End Set
    End Property

    ''' <summary> [プロパティ] ヘルプファイル名 </summary>
    <DispId(29)>
    Public Property HelpFilePath() As String
        Get
            Return pstrHelpFilePath
        End Get
        Set(value As String)
            pstrHelpFilePath = value
        End Set
    End Property

    ''' <summary> プロキシ・オプション </summary>
    <DispId(30)>
    Public Property ProxyOpt() As Boolean
        Get
            Return pclsNETHTTP.ProxyOpt
        End Get
        Set(value As Boolean)
            pclsNETHTTP.ProxyOpt = value
        End Set
    End Property

    ''' <summary> [設定値] アプリケーションタイトル </summary>
    <DispId(31)>
    Public Property AppTitle() As String
        Get
            Return mstrAppTitle
        End Get
        Set(value As String)
            mstrAppTitle = value
            pstrAppTitle = mstrAppTitle
        End Set
    End Property
    Private mstrAppTitle As String = ""

    ''' <summary>OneDriveアカウントへの登録確認メッセージを表示する</summary>
    ''' <returns>ユーザーが「はい」を選択した場合、True</returns>
    Private Function ShowMessage() As Boolean
        Dim strMsg As String = ""

        ' An empty title is replaced by a generic word, and the field keeps it, so AppTitle
        ' returns that word from then on.
        If mstrAppTitle = "" Then
            mstrAppTitle = "アプリケーション"
        End If

        strMsg = strMsg & "　" & AppTitle & " でOneDriveにアクセスするには、アクセスしたい "
        strMsg = strMsg & "OneDriveのアカウントに、" & AppTitle & " を登録する必要があります。" & vbCrLf & vbCrLf

        ' A non-empty OriginalMessage is made to end with a line break, and the field keeps the
        ' change, so repeated prompts do not add further breaks.
        If mstrOriginalMessage <> "" AndAlso vbCrLf <> Mid(mstrOriginalMessage, Len(mstrOriginalMessage) - 1, 2) Then
            mstrOriginalMessage &= vbCrLf
        End If
        strMsg &= mstrOriginalMessage

        ' The help paragraph appears only when a help file path is set and the file exists. The
        ' same path and help context are passed to MessageBox.Show, which then offers a Help
        ' button.
        If pstrHelpFilePath <> "" AndAlso pclsFS.CheckFile(pstrHelpFilePath) Then
            strMsg = strMsg & "　OneDriveアカウントに、" & AppTitle & " を登録する手順については、"
            strMsg &= "ヘルプボタンを押して表示されるヘルプファイルにて確認してください。" & vbCrLf
            strMsg &= "　ご確認の上、登録処理をお願いします。" & vbCrLf & vbCrLf
        End If

        strMsg = strMsg & "　" & mstrAppTitle & "の登録処理を開始してもよろしいですか？"

        ' Only Yes returns True; IsAccess treats any other answer as a cancelled registration.
        If DialogResult.Yes = MessageBox.Show(strMsg, "OneDriveアカウントへのアプリケーションの登録",
                MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1,
                0, pstrHelpFilePath, pstrHelpContent_OAuth) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary> 通信した流量 </summary>
    Public ReadOnly Property TransferDataSize() As Long
        Get
            Return pclsNETHTTP.TransferDataSize
        End Get
    End Property

    ''' <summary> ファイルサイズ </summary>
    Public Function GetFileLen(ByVal FileName As String) As Long
        ' A failure gives 0 because GetFilePro returns a default structure, so an empty file and a
        ' failed lookup cannot be told apart.
        Return GetFilePro(FileName).Size
    End Function

    ''' <summary> ファイルリスト(スカイドライブルートディレクトリからの相対パス) </summary>
    ''' <param name="SeaString">ファイル名の検索パターン（Like形式）。空文字の場合は全件</param>
    Public ReadOnly Property FileList(Optional ByVal SeaString As String = "") As SkyDriveFileItem()
        Get
            ' With no pattern, or when the last listing had no files, the internal array itself is
            ' returned, which is then Nothing.
            If SeaString = "" OrElse marrSDFI Is Nothing Then
                Return marrSDFI
            End If

            Dim arrResult() As SkyDriveFileItem = Nothing
            Dim i As Integer = 0
            Dim lngCnt As Integer = 0

            ' The pattern uses VB Like syntax against the name only, so "*.txt" matches "a.txt".
            ' When nothing matches, the result is Nothing rather than an empty array.
            For i = 0 To marrSDFI.Length - 1
                If marrSDFI(i).Name Like SeaString Then
                    ReDim Preserve arrResult(lngCnt)
                    arrResult(lngCnt) = marrSDFI(i)
                    lngCnt = lngCnt + 1
                End If
            Next

            Return arrResult
        End Get
    End Property

    ''' <summary> フォルダーリスト(スカイドライブルートディレクトリからの相対パス) </summary>
    Public ReadOnly Property FolderList() As SkyDriveFolderItem()
        Get
            Return marrSDDI
        End Get
    End Property

    ''' <summary> [プロパティ] スカイ・ドライブ上の一つ上の親ディレクトリ名 </summary>
    Public ReadOnly Property ParentFolder() As String
        Get
            Return mstrParentFolder
        End Get
    End Property

    ''' <summary>ファイル/フォルダリストを更新</summary>
    Public Sub RefreshList()
        ' ClearFDIC drops the cache entries of the current folder and of everything beneath it
        ' before GetFiles runs. GetFiles then has to resolve the folder through GetFDIC again,
        ' which for "/" falls back to GetRootID. With no current folder set, the empty path clears
        ' every cache entry, and GetFiles returns False.
        ClearFDIC(mstrCurrentFolder)
        GetFiles(mstrCurrentFolder)
    End Sub

    ''' <summary> OAuth認証時に用いられる、ユーザーへの表示メッセージ</summary>
    ''' <remarks>この変数に値が与えられた場合は、登録を促す説明の後にこの文字列を表示します。</remarks>
    Public Property OriginalMessage() As String
        Get
            Return mstrOriginalMessage
        End Get
        Set(value As String)
            mstrOriginalMessage = value
        End Set
    End Property
    Private mstrOriginalMessage As String = ""

    ''' <summary>
    ''' [設定値] 親ウィンドウのハンドル。IsAccess実行時などにユーザーの承認を求める場合、実行してよいか表示する。
    ''' </summary>
    ''' <remarks>
    ''' <para>Visual Basic 6で開発する場合、[UserFormのフォームの親ウィンドウ].Hwndをセットしてください。</para>
    ''' </remarks>
    <DispId(39)>
    Public Property ParentHWnd() As Integer
        Get
            Return LiveParam.ParentHWnd
        End Get
        Set(ByVal value As Integer)
            LiveParam.ParentHWnd = value
        End Set
    End Property

    '通常OneDriveでは、呼ばなくていいやつ
    Function GetDropboxOAuthToken(ByVal uri As System.Uri) As String 'リダイレクトURL が OAuth2.0/token の場合
        ' pbolDropboxAuth is raised only for the duration of GetOAuthToken and is cleared on both
        ' return paths; on success the token is read from LiveParam.
        pbolDropboxAuth = True
        If GetOAuthToken() = False Then
            pbolDropboxAuth = False
            Return ""
        End If
        pbolDropboxAuth = False
        Return LiveParam.OAuthToken
    End Function

    ''' <summary>
    ''' Shared GET helper for JSON: it sends the Bearer token from LiveParam with a 360000 ms
    ''' timeout and reads the body as UTF-8 into ResultContent. HttpWebRequest raises a WebException
    ''' for error statuses, so a 401 or 404 comes back as 0 just like a network failure, and
    ''' ResultContent then keeps the caller's value.
    ''' </summary>
    Private Function GetContentV450(ByVal strUrl As String, ByRef ResultContent As String) As HttpStatusCode
        Dim request As HttpWebRequest = CType(WebRequest.Create(strUrl), HttpWebRequest)
        Dim stcCode As HttpStatusCode
        request.Method = "GET"
        request.Timeout = 360000 'タイムアウト値を設定
        request.Headers.Add(HttpRequestHeader.Authorization, "Bearer " & LiveParam.AccessToken)
        request.ContentType = "application/json"

        PutErrorLog("GetContentV450 URL=" & strUrl)

        Try
            Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
                stcCode = response.StatusCode
                Using stream As Stream = response.GetResponseStream()
                    Using sreader As StreamReader = New StreamReader(stream, Encoding.UTF8)
                        ResultContent = sreader.ReadToEnd()
                        PutErrorLog("GetContentV450 Result=" & ResultContent)
                    End Using
                End Using
            End Using
        Catch ex As WebException
            stcCode = 0
        End Try

        Return stcCode
    End Function

    Private Function GetFileContentV450(ByVal strUrl As String, ByRef ResultContent() As Byte) As HttpStatusCode
        Dim request As HttpWebRequest = CType(WebRequest.Create(strUrl), HttpWebRequest)
        Dim stcCode As HttpStatusCode
        request.Method = "GET"
        request.Timeout = 360000 'タイムアウト値を設定
        request.Headers.Add(HttpRequestHeader.Authorization, "Bearer " & LiveParam.AccessToken)
        request.ContentType = "application/json"

        PutErrorLog("GetFileContentV450 URL=" & strUrl)

        Try
            Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
                stcCode = response.StatusCode
                Using stream As Stream = response.GetResponseStream()
                    ' A Dim with upper bound 32768 gives a 32769-byte buffer. Chunks are copied
                    ' into a MemoryStream until Read returns 0, so the whole download is held in
                    ' memory before the caller writes it out.
                    Dim btrBuffer(32768) As Byte
                    Using memStream As MemoryStream = New MemoryStream()
                        Do
                            Dim size As Integer = stream.Read(btrBuffer, 0, btrBuffer.Length)
                            If size <= 0 Then
                                Exit Do
                            End If
                            memStream.Write(btrBuffer, 0, size)
                        Loop
                        ResultContent = memStream.ToArray
                        PutErrorLog("GetFileContentV450 Result size=" & ResultContent.Length)
                    End Using
                End Using
            End Using
        Catch ex As WebException
            stcCode = 0
        End Try

        Return stcCode
    End Function

    Private Function GetLocationV450(ByVal strUrl As String) As String
        Dim request As HttpWebRequest = CType(WebRequest.Create(strUrl), HttpWebRequest)
        Dim stcCode As HttpStatusCode
        Dim ResultLocation As String
        request.Method = "GET"
        request.Timeout = 360000 'タイムアウト値を設定
        request.Headers.Add(HttpRequestHeader.Authorization, "Bearer " & LiveParam.AccessToken)
        request.ContentType = "application/json"

        PutErrorLog("GetLocationV450 URL=" & strUrl)

        ResultLocation = ""
        Try
            Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
                stcCode = response.StatusCode
                ' Only a 302 response yields the Location header; any other status, or a
                ' WebException, returns an empty string.
                If stcCode = HttpStatusCode.Found Then
                    ResultLocation = response.Headers.Get("Location")
                End If
            End Using
        Catch ex As WebException
            stcCode = 0
        End Try

        Return ResultLocation
    End Function

    Private Function UploadFileV450(ByVal strUrl As String, ByRef ResultContent As String, ByVal strFileName As String) As HttpStatusCode
        PutErrorLog("UploadFileV450 URL=" & strUrl & " file=" & strFileName)

        Dim request As HttpWebRequest = CType(WebRequest.Create(strUrl), HttpWebRequest)
        request.Method = "PUT"
        request.Timeout = 360000 'タイムアウト値を設定
        request.Headers.Add(HttpRequestHeader.Authorization, "Bearer " & LiveParam.AccessToken)
        request.ContentType = "application/octet-stream"
        ' ContentLength is set to the file length before the body is written, and the file is
        ' copied in 4097-byte chunks (upper bound 4*1024). Only a WebException from GetResponse
        ' becomes 0; an error while opening the file or writing the body is not caught here.
        Dim reader As FileStream = New FileStream(strFileName, FileMode.Open, FileAccess.Read)
        request.ContentLength = reader.Length
        Dim wstream As System.IO.Stream = request.GetRequestStream()
        Dim buf(4 * 1024) As Byte
        Dim readSize As Integer = 0
        Do
            readSize = reader.Read(buf, 0, buf.Length)
            If (readSize = 0) Then
                Exit Do
            Else
                wstream.Write(buf, 0, readSize)
            End If
        Loop
        reader.Close()
        wstream.Close()

        PutErrorLog("UploadFileV450 Write done")

        Dim stcCode As HttpStatusCode

        Try
            Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
                stcCode = response.StatusCode
                Using stream As Stream = response.GetResponseStream()
                    Using sreader As StreamReader = New StreamReader(stream, Encoding.UTF8)
                        ResultContent = sreader.ReadToEnd()
                        PutErrorLog("UploadFileV450 Result=" & ResultContent)
                    End Using
                End Using
            End Using
        Catch ex As WebException
            stcCode = 0
        End Try

        Return stcCode
    End Function

    ''' <summary>
    ''' Common body for PostV450 and PatchV450: it sends strSend as UTF-8 JSON with the given method
    ''' and reads the reply text. Status 0 stands for any WebException, HTTP error statuses
    ''' included.
    ''' </summary>
    Private Function PostOrPatchV450(ByVal strUrl As String,
                                     ByRef ResultContent As String,
                                     ByVal strSend As String,
                                     ByVal strMethod As String) As HttpStatusCode
        Dim bytSend As Byte()
        Dim stcCode As HttpStatusCode

        PutErrorLog("PostOrPatchV450 " & strMethod & " URL=" & strUrl)

        Dim request As HttpWebRequest = CType(WebRequest.Create(strUrl), HttpWebRequest)
        request.Method = strMethod
        request.Timeout = 360000 'タイムアウト値を設定
        request.Headers.Add(HttpRequestHeader.Authorization, "Bearer " & LiveParam.AccessToken)
        request.ContentType = "application/json"
        ' ContentLength counts UTF-8 bytes, not characters; a name of three Japanese characters
        ' adds nine bytes to the body.
        bytSend = Encoding.UTF8.GetBytes(strSend)
        request.ContentLength = bytSend.Length
        Dim wstream As System.IO.Stream = request.GetRequestStream()
        wstream.Write(bytSend, 0, bytSend.Length)
        wstream.Close()

        PutErrorLog("PostOrPatchV450 Write done")

        Try
            Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
                stcCode = response.StatusCode
                PutErrorLog("PostOrPatchV450 status=" & CInt(stcCode))
                Using stream As Stream = response.GetResponseStream()
                    Using sreader As StreamReader = New StreamReader(stream, Encoding.UTF8)
                        ResultContent = sreader.ReadToEnd()
                        PutErrorLog("PatchV450 Result=" & ResultContent)
                    End Using
                End Using
            End Using
        Catch ex As WebException
            PutErrorLog("PostOrPatchV450 exception " & ex.Message)
            stcCode = 0
        End Try

        Return stcCode
    End Function

    Private Function PatchV450(ByVal strUrl As String, ByRef ResultContent As String, ByVal strSend As String) As HttpStatusCode
        Dim ret As HttpStatusCode
        ret = PostOrPatchV450(strUrl, ResultContent, strSend, "PATCH")
        Return ret
    End Function

    Private Function PostV450(ByVal strUrl As String, ByRef ResultContent As String, ByVal strSend As String) As HttpStatusCode
        Dim ret As HttpStatusCode
        ret = PostOrPatchV450(strUrl, ResultContent, strSend, "POST")
        Return ret
    End Function

    ''' <summary>
    ''' Sends a DELETE to the URL with the Bearer token and reads no body. A 200 or 204 is returned
    ''' as it is, and any WebException gives 0.
    ''' </summary>
    Private Function DeleteV450(ByVal strUrl As String) As HttpStatusCode
        Dim stcCode As HttpStatusCode

        PutErrorLog("DeleteV450 URL=" & strUrl)

        Dim request As HttpWebRequest = CType(WebRequest.Create(strUrl), HttpWebRequest)
        request.Method = "DELETE"
        request.Timeout = 360000 'タイムアウト値を設定
        request.Headers.Add(HttpRequestHeader.Authorization, "Bearer " & LiveParam.AccessToken)

        Try
            Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
                stcCode = response.StatusCode
            End Using
        Catch ex As WebException
            stcCode = 0
        End Try

        Return stcCode
    End Function

End Class

End Namespace
