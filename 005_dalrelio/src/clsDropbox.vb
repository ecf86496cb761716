' Wraps the Dropbox HTTP API for one account: it gets and refreshes OAuth 2 tokens, keeps a cached
' listing of one Dropbox folder, and moves, deletes, creates, uploads, downloads and restores
' files. The file operations start with IsAccess. IsAccess checks the settings, loads, refreshes
' or interactively gets tokens through GetOAuthToken, and uses AccessCheck to confirm that the
' signed-in account's e-mail matches UserAddress. PrepareRequestSub builds each request and
' GetResponseSub sends it; DecodeJson flattens each JSON reply into parallel arrays of
' slash-joined key paths and values, which each caller matches by path. Setting CurrentFolder
' refills the folder and file arrays through GetMetadata, and FileExists, FolderExists and
' GetFileLen move CurrentFolder to look things up. Failures return False or Nothing and leave
' their text in mstrErrorMessage, which most operations clear when they start.
Option Strict Off
Option Explicit On
Public Class clsDropbox

    ''' <summary>
    ''' Selects the wording in GetErrorString; GetResponseSub passes FILES for every request.
    ''' </summary>
    Private Enum DropBoxCommand
        TOKEN = 1
        ACCOUNTINFO = 2
        FILES = 3
        METADATA = 4
        THUMBNAILS = 5
        FILEOPS_COPY = 6
        FILEOPS_CREATEFOLDER = 7
        FILEOPS_DELETE = 8
        FILEOPS_MOVE = 9
        REQUEST_TOKEN = 10
        REVISIONS = 11
        RESTORE = 12
    End Enum
    ''' <summary>
    ''' Direction for ConvPassword: ENCODE protects a token and Base64-encodes it for the registry,
    ''' and DECODE reverses that.
    ''' </summary>
    Private Enum CPCM
        ENCODE
        DECODE
    End Enum
    Public UserAddress As String = ""
    Public ParentWindowHandle As Integer = 0
    Public AppTitle As String = ""
    Public HelpFilePath As String = ""
    Public HelpContent As String = ""
    Enum CJSONUMODE
        Encode = 1
        Decode = 2
    End Enum
    ''' <summary>
    ''' When True, GetOAuthToken and RefreshOAuthToken write all three tokens to the registry under
    ''' SaveTokenKey after each success.
    ''' </summary>
    Public OAKeySave As Boolean = False
    ''' <summary>
    ''' GetAcountInfo sets this to True after its first account request fails, then retries once; it
    ''' does not reset it.
    ''' </summary>
    Public ProxyOpt As Boolean = False
    ''' <summary>
    ''' Holds the authorization code typed into the OAuthManual dialog; IsOAuthToken treats a
    ''' non-empty code plus a non-empty access token as being signed in.
    ''' </summary>
    Private OAuthToken As String = ""
    Private OAuthAccessToken As String = ""
    ''' <summary>
    ''' Kept across refreshes: a refresh reply without refresh_token leaves the old value in place.
    ''' </summary>
    Private OAuthRefreshToken As String = ""
    Private AccessConsumerKey As String = ""
    Private AccessSecretConsumerKey As String = ""
    Public mstrErrorMessage As String = ""
    ''' <summary>
    ''' Folders and files of mstrCurrentFolder as filled by GetMetadata, trimmed to their exact
    ''' counts, or Nothing when the listing is empty or failed.
    ''' </summary>
    Private marrDBDI() As DropBoxFolderItem
    Private marrDBFI() As DropBoxFileItem
    Private mstrCurrentFolder As String = ""
    Private mclsOAuth As New clsOAuth
    Private mstrParentFolder As String = ""
    Private mstrSaveTokenKey As String = ""

    ''' <summary>
    ''' Environment.TickCount of the last started refresh; 0 means no refresh is recorded, so
    ''' RefreshOAuthToken stores 1 in place of a real tick of 0.
    ''' </summary>
    Private tickAccessTokenRetrieved As Integer = 0
    ''' <summary>
    ''' A recent refresh only counts for the address it was made for; a change of UserAddress forces
    ''' a new one.
    ''' </summary>
    Private strUserAddressTokenRetrieved As String = ""

    ''' <summary>
    ''' Sets the app key and secret that become client_id and client_secret in the token requests;
    ''' IsParam requires both to be non-empty.
    ''' </summary>
    Sub New()
        AccessConsumerKey = "YOUR_DROPBOX_APP_KEY"
        AccessSecretConsumerKey = "YOUR_DROPBOX_APP_SECRET"
    End Sub

    ''' <summary>
    ''' Storage figures from get_space_usage as raw text: Quota comes from allocation/allocated and
    ''' Normal from used.
    ''' </summary>
    Public Structure AIQI
        Dim QIShared As String
        Dim Quota As String
        Dim Normal As String
    End Structure

    ''' <summary>
    ''' Filled by GetAcountInfo from get_current_account and get_space_usage; AccessCheck relies
    ''' only on EMail.
    ''' </summary>
    Public Structure AcountInfo
        Dim Referral_Link As String
        Dim Display_Name As String
        Dim UID As String
        Dim Country As String
        Dim QuotaInfo As AIQI
        Dim EMail As String
    End Structure

    ''' <summary>
    ''' One file entry. Name is the last path segment of FullName, LastDate comes from
    ''' client_modified, and only GetRevisions fills Rev.
    ''' </summary>
    Public Structure DropBoxFileItem
        Dim Name As String
        Dim FullName As String
        Dim Size As Long
        Dim LastDate As Date
        Dim Rev As String
    End Structure

    ''' <summary>
    ''' One folder entry; GetMetadata always ends FullName with a slash.
    ''' </summary>
    Public Structure DropBoxFolderItem
        Dim Name As String
        Dim FullName As String
        Dim LastDate As Date
    End Structure

    ''' <summary>
    ''' Restores FileName to revision Rev through files/restore and returns True when the server
    ''' answers 200; the reply body is discarded. Rev goes in without JSON escaping, so it must be a
    ''' plain revision string such as GetRevisions returns.
    ''' </summary>
    Public Function Restore(ByVal FileName As String, ByVal Rev As String) As Boolean

        If FileName = "" Then Return False
        ' Dropbox paths are absolute, so "a.txt" becomes "/a.txt".
        If Mid(FileName, 1, 1) <> "/" Then FileName = "/" & FileName
        If IsAccess() = False Then Return False
        Dim request As Net.HttpWebRequest
        mstrErrorMessage = ""

        request = PrepareRequestSub(DropboxURL("api.dropboxapi.com") & "/2/files/restore")
        Dim strJsonInput As String
        strJsonInput = "{""path"":" & """" & EncodeJsonYen(FileName) & """" & _
                "," & """rev"":" & """" & Rev & """" & _
                "}"
        SetJsonInputContent(request, strJsonInput)
        Dim resp As Net.HttpWebResponse
        resp = GetResponseSub(request)
        If resp Is Nothing Then Return False
        resp.Close()

        Return True

    End Function

    ''' <summary>
    ''' Lists the stored revisions of FileName through files/list_revisions as DropBoxFileItem
    ''' values with Rev set, in the order of the reply. Returns Nothing when there are none or when
    ''' the call fails.
    ''' </summary>
    Public Function GetRevisions(ByVal FileName As String) As DropBoxFileItem()

        If FileName = "" Then Return Nothing
        If Mid(FileName, 1, 1) <> "/" Then FileName = "/" & FileName
        If IsAccess() = False Then Return Nothing
        Dim request As Net.HttpWebRequest
        mstrErrorMessage = ""

        request = PrepareRequestSub(DropboxURL("api.dropboxapi.com") & "/2/files/list_revisions")
        Dim strJsonInput As String
        strJsonInput = "{""path"":" & """" & EncodeJsonYen(FileName) & """" & _
                "}"
        SetJsonInputContent(request, strJsonInput)
        Dim resp As Net.HttpWebResponse
        resp = GetResponseSub(request)
        If resp Is Nothing Then Return Nothing

        Dim strJson As String = ReadJsonResponse(resp)
        If strJson Is Nothing Then Return Nothing

        Dim arrTag() As String = Nothing
        Dim arrData() As String = Nothing
        ' Each entry field arrives as a tag such as "entries/[00000001/rev", where the eight hex
        ' digits number the array element from 1.
        Dim entryCount As Integer = DecodeJson(strJson, arrTag, arrData)

        Dim arrItem() As DropBoxFileItem = Nothing


        Dim strEntryPrev As String = ""
        Dim strFullNamePrev As String = ""
        Dim strNamePrev As String = ""
        Dim lngSizePrev As Long = 0
        Dim strRevPrev As String = ""
        Dim dateLastPrev As Date = Nothing
        Dim indexArrayItem As Integer = 0
        ' The loop runs one step past the last tag. That step uses a sentinel entry number that
        ' differs from every real one, so the last collected entry is flushed. With no tags,
        ' entryCount is 0 and only the sentinel step runs, so arrTag and arrData, which are
        ' Nothing then, are never read.
        For index As Integer = 0 To entryCount
            Dim strEntry As String
            If index = entryCount Then
                strEntry = "entries/[FFFFFFFF]/"
            Else
                strEntry = arrTag(index)
            End If
            If Left(strEntry, 9) = "entries/[" Then
                ' Characters 10 to 17 hold the hex entry number; a new number means the fields of
                ' the previous entry are complete.
                Dim strEntryNo As String = Mid(strEntry, 10, 8)
                If strEntryNo <> strEntryPrev Then
                    ' An entry without path_display is dropped. The array grows in steps of ten
                    ' spare slots and is trimmed after the loop.
                    If strFullNamePrev <> "" Then
                        If arrItem Is Nothing Then
                            ReDim arrItem(10)
                        ElseIf arrItem.Length <= indexArrayItem Then
                            ReDim Preserve arrItem(indexArrayItem + 10)
                        End If
                        With arrItem(indexArrayItem)
                            .FullName = strFullNamePrev
                            .LastDate = dateLastPrev
                            .Name = strNamePrev
                            .Size = lngSizePrev
                            .Rev = strRevPrev
                        End With
                        indexArrayItem = indexArrayItem + 1
                    End If
                    strEntryPrev = strEntryNo
                    strFullNamePrev = ""
                    strNamePrev = ""
                    lngSizePrev = 0
                    strRevPrev = ""
                    dateLastPrev = Nothing
                End If
                If index = entryCount Then Exit For
                ' Skips "entries/[" (9 characters), the eight digits and the slash, which leaves
                ' the field name, such as "path_display". Nested fields keep their own slashes and
                ' match no case.
                Dim strEachTag As String = Mid(strEntry, 19)
                Select Case strEachTag
                    Case "path_display"
                        strFullNamePrev = arrData(index)
                        ' Name is everything after the last slash: "/a/b.txt" gives "b.txt".
                        strNamePrev = Mid(strFullNamePrev, InStrRev(strFullNamePrev, "/") + 1)
                    Case "size"
                        lngSizePrev = Val(arrData(index))
                    Case "client_modified"
                        dateLastPrev = ParseDateTimeExact(arrData(index))
                    Case "rev"
                        strRevPrev = arrData(index)
                End Select
            End If
        Next
        ' Cuts the spare slots so that Length equals the number of revisions.
        If indexArrayItem > 0 Then
            ReDim Preserve arrItem(indexArrayItem - 1)
        End If


        Return arrItem

    End Function

    ''' <summary>
    ''' Registry subkey under HKEY_CURRENT_USER where tokens are kept. One leading and one trailing
    ''' backslash are stripped, so "\Software\App\" is stored as "Software\App".
    ''' </summary>
    Public Property SaveTokenKey() As String
        Get
            Return mstrSaveTokenKey
        End Get
        Set(ByVal Value As String)
            mstrSaveTokenKey = Value
            If "\" = mstrSaveTokenKey.Substring(0, 1) Then mstrSaveTokenKey = mstrSaveTokenKey.Substring(1)
            If "\" = mstrSaveTokenKey.Substring(mstrSaveTokenKey.Length - 1, 1) Then mstrSaveTokenKey = mstrSaveTokenKey.Substring(0, mstrSaveTokenKey.Length - 1)
        End Set
    End Property

    ''' <summary>
    ''' Gets a usable access token in up to three stages and returns True at the first that works.
    ''' First it refreshes with tokens already in memory, then it refreshes with tokens read back
    ''' from the registry. Last comes the interactive authorization-code flow through the
    ''' OAuthManual dialog, whose code is exchanged at /oauth2/token. The UserAddress, SaveTokenKey
    ''' and app key checks guard only the second and third stages. Tokens are saved when OAKeySave
    ''' is True.
    ''' </summary>
    Public Function GetOAuthToken() As Boolean


        InfoErrorLog("DBCLS:GOT(CHECK1(" & (OAuthToken <> "").ToString & ":" & (OAuthAccessToken <> "").ToString & "))")
        ' RefreshOAuthToken can succeed without any request when the last refresh for this address
        ' is less than 58 minutes old.
        If OAuthToken <> "" And OAuthAccessToken <> "" And OAuthRefreshToken <> "" Then
            If RefreshOAuthToken() = True Then Return True
        End If

        InfoErrorLog("DBCLS:GOT(CHECK2(" & UserAddress & ":" & mstrSaveTokenKey & ":" & AccessConsumerKey & "))")
        If UserAddress = "" Then Return False
        If mstrSaveTokenKey = "" Then Return False
        If AccessConsumerKey = "" Then Return False

        ' Memory is cleared so that the registry stage starts from empty tokens; all three values
        ' are needed before a refresh is tried.
        OAuthToken = ""
        OAuthAccessToken = ""
        OAuthRefreshToken = ""
        Dim strBaseKey As String = "HKEY_CURRENT_USER\" & mstrSaveTokenKey

        ' Reads OAKey2, OAToken2 and OAToken3 in turn, and ConvPassword DPAPI-decodes each one.
        ' The chain stops at the first value that is missing or fails to decode, because
        ' ConvPassword then returns "". A missing key yields Nothing, which VB string comparison
        ' treats as equal to "".
        Dim strWork As String = My.Computer.Registry.GetValue(strBaseKey, "OAKey2", "")
        InfoErrorLog("DBCLS:GOT(CHECK3(" & strWork & "))")
        If strWork <> "" Then
            strWork = ConvPassword(strWork, CPCM.DECODE)
            If strWork <> "" Then
                OAuthToken = strWork
                strWork = My.Computer.Registry.GetValue(strBaseKey, "OAToken2", "")
                If strWork <> "" Then
                    strWork = ConvPassword(strWork, CPCM.DECODE)
                    If strWork <> "" Then
                        OAuthAccessToken = strWork
                        strWork = My.Computer.Registry.GetValue(strBaseKey, "OAToken3", "")
                        If strWork <> "" Then
                            strWork = ConvPassword(strWork, CPCM.DECODE)
                            If strWork <> "" Then
                                OAuthRefreshToken = strWork
                                If RefreshOAuthToken() = True Then Return True
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Reached when no stored set works; all tokens are cleared before the interactive flow.
        OAuthToken = ""
        OAuthAccessToken = ""
        OAuthRefreshToken = ""

        InfoErrorLog("DBCLS:GOT(CHECK4)")
        Dim keysvalues = New Dictionary(Of String, String)()


        ' token_access_type=offline asks Dropbox for a refresh token alongside the access token,
        ' and the later steps require both.
        Dim siteUrl As New System.Uri(DropboxURL("www.dropbox.com") & "/oauth2/authorize?response_type=code&client_id=" & AccessConsumerKey & "&token_access_type=offline")
        Dim dlg As New OAuthManual
        dlg.AuthorizationURL = siteUrl
        ' The dialog is modal; an empty AccessCode ends the flow with False.
        dlg.ShowDialog()
        OAuthToken = dlg.AccessCode
        dlg = Nothing
        If OAuthToken = "" Then Return False

        Dim request As Net.HttpWebRequest
        ' The code, app key and secret travel as query parameters with an empty POST body.
        request = DirectCast(Net.HttpWebRequest.Create(DropboxURL("api.dropboxapi.com") & "/oauth2/token?" _
                            & "client_id=" & AccessConsumerKey _
                            & "&client_secret=" & AccessSecretConsumerKey _
                            & "&code=" & OAuthToken _
                            & "&grant_type=authorization_code"), _
                            System.Net.HttpWebRequest)
        request.Method = "POST"
        ' The body is empty; Mono, unlike .NET Framework, sends no Content-Length for one unless set.
        request.ContentLength = 0

        mclsOAuth.SetProxy(request)

        Dim resp As Net.HttpWebResponse = GetResponseSub(request)
        If resp Is Nothing Then
            mstrErrorMessage = "OAuth認証のアクセストークンが取得できませんでした。" & vbCrLf & mstrErrorMessage
            Return False
        End If

        Dim strReq As String = ReadJsonResponse(resp)
        If strReq Is Nothing Then
            mstrErrorMessage = "OAuth認証のアクセストークンが取得できませんでした。" & vbCrLf & mstrErrorMessage
        End If

        Dim arrTag() As String = Nothing
        Dim arrData() As String = Nothing
        ' The token fields are top-level keys, so their tags are the bare key names.
        Dim entryCount As Integer = DecodeJson(strReq, arrTag, arrData)
        For index As Integer = 0 To entryCount - 1
            Dim strEntry As String
            strEntry = arrTag(index)
            Select Case strEntry
                Case "access_token"
                    OAuthAccessToken = arrData(index)
                Case "refresh_token"
                    OAuthRefreshToken = arrData(index)
            End Select
        Next

        ' Both tokens are required; on failure the raw reply becomes part of the error message.
        If OAuthAccessToken = "" Or OAuthRefreshToken = "" Then
            mstrErrorMessage = "OAuth認証のアクセストークンが取得できませんでした。" & vbCrLf & strReq
            Return False
        End If
        InfoErrorLog("DBCLS:GOT(CHECK6(" & (OAuthToken <> "").ToString & ":" & (OAuthAccessToken <> "").ToString & "))")
        If OAKeySave = True Then
            My.Computer.Registry.SetValue(strBaseKey, "OAKey2", ConvPassword(OAuthToken, CPCM.ENCODE))
            My.Computer.Registry.SetValue(strBaseKey, "OAToken2", ConvPassword(OAuthAccessToken, CPCM.ENCODE))
            My.Computer.Registry.SetValue(strBaseKey, "OAToken3", ConvPassword(OAuthRefreshToken, CPCM.ENCODE))
        End If

        Return True

    End Function

    ''' <summary>
    ''' Exchanges the refresh token for a new access token at /oauth2/token, at most once per 58
    ''' minutes per UserAddress; inside that window it returns True at once. Any failure clears the
    ''' recorded time so the next call tries again, and a success saves the tokens when OAKeySave is
    ''' True.
    ''' </summary>
    Public Function RefreshOAuthToken() As Boolean

        Dim tickCurrent As Integer = Environment.TickCount
        ' Elapsed time is computed as a Long and masked to 32 bits, so the wrap of TickCount is
        ' handled. For example, last = 2147483000 and now = -2147483000 give -4294966000, which
        ' masks to 1296 ms. 3480000 ms is 58 minutes.
        If tickAccessTokenRetrieved = 0 Or (((CLng(tickCurrent) - tickAccessTokenRetrieved) And &HFFFFFFFFL) >= 3480000) Or strUserAddressTokenRetrieved <> UserAddress Then
            ' The time is recorded before the request is sent and cleared again if the refresh fails.
            tickAccessTokenRetrieved = tickCurrent
            ' 0 is reserved for "no refresh recorded".
            If tickAccessTokenRetrieved = 0 Then tickAccessTokenRetrieved = 1
            strUserAddressTokenRetrieved = UserAddress
        Else
            Return True
        End If

        Dim request As Net.HttpWebRequest
        ' Uses grant_type=refresh_token; as in the code exchange, every parameter is in the query
        ' string and the body is empty.
        request = DirectCast(Net.HttpWebRequest.Create(DropboxURL("api.dropboxapi.com") & "/oauth2/token?" _
                            & "client_id=" & AccessConsumerKey _
                            & "&client_secret=" & AccessSecretConsumerKey _
                            & "&grant_type=refresh_token" _
                            & "&refresh_token=" & OAuthRefreshToken), _
                            System.Net.HttpWebRequest)
        request.Method = "POST"
        request.ContentLength = 0

        mclsOAuth.SetProxy(request)

        Dim resp As Net.HttpWebResponse = GetResponseSub(request)
        If resp Is Nothing Then
            tickAccessTokenRetrieved = 0
            Return False
        End If

        Dim strReq As String = ReadJsonResponse(resp)
        If strReq Is Nothing Then
            tickAccessTokenRetrieved = 0
            Return False
        End If

        Dim arrTag() As String = Nothing
        Dim arrData() As String = Nothing
        Dim entryCount As Integer = DecodeJson(strReq, arrTag, arrData)
        ' Only keys present in the reply overwrite the fields, so a reply without refresh_token
        ' keeps the current one.
        For index As Integer = 0 To entryCount - 1
            Dim strEntry As String
            strEntry = arrTag(index)
            Select Case strEntry
                Case "access_token"
                    OAuthAccessToken = arrData(index)
                Case "refresh_token"
                    OAuthRefreshToken = arrData(index)
            End Select
        Next

        If OAuthAccessToken = "" Or OAuthRefreshToken = "" Then
            tickAccessTokenRetrieved = 0
            Return False
        End If

        If OAKeySave = True Then
            Dim strBaseKey As String = "HKEY_CURRENT_USER\" & mstrSaveTokenKey
            My.Computer.Registry.SetValue(strBaseKey, "OAKey2", ConvPassword(OAuthToken, CPCM.ENCODE))
            My.Computer.Registry.SetValue(strBaseKey, "OAToken2", ConvPassword(OAuthAccessToken, CPCM.ENCODE))
            My.Computer.Registry.SetValue(strBaseKey, "OAToken3", ConvPassword(OAuthRefreshToken, CPCM.ENCODE))
        End If

        Return True

    End Function

    ''' <summary>
    ''' Reloads the current folder directly, because assigning the same value to CurrentFolder does
    ''' not reload it.
    ''' </summary>
    Public Sub RefreshMetaList()

        GetMetadata(mstrCurrentFolder)

    End Sub

    ''' <summary>
    ''' Bytes moved so far by PutFile or GetFile. It grows with each 8 KB chunk and is reset to 0
    ''' when those calls start and when they succeed.
    ''' </summary>
    Private lngTransferDataSize As Long = 0
    Public ReadOnly Property TransferDataSize() As Long
        Get
            Return lngTransferDataSize
        End Get
    End Property

    ''' <summary>
    ''' Returns the size of FileName from the cached listing of its folder, or 0 when the folder or
    ''' the file is not found, so 0 also covers an empty file. It may switch CurrentFolder, which
    ''' reloads the listings, and switches back before returning.
    ''' </summary>
    Public Function GetFileLen(ByVal FileName As String) As Long

        Dim strOldFolder As String = Me.CurrentFolder

        ' Splits at the last slash: "/a/b.txt" gives folder "/a/" and name "b.txt", and a name
        ' without a slash is looked up in "/".
        Dim lngSlashPoint As Integer = InStrRev(FileName, "/")
        Dim strFolder As String = Mid(FileName, 1, lngSlashPoint)
        Dim strRight As String = Mid(FileName, lngSlashPoint + 1)
        If strFolder = "" Then strFolder = "/"
        ' Only a different folder, compared without case, needs a lookup. FolderExists leaves
        ' CurrentFolder at the parent, so the folder is then set explicitly.
        If LCase(Me.CurrentFolder) <> LCase(strFolder) Then
            If Me.FolderExists(strFolder) Then
                Me.CurrentFolder = strFolder
            Else
                Me.CurrentFolder = strOldFolder
                Return 0
            End If
        End If

        ' The first name that matches without regard to case wins.
        If marrDBFI IsNot Nothing Then
            For index As Integer = 0 To marrDBFI.Length - 1
                If LCase(strRight) = LCase(marrDBFI(index).Name) Then
                    Dim lngFileLen As Long = marrDBFI(index).Size
                    If LCase(Me.CurrentFolder) <> LCase(strOldFolder) Then
                        Me.CurrentFolder = strOldFolder
                    End If
                    Return lngFileLen
                End If
            Next
        End If

        If LCase(Me.CurrentFolder) <> LCase(strOldFolder) Then
            Me.CurrentFolder = strOldFolder
        End If

        Return 0

    End Function

    ''' <summary>
    ''' Parent of CurrentFolder, derived by its setter; it is "/" for the root and for top-level
    ''' folders.
    ''' </summary>
    Public ReadOnly Property ParentFolder() As String
        Get
            Return mstrParentFolder
        End Get
    End Property

    ''' <summary>
    ''' Getting is free. Setting a path that differs without regard to case calls GetMetadata, and
    ''' only if that succeeds does it store the path and derive ParentFolder.
    ''' </summary>
    Public Property CurrentFolder() As String
        Get
            Return mstrCurrentFolder
        End Get
        Set(ByVal Value As String)
            If LCase(mstrCurrentFolder) <> LCase(Value) Then
                If GetMetadata(Value) = True Then
                    mstrCurrentFolder = Value

                    Dim path As String = Me.mstrCurrentFolder
                    Dim slashPoint As Integer = 0

                    If path = "" Or path = "/" Then
                        Me.mstrParentFolder = "/"
                        Return
                    End If

                    ' A trailing slash is ignored: "/a/b/" becomes "/a/b", whose parent is "/a".
                    ' In "/a" the only slash is at position 1, so the parent is "/".
                    If InStrRev(path, "/") = Len(path) Then
                        path = Mid(path, 1, Len(path) - 1)
                    End If

                    slashPoint = InStrRev(path, "/")
                    If slashPoint <= 1 Then
                        Me.mstrParentFolder = "/"
                    Else
                        Me.mstrParentFolder = Mid(path, 1, slashPoint - 1)
                    End If

                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Checks whether FileName is in the listing of its folder, comparing names without regard to
    ''' case. Like GetFileLen, it first confirms the folder through FolderExists and moves
    ''' CurrentFolder there. It restores the original folder on every return path, so one call can
    ''' trigger several listing requests.
    ''' </summary>
    Public Function FileExists(ByVal FileName As String) As Boolean

        Dim strCurrentFolder As String = Me.CurrentFolder

        ' Same split as in GetFileLen; a bare name is looked for in "/".
        Dim lngSlashPoint As Integer = InStrRev(FileName, "/")
        Dim strFolder As String = Mid(FileName, 1, lngSlashPoint)
        Dim strRight As String = Mid(FileName, lngSlashPoint + 1)
        If strFolder = "" Then strFolder = "/"
        If Me.FolderExists(strFolder) = True Then
            Me.CurrentFolder = strFolder
            If marrDBFI IsNot Nothing Then
                For index As Integer = 0 To marrDBFI.Length - 1
                    If LCase(strRight) = LCase(marrDBFI(index).Name) Then
                        Me.CurrentFolder = strCurrentFolder
                        Return True
                    End If
                Next
            End If
            Me.CurrentFolder = strCurrentFolder
            Return False
        Else
            Me.CurrentFolder = strCurrentFolder
            Return False
        End If

    End Function

    ''' <summary>
    ''' Tells whether FolderName exists by listing its parent and looking for the last segment among
    ''' the folder entries, without regard to case. It leaves CurrentFolder at that parent, and its
    ''' callers set the folder they need afterwards. "" returns False and "/" returns True without
    ''' any request.
    ''' </summary>
    Public Function FolderExists(ByVal FolderName As String) As Boolean

        Dim path As String = FolderName
        Dim strOldFolder As String = Me.CurrentFolder
        Dim strParentFolder As String = ""
        Dim strRightFolder As String = ""
        Dim slashPoint As Integer = 0

        'Load Check
        If path = "" Then Return False
        If path = "/" Then Return True

        'get parent folder
        If InStrRev(path, "/") = Len(path) Then
            path = Mid(path, 1, Len(path) - 1)
        End If
        ' "/a/b/" splits into parent "/a" and name "b", and "/a" splits into parent "/" and name
        ' "a".
        slashPoint = InStrRev(path, "/")
        If slashPoint <= 1 Then
            strParentFolder = "/"
            strRightFolder = Mid(path, 2)
        Else
            strParentFolder = Mid(path, 1, slashPoint - 1)
            strRightFolder = Mid(path, slashPoint + 1)
        End If

        ' Loads the parent's listing unless it is already current. If the listing fails, the
        ' folder array is Nothing and the result is False.
        Me.CurrentFolder = strParentFolder
        If marrDBDI Is Nothing Then Return False

        For index As Integer = 0 To marrDBDI.Length - 1
            If LCase(strRightFolder) = LCase(marrDBDI(index).Name) Then
                Return True
            End If
        Next
        Return False

    End Function

    ''' <summary>
    ''' Resets the account settings, the in-memory access token and code, the cached listings and
    ''' the folder paths; the app key and secret set by New are kept.
    ''' </summary>
    Public Sub Clear()
        UserAddress = ""
        ParentWindowHandle = 0
        AppTitle = ""
        HelpFilePath = ""
        HelpContent = ""
        OAuthToken = ""
        OAuthAccessToken = ""
        mstrErrorMessage = ""
        Erase marrDBDI
        Erase marrDBFI
        mstrCurrentFolder = ""
        mstrParentFolder = ""
        mstrSaveTokenKey = ""
        OAKeySave = False
        ProxyOpt = False
    End Sub

    ''' <summary>
    ''' Sends the request and returns the response, or returns Nothing with mstrErrorMessage set.
    ''' Callers test only for Nothing, and close the response: an open one holds a connection.
    ''' </summary>
    Private Function GetResponseSub(ByVal request As Net.HttpWebRequest) As Net.HttpWebResponse
        Dim resp As Net.HttpWebResponse

        Try
            resp = DirectCast(request.GetResponse(), Net.HttpWebResponse)
            ' GetResponse raises a WebException for error statuses, so this branch handles other
            ' non-200 replies, which GetErrorString maps under the FILES command.
            If resp.StatusCode <> Net.HttpStatusCode.OK Then
                mstrErrorMessage = GetErrorString(resp.StatusCode, DropBoxCommand.FILES)
                resp.Close()
                Return Nothing
            End If
        Catch exWeb As Net.WebException
            ' With no response at all, such as after a connection failure, only the exception text
            ' is kept.
            If exWeb.Response Is Nothing Then
                mstrErrorMessage = exWeb.Message
                Return Nothing
            End If
            Dim reader As System.IO.StreamReader
            Dim stream As System.IO.Stream
            stream = DirectCast(exWeb.Response, System.Net.HttpWebResponse).GetResponseStream
            reader = New System.IO.StreamReader(stream, System.Text.Encoding.GetEncoding("utf-8"))
            ' Only the first 512 characters of the error body go into the message, after a fixed
            ' prefix.
            Dim buffer(511) As Char
            Dim ret As Integer = reader.Read(buffer, 0, 512)
            Dim strResult As String = New String(buffer, 0, ret)
            exWeb.Response.Close()
            mstrErrorMessage = "Dropboxからエラーが返りました。" & vbCrLf & strResult
            reader.Close()
            Return Nothing
        Catch ex As Exception
            mstrErrorMessage = ex.Message
            Return Nothing
        End Try

        Return resp

    End Function

    ''' <summary>
    ''' The address of a Dropbox host: https://Host, unless a value named Host under
    ''' HKEY_CURRENT_USER\Software\Evdeza\DalreLio\Config names another (such as http://127.0.0.1:PORT
    ''' of a stand-in).
    ''' </summary>
    Private Function DropboxURL(ByVal Host As String) As String
        Return If(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\" & REGSUBKEY_CONF, Host, Nothing), "https://" & Host)
    End Function

    ''' <summary>
    ''' Creates a POST request for an API v2 endpoint with the current access token in a Bearer
    ''' header and proxy settings applied by mclsOAuth.SetProxy. The caller adds the body or the
    ''' Dropbox-API-Arg header before sending.
    ''' </summary>
    Private Function PrepareRequestSub(ByVal strUrl As String) As Net.HttpWebRequest

        Dim request As Net.HttpWebRequest
        request = DirectCast(Net.HttpWebRequest.Create(strUrl), Net.HttpWebRequest)
        request.Headers.Add("Authorization", "Bearer " & OAuthAccessToken)
        request.Method = "POST"

        mclsOAuth.SetProxy(request)

        Return request

    End Function

    ''' <summary>
    ''' Writes strJsonInput as the request body with a JSON content type; the stream must be written
    ''' and closed before GetResponseSub reads the reply.
    ''' </summary>
    Private Sub SetJsonInputContent(ByVal request As Net.HttpWebRequest, ByVal strJsonInput As String)

        request.ContentType = "application/json"

        Dim postData As Byte() = _
            System.Text.Encoding.ASCII.GetBytes(strJsonInput)
        ' ContentLength must be set before GetRequestStream and must match the bytes written.
        request.ContentLength = postData.Length

        Dim requestStream As System.IO.Stream = request.GetRequestStream()

        requestStream.Write(postData, 0, postData.Length)

        requestStream.Close()

    End Sub

    ''' <summary>
    ''' Reads the whole response body and returns it decoded as UTF-8; an empty body gives "".
    ''' </summary>
    Private Function ReadJsonResponse(ByVal response As Net.HttpWebResponse) As String

        Dim bytes() As Byte
        Using stream As System.IO.Stream = response.GetResponseStream()
            Dim totalCBytes As Integer = 0
            bytes = New Byte(8192 - 1) {}
            Dim cBytes As Integer
            Do
                ' The buffer always has 8192 free bytes past totalCBytes, so each Read of up to
                ' 8192 bytes fits; the buffer grows by 8192 after every non-empty read.
                cBytes = stream.Read(bytes, totalCBytes, 8192)
                If cBytes = 0 Then Exit Do
                totalCBytes += cBytes
                ReDim Preserve bytes(totalCBytes + 8192 - 1)
            Loop
            stream.Close()
            ' Trims to the bytes read; with none, the upper bound is -1, which gives an empty
            ' array.
            ReDim Preserve bytes(totalCBytes - 1)
        End Using
        Dim strAll As String
        strAll = System.Text.Encoding.UTF8.GetString(bytes)

        Return strAll

    End Function

    ''' <summary>
    ''' Moves or renames TargetPath to NewPath through files/move, with both paths JSON-escaped;
    ''' True means the server answered 200.
    ''' </summary>
    Public Function Move(ByVal TargetPath As String, ByVal NewPath As String, ByRef ResultString As String) As Boolean

        If IsAccess() = False Then Return False
        Dim request As Net.HttpWebRequest
        mstrErrorMessage = ""

        request = PrepareRequestSub(DropboxURL("api.dropboxapi.com") & "/2/files/move")
        Dim strJsonInput As String
        strJsonInput = "{""from_path"":" & """" & EncodeJsonYen(TargetPath) & """" & _
                "," & """to_path"":" & """" & EncodeJsonYen(NewPath) & """" & _
                "}"
        SetJsonInputContent(request, strJsonInput)
        Dim resp As Net.HttpWebResponse
        resp = GetResponseSub(request)
        If resp Is Nothing Then Return False
        resp.Close()

        Return True

    End Function

    ''' <summary>
    ''' Deletes a file or folder through files/delete; True means a 200 reply.
    ''' </summary>
    Public Function Delete(ByVal TargetPath As String, ByRef ResultString As String) As Boolean

        If IsAccess() = False Then Return False
        Dim request As Net.HttpWebRequest
        mstrErrorMessage = ""

        ' A trailing slash is dropped except on "/" itself, so "/a/b/" becomes "/a/b".
        If TargetPath.Length > 1 AndAlso Microsoft.VisualBasic.Right(TargetPath, 1) = "/" Then
            TargetPath = Left(TargetPath, TargetPath.Length - 1)
        End If
        request = PrepareRequestSub(DropboxURL("api.dropboxapi.com") & "/2/files/delete")
        Dim strJsonInput As String
        strJsonInput = "{""path"":" & """" & EncodeJsonYen(TargetPath) & """" & _
                "}"
        SetJsonInputContent(request, strJsonInput)
        Dim resp As Net.HttpWebResponse
        resp = GetResponseSub(request)
        If resp Is Nothing Then Return False
        resp.Close()

        Return True

    End Function

    ''' <summary>
    ''' Creates a folder through files/create_folder; True means a 200 reply.
    ''' </summary>
    Public Function CreateFolder(ByVal NewFolderName As String, ByRef ResultString As String) As Boolean

        If IsAccess() = False Then Return False
        Dim request As Net.HttpWebRequest
        mstrErrorMessage = ""

        request = PrepareRequestSub(DropboxURL("api.dropboxapi.com") & "/2/files/create_folder")
        Dim strJsonInput As String
        ' With autorename set to false, an existing name makes the call fail instead of creating a
        ' renamed folder.
        strJsonInput = "{""path"":" & """" & EncodeJsonYen(NewFolderName) & """" & _
                ",""autorename"":false}"
        SetJsonInputContent(request, strJsonInput)
        Dim resp As Net.HttpWebResponse
        resp = GetResponseSub(request)
        If resp Is Nothing Then Return False
        resp.Close()

        Return True

    End Function

    ''' <summary>
    ''' Uploads the local file PostFileName to the Dropbox path FileName through files/upload. The
    ''' target goes in the Dropbox-API-Arg header and the file bytes form the body, streamed in 8 KB
    ''' chunks while TransferDataSize counts them.
    ''' </summary>
    Public Function PutFile(ByVal FileName As String, ByVal PostFileName As String, ByRef ResultString As String) As Boolean

        lngTransferDataSize = 0
        If IsAccess() = False Then Return False
        Dim request As Net.HttpWebRequest
        mstrErrorMessage = ""

        request = PrepareRequestSub(DropboxURL("content.dropboxapi.com") & "/2/files/upload")
        Dim strJsonInput As String
        ' Mode overwrite replaces an existing file at the path. This JSON travels in a header, so
        ' the ASCII escaping by EncodeJsonYen is needed here as well.
        strJsonInput = "{""path"":" & """" & EncodeJsonYen(FileName) & """" & _
                ",""mode"":{"".tag"":""overwrite""}" & _
                "}"
        request.Headers.Add("Dropbox-API-Arg", strJsonInput)
        request.ContentType = "application/octet-stream"

        Try
            Const BUFF_SZ As Integer = 8192

            ' A read or write error, including a missing local file, returns False with its
            ' message before any reply is read.
            Using infile As New System.IO.FileStream(PostFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                Using reqst As System.IO.Stream = request.GetRequestStream
                    Dim buffer(BUFF_SZ - 1) As Byte
                    Dim lngByteRead As Long
                    Do
                        lngByteRead = infile.Read(buffer, 0, buffer.Length)
                        If lngByteRead = 0 Then Exit Do
                        reqst.Write(buffer, 0, lngByteRead)
                        lngTransferDataSize += lngByteRead
                    Loop
                End Using
            End Using
        Catch exp As Exception
            mstrErrorMessage = exp.Message
            lngTransferDataSize = 0
            Return False
        End Try

        Dim resp As Net.HttpWebResponse
        resp = GetResponseSub(request)
        ' The counter is cleared whether or not the reply is usable.
        lngTransferDataSize = 0
        If resp Is Nothing Then Return False
        resp.Close()

        Return True

    End Function

    ''' <summary>
    ''' Downloads the Dropbox file FileName through files/download into SaveFileName, replacing any
    ''' local file of that name. The path goes in the Dropbox-API-Arg header, and the reply body is
    ''' the file content, copied in 8 KB chunks.
    ''' </summary>
    Public Function GetFile(ByVal FileName As String, ByVal SaveFileName As String) As Boolean

        lngTransferDataSize = 0
        If IsAccess() = False Then Return False
        Dim request As Net.HttpWebRequest
        mstrErrorMessage = ""

        request = PrepareRequestSub(DropboxURL("content.dropboxapi.com") & "/2/files/download")
        request.Headers.Add("Dropbox-API-Arg", "{ ""path"": """ & EncodeJsonYen(FileName) & """" & " }")
        request.ContentLength = 0

        Dim resp As Net.HttpWebResponse
        resp = GetResponseSub(request)
        If resp Is Nothing Then Return False

        Try
            Using strm As IO.Stream = resp.GetResponseStream()
                ' An empty SaveFileName writes to a new temporary file.
                If SaveFileName = "" Then
                    SaveFileName = My.Computer.FileSystem.GetTempFileName
                End If
                ' Any existing local file is deleted before writing.
                If My.Computer.FileSystem.FileExists(SaveFileName) Then
                    My.Computer.FileSystem.DeleteFile(SaveFileName)
                End If
                Using outStream As New System.IO.FileStream(SaveFileName, System.IO.FileMode.Create, System.IO.FileAccess.Write)
                    Const BUFF_SZ As Integer = 8192
                    Dim buffer(BUFF_SZ - 1) As Byte
                    Dim lngReadSize As Long
                    Do
                        lngReadSize = strm.Read(buffer, 0, buffer.Length)
                        If lngReadSize = 0 Then Exit Do
                        outStream.Write(buffer, 0, lngReadSize)
                        lngTransferDataSize += lngReadSize
                    Loop
                End Using
                strm.Close()
            End Using
        Catch exp As Exception
            mstrErrorMessage = exp.Message
            Return False
        End Try

        lngTransferDataSize = 0
        Return True

    End Function

    ''' <summary>
    ''' Folder entries of CurrentFolder: the cached array itself, not a copy, or Nothing.
    ''' </summary>
    Public ReadOnly Property FolderList() As DropBoxFolderItem()
        Get
            Return marrDBDI
        End Get
    End Property

    ''' <summary>
    ''' Files of CurrentFolder. With SeaString, only names matching it as a VB Like pattern such as
    ''' "*.txt" are returned, in a new array that is Nothing when none match. Without a pattern, the
    ''' cached array itself is returned.
    ''' </summary>
    Public ReadOnly Property FileList(Optional ByVal SeaString As String = "") As DropBoxFileItem()
        Get
            If SeaString = "" Then Return marrDBFI
            If marrDBFI Is Nothing Then Return Nothing

            Dim arrDBFI() As DropBoxFileItem = Nothing
            Dim index As Integer = 0
            Dim indSelect As Integer = 0

            For index = 0 To marrDBFI.Length - 1
                ' Growing by one slot per match keeps the result exactly sized.
                If marrDBFI(index).Name Like SeaString Then
                    ReDim Preserve arrDBFI(indSelect)
                    arrDBFI(indSelect) = marrDBFI(index)
                    indSelect = indSelect + 1
                End If
            Next

            Return arrDBFI

        End Get
    End Property

    Public ReadOnly Property ErrorMessage() As String
        Get
            Return mstrErrorMessage
        End Get
    End Property

    ''' <summary>
    ''' Makes sure a verified session exists before an API call. The required settings must be set,
    ''' tokens are fetched if none are in memory, and AccessCheck must confirm the account. Each
    ''' successful call makes at least the two account requests of AccessCheck.
    ''' </summary>
    Public Function IsAccess() As Boolean

        InfoErrorLog("DBCLS:IA(CHECK1(" & pclsTKFP.ServerType & "))")

        mstrErrorMessage = ""

        ' IsParam needs UserAddress, SaveTokenKey and both app credentials to be non-empty.
        If IsParam() = False Then
            mstrErrorMessage = "アクセスに必要なプロパティが設定されていません。"
            Return False
        End If

        InfoErrorLog("DBCLS:IA(CHECK2)")

        ' With no code or access token in memory, the tokens come from a refresh, the registry or
        ' the dialog.
        If IsOAuthToken() = False Then
            InfoErrorLog("DBCLS:IA(CHECK3)")
            If GetOAuthToken() = False Then
                If mstrErrorMessage = "" Then
                    mstrErrorMessage = "アクセス用の許可キーの取得が出来ませんでした。"
                End If
                Return False
            End If
        End If

        ' After a failed check, one more GetOAuthToken round, which starts with a refresh when all
        ' tokens are in memory, is followed by a second check.
        If AccessCheck() = False Then
            If GetOAuthToken() = False OrElse AccessCheck() = False Then
                If mstrErrorMessage = "" Then
                    mstrErrorMessage = "アクセス用の許可キーの取得が出来ませんでした。"
                End If
                Return False
            End If
        End If


        Return True

    End Function

    ''' <summary>
    ''' Fills AI from users/get_current_account (display name, referral link, account id, country,
    ''' e-mail) and users/get_space_usage (allocated and used bytes as text). False means a request
    ''' failed; fields already set from the first request stay in AI.
    ''' </summary>
    Private Function GetAcountInfo(ByRef AI As AcountInfo) As Boolean

        Dim strBuff As String
        Dim resp As Net.HttpWebResponse
        Dim request As Net.HttpWebRequest

        ' On a first failure, ProxyOpt is switched on and the request is rebuilt and sent again,
        ' since a sent HttpWebRequest cannot be reused. A failure with ProxyOpt already True ends
        ' with False.
        Do
            request = PrepareRequestSub(DropboxURL("api.dropbox.com") & "/2/users/get_current_account")
            ' These endpoints take no argument, which is sent as the JSON literal null.
            SetJsonInputContent(request, "null")
            resp = GetResponseSub(request)
            If resp Is Nothing = False Then Exit Do
            If ProxyOpt = True Then Return False
            ProxyOpt = True
        Loop

        strBuff = ReadJsonResponse(resp)
        If strBuff Is Nothing Then Return False

        Dim arrTag() As String = Nothing
        Dim arrData() As String = Nothing

        Dim entryCount As Integer = DecodeJson(strBuff, arrTag, arrData)

        ' Nested keys appear as paths, such as "name/display_name" for the display name inside the
        ' name object.
        For index As Integer = 0 To entryCount - 1
            Dim strEntry As String
            Dim strContent As String
            strEntry = arrTag(index)
            strContent = arrData(index)
            Select Case strEntry
                Case "name/display_name"
                    AI.Display_Name = strContent
                Case "referral_link"
                    AI.Referral_Link = strContent
                Case "account_id"
                    AI.UID = strContent
                Case "country"
                    AI.Country = strContent
                Case "email"
                    AI.EMail = strContent
            End Select

        Next

        ' allocation/allocated is the quota and used is the usage.
        request = PrepareRequestSub(DropboxURL("api.dropbox.com") & "/2/users/get_space_usage")
        SetJsonInputContent(request, "null")
        resp = GetResponseSub(request)
        If resp Is Nothing Then Return False

        strBuff = ReadJsonResponse(resp)
        If strBuff Is Nothing Then Return False

        arrTag = Nothing
        arrData = Nothing

        entryCount = DecodeJson(strBuff, arrTag, arrData)

        For index As Integer = 0 To entryCount - 1
            Dim strEntry As String
            Dim strContent As String
            strEntry = arrTag(index)
            strContent = arrData(index)
            Select Case strEntry
                Case "allocation/allocated"
                    AI.QuotaInfo.Quota = strContent
                Case "used"
                    AI.QuotaInfo.Normal = strContent
            End Select

        Next


        Return True

    End Function

    ''' <summary>
    ''' Trims spaces and drops one leading and one trailing double quote where present, so a trimmed
    ''' "ab" with its quotes becomes ab.
    ''' </summary>
    Private Function CutQuote(ByVal Source As String) As String

        Dim strBuf As String = Source
        strBuf = Trim(strBuf)
        If Mid(strBuf, 1, 1) = """" Then strBuf = Mid(strBuf, 2)
        If Microsoft.VisualBasic.Right(strBuf, 1) = """" Then strBuf = Mid(strBuf, 1, Len(strBuf) - 1)
        CutQuote = strBuf

    End Function

    ''' <summary>
    ''' True only when UserAddress, SaveTokenKey and both app credentials are set.
    ''' </summary>
    Private Function IsParam() As Boolean

        InfoErrorLog("DBCLS:IP(" & UserAddress & ":" & mstrSaveTokenKey & ":" & AccessConsumerKey & ")")

        If UserAddress = "" Then Return False
        If mstrSaveTokenKey = "" Then Return False
        If AccessConsumerKey = "" Then Return False
        If AccessSecretConsumerKey = "" Then Return False

        Return True

    End Function

    ''' <summary>
    ''' True when both the authorization code and the access token are in memory; the refresh token
    ''' is not checked.
    ''' </summary>
    Private Function IsOAuthToken() As Boolean

        InfoErrorLog("DBCLS:IOT(" & (OAuthToken <> "").ToString & ":" & (OAuthAccessToken <> "").ToString & ")")

        If OAuthToken = "" Then Return False
        If OAuthAccessToken = "" Then Return False

        Return True

    End Function

    ''' <summary>
    ''' Rebuilds marrDBDI and marrDBFI for TargetPath through files/list_folder, following has_more
    ''' with list_folder/continue until the listing is complete. Returns False when any page fails.
    ''' Entries are grouped by entry number as in GetRevisions and sorted into folders or files by
    ''' their .tag. Both arrays are trimmed to their exact counts at the end, or stay Nothing when
    ''' empty.
    ''' </summary>
    Private Function GetMetadata(Optional ByVal TargetPath As String = "/") As Boolean

        ' Both lists are erased first, so an early failure leaves them Nothing rather than holding
        ' an older listing.
        Erase marrDBDI
        Erase marrDBFI

        If IsAccess() = False Then Return False
        Dim request As Net.HttpWebRequest

        Dim indDI As Integer = 0
        Dim indFI As Integer = 0
        Dim hasMore As Boolean = False
        Dim strCursor As String = ""
        ' indDI and indFI carry on across pages, so later pages append to the same arrays.
        Do
            If hasMore = True Then
                request = PrepareRequestSub(DropboxURL("api.dropbox.com") & "/2/files/list_folder/continue")
            Else
                request = PrepareRequestSub(DropboxURL("api.dropbox.com") & "/2/files/list_folder")
            End If

            Dim strJsonInput As String
            If hasMore = True Then
                strJsonInput = "{""cursor"":""" & EncodeJsonYen(strCursor) & """}"
            Else
                ' The root "/" is sent as an empty path, the form list_folder uses for the root;
                ' "" is sent the same way.
                strJsonInput = "{""path"":" & """"
                If TargetPath <> "/" Then
                    strJsonInput = strJsonInput & EncodeJsonYen(TargetPath)
                End If
                strJsonInput = strJsonInput & _
                        """" & _
                        ",""recursive"":false" & _
                        ",""include_media_info"":false" & _
                        ",""include_deleted"":false" & _
                        ",""include_has_explicit_shared_members"":false" & _
                        "}"
            End If
            SetJsonInputContent(request, strJsonInput)

            Dim resp As Net.HttpWebResponse
            resp = GetResponseSub(request)
            If resp Is Nothing Then Return False

            Dim strAll As String = ReadJsonResponse(resp)
            If strAll Is Nothing Then Return False

            ' hasMore is read again from each page; the loop ends when a page lacks has_more or
            ' has it false.
            hasMore = False
            Dim arrTag() As String = Nothing
            Dim arrData() As String = Nothing
            Dim entryCount As Integer = DecodeJson(strAll, arrTag, arrData)
            Dim strEntryPrev As String = ""
            Dim bIsTypeFolder As Boolean = False
            Dim strFullNamePrev As String = ""
            Dim strNamePrev As String = ""
            Dim lngSizePrev As Long = 0
            Dim dateLastPrev As Date = Nothing
            ' As in GetRevisions, one step past the tags with a sentinel entry number flushes the
            ' last entry.
            For index As Integer = 0 To entryCount
                Dim strEntry As String
                If index = entryCount Then
                    strEntry = "entries/[FFFFFFFF]/"
                Else
                    strEntry = arrTag(index)
                End If
                If Left(strEntry, 9) = "entries/[" Then
                    Dim strEntryNo As String = Mid(strEntry, 10, 8)
                    If strEntryNo <> strEntryPrev Then
                        If strFullNamePrev <> "" Then
                            ' Any .tag other than "file" counts as a folder; a folder entry gets
                            ' no size.
                            If bIsTypeFolder = True Then
                                If marrDBDI Is Nothing Then
                                    ReDim marrDBDI(10)
                                ElseIf marrDBDI.Length <= indDI Then
                                    ReDim Preserve marrDBDI(indDI + 10)
                                End If
                                With marrDBDI(indDI)
                                    ' Folder FullName gets a trailing slash, so "/a/b" is stored
                                    ' as "/a/b/" while Name stays "b".
                                    If Microsoft.VisualBasic.Right(strFullNamePrev, 1) <> "/" Then
                                        strFullNamePrev = strFullNamePrev & "/"
                                    End If
                                    .FullName = strFullNamePrev
                                    .LastDate = dateLastPrev
                                    .Name = strNamePrev
                                    indDI = indDI + 1
                                End With
                            Else
                                If marrDBFI Is Nothing Then
                                    ReDim marrDBFI(10)
                                ElseIf marrDBFI.Length <= indFI Then
                                    ReDim Preserve marrDBFI(indFI + 10)
                                End If
                                With marrDBFI(indFI)
                                    .FullName = strFullNamePrev
                                    .LastDate = dateLastPrev
                                    .Name = strNamePrev
                                    .Size = lngSizePrev
                                    indFI = indFI + 1
                                End With

                            End If
                        End If
                        strEntryPrev = strEntryNo
                        bIsTypeFolder = False
                        strFullNamePrev = ""
                        strNamePrev = ""
                        lngSizePrev = 0
                        dateLastPrev = Nothing
                    End If
                    If index = entryCount Then Exit For
                    Dim strEachTag As String = Mid(strEntry, 19)
                    Select Case strEachTag
                        ' The entry kind can arrive before or after path_display, because the
                        ' entry is stored only when its number changes.
                        Case ".tag"
                            If arrData(index) = "file" Then
                                bIsTypeFolder = False
                            Else
                                bIsTypeFolder = True
                            End If
                        Case "path_display"
                            strFullNamePrev = arrData(index)
                            strNamePrev = Mid(strFullNamePrev, InStrRev(strFullNamePrev, "/") + 1)
                        Case "size"
                            lngSizePrev = Val(arrData(index))
                        Case "client_modified"
                            dateLastPrev = ParseDateTimeExact(arrData(index))
                    End Select
                ElseIf strEntry = "has_more" Then
                    ' The top-level has_more and cursor decide whether another page is requested,
                    ' using the last cursor seen.
                    If arrData(index) = "true" Then
                        hasMore = True
                    End If
                ElseIf strEntry = "cursor" Then
                    strCursor = arrData(index)
                End If
            Next
        Loop While hasMore = True

        ' Cuts the spare capacity left by the growth in steps of ten.
        If indDI > 0 Then
            ReDim Preserve marrDBDI(indDI - 1)
        End If
        If indFI > 0 Then
            ReDim Preserve marrDBFI(indFI - 1)
        End If

        Return True

    End Function

    ''' <summary>
    ''' Turns an HTTP status and a command kind into a fixed user message. Some pairs give "", and
    ''' statuses that are not listed give a generic server-error text. Only 401 and 507 give the
    ''' same text for every command.
    ''' </summary>
    Private Function GetErrorString(ByVal ErrorCode As Integer, ByVal Mode As DropBoxCommand) As String

        Dim strMes As String = ""

        Select Case ErrorCode
            Case 304
                Select Case Mode
                    Case DropBoxCommand.FILES, DropBoxCommand.METADATA, DropBoxCommand.FILEOPS_COPY
                        strMes = "フォルダは変更されませんでした。"
                End Select
            Case 400
                Select Case Mode
                    Case DropBoxCommand.FILES, DropBoxCommand.METADATA, DropBoxCommand.FILEOPS_COPY, DropBoxCommand.FILEOPS_CREATEFOLDER, DropBoxCommand.FILEOPS_DELETE, DropBoxCommand.FILEOPS_MOVE
                        strMes = "アクセスできません。"
                    Case Else
                        strMes = "パラメータが不正です。"
                End Select
            Case 401
                strMes = "認証期限が過ぎました。"
            Case 403
                Select Case Mode
                    Case DropBoxCommand.FILEOPS_CREATEFOLDER
                        strMes = "同名のフォルダ又は、ファイルがすでに存在します。"
                    Case DropBoxCommand.FILEOPS_MOVE
                        strMes = "許可されていません。"
                    Case Else
                        strMes = "再認証できません。"
                End Select
            Case 404
                Select Case Mode
                    Case DropBoxCommand.FILEOPS_COPY, DropBoxCommand.FILEOPS_CREATEFOLDER, DropBoxCommand.FILEOPS_DELETE, DropBoxCommand.FILEOPS_MOVE, DropBoxCommand.FILES, DropBoxCommand.METADATA, DropBoxCommand.REQUEST_TOKEN
                        strMes = "指定されたフォルダ又は、ファイルは見つかりませんでした。"
                    Case DropBoxCommand.THUMBNAILS
                        strMes = "許可されていません。"
                    Case DropBoxCommand.RESTORE
                        strMes = "指定されたファイルにリビジョン情報を見つけることが出来ませんでした。"
                End Select
            ' With FILES, the mode that GetResponseSub always passes, 405 and 503 yield an empty
            ' message.
            Case 405
                Select Case Mode
                    Case DropBoxCommand.FILES
                    Case Else
                        strMes = "指定メソッドが不正です。"
                End Select
            Case 406
                Select Case Mode
                    Case DropBoxCommand.FILES, DropBoxCommand.METADATA, DropBoxCommand.REQUEST_TOKEN
                        strMes = "たくさんのファイルが選択されすぎています。"
                End Select
            Case 411
                Select Case Mode
                    Case DropBoxCommand.FILES
                        strMes = "サポートされていません。"
                End Select
            Case 415
                Select Case Mode
                    Case DropBoxCommand.THUMBNAILS
                        strMes = "許可されていません。"
                End Select
            Case 500
                Select Case Mode
                    Case DropBoxCommand.THUMBNAILS
                        strMes = "システムエラーが発生しました。"
                End Select
            Case 503
                Select Case Mode
                    Case DropBoxCommand.FILES
                    Case Else
                        strMes = "利用可能なAPI呼び出す回数に達しました。"
                End Select
            Case 507
                Select Case Mode
                    Case Else
                        strMes = "保存可能な容量を超えています。"
                End Select
            ' Statuses not listed, such as 206, fall here.
            Case Else
                strMes = "サーバーエラー"
        End Select

        Return strMes

    End Function

    ''' <summary>
    ''' Protects a token with DPAPI under LocalMachine scope and no extra entropy and stores it as
    ''' Base64, or reverses that. Empty input gives "". Any failure, such as bad Base64 or data
    ''' protected on another machine, also gives "", which GetOAuthToken treats like a missing
    ''' value.
    ''' </summary>
    Private Function ConvPassword(ByVal Password As String, ByVal ConvMode As CPCM) As String

        Try
            If Password = "" Then Return ""

            Select Case ConvMode
                Case CPCM.ENCODE
                    Return System.Convert.ToBase64String( _
                            System.Security.Cryptography.ProtectedData.Protect( _
                            System.Text.Encoding.UTF8.GetBytes(Password), _
                            Nothing, _
                            System.Security.Cryptography.DataProtectionScope.LocalMachine))
                Case CPCM.DECODE
                    Dim resultData() As Byte = _
                        System.Security.Cryptography.ProtectedData.Unprotect( _
                        System.Convert.FromBase64String(Password), _
                        Nothing, _
                        System.Security.Cryptography.DataProtectionScope.LocalMachine)
                    Return System.Text.Encoding.UTF8.GetString(resultData)
                Case Else
                    Return ""
            End Select
        Catch ex As Exception
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Confirms that the token belongs to the configured account: the e-mail from GetAcountInfo
    ''' must match UserAddress without regard to case. Each failure leaves its own message, and
    ''' success clears mstrErrorMessage.
    ''' </summary>
    Private Function AccessCheck() As Boolean

        Dim udtAcountInfo As New AcountInfo
        If GetAcountInfo(udtAcountInfo) = False Then
            mstrErrorMessage = "OAuth認証(AccessCheck)に失敗しました。GetAccountInfo failed."
            Return False
        End If

        If udtAcountInfo.EMail = "" Then
            mstrErrorMessage = "OAuth認証(AccessCheck)に失敗しました。email not found."
            Return False
        End If

        If LCase(udtAcountInfo.EMail) <> LCase(Me.UserAddress) Then
            mstrErrorMessage = "OAuth認証したアカウント(=メールアドレス)がMivilix Explorer側のホスト・プロパティに指定されてるメールアドレスと一致しません。" & _
                                vbCrLf & "プロパティに指定されてメールアドレス = " & Me.UserAddress & vbCrLf & "認証したメールアドレス = " & udtAcountInfo.EMail
            Return False
        End If

        mstrErrorMessage = ""
        Return True

    End Function

    ''' <summary>
    ''' Returns the value of attribute ElementName inside an HTML-like Tag string, searching for
    ''' "name=" without regard to case, or "" when absent. A quoted value ends at the next double
    ''' quote. An unquoted one ends at the next space, else at "&gt;", else at the end. CutQuote
    ''' then removes surrounding quotes.
    ''' </summary>
    Private Function GetTagElement(ByVal Tag As String, ByVal ElementName As String) As String

        Dim strBuf As String = ""
        Dim lngLen As Integer = 0
        Dim strInTag As String = ""
        Dim lngTempToneFind As Integer = 0
        Dim lngTempQuvoFind As Integer = 0

        strBuf = LCase(ElementName)
        If "=" <> Microsoft.VisualBasic.Right(strBuf, 1) Then
            strBuf = strBuf & "="
        End If
        lngLen = Len(strBuf)
        lngTempToneFind = InStr(1, LCase(Tag), strBuf)
        If lngTempToneFind = 0 Then GoTo lbl_GetTagElement
        ' Example: in <a href="x.htm" id=1>, "href=" starts at 4, the quote sits at 9 and the next
        ' quote at 15. Mid then takes 6 characters, the opening quote plus x.htm, and CutQuote
        ' drops the quote.
        If Mid(Tag, lngTempToneFind + lngLen, 1) = """" Then
            lngTempQuvoFind = InStr(lngTempToneFind + lngLen + 1, Tag, """")
            If lngTempQuvoFind <> 0 Then
                strInTag = CutQuote(Mid(Tag, lngTempToneFind + lngLen, lngTempQuvoFind - (lngTempToneFind + lngLen)))
            End If
        Else
            ' For the same tag and "id", the value starts at 20, no space follows, and ">" is at
            ' 21, so the value is 1.
            lngTempQuvoFind = InStr(lngTempToneFind, Tag, " ")
            If lngTempQuvoFind <> 0 Then
                strInTag = CutQuote(Mid(Tag, lngTempToneFind + lngLen, lngTempQuvoFind - (lngTempToneFind + lngLen)))
            Else
                lngTempQuvoFind = InStr(lngTempToneFind, Tag, ">")
                If lngTempQuvoFind <> 0 Then
                    strInTag = CutQuote(Mid(Tag, lngTempToneFind + lngLen, lngTempQuvoFind - (lngTempToneFind + lngLen)))
                Else
                    strInTag = CutQuote(Mid(Tag, lngTempToneFind + lngLen))
                End If
            End If
        End If

        Return strInTag

lbl_GetTagElement:
        Return ""

    End Function

    Private Sub DecodeJsonYen(ByRef str As String)
        Dim index As Integer = 0
        Do While index < str.Length
            If str(index) = "\" Then
                ' The four hex digits start two characters after the backslash, and Mid is
                ' 1-based, hence index + 3. The six-character escape is replaced by one character.
                If str(index + 1) = "u" Then
                    Dim code As Integer = Convert.ToInt32(Mid(str, index + 3, 4), 16)
                    str = Left(str, index) + ChrW(code) + Mid(str, index + 6 + 1)
                Else
                    str = Left(str, index) + Mid(str, index + 1 + 1)
                End If
            End If
            ' Stepping past the kept character means an escaped backslash is not read as the start
            ' of another escape.
            index += 1
        Loop
    End Sub

    Private Function EncodeJsonYen(ByVal str As String) As String

        Dim index As Integer = 0
        Do While index < str.Length
            ' The index skips both the inserted backslash and the escaped character, so neither is
            ' processed twice.
            If str(index) = "\" Or str(index) = """" Then
                str = Left(str, index) + "\" + Mid(str, index + 1)
                index += 2
            ElseIf AscW(str(index)) >= 128 Then
                Dim code As Integer = AscW(str(index))
                str = Left(str, index) + "\u" + code.ToString("X4") + Mid(str, index + 2)
                index += 6
            Else
                index += 1
            End If
        Loop

        Return str

    End Function

    ''' <summary>
    ''' Flattens JSON text into parallel arrays: arrTag gets the path of each scalar value and
    ''' arrData the value, in document order. It returns the count, and both arrays are Nothing when
    ''' the count is 0. Paths join the keys of enclosing objects with slashes and mark each array
    ''' level with "[" and an eight-digit hex element number from 1, with no closing bracket. For
    ''' {"entries":[{"rev":"a1"}],"has_more":false} the tags are "entries/[00000001/rev" and
    ''' "has_more".
    ''' </summary>
    Private Function DecodeJson(ByVal strJson As String, _
                Byref arrTag() As String, _
                Byref arrData() As String) As Integer

        ' Both arrays start with 101 slots, grow by 100 when full, and are trimmed to the count at
        ' the end.
        ReDim arrTag(100)
        ReDim arrData(100)

        Dim index As Integer = 0
        Dim objDepth As Integer = 0
        ' For each depth, wordStack holds the current key and indexWordStack the element number,
        ' which is 0 for an object level; only the first nine levels are kept.
        Dim wordStack(8) As String
        Dim indexWordStack(8) As Integer
        Dim chPointer As Char
        Dim word As String

        Dim tagFlag As Boolean = False
        Dim indexTag As Integer = 0
        Dim indexWordTag As Integer = 0

        Do While index < strJson.Length
            chPointer = strJson(index)
            ' An object level has no element number.
            If chPointer = "{" Then
                objDepth += 1
                tagFlag = False
                If objDepth <= wordStack.Length Then
                    indexWordStack(objDepth - 1) = 0
                End If
                index += 1
            ElseIf chPointer = "}" Then
                objDepth -= 1
                index += 1
            ElseIf chPointer = "[" Then
                ' An array level starts at element 1, and each comma at this depth moves to the
                ' next element.
                objDepth += 1
                tagFlag = False
                If objDepth <= wordStack.Length Then
                    indexWordStack(objDepth - 1) = 1
                End If
                index += 1
            ElseIf chPointer = "]" Then
                objDepth -= 1
                index += 1
            ElseIf chPointer = ":" Then
                ' After a colon, the next string or bare word is stored as a value rather than
                ' read as a key.
                tagFlag = True
                index += 1
            ElseIf chPointer = "," Then

                ' A comma ends the member: the key at this depth is cleared, and an array level
                ' counts up one element.
                If objDepth > 0 And objDepth <= wordStack.Length Then
                    wordStack(objDepth - 1) = ""
                    If indexWordStack(objDepth - 1) > 0 Then
                        indexWordStack(objDepth - 1) = indexWordStack(objDepth - 1) + 1
                    End If
                End If
                tagFlag = False
                index += 1
            ElseIf chPointer = """" Then
                ' Reads a quoted string up to the next double quote.
                index += 1
                Dim sp As Integer = 0
                Do While index + sp < strJson.Length
                    If strJson(index + sp) = """" Then Exit Do
                    sp += 1
                Loop
                word = Mid(strJson, index + 1, sp)
                index = index + sp
                If index < strJson.Length Then index += 1
lblData:
                ' Values outside any object or array are ignored.
                If objDepth > 0 Then
                    If tagFlag = True Then
                        DecodeJsonYen(word)
                        If indexWordTag >= arrTag.Length Then
                            Dim arraySz As Integer = arrTag.Length + 100
                            ReDim Preserve arrTag(arraySz)
                            ReDim Preserve arrData(arraySz)
                        End If
                        Dim indexDepth As Integer
                        ' Builds the tag from depth 0 upwards. An array level adds an empty key,
                        ' so its segment is "" before "[" and the number, as in
                        ' "entries/[00000001".
                        For indexDepth = 0 To objDepth - 1
                            If indexDepth = 0 Then
                                arrTag(indexWordTag) = wordStack(indexDepth)
                            Else
                                arrTag(indexWordTag) = arrTag(indexWordTag) & "/" & wordStack(indexDepth)
                            End If
                            If indexWordStack(indexDepth) > 0 Then
                                arrTag(indexWordTag) = arrTag(indexWordTag) & "[" & indexWordStack(indexDepth).ToString("X8")
                            End If
                        Next
                        arrData(indexWordTag) = word
                        indexWordTag = indexWordTag + 1
                        tagFlag = False
                    Else
                        ' Not after a colon, so the word is a key; it is lowercased and becomes
                        ' the current key at this depth.
                        If objDepth > 0 And objDepth <= wordStack.Length Then
                            word = LCase(word)
                            If word = wordStack(objDepth - 1) Then GoTo lblEnd
                            wordStack(objDepth - 1) = LCase(word)
                        End If
                    End If

                End If
lblEnd:
            ElseIf chPointer > " " Then
                ' A bare word such as true, null or 123 runs up to whitespace or a structural
                ' character and is then handled like a string.
                Dim sp As Integer = 0
                Do While index + sp < strJson.Length
                    chPointer = strJson(index + sp)
                    If chPointer <= " " Or chPointer = "{" Or chPointer = "}" Or chPointer = "[" Or chPointer = "]" Or chPointer = ":" Or chPointer = "," Then Exit Do
                    sp += 1
                Loop
                word = Mid(strJson, index + 1, sp)
                index = index + sp
                GoTo lblData
            Else
                index += 1
            End If
        Loop

        If indexWordTag = 0 Then
            arrTag = Nothing
            arrData = Nothing
        Else
            ReDim Preserve arrTag(indexWordTag - 1)
            ReDim Preserve arrData(indexWordTag - 1)
        End If

        DecodeJson = indexWordTag

    End Function

    ''' <summary>
    ''' Writes the first cArray tag and value pairs to strFileName as UTF-16 text, one tab-separated
    ''' pair per line, replacing the file.
    ''' </summary>
    Private Sub DumpJson(ByVal arrTag() As String, ByVal arrData() As String, ByVal cArray As Integer, ByVal strFileName As String)

        Dim stw As New System.IO.StreamWriter(strFileName, False, System.Text.Encoding.GetEncoding("utf-16"))
        Dim ind As Integer
        For ind = 0 To cArray - 1
            stw.Write(arrTag(ind) & vbTab & arrData(ind) & vbCrLf)
        Next
        stw.Close()

    End Sub

End Class
