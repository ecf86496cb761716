' Serves as the COM entry point a host editor uses to drive a browser-style add-in. It loads pages
' by URL into temporary files and submits HTML forms. It saves, loads and deletes files on
' registered FTP hosts, starts a helper executable for link downloads, and shows or hides the
' toolbar and side-pane windows. Many entry points first check the shared readiness and beta
' flags, then check the caller's process with CheckCallHwnd, then record the caller's window
' handle in module-wide variables before doing any work. Each modal dialog is set up through
' shared p-prefixed variables before ShowDialog and read back from them afterwards. Per-user
' registry values carry host titles keyed by window handle, FTP host settings, the last FTP URL
' and a cancel token.
Option Strict Off
Option Explicit On
Imports dalrelio.MainCode
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' The three GUID constants at the end of the class fix the COM class, interface and event
''' identities that COM clients bind to. Changing any of them gives the class a new identity, so
''' clients registered against the old one no longer find it.
''' </summary>
<ComClass(MainCls.ClassId, MainCls.InterfaceId, MainCls.EventsId)> Public Class MainCls

    ''' <summary>
    ''' Most entry points clear this at the start. A few failure paths fill it: a cancelled host
    ''' choice, a missing temporary file, or ShowToolbar being called before LoadToolbar.
    ''' ErrorMessage returns it, unless the FTP object holds a message of its own.
    ''' </summary>
    Private mstrErrorMessage As String = "" ' エラーメッセージ文字列
    ''' <summary>
    ''' ShowToolbar raises this flag when the toolbar asks the host to open the side pane. The next
    ''' ShowToolbar call for that pane lowers it, and in that case restarts the toolbar timer
    ''' instead of focusing the pane.
    ''' </summary>
    Private mbolActiveControlFlg As Boolean = False
    '----------------------------------------------------------------------------------------------------
    Public Sub New()
        '----------------------------------------------------------------------------------------------------
        Call Main()
        ' Main from the shared module runs on every construction of the COM object, before
        ' anything else here. It comes before the log line, which reads the version numbers and
        ' about text, so those values are in place when they are logged.
        Call InfoErrorLog("MainCls:New(" & pintVer & "." & pintVer2 & pintVer3 & pstrAboutString & ")")
    End Sub
    '####################################################################################################
    'プロパティ  プログラムスペックバージョン取得　2013/02/10
    Public ReadOnly Property Capability() As Integer
        '####################################################################################################
        Get
            ' The packed version below depends only on the three shared version parts. The result
            ' depends only on the major part, except within major version 1.
            Dim intParVer As Integer

            ' Packs the three version parts into one number. For example, 1, 0, 7 gives 100 + 0 +
            ' 7 = 107, and 1, 0, 5 gives 105.
            intParVer = (pintVer * 100) + (pintVer2 * 10) + pintVer3

            ' Major version 1 gives 1 below the packed value 106 and 3 at or above it. Major
            ' version 2 always gives 3, and any other major version gives 7. Each step sets one
            ' more low bit: 1, 3, 7.
            Select Case pintVer
                Case 1 'バージョン１系
                    ' Example: 1.0.5 packs to 105, which is below 106, so it reports 1. Version
                    ' 1.0.6 packs to 106, which reaches the threshold, so it reports 3.
                    If intParVer >= 106 Then
                        Capability = 3 'バージョン1.0.7からスレッド機能
                    Else
                        Capability = 1
                    End If
                Case 2 'バージョン２系
                    Capability = 3
                Case Else
                    Capability = 7
            End Select
        End Get
    End Property
    '####################################################################################################
    '   共有リンクダイアログ表示　2016/05/21
    '   「1」:SUCCESS
    '   「0」:ERROR
    '   「-」:CANCEL 
    Public Function ShowSDLinkDlg(ByVal HMMHandle As Integer) As String
        '####################################################################################################
        Dim bolShowInTaskBar As Boolean = False

        ' Callers whose process fails CheckCallHwnd get a warning and an empty string. That is
        ' neither of the "1", "0" or "-" results listed in the header, so a refused call can be
        ' told apart from one that ran.
        If CheckCallHwnd(HMMHandle) = False Then
            MsgBox("　" & pstrMyName & "では対応されていない呼び出しです。" & vbCrLf, MsgBoxStyle.Exclamation, pstrMyName)
            ShowSDLinkDlg = ""
            Exit Function
        End If

        ' The caller's handle goes into the shared pintHMMHandle before the dialog is built. The
        ' parent test on the next line reads the stored value.
        pintHMMHandle = HMMHandle

        ' bolShowInTaskBar becomes True only when GetParent returns 0, that is, for a top-level
        ' caller. That case then sets ShowInTaskbar to False on the dialog.
        If GetParent(pintHMMHandle) = 0 Then bolShowInTaskBar = True

        ' Share-link mode is switched on and the result is cleared before the dialog exists. A
        ' value left over from an earlier run can therefore never be returned.
        pbolSDShareLinkMode = True
        pstrSDShareLinkResult = ""

        ' The form is kept in the shared pfrmSDShareLinkWin, so other shared code can reach the
        ' same instance while it is open.
        pfrmSDShareLinkWin = New SDShareLinkDlgWin

        If bolShowInTaskBar Then
            pfrmSDShareLinkWin.ShowInTaskbar = False
        End If

        ' HM_HWnd and HMT_HWnd are both overwritten with the dialog's own handle, and nothing here
        ' restores them once it closes. Later entry points set HM_HWnd again from their own
        ' caller.
        HM_HWnd = pfrmSDShareLinkWin.Handle.ToInt32 'syrozo.exeがShowModaleするのでFormHwndにすると無限ループになる
        HMT_HWnd = HM_HWnd

        ' ShowDialog is modal, so this call only returns once the dialog has closed and written
        ' its result.
        pfrmSDShareLinkWin.ShowDialog()

        ' The dialog's result is returned as is. It stays empty if the dialog closes without
        ' setting it.
        Return pstrSDShareLinkResult

    End Function
    ' #######################################################################################################################################################
    ' プロパティ  ページーオープン方法　取得　2015/05/10
    Public ReadOnly Property OpenType() As Integer
        ' #######################################################################################################################################################
        Get
            ' Returns the shared open-type option. Nothing in this class writes it.
            OpenType = pintOpenTypeOpt
        End Get
    End Property
    '####################################################################################################
    '   FTPダイアログ表示　2013/05/31
    Public Sub ShowFTPClient(ByVal ShowKey As String)
        '####################################################################################################
        Exit Sub
    End Sub
    ' #######################################################################################################################################################
    ' メソッド＆プロパティ 総記　2019/01/15
    Public Sub ShowSoukinDialog(ByVal ParentHwnd As Integer)
        ' #######################################################################################################################################################
        '   Empty
        Exit Sub
    End Sub
    ''' <summary>
    ''' Read-only wrapper whose value is just IsSwRegister's result at the moment of reading. It is
    ''' not cached.
    ''' </summary>
    Public ReadOnly Property SoukinInfo() As Boolean
        '
        Get
            ' Evaluated on every read, so a change in the registration state shows on the next
            ' access.
            SoukinInfo = IsSwRegister()
        End Get
    End Property

    ' #######################################################################################################################################################
    '   テンポラリファイルのロード　2004/01/17
    Public Function LoadFile(ByVal ParentHwnd As Integer, ByVal URL As String, ByRef FileName As String) As String
        ' #######################################################################################################################################################
        Dim strMsg As String = ""
        ' strTempfile does two jobs. In the local-path branch it holds first the path and then the
        ' file text; in the fallback branch it holds the error message text.
        Dim strTempfile As String = ""
        Dim intPos As Integer = 0

        ' From here on, any runtime error jumps to ERR_SUB. That handler logs the error and
        ' resumes at the statement after the failing one, so a failure in mid-branch carries on
        ' with partly set state instead of returning.
        On Error GoTo ERR_SUB

        Call InfoErrorLog("Call MainCls:LoadFile(" & ParentHwnd & ", " & URL & ", " & FileName & ")")

        ' The beta limit is checked before the readiness flag and the caller check. Each failure
        ' returns an empty string, and nothing has been written at that point.
        If pbolBetaFlg = True Then
            If CheckBetaLimit() = False Then
                LoadFile = ""
                Exit Function
            End If
        End If

        ' pbolCheckMain is the shared readiness flag. When it is False the call ends with an empty
        ' string, without a message.
        If pbolCheckMain = False Then
            LoadFile = ""
            Exit Function
        End If

        ' The error text is cleared only after the beta and readiness checks, so a refusal there
        ' leaves the previous message in place.
        mstrErrorMessage = ""

        '   最終チェック　2017/10/09
        If CheckCallHwnd(ParentHwnd) = False Then
            ' The caller's process is not on CheckCallHwnd's list. The user sees a warning and the
            ' call returns empty before any handle or registry state is touched.
            strMsg = "　" & pstrMyName & "では対応されていない呼び出しです。" & vbCrLf
            MsgBox(strMsg, MsgBoxStyle.Exclamation, pstrMyName)
            LoadFile = ""
            Exit Function
        End If

        ' While a reload is pending, the call only resets the cursor and returns empty. The
        ' registry and the network are not touched.
        If pbolReloadFlg = True Then
            Cursor.Current = Cursors.Default
            LoadFile = ""
            Exit Function
        End If

        ' A non-empty pstrHMSKey marks a transfer that is still running. Writing END under that
        ' value in the Temp key and raising pbolCancelFlg is the same stop signal BreakLoadFile
        ' sends. Unlike BreakLoadFile, nothing here waits for the transfer to react.
        If pstrHMSKey <> "" Then
            pbolCancelFlg = True
            With pclsREG
                .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                .SubKey = "Software\Evdeza\DalreLio\Temp"
                .SetValue(pstrHMSKey, "END")
            End With
            Cursor.Current = Cursors.Default
        End If

        ' The URL parts start from neutral values: protocol -1, port 0 and empty text. Whatever
        ' CheckURL fills in is then the only input to the branches below. A False result ends the
        ' call empty.
        Dim strpFile As URLParam 'FTP用ファイル名
        strpFile = New URLParam
        strpFile.Protcol = -1
        strpFile.Domain = ""
        strpFile.PortNo = 0
        strpFile.UserName = ""
        strpFile.Password = ""
        strpFile.RemoteDir = ""
        strpFile.Filename = ""
        strpFile.Query = ""
        ' Only the cursor is reset on this failure. No message box is shown, unlike SaveFile and
        ' DeleteFile.
        If CheckURL(URL, strpFile) = False Then
            Cursor.Current = Cursors.Default
            LoadFile = ""
            Exit Function
        End If

        ' HM_HWnd takes the caller's handle only after the URL has parsed. The Proc lookup below
        ' uses it as a value name.
        HM_HWnd = ParentHwnd

        Dim strHostTitle As String
        Dim bolSSFlg As Boolean = False

        ' The host title handed over for this window is read and consumed. First the value named
        ' by the window handle is tried, then, if that was empty, the value named by the URL
        ' itself. Each lookup deletes its entry whether or not it held a title.
        strHostTitle = ""
        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\DalreLio\Proc"
            .GetValue(HM_HWnd, "", strHostTitle)
            .DeleteKey(CStr(HM_HWnd))

            ' The URL-keyed entry is only read and deleted when the handle-keyed one gave nothing.
            ' When the handle matches, an entry stored under the URL stays behind.
            If strHostTitle = "" Then
                .GetValue(URL, "", strHostTitle)
                .DeleteKey(URL)
            End If
        End With

        ' pintProcHWnd is the key under which the chosen host title is written back to the Proc
        ' key later in the FTP branch.
        pintProcHWnd = HM_HWnd

        ' A title without a Chr(1) separator becomes the host title. A title with one is split
        ' instead: pstrHostTitle is left unchanged, and a second field of "1" sets bolSSFlg. For
        ' example, "A" & Chr(1) & "1" sets the flag, and bolSSFlg later forces temporary mode and
        ' a cache drop for FTP.
        If strHostTitle.IndexOf(Chr(1)) = -1 Then
            pstrHostTitle = strHostTitle
        Else
            Dim strSpV() As String
            strSpV = Split(strHostTitle, Chr(1))
            If strSpV(1) = "1" Then bolSSFlg = True
        End If

        ' The protocol code from CheckURL picks the branch below. Codes 0, 2, 4 and 5 go through
        ' the HTTP object, 1 goes through FTP, 3 reads a local path, and anything else reports a
        ' parse error.
        pintAccessMode = strpFile.Protcol

        Dim frmXWin As Form = Nothing

        ' When the toolbar exists, its controls are disabled, it is refreshed, and its icon is set
        ' to code 3001 before any transfer. The HTTP branch sets icon 3002 and re-enables the
        ' controls afterwards. The FTP and local branches do not.
        frmXWin = GetFormObject(0, "ToolbarWin")
        If frmXWin Is Nothing = False Then
            UnEnabledControl(0)
            RefreshControl(0)
            IconMove(3001)
        End If

        ' Each branch sets the function result itself. Only the fallback branch shows the
        ' parse-error message.
        Select Case pintAccessMode
            Case 0, 2, 4, 5 'ローカルファイル、http、http(post）、file
                Dim strTrueURL As String = ""
                Dim bolResult As Boolean = False

                ' The shared HTTP object is reset with InitHTTPCls before every use. It then gets
                ' the parsed URL parts, GET mode (AccessMode 0) and the caller's file name as the
                ' save target, and GetFile's return is taken as the final URL.
                With pclsHTTP
                    .InitHTTPCls()
                    .HostName = strpFile.Domain
                    .UserName = strpFile.UserName
                    .PassWord = strpFile.Password
                    .PortNo = strpFile.PortNo
                    .RemoteDir = strpFile.RemoteDir
                    .FileName = strpFile.Filename
                    .Query = strpFile.Query
                    .Fragment = strpFile.Fragment
                    .URL = URL
                    .ActiveFlg = True
                    .CancelFlg = False
                    .AccessMode = 0
                    .SaveFileName = FileName
                    ' GetFile's return value is the final address of the page. The literal "END"
                    ' is mapped to an empty string on the next lines and counts as nothing loaded.
                    strTrueURL = .GetFile()
                    ' DoEvents lets queued window messages run once the transfer has returned and
                    ' before its results are read.
                    Application.DoEvents()
                    If strTrueURL = "END" Then strTrueURL = ""
                    ' ResultCode and Analysis are read right after the transfer, before anything
                    ' else uses pclsHTTP. IsAnalysis reports pbolAnalysis later.
                    bolResult = .ResultCode
                    pbolAnalysis = .Analysis
                    ' A web page module whose URL pattern matches the page converts it in place;
                    ' a feed loaded from the RSS pane is read and listed by the pane below instead.
                    Dim objU As Object = Nothing
                    If strTrueURL <> "" AndAlso Not (pbolRSSLoad Or pbolRSSLoadC) AndAlso SearchURL(strTrueURL, objU) Then objU.Convert(ParentHwnd, FileName, URL, strTrueURL, pstrReferer, .ContentType)
                End With
                IconMove(3002)
                ' pstrTrueURL is stored even when it is empty. ToolbarKeyEvent's key 88 later
                ' checks it to tell whether a current page URL exists.
                pstrTrueURL = strTrueURL
                ' The title is read from the downloaded file when that file exists. When
                ' GetPageTitle returns empty, the URL itself becomes the title.
                If pstrTrueURL <> "" Then
                    If pclsFS.CheckFile(FileName) = True Then
                        pstrPageTitle = GetPageTitle(ParentHwnd, FileName)
                        If pstrPageTitle = "" Then
                            pstrPageTitle = pstrTrueURL
                        End If
                    End If
                    ' A successful normal page load goes into both the URL history and the history
                    ' list. Loads flagged as feed loads never do.
                    If pbolRSSLoad = False And pbolRSSLoadC = False And bolResult = True Then
                        Call baseUrlHist.AddUrlHist(strTrueURL, pstrPageTitle)
                        Call basFavCode.AddRireki(strTrueURL, pstrPageTitle)
                    ElseIf bolResult AndAlso GetFormObject(0, "FavWin") IsNot Nothing AndAlso pfrmFavWin.FavTree.SelectedNode IsNot Nothing AndAlso CheckRSSFormat(FileName) Then
                        ' A feed loaded from the side pane refreshes its node and item cache, and
                        ' the page becomes the list of its items.
                        basRSSCode.ReadRSS(pfrmFavWin.FavTree, pfrmFavWin.FavTree.SelectedNode, FileName)
                        ' After ReadRSS has refreshed the selected node, the downloaded file is
                        ' overwritten in Shift_JIS with HTML built from that feed's items. The
                        ' host therefore shows a list instead of the raw feed. An empty build
                        ' leaves the file as it was downloaded.
                        strMsg = MakeRSSHTMLSource(GetRSSURL(pfrmFavWin.FavTree.SelectedNode.Name))
                        If strMsg <> "" Then pclsFS.TextFileWrite(FileName, strMsg, False, clsFileSystem.FILEENCODETYPE.SHIFTJIS)
                    End If
                End If
                '   ＲＳＳリロードフラグＯＦＦ 2015/07/28
                pbolRSSLoad = False
                ' Both feed flags are cleared after every HTTP-branch load, whether it succeeded
                ' or not, so each flag applies to exactly one load.
                pbolRSSLoadC = False
                ' With a reload pending and the toolbar loaded, the toolbar's timer is restarted
                ' at a 10 ms interval.
                If pbolReloadFlg = True Then
                    frmXWin = GetFormObject(0, "ToolbarWin")
                    If frmXWin Is Nothing = False Then
                        pfrmToolbarWin.Timer1.Interval = 10
                        pfrmToolbarWin.Timer1.Enabled = True
                    End If
                End If

                '   ﾎﾞﾀﾝやｱﾄﾞﾚｽﾊﾞｰが選択されているとき－１に戻す 2015/11/18
                If pintActiveControlHwnd <> -1 Then
                    ' The active-control handle is reset to -1 whenever a control was recorded, so
                    ' a toolbar button or the address bar no longer counts as active after a page
                    ' load.
                    pintActiveControlHwnd = -1
                End If

                ' The controls are re-enabled before focus moves. The favourites-load flag is
                ' consumed here, so only the load that set it returns focus to the tree.
                UnEnabledControl(1)
                Cursor.Current = Cursors.Default
                ' Focus goes to the favourites tree when the load came from it. Otherwise it goes
                ' to the host window recorded in HMT_HWnd.
                If basFavCode.pbolFavToLoad Then
                    basFavCode.pbolFavToLoad = False
                    pfrmFavWin.FavTree.Focus()
                Else
                    pclsHM.SetClientFocus(HMT_HWnd)
                End If
                ' Returns the final URL. It is empty when GetFile answered END or nothing.
                LoadFile = strTrueURL
            Case 1 'FTPサーバー
                ' Any temporary host record left over from an earlier call is removed before the
                ' host for this URL is decided.
                Call DeleteFTPHost("一時設定")
                Dim strHostTitle0 As String = ""
                Dim bolHT0 As Boolean = False
                Dim intCnt As Integer = 0
                Dim lngWork As Integer = 0
                Dim strInfo As String = ""
                Dim varParam(), strWork As String
                ' Room for 1001 matching host names. lngWork counts how many slots are filled.
                Dim strpSHL(1000) As String
                Dim strMailAddress As String = ""
                ' When bolLoadFlg is True, the whole FTP exchange below is skipped and the saved
                ' temporary copy is used instead.
                Dim bolLoadFlg As Boolean = False 'afterで読み込みかだめ〜
                Dim bolEMailOpt As Boolean = False

                '   テンポラリファイルがある場合は、以前のデータを復元する　2010/01/07
                If pclsFS.CheckFile(pstrTempDir & "\dalrelioftp.tmp") = True Then
                    With pclsREG
                        .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                        .SubKey = "Software\Evdeza\DalreLio\FTP"
                        .GetValue("LastURL", "", strWork)
                        If strWork <> "" Then
                            Dim strTime As String = ""
                            Dim strURL As String = ""
                            intCnt = InStr(1, strWork, ",")
                            If intCnt <> 0 Then
                                strTime = Mid(strWork, 1, intCnt - 1)
                                strURL = Mid(strWork, intCnt + 1)
                                ' DateDiff counts whole seconds from the stored time to now. A gap
                                ' of 10 seconds or less qualifies; 11 seconds expires the entry.
                                If 10 >= DateDiff(DateInterval.Second, ParseDateTimeExact(strTime), Now) Then
                                    ' The time check alone is not enough: only the same URL reuses
                                    ' the copy. A different URL within 10 seconds leaves both the
                                    ' value and the copy untouched.
                                    If URL = strURL Then
                                        bolLoadFlg = True
                                    End If
                                Else
                                    .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                                    .SubKey = "Software\Evdeza\DalreLio\FTP"
                                    .DeleteKey("LastURL")
                                    pclsFS.DeleteFile(pstrTempDir & "\dalrelioftp.tmp", clsFileSystem.FILEDELETEMODE.NoMessage)
                                End If
                            End If
                        Else
                            ' An empty LastURL with a copy present means the copy belongs to
                            ' nothing, so it is removed without a prompt.
                            pclsFS.DeleteFile(pstrTempDir & "\dalrelioftp.tmp", clsFileSystem.FILEDELETEMODE.NoMessage)
                        End If
                    End With
                Else
                    ' Without a temporary copy, a stale LastURL value could not be served anyway,
                    ' so it is deleted.
                    With pclsREG
                        .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                        .SubKey = "Software\Evdeza\DalreLio\FTP"
                        .DeleteKey("LastURL")
                    End With
                End If

                ' Host resolution runs only when the cached copy is not reused. The reuse path
                ' later takes the URL as the result directly.
                If bolLoadFlg = False Then
                    ' CheckHostTitle may rewrite the domain and URL for the "<name>" form, and it
                    ' chooses among several matching hosts. When it returns False, the value names
                    ' under the FTP key are scanned here, and each one's HostAddress is compared
                    ' with the domain, ignoring case.
                    bolHT0 = CheckHostTitle(strpFile.Domain, strpFile.RemoteDir, strHostTitle0, URL)
                    If bolHT0 = True Then
                        pstrHostTitle = strHostTitle0
                    Else
                        ' The Proc key entry is written under pintProcHWnd after the choice is
                        ' made, so it is set to the current caller again here.
                        pintProcHWnd = HM_HWnd
                        pstrHostTitle = ""
                        intCnt = 0
                        lngWork = 0
                        With pclsREG
                            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                            .SubKey = "Software\Evdeza\DalreLio\FTP"
                            ' GetValueNames lists value names under the FTP key, while
                            ' CheckHostTitle scans subkey names. The two scans can therefore see
                            ' different sets of entries.
                            varParam = .GetValueNames()
                            For intCnt = 0 To varParam.Length - 1
                                '   ホストタイトルデータを収得　2010/01/13
                                .SubKey = "Software\Evdeza\DalreLio\FTP\" & varParam(intCnt)
                                .GetValue("HostAddress", "", strWork)
                                ' The comparison ignores case, so an address registered as "HOST"
                                ' matches a URL domain "host".
                                If LCase(strpFile.Domain) = LCase(strWork) Then
                                    strpSHL(lngWork) = varParam(intCnt)
                                    lngWork = lngWork + 1
                                End If
                            Next
                        End With
                        ' With zero matches, a temporary host record is created. With one match,
                        ' that host is used. With more, the user picks one in SelectWin, and an
                        ' empty pick cancels the load.
                        Select Case lngWork
                            Case 0
                                With pclsREG
                                    .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                                    .SubKey = "Software\Evdeza\DalreLio\FTPA"
                                    ' FTPA stores anonymous login details per domain as
                                    ' "user,password". With no entry, an anonymous connection is
                                    ' tried first with an empty password and then with a mail
                                    ' address as the password. The first one that connects is
                                    ' closed, and its password is stored.
                                    .GetValue(strpFile.Domain, "", strInfo)
                                    If strInfo = "" Then
                                        Dim clsTK As clsTKFP
                                        clsTK = pclsTKFP
                                        With clsTK
                                            .Clear()
                                            .Domain = strpFile.Domain
                                            .PortNo = strpFile.PortNo
                                            .UserName = "anonymous"
                                            .Password = ""
                                            .SocketLogFilename = pstrSockLogFilename
                                            .DebugLogFilename = pstrErrorLogFileName
                                            ' Connect is only a probe here. Whichever attempt
                                            ' succeeds is closed and cleared at once, before the
                                            ' real transfer in FTPInfoWin.
                                            If .Connect() = False Then
                                                ' The configured mail address is read from the
                                                ' registry only when the environment has none. A
                                                ' fixed placeholder fills the gap when the registry
                                                ' is empty too.
                                                If EnvValue.MailAddress = "" Then
                                                    With pclsREG
                                                        .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                                                        .SubKey = "Software\Evdeza\DalreLio\Config"
                                                        .GetValue("MailAddress", "", EnvValue.MailAddress)
                                                        If EnvValue.MailAddress = "" Then EnvValue.MailAddress = "user@mail.example"
                                                    End With
                                                End If
                                                ' Second attempt: the mail address is sent as the
                                                ' anonymous password. If that fails as well, the
                                                ' user sees a message and the call returns empty.
                                                .Password = EnvValue.MailAddress
                                                If .Connect() = False Then
                                                    strMsg = "　"
                                                    strMsg = strMsg & strpFile.Domain
                                                    strMsg = strMsg & " にアクセスできませんでした。" & vbCrLf
                                                    MsgBox(strMsg, MsgBoxStyle.Critical, pstrMyName)
                                                    LoadFile = ""
                                                    Exit Function
                                                Else
                                                    ' Close and Clear leave pclsTKFP empty, so
                                                    ' SetFTPValue below starts from a fresh object.
                                                    .Close()
                                                    .Clear()
                                                End If
                                            Else
                                                .Close()
                                                .Clear()
                                            End If
                                            ' The password that worked, empty or the mail address,
                                            ' is stored. The next call for this domain then finds
                                            ' an entry and skips the probing.
                                            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                                            pclsREG.SubKey = "Software\Evdeza\DalreLio\FTPA"
                                            pclsREG.SetValue(strpFile.Domain, "anonymous," & .Password)
                                        End With
                                    Else
                                        Dim varWork() As String = Nothing
                                        ' The second comma field, when it is non-empty, becomes
                                        ' EnvValue.MailAddress for the rest of the session.
                                        varWork = Split(strInfo, ",")
                                        If varWork(1) <> "" Then EnvValue.MailAddress = varWork(1)
                                    End If
                                End With

                                ' bolEMailOpt is False at this point, so an unregistered domain
                                ' always gets a temporary host named 一時設定, using anonymous login
                                ' on the URL's port in passive mode.
                                If bolEMailOpt = False Then
                                    ' The temporary host is written with anonymous login (LoginOpt
                                    ' 1), passive mode, the URL's port and no initial directory.
                                    ' Later steps find it under that title like any registered
                                    ' host.
                                    strHostTitle0 = "一時設定"
                                    pstrHostTitle = strHostTitle0
                                    With pclsREG
                                        .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                                        .SubKey = "Software\Evdeza\DalreLio\FTP\" & pstrHostTitle
                                        .SetValue("HostAddress", strpFile.Domain)
                                        .SetValue("UserName", "anonymous")
                                        .SetValue("HostKey", "")
                                        .SetValue("PortNo", strpFile.PortNo)
                                        .SetValue("LoginOpt", 1)
                                        .SetValue("SaveOpt", 0)
                                        If strMailAddress <> "" Then
                                            .SetValue("EMailOpt", 1)
                                        Else
                                            .SetValue("EMailOpt", 0)
                                        End If
                                        ' Passive mode and the list and transfer options are fixed
                                        ' values for the temporary host. They are not taken from
                                        ' any stored setting.
                                        .SetValue("Passive", 1)
                                        .SetValue("InitDir", "")
                                        .SetValue("CCode", 0)
                                        .SetValue("ListCOpt", 1)
                                        .SetValue("TFDOpt", 1)
                                        .SetValue("ConvAddressOpt", 0)
                                    End With
                                End If
                            ' A single match is used without asking the user.
                            Case 1
                                strHostTitle0 = strpSHL(0)
                                pstrHostTitle = strHostTitle0
                            Case Else
                                ' SelectWin reads the candidates from parrstrSWHostList and
                                ' reports the choice in pstrHostTitle. That variable was cleared
                                ' above, so an empty value after the dialog means cancel.
                                parrstrSWHostList = strpSHL
                                pfrmSelectWin = Nothing
                                pfrmSelectWin = New SelectWin
                                pfrmSelectWin.ShowDialog()
                                ' A non-empty title after the dialog is the user's choice and
                                ' becomes strHostTitle0.
                                If pstrHostTitle <> "" Then 'メニューで選択された
                                    strHostTitle0 = pstrHostTitle
                                Else
                                    ' Cancelling records a message for ErrorMessage and also
                                    ' removes the temporary host record before returning empty.
                                    mstrErrorMessage = "ユーザによってキャンセルされました。"
                                    Call DeleteFTPHost("一時設定")
                                    LoadFile = ""
                                    Exit Function
                                End If
                        End Select
                    End If
                    '   痛し痒しの処置 2019/01/14
                    pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                    ' The chosen title is stored under the caller's handle in the Proc key.
                    ' SaveFile, SaveDialog, LoadDialog and DeleteFile read that value on later
                    ' calls.
                    pclsREG.SubKey = "Software\Evdeza\DalreLio\Proc"
                    pclsREG.SetValue(CStr(pintProcHWnd), pstrHostTitle)
                    ' pclsTKFP is cleared and then filled by SetFTPValue from the chosen host's
                    ' settings and the URL, before any login decision.
                    pclsTKFP.Clear()
                    ' SetFTPValue fills LoginOpt, ServerType and the credentials that the checks
                    ' below read.
                    Call SetFTPValue(pstrHostTitle, URL, Nothing)
                    ' Only a non-anonymous host (LoginOpt 0) with ServerType 0 and a missing user
                    ' name or password asks for credentials. After the login dialog, any non-zero
                    ' pintLIWKeycode means cancel and returns empty.
                    If pclsTKFP.LoginOpt = 0 Then
                        If pclsTKFP.ServerType = 0 Then
                            If Len(pclsTKFP.UserName) = 0 Or Len(pclsTKFP.Password) = 0 Then
                                ' When no host title was chosen, the domain stands in as the title
                                ' shown in the login dialog, and it becomes pstrHostTitle.
                                If strHostTitle0 = "" Then
                                    strHostTitle0 = strpFile.Domain
                                    pstrHostTitle = strHostTitle0
                                End If
                                If Len(pclsTKFP.UserName) = 0 Or Len(pclsTKFP.Password) = 0 Then
                                    '   FTPログインダイアログ表示　2010/07/21 
                                    pstrLIWHostTitle = pstrHostTitle
                                    ' The login dialog starts from the stored user name and
                                    ' password. What it leaves in these shared variables is copied
                                    ' back into pclsTKFP.
                                    pstrLIWUserName = pclsTKFP.UserName
                                    pstrLIWPassword = pclsTKFP.Password
                                    pfrmLoginWin = Nothing
                                    pfrmLoginWin = New LoginWin
                                    pfrmLoginWin.ShowDialog()
                                    ' The check is on a non-zero key code, so any value other than
                                    ' 0 counts as a cancel.
                                    If pintLIWKeycode Then
                                        LoadFile = ""
                                        Exit Function
                                    End If
                                    ' The entered credentials live only in pclsTKFP. Nothing here
                                    ' writes them to the registry.
                                    pclsTKFP.UserName = pstrLIWUserName
                                    pclsTKFP.Password = pstrLIWPassword
                                End If
                            End If
                        End If
                    End If
                    '　キャッシュがあればそれを使う　2012/08/16
                    Do
                        ' Each pass runs FTPInfoWin in read mode 0. When bolSSFlg is set, it uses
                        ' temporary mode 2 and drops the directory cache first.
                        pintFTPIWMode = 0 'ファイルの読み込みモード
                        ' bolSSFlg comes either from the host-title marker read at the start or
                        ' from a not-found retry below.
                        If bolSSFlg = True Then
                            pintFTPIWMode = 2 'テンポラリモードにする　2010/05/06
                            basFTP.DeleteCache(pstrHostTitle, strpFile.RemoteDir)
                        End If
                        ' The not-found flag is cleared before each run, so only the latest run's
                        ' result decides whether to loop again.
                        pbolFTPIWNFFlg = False
                        pstrFTPIWUrl = URL
                        pstrFTPIWFileName = FileName
                        pfrmFTPInfoWin = Nothing
                        pfrmFTPInfoWin = New FTPInfoWin
                        ' The dialog does the actual download into FileName. It reports success in
                        ' pbolFTPIWResult and the final URL in pstrFTPIWUrl.
                        pfrmFTPInfoWin.ShowDialog()

                        ' The temporary host record is deleted after every dialog run, so it
                        ' exists only while one transfer is in progress.
                        DeleteFTPHost("一時設定")

                        ' A failure flagged as not-found (pbolFTPIWNFFlg) loops again with
                        ' bolSSFlg forced on, so the next run bypasses the cache. Any other
                        ' failure returns empty.
                        If pbolFTPIWResult = True Then
                            '   テンポラリファイルを作成　2010/01/07
                            If pclsFS.CheckFile(FileName) = True Then
                                ' On success the downloaded file is copied into the temporary
                                ' slot, and LastURL is stamped with the current time and this URL.
                                ' That sets up the 10-second reuse check for the next call.
                                With pclsREG
                                    .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                                    .SubKey = "Software\Evdeza\DalreLio\FTP"
                                    .SetValue("LastURL", CStr(Now.ToString) & "," & URL)
                                    My.Computer.FileSystem.CopyFile(FileName, pstrTempDir & "\dalrelioftp.tmp", True)
                                End With
                            End If
                            ' Returns the URL the dialog reports, which can differ from the URL
                            ' passed in.
                            LoadFile = pstrFTPIWUrl
                            Exit Do
                        Else
                            ' The not-found flag turns a failure into another pass of the loop
                            ' instead of an empty result.
                            If pbolFTPIWNFFlg = True Then
                                bolSSFlg = True 'キャシュ本物
                            Else
                                LoadFile = ""
                                Exit Function
                            End If
                        End If
                    Loop
                Else '   前回と一緒 
                    ' Reuse path: the temporary copy is placed at FileName and the time stamp is
                    ' refreshed. Calls for the same URL less than 10 seconds apart therefore keep
                    ' hitting the copy.
                    My.Computer.FileSystem.CopyFile(pstrTempDir & "\dalrelioftp.tmp", FileName, True)
                    If pclsFS.CheckFile(FileName) = True Then
                        With pclsREG
                            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                            .SubKey = "Software\Evdeza\DalreLio\FTP"
                            .SetValue("LastURL", CStr(Now.ToString) & "," & URL)
                            My.Computer.FileSystem.CopyFile(FileName, pstrTempDir & "\dalrelioftp.tmp", True)
                        End With
                    End If
                    ' On the reuse path the result is the URL that was passed in. No dialog runs
                    ' to report another one.
                    LoadFile = URL
                End If
            Case 3 'hmne(file)
                Dim strContentType As String = ""
                Dim clsDT As System.Text.Encoding = Nothing
                intPos = InStr(1, URL, "://", CompareMethod.Text)
                If intPos = 0 Then
                    Cursor.Current = Cursors.Default
                    MsgBox("URLがおかしいです。", MsgBoxStyle.Critical, pstrMyName)
                    LoadFile = ""
                    Exit Function
                End If
                ' Mid from intPos + 3 skips the three characters of "://".
                strTempfile = Mid(URL, intPos + 3)
                ' The file's existence is checked before any content type is worked out, so a
                ' missing file never changes pclsHTTP.ContentType.
                If pclsFS.CheckFile(strTempfile) = False Then
                    Cursor.Current = Cursors.Default
                    MsgBox(URL & " が見つかりません。", MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical, pstrMyName)
                    LoadFile = ""
                    Exit Function
                End If
                ' The content type is derived only when the URL contains a dot. Otherwise it stays
                ' empty and the file is copied.
                intPos = InStrRev(URL, ".")
                If intPos <> 0 Then
                    strContentType = GetContextType(URL)
                End If
                ' The type is stored before the image check, so ContentType reports an image type
                ' even though that call returns empty.
                pclsHTTP.ContentType = strContentType
                ' Any type containing "image/" ends the call without copying. The host gets an
                ' empty result.
                If InStr(1, strContentType, "image/", CompareMethod.Text) Then
                    LoadFile = ""
                    Exit Function
                End If
                ' The copy is written in the code page the source was detected in, or Shift_JIS
                ' when none is detected, so the host reads it with the same encoding.
                clsDT = pclsFS.CheckFileCode(strTempfile)
                ' When no encoding is detected, code page 932 is used for both the read and the
                ' write.
                If clsDT Is Nothing Then clsDT = System.Text.Encoding.GetEncoding(932)
                strTempfile = pclsFS.TextFileReadAll(strTempfile, clsDT.CodePage)
                ' An existing target is deleted first, so the write always starts a fresh file.
                If pclsFS.CheckFile(FileName) = True Then pclsFS.DeleteFile(FileName, clsFileSystem.FILEDELETEMODE.NoMessage)
                ' Written back in the same code page it was read with, so the bytes the host reads
                ' match the source encoding.
                pclsFS.TextFileWrite(FileName, strTempfile, False, clsDT.CodePage)
                Cursor.Current = Cursors.Default
                LoadFile = URL
            Case Else
                strTempfile = ""
                ' Unknown protocol codes show a message that points to the log file, then return
                ' empty.
                strTempfile = strTempfile & "URLの解析処理でエラーが発生しました。" & vbCrLf & vbCrLf
                strTempfile = strTempfile & "インストール先フォルダの『dalrelio.err』というファイルに"
                strTempfile = strTempfile & "状況を記録しました。"
                MsgBox(strTempfile, MsgBoxStyle.Critical, pstrMyName)
                LoadFile = ""
                Exit Function
        End Select

        Exit Function

ERR_SUB:
        ' Every trapped error is logged with its number and text before it is cleared.
        Call InfoErrorLog("MC:LoadFile(ERROR=" & Err.Number & ":" & Err.Description & ")")
        Err.Clear()
        ' Resume Next carries on inside the branch that failed. The function returns whatever
        ' value was last assigned, empty if none was.
        Resume Next

    End Function
    ' #######################################################################################################################################################
    ' メソッド　ファイルを保存　2004/01/17
    Public Function SaveFile(ByVal ParentHwnd As Integer, ByVal URL As String, ByVal FileName As String) As String
        ' #######################################################################################################################################################
        Dim strpFile As URLParam 'FTP用ファイル名
        ' Like LoadFile, this method uploads only through the FTP dialog. Every refusal returns an
        ' empty string.
        Dim strMsg As String = ""
        Dim bolHT As Boolean = False
        Dim strHostTitle As String = ""

        ' The log tag "MC:SF" is shared with ShowForm's log line. The arguments tell the two calls
        ' apart.
        Call InfoErrorLog("MC:SF(" & ParentHwnd & ", " & URL & ", " & FileName & ")")

        ' The readiness flag is checked before the beta limit here, the reverse of LoadFile's
        ' order.
        If pbolCheckMain = False Then
            SaveFile = ""
            Exit Function
        End If

        If pbolBetaFlg = True Then
            If CheckBetaLimit() = False Then
                SaveFile = ""
                Exit Function
            End If
        End If

        ' The error text is cleared before the handles are recorded.
        mstrErrorMessage = ""

        ' Both HM_HWnd and HM_PWnd take the caller. The Proc lookup below reads the title by
        ' handle without deleting it, unlike LoadFile.
        HM_HWnd = ParentHwnd
        HM_PWnd = ParentHwnd '   2010/06/27

        '   最終チェック　2017/10/09
        If CheckCallHwnd(ParentHwnd) = False Then
            MsgBox("　" & pstrMyName & "では対応されていない呼び出しです。" & vbCrLf, MsgBoxStyle.Exclamation, pstrMyName)
            SaveFile = ""
            Exit Function
        End If

        ' This title stands only until host resolution below replaces it. It is written back under
        ' pintProcHWnd before the upload.
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = "Software\Evdeza\DalreLio\Proc"
        pclsREG.GetValue(HM_HWnd, "", strHostTitle)

        pintProcHWnd = HM_HWnd
        pstrHostTitle = strHostTitle

        strpFile = New URLParam
        strpFile.Protcol = -1
        strpFile.Domain = ""
        strpFile.PortNo = 0
        strpFile.UserName = ""
        strpFile.Password = ""
        strpFile.RemoteDir = ""
        strpFile.Filename = ""
        strpFile.Query = ""

        ' The URL is parsed into fresh neutral parts. Failure shows mstrErrorMessage, which was
        ' cleared above.
        If CheckURL(URL, strpFile) = False Then
            MsgBox(mstrErrorMessage, MsgBoxStyle.Critical, pstrMyName)
            SaveFile = ""
            Exit Function
        End If

        pintAccessMode = strpFile.Protcol

        '   FTP以外の操作は強制的に失敗する　2012/11/20
        If pintAccessMode <> 1 Then
            ' Only protocol 1 (FTP) reaches the upload. Every other protocol is refused with a
            ' message.
            MsgBox("FTP接続以外でのファイル操作には対応しておりません。", MsgBoxStyle.Critical, pstrMyName)
            SaveFile = ""
            Exit Function
        End If

        ' The resolution below matches LoadFile's, except that an unknown domain leads to
        ' registering a server instead of creating a temporary host.
        Dim strHostTitle0 As String = ""
        Dim intCnt As Integer = 0
        Dim lngWork As Integer = 0
        Dim varParam(), strWork As String
        Dim strpSHL(1000) As String

        strHostTitle0 = ""
        ' CheckHostTitle can rewrite URL in place for the "<name>" form, so SetFTPValue and
        ' FTPInfoWin below see the rewritten address.
        bolHT = CheckHostTitle(strpFile.Domain, strpFile.RemoteDir, strHostTitle0, URL)
        If bolHT = True Then
            pstrHostTitle = strHostTitle0
        Else
            pintProcHWnd = HM_HWnd
            pstrHostTitle = ""
            intCnt = 0
            lngWork = 0
            ' Same fallback scan as LoadFile: value names under the FTP key, HostAddress compared
            ' with the domain, ignoring case.
            With pclsREG
                .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                .SubKey = "Software\Evdeza\DalreLio\FTP"
                varParam = .GetValueNames()
                For intCnt = 0 To varParam.Length - 1
                    .SubKey = "Software\Evdeza\DalreLio\FTP\" & varParam(intCnt)
                    .GetValue("HostAddress", "", strWork)
                    If LCase(strpFile.Domain) = LCase(strWork) Then
                        strpSHL(lngWork) = varParam(intCnt)
                        lngWork = lngWork + 1
                    End If
                Next
            End With
            ' With zero matches the user may register the server in FTPProWin using show mode 1.
            ' One match is taken directly. Several go to SelectWin.
            Select Case lngWork
                Case 0
                    strMsg = ""
                    strMsg = strMsg & "　" & strpFile.Domain & " はサーバー登録されていません。" & vbCrLf & vbCrLf
                    strMsg = strMsg & "　新規に登録しますか？"
                    ' The registration dialog opens only after a Yes answer. No skips straight
                    ' past the selection with an empty title.
                    If vbYes = MsgBox(strMsg, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, pstrMyName) Then
                        '　サーバー新規登録ウィンドウへ
                        pintFPWShowMode = 1 'SAVEFTP
                        ' The dialog is pre-filled with the domain as both the title and the host
                        ' name.
                        pstrFPWTitle = strpFile.Domain
                        pstrFPWHostName = strpFile.Domain
                        pfrmFTPProWin = Nothing
                        pfrmFTPProWin = New FTPProWin
                        pfrmFTPProWin.ShowDialog()
                        ' Key code 0 takes the newly registered title from pstrFPWHostName. Codes
                        ' 1 and -1 leave pstrHostTitle empty, and the method carries on with that
                        ' empty title.
                        Select Case pintFPWKeyCode
                            Case 0
                                strHostTitle0 = pstrFPWHostName
                                pstrHostTitle = strHostTitle0
                            Case 1
                            Case -1
                                pbolFTPDWLoginOpt = False
                        End Select
                    Else
                        ' Declining clears the login option and jumps to FTPDIALOGEXIT.
                        ' SetFTPValue below then runs with an empty host title.
                        pbolFTPDWLoginOpt = False
                        ' The label sits just before End If, so the GoTo skips only the rest of
                        ' the host choice. The Proc write and SetFTPValue still run.
                        GoTo FTPDIALOGEXIT
                    End If
                Case 1
                    strHostTitle0 = strpSHL(0)
                    pstrHostTitle = strHostTitle0
                Case Else
                    ' The multiple-match case also sets pbolFTPDWLoginOpt from the pick. LoadFile
                    ' does not do that.
                    parrstrSWHostList = strpSHL
                    pfrmSelectWin = Nothing
                    pfrmSelectWin = New SelectWin
                    pfrmSelectWin.ShowDialog()
                    If pstrHostTitle <> "" Then 'メニューで選択された
                        ' A pick marks the dialog login option as set. An empty pick clears it,
                        ' and the upload continues with no host title.
                        pbolFTPDWLoginOpt = True
                        strHostTitle0 = pstrHostTitle
                    Else
                        pbolFTPDWLoginOpt = False
                    End If
            End Select
' Jump target for a declined registration.
FTPDIALOGEXIT:
        End If

        '   痛し痒しの処置 2019/01/14
        With pclsREG
            ' The title, possibly empty, is stored under pintProcHWnd.
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\DalreLio\Proc"
            .SetValue(CStr(pintProcHWnd), pstrHostTitle)
        End With
        ' The FTP object is cleared before SetFTPValue, so no credentials from an earlier host
        ' carry over.
        pclsTKFP.Clear()
        Call SetFTPValue(pstrHostTitle, URL, Nothing)
        ' Anonymous hosts (LoginOpt 1) cannot take uploads and return empty. Other hosts with
        ' ServerType 0 ask for missing credentials just as in LoadFile.
        If pclsTKFP.LoginOpt = 1 Then
            MsgBox("匿名アクセスのサーバーにはファイルを保存することはできません。", MsgBoxStyle.Critical, pstrMyName)
            SaveFile = ""
            Exit Function
        Else
            If pclsTKFP.ServerType = 0 Then
                ' Either a missing user name or a missing password is enough to show the login
                ' dialog.
                If Len(pclsTKFP.UserName) = 0 Or Len(pclsTKFP.Password) = 0 Then
                    '   ユーザー名・パスワードをログインダイアログウィンドウから取得　2019/01/05
                    pstrLIWHostTitle = pstrHostTitle
                    ' The dialog starts from whatever SetFTPValue loaded, so a stored user name
                    ' appears already filled in.
                    pstrLIWUserName = pclsTKFP.UserName
                    pstrLIWPassword = pclsTKFP.Password
                    pfrmLoginWin = Nothing
                    pfrmLoginWin = New LoginWin
                    pfrmLoginWin.ShowDialog()
                    ' Any non-zero key code from the login dialog cancels the save.
                    If pintLIWKeycode Then
                        SaveFile = ""
                        Exit Function
                    End If
                    pclsTKFP.UserName = pstrLIWUserName
                    pclsTKFP.Password = pstrLIWPassword
                End If
            End If
        End If

        ' Mode 1 makes FTPInfoWin upload FileName to URL. The outcome comes back through
        ' pbolFTPIWResult and pstrFTPIWUrl.
        pintFTPIWMode = 1
        pstrFTPIWUrl = URL
        pstrFTPIWFileName = FileName
        pfrmFTPInfoWin = Nothing
        pfrmFTPInfoWin = New FTPInfoWin
        pfrmFTPInfoWin.ShowDialog()

        ' After a successful upload the remote directory's cache is dropped, so a listing is
        ' fetched again, and LocalSave keeps a local record.
        If pbolFTPIWResult Then
            '　リモートパス名、ローカルパス名、ファイル名が取得可能なためキャッシュする　2012/08/12
            ' ローカルのファイル保存成功、キャシュ再読込
            Call basFTP.DeleteCache(pstrHostTitle, pclsTKFP.RemoteDir) ' ftp file cacheを消す
            ' LocalSave gets the host title, the URL and the local file for the record.
            LocalSave(pstrHostTitle, URL, FileName)

            '   テンポラリファイルを作成　2010/01/07
            If pclsFS.CheckFile(pstrTempDir & "\dalrelioftp.tmp") = True Then
                ' If the LastURL stamp names this same URL, the stamp and the temporary copy are
                ' removed. A load within 10 seconds then fetches the new content instead of the
                ' old copy.
                With pclsREG
                    .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                    .SubKey = "Software\Evdeza\DalreLio\FTP"
                    .GetValue("LastURL", "", strWork)
                    If strWork <> "" Then
                        intCnt = InStr(1, strWork, ",")
                        ' intCnt is the comma position, and any non-zero value counts as found. A
                        ' stamp for a different URL is left alone.
                        If intCnt Then
                            ' Mid from the comma plus one is the stored URL. It is compared
                            ' exactly, so case matters.
                            If Mid(strWork, intCnt + 1) = URL Then
                                .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                                .SubKey = "Software\Evdeza\DalreLio\FTP"
                                .DeleteKey("LastURL")
                                pclsFS.DeleteFile(pstrTempDir & "\dalrelioftp.tmp", clsFileSystem.FILEDELETEMODE.NoMessage)
                            End If
                        End If
                    Else
                        ' An empty stamp with a copy present is not tied to any URL, so the copy
                        ' is removed.
                        pclsFS.DeleteFile(pstrTempDir & "\dalrelioftp.tmp", clsFileSystem.FILEDELETEMODE.NoMessage)
                    End If
                End With
            Else
                ' With no temporary copy, any remaining stamp is deleted.
                With pclsREG
                    .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                    .SubKey = "Software\Evdeza\DalreLio\FTP"
                    .DeleteKey("LastURL")
                End With
            End If
            ' Returns the URL the upload dialog reports.
            SaveFile = pstrFTPIWUrl
        Else
            ' A failed upload returns empty. The cache and temporary state stay as they were.
            SaveFile = ""
        End If
    End Function
    ' #######################################################################################################################################################
    ' メソッド　ファイルを保存ダイアログを表示する　2010/02/26
    Public Function SaveDialog(ByVal ParentHwnd As Integer, Optional ByVal URL As String = "", Optional ByVal FileName As String = "") As String
        ' #######################################################################################################################################################
        Dim strHostTitle As String = "" ' ホストタイトル
        ' Opens the FTP save dialog and hands the location the user picks to SaveFile. Non-FTP
        ' URLs become a suggested file name.
        Dim strMsg As String = ""
        '   Proxyからの起動判定フラグセット　2010/07/02
        HM_HWnd = ParentHwnd
        ' The handles are set before the readiness checks, so they change even when the call is
        ' refused.
        HM_PWnd = ParentHwnd '   2010/06/27

        ' Without the readiness flag the call returns empty, with no message.
        If pbolCheckMain = False Then
            SaveDialog = ""
            Exit Function
        End If

        ' Outside beta mode, an unregistered copy must pass CheckSw, or the dialog is not shown.
        If pbolBetaFlg = True Then
            If CheckBetaLimit() = False Then
                SaveDialog = ""
                Exit Function
            End If
        Else
            ' IsSwRegister is checked first, so a registered copy never calls CheckSw.
            If IsSwRegister() = False Then
                If CheckSw() = False Then
                    SaveDialog = ""
                    Exit Function
                End If
            End If
        End If

        ' The log entry is written only after the readiness and registration checks have passed.
        Call InfoErrorLog("Call SaveDialog(" & ParentHwnd & ", " & URL & ", " & FileName & ")")

        '   最終チェック　2017/10/09
        If CheckCallHwnd(ParentHwnd) = False Then
            MsgBox("　" & pstrMyName & "では対応されていない呼び出しです。" & vbCrLf, MsgBoxStyle.Exclamation, pstrMyName)
            SaveDialog = ""
            Exit Function
        End If

        ' The title stored for this window is the starting host for the dialog. It is replaced
        ' below when the URL names another host.
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = "Software\Evdeza\DalreLio\Proc"
        pclsREG.GetValue(HM_HWnd, "", strHostTitle)

        pintProcHWnd = HM_HWnd
        pstrHostTitle = strHostTitle

        Dim frmW1 As Form = Nothing

        ' Only one DialogWin may be open at a time. An open one is brought to the front, and the
        ' call returns empty.
        frmW1 = GetFormObject(0, "DialogWin")
        If frmW1 Is Nothing = False Then
            frmW1.Activate()
            SaveDialog = ""
            Exit Function
        End If

        ' A given URL is handed to the dialog through pstrOpenURL with pbolFTPDWLoginOpt set to
        ' True. An empty URL sets the flag to False.
        If URL = "" Then
            pbolFTPDWLoginOpt = False
            pstrOpenURL = URL
        Else
            pbolFTPDWLoginOpt = True
            pstrOpenURL = URL
        End If

        ' Mode 1 tells DialogWin it is choosing a save target.
        pintFTPDWMode = 1 'SAVEFTP

        Dim strOpenURL As String = ""
        Dim strFileName As String = ""
        Dim strpFile As URLParam 'FTP用ファイル名

        '   アクセスモードを初期化しておく　2010/08/25
        pintAccessMode = 1 'FTP

        ' The access mode is forced to FTP before parsing, so it stays FTP when no URL is given.
        mstrErrorMessage = ""
        strFileName = FileName
        strOpenURL = ""

        strpFile = New URLParam
        strpFile.Protcol = -1
        strpFile.Domain = ""
        strpFile.PortNo = 0
        strpFile.UserName = ""
        strpFile.Password = ""
        strpFile.RemoteDir = ""
        strpFile.Filename = ""
        strpFile.Query = ""

        ' Only a non-empty URL is parsed. A parse failure shows a message and returns empty.
        If URL <> "" Then
            If CheckURL(URL, strpFile) = False Then
                MsgBox(mstrErrorMessage, MsgBoxStyle.Critical, pstrMyName)
                SaveDialog = ""
                Exit Function
            End If
            ' The parsed protocol replaces the forced FTP mode only while the branch below decides
            ' what to do with it.
            pintAccessMode = strpFile.Protcol
            ' Non-FTP URLs do not fail; they become a file-name suggestion. When CheckURL left the
            ' protocol at -1 and the whole URL equals the parsed domain, as with "report.txt", the
            ' domain is cleared. If that text has no "/" or "\", it becomes the file name offered.
            If pintAccessMode <> 1 Then
                ' The file-name suggestion applies only to protocol -1. Other non-FTP protocols
                ' keep whatever file name CheckURL produced.
                If pintAccessMode = -1 Then
                    If URL = strpFile.Domain Then
                        strpFile.Domain = ""
                        If strpFile.Filename = "" Then
                            If InStr(1, URL, "/", CompareMethod.Text) = 0 And InStr(1, URL, "\", CompareMethod.Text) = 0 Then
                                strpFile.Filename = URL
                            End If
                        End If
                    End If
                End If
                ' This dialog starts with no target location and no login, and the access mode is
                ' set back to FTP.
                pstrOpenURL = ""
                pintAccessMode = 1 'FTP
                pbolFTPDWLoginOpt = False
                pintFTPDWKeyCode = 0
                pstrFTPDWFileName = strpFile.Filename
                pfrmDialogWin = Nothing
                pfrmDialogWin = New DialogWin
                ' The dialog runs here and the method returns right after, so the shared final
                ' step at the end is not reached on this path.
                pfrmDialogWin.ShowDialog()
                strOpenURL = pstrOpenURL
                Call InfoErrorLog("SD:" & strOpenURL & ":" & strFileName)
                Dim strWork As String = ""
                ' Key code 0 hands the chosen URL to SaveFile with the original file name. Any
                ' other key code returns empty.
                If pintFTPDWKeyCode = 0 Then
                    strWork = SaveFile(ParentHwnd, strOpenURL, strFileName)
                    SaveDialog = strWork
                Else
                    SaveDialog = ""
                End If
                Exit Function
            Else
                ' FTP URL: the host is resolved as in SaveFile, and then the dialog is prepared
                ' for that host.
                Dim strHostTitle0 As String = ""
                Dim intCnt As Integer = 0
                Dim lngWork As Integer = 0
                Dim varParam(), strWork As String
                ' Room for 101 matching host names here, against 1001 in LoadFile and SaveFile.
                Dim strpSHL(100) As String

                strHostTitle0 = ""
                ' A host found by CheckHostTitle becomes the title, and URL may have been
                ' rewritten in place.
                If CheckHostTitle(strpFile.Domain, strpFile.RemoteDir, strHostTitle0, URL) = True Then
                    pstrHostTitle = strHostTitle0
                Else
                    pintProcHWnd = HM_HWnd
                    pstrHostTitle = ""
                    intCnt = 0
                    lngWork = 0
                    With pclsREG
                        .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                        .SubKey = "Software\Evdeza\DalreLio\FTP"
                        varParam = .GetValueNames()
                        For intCnt = 0 To varParam.Length - 1
                            .SubKey = "Software\Evdeza\DalreLio\FTP\" & varParam(intCnt)
                            .GetValue("HostAddress", "", strWork)
                            If LCase(strpFile.Domain) = LCase(strWork) Then
                                strpSHL(lngWork) = varParam(intCnt)
                                lngWork = lngWork + 1
                            End If
                        Next
                    End With
                    ' Same three cases as SaveFile: register a new server, take the single match,
                    ' or pick from several.
                    Select Case lngWork
                        Case 0
                            strMsg = ""
                            strMsg = strMsg & "　" & strpFile.Domain & " はサーバー登録されていません。" & vbCrLf & vbCrLf
                            strMsg = strMsg & "　新規に登録しますか？"
                            If vbYes = MsgBox(strMsg, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, pstrMyName) Then
                                '　サーバー新規登録ウィンドウへ
                                pintFPWShowMode = 1 'SAVEFTP
                                pstrFPWTitle = strpFile.Domain
                                pstrFPWHostName = strpFile.Domain
                                pfrmFTPProWin = Nothing
                                pfrmFTPProWin = New FTPProWin
                                pfrmFTPProWin.ShowDialog()
                                Select Case pintFPWKeyCode
                                    Case 0
                                        strHostTitle0 = pstrFPWHostName
                                        pstrHostTitle = strHostTitle0
                                    Case 1
                                    Case -1
                                        pbolFTPDWLoginOpt = False
                                End Select
                            Else
                                pbolFTPDWLoginOpt = False
                                GoTo FTPDIALOGEXIT
                            End If
                        Case 1
                            strHostTitle0 = strpSHL(0)
                            pstrHostTitle = strHostTitle0
                        Case Else
                            parrstrSWHostList = strpSHL
                            pfrmSelectWin = Nothing
                            pfrmSelectWin = New SelectWin
                            pfrmSelectWin.ShowDialog()
                            If pstrHostTitle <> "" Then 'メニューで選択された
                                pbolFTPDWLoginOpt = True
                                strHostTitle0 = pstrHostTitle
                            Else
                                pbolFTPDWLoginOpt = False
                            End If
                    End Select
FTPDIALOGEXIT:
                End If
                ' The resolved title, possibly empty, is stored under pintProcHWnd before the
                ' dialog opens.
                With pclsREG
                    .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                    .SubKey = "Software\Evdeza\DalreLio\Proc"
                    .SetValue(CStr(pintProcHWnd), pstrHostTitle)
                End With
                ' With a host chosen, SetFTPValue loads its settings.
                If pstrHostTitle <> "" Then
                    Call SetFTPValue(pstrHostTitle, URL, Nothing)
                    ' An anonymous host (LoginOpt 1) clears the title, the login flag and the URL,
                    ' so the dialog opens with no target. SaveFile refuses uploads to such hosts.
                    If pclsTKFP.LoginOpt = 1 Then
                        pstrHostTitle = ""
                        pbolFTPDWLoginOpt = False
                        pstrOpenURL = ""
                    End If
                End If
            End If
        End If
        ' Shared final step for the no-URL and FTP-URL paths. DialogWin opens, and on key code 0
        ' the file is saved through SaveFile to whatever URL it left in pstrOpenURL.
        pintFTPDWKeyCode = 0
        pstrFTPDWFileName = strpFile.Filename
        pfrmDialogWin = Nothing
        pfrmDialogWin = New DialogWin
        ' The dialog writes the chosen location back into pstrOpenURL and the outcome into
        ' pintFTPDWKeyCode.
        pfrmDialogWin.ShowDialog()
        Call InfoErrorLog("SD2:" & pstrOpenURL & ":" & FileName)
        ' The caller's FileName is passed unchanged. Only the remote location comes from the
        ' dialog.
        If pintFTPDWKeyCode = 0 Then
            SaveDialog = SaveFile(ParentHwnd, pstrOpenURL, FileName)
        Else
            SaveDialog = ""
        End If

    End Function
    ' #######################################################################################################################################################
    ' メソッド　開くダイアログを表示する　2010/02/26
    Public Function LoadDialog(ByVal ParentHwnd As Integer, Optional ByVal URL As String = "", Optional ByVal FileName As String = "", Optional ByVal ShowOpenType As Boolean = False)
        ' #######################################################################################################################################################
        Dim strMsg As String = ""
        ' Opens the HTTP address dialog or the FTP open dialog, depending on the URL's protocol,
        ' and returns the URL chosen in it.
        Dim strHostTitle As String = "" ' ホストタイトル

        ' ShowOpenType is logged with the other arguments before any check runs.
        Call InfoErrorLog("MainCls:LoadDialog(" & ParentHwnd & ", " & URL & ", " & FileName & ", " & ShowOpenType & ")")

        '   タイトル設定ウィンドウからのみ起動　2010/03/08
        HM_HWnd = ParentHwnd
        ' HM_HWnd and pbolShowOpenType are set before the readiness checks, so they change even
        ' when the call is refused.
        pbolShowOpenType = ShowOpenType

        If pbolCheckMain = False Then
            LoadDialog = ""
            Exit Function
        End If

        If pbolBetaFlg = True Then
            If CheckBetaLimit() = False Then
                LoadDialog = ""
                Exit Function
            End If
        Else
            If IsSwRegister() = False Then
                If CheckSw() = False Then
                    LoadDialog = ""
                    Exit Function
                End If
            End If
        End If

        mstrErrorMessage = ""

        '   最終チェック　2017/10/09
        If CheckCallHwnd(ParentHwnd) = False Then
            MsgBox("　" & pstrMyName & "では対応されていない呼び出しです。" & vbCrLf, MsgBoxStyle.Exclamation, pstrMyName)
            LoadDialog = ""
            Exit Function
        End If

        ' A given URL goes to the dialog in pstrOpenURL with the login flag set. Without one, both
        ' start empty.
        If URL = "" Then
            pbolFTPDWLoginOpt = False
            pstrOpenURL = ""
        Else
            pbolFTPDWLoginOpt = True
            pstrOpenURL = URL
        End If

        ' Mode 0 is open, against mode 1 in SaveDialog. The dialog's error text is cleared before
        ' it runs.
        pintFTPDWMode = 0
        pstrFTPDWErrorMessage = ""

        ' The title stored for this window becomes the starting host. It is read without deleting
        ' the value.
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = "Software\Evdeza\DalreLio\Proc"
        pclsREG.GetValue(HM_HWnd, "", strHostTitle)

        ' pintProcHWnd is not set on this path until resolution fails below, so a Proc write made
        ' right after CheckHostTitle succeeds uses the value from an earlier call.
        pstrHostTitle = strHostTitle

        Dim strpFile As URLParam 'FTP用ファイル名
        strpFile = New URLParam
        strpFile.Protcol = -1
        strpFile.Domain = ""
        strpFile.PortNo = 0
        strpFile.UserName = ""
        strpFile.Password = ""
        strpFile.RemoteDir = ""
        strpFile.Filename = ""
        strpFile.Query = ""

        ' CheckURL's result is ignored; only the protocol it leaves is used. With no URL,
        ' pintAccessMode keeps whatever value an earlier call set.
        If URL <> "" Then
            Call CheckURL(URL, strpFile)
            pintAccessMode = strpFile.Protcol
        End If

        Dim frmXWin1 As Form = Nothing

        ' HTTP protocols 0 and 2 open HTTPWin. Every other value, including -1, goes to the FTP
        ' dialog.
        Select Case pintAccessMode
            Case 0, 2 'HTTP
                ' As with DialogWin, an open HTTPWin is brought forward and the call returns
                ' empty.
                frmXWin1 = GetFormObject(0, "HTTPWin")
                If frmXWin1 Is Nothing = False Then
                    frmXWin1.Activate()
                    LoadDialog = ""
                    Exit Function
                End If
                ' A new HTTPWin is created for every call.
                pfrmHTTPWin = Nothing
                pfrmHTTPWin = New HTTPWin
                With pfrmHTTPWin
                    Dim bolResult As Boolean = False
                    Dim strDefaultURL As String = "" 'ブラウザにセットするデフォルトのURL文字列
                    ' HTTPWin gets the URL through DefaultURL.
                    .DefaultURL = URL
                    .ShowDialog()
                    ' Result and TrueURL are read before the form is closed and released.
                    bolResult = .Result
                    strDefaultURL = .TrueURL
                    .Close()
                    pfrmHTTPWin = Nothing
                    ' Only a confirmed dialog returns its URL.
                    If bolResult = True Then
                        LoadDialog = strDefaultURL
                    Else
                        LoadDialog = ""
                    End If
                End With
            Case Else 'FTP
                ' Only one FTP dialog at a time. An open one is activated.
                frmXWin1 = GetFormObject(0, "DialogWin")
                If frmXWin1 Is Nothing = False Then
                    frmXWin1.Activate()
                    LoadDialog = ""
                    Exit Function
                End If
                ' The FTP object is cleared before the dialog.
                pclsTKFP.Clear()
                '   FTPブックマークの接続先を日本にする 2016/04/18
                If EnvValue.ConnectOpt = 0 Then
                    ' With ConnectOpt 0 the domain is dropped, so the FTP dialog always opens
                    ' unconnected, whatever the URL.
                    strpFile.Domain = ""
                End If

                ' Without a domain the dialog opens with no target and no login. On key code 0 its
                ' pstrOpenURL is returned.
                If strpFile.Domain = "" Then
                    pstrOpenURL = ""
                    pbolFTPDWLoginOpt = False
                    pintFTPDWMode = 0
                    pfrmDialogWin = Nothing
                    pfrmDialogWin = New DialogWin
                    pfrmDialogWin.ShowDialog()
                    If pintFTPDWKeyCode = 0 Then
                        LoadDialog = pstrOpenURL
                    Else
                        LoadDialog = ""
                    End If
                Else
                    Dim strHostTitle0 As String = ""
                    Dim intCnt As Integer = 0
                    Dim lngWork As Integer = 0
                    Dim varParam(), strWork As String
                    Dim strpSHL(100) As String

                    strHostTitle0 = ""
                    ' A host named by the URL goes through the same resolution as SaveDialog
                    ' before the dialog opens at it.
                    If CheckHostTitle(strpFile.Domain, strpFile.RemoteDir, strHostTitle0, URL) = True Then
                        pstrHostTitle = strHostTitle0
                    Else
                        pintProcHWnd = HM_HWnd
                        pstrHostTitle = ""
                        intCnt = 0
                        lngWork = 0
                        With pclsREG
                            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                            .SubKey = "Software\Evdeza\DalreLio\FTP"
                            varParam = .GetValueNames()
                            For intCnt = 0 To varParam.Length - 1
                                .SubKey = "Software\Evdeza\DalreLio\FTP\" & varParam(intCnt)
                                .GetValue("HostAddress", "", strWork)
                                If LCase(strpFile.Domain) = LCase(strWork) Then
                                    strpSHL(lngWork) = varParam(intCnt)
                                    lngWork = lngWork + 1
                                End If
                            Next
                        End With
                        ' In the multiple-match case an empty pick only clears the login flag. The
                        ' dialog still opens.
                        Select Case lngWork
                            Case 0
                                strMsg = ""
                                strMsg = strMsg & "　" & strpFile.Domain & " はサーバー登録されていません。" & vbCrLf & vbCrLf
                                strMsg = strMsg & "　新規に登録しますか？"
                                If vbYes = MsgBox(strMsg, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, pstrMyName) Then
                                    '　サーバー新規登録ウィンドウへ
                                    pintFPWShowMode = 1 'SAVEFTP
                                    pstrFPWTitle = strpFile.Domain
                                    pstrFPWHostName = strpFile.Domain
                                    pfrmFTPProWin = Nothing
                                    pfrmFTPProWin = New FTPProWin
                                    pfrmFTPProWin.ShowDialog()
                                    Select Case pintFPWKeyCode
                                        Case 0
                                            strHostTitle0 = pstrFPWHostName
                                            pstrHostTitle = strHostTitle0
                                        Case 1
                                        Case -1
                                            pbolFTPDWLoginOpt = False
                                    End Select
                                Else
                                    pbolFTPDWLoginOpt = False
                                    GoTo FTPDIALOGEXIT
                                End If
                            Case 1
                                strHostTitle0 = strpSHL(0)
                                pstrHostTitle = strHostTitle0
                            Case Else
                                parrstrSWHostList = strpSHL
                                pfrmSelectWin = Nothing
                                pfrmSelectWin = New SelectWin
                                pfrmSelectWin.ShowDialog()
                                If pstrHostTitle <> "" Then 'メニューで選択された
                                    strHostTitle0 = pstrHostTitle
                                Else
                                    pbolFTPDWLoginOpt = False
                                End If
                        End Select
FTPDIALOGEXIT:
                    End If
                    ' The resolved title is stored under pintProcHWnd for later calls from this
                    ' window.
                    pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                    pclsREG.SubKey = "Software\Evdeza\DalreLio\Proc"
                    pclsREG.SetValue(CStr(pintProcHWnd), pstrHostTitle)
                    ' The mode is set to 0 again, because registration or selection dialogs may
                    ' have run since it was set above.
                    pintFTPDWMode = 0
                    pfrmDialogWin = Nothing
                    pfrmDialogWin = New DialogWin
                    pfrmDialogWin.ShowDialog()
                    ' Key code 0 returns the location the dialog left in pstrOpenURL.
                    If pintFTPDWKeyCode = 0 Then
                        LoadDialog = pstrOpenURL
                    Else
                        LoadDialog = ""
                    End If
                End If
        End Select
    End Function
    ' #######################################################################################################################################################
    '   ホストタイトル取得　2010/01/13
    Private Function CheckHostTitle(ByRef DomainName As String, ByVal RemoteDir As String, ByRef HostTitle As String, ByRef URL As String) As Boolean
        ' #######################################################################################################################################################
        Dim strHostTitle(10) As String
        ' Decides which registered FTP host serves DomainName. For the "<name>" form it rewrites
        ' both DomainName and URL in place, because they are ByRef. Up to 11 candidates fit in
        ' each array.
        Dim strHostTitle2(10) As String
        Dim strDomain As String = ""
        Dim intCnt As Integer = 0
        Dim strBuf As String = ""
        Dim intPos As Integer = 0

        If DomainName Like "<*>" Then
            strBuf = DomainName
            strBuf = Mid(strBuf, 2)
            strBuf = Mid(strBuf, 1, Len(strBuf) - 1)
            ' An unknown name or an empty address returns False with an empty title.
            If GetFTPServerValue(strBuf, FTPSERVERVALUES.ServerAddress, strDomain) = False Then
                HostTitle = ""
                Return False
            End If
            If strDomain = "" Then
                HostTitle = ""
                Return False
            End If
            ' intCnt is reused here to receive ConvAddressOpt.
            Call GetFTPServerValue(strBuf, FTPSERVERVALUES.ConvAddressOpt, intCnt)
            ' InStr ignores case, so "<HOME>" in the URL matches the name "<home>".
            If intCnt = 0 Then
                intPos = InStr(1, URL, DomainName, CompareMethod.Text)
                If intPos Then
                    URL = Mid(URL, 1, intPos - 1) & strDomain & Mid(URL, intPos + Len(DomainName))
                End If
            End If
            ' The title returned is the bracket-free name, and DomainName becomes the real
            ' address.
            HostTitle = strBuf
            DomainName = strDomain
            Return True
        End If

        Dim varParam() As String = Nothing
        Dim lngWork As Long = 0
        Dim strInfo As String = ""

        ' Plain domains scan subkey names under the FTP key.
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = "Software\Evdeza\DalreLio\FTP"
        ' Each subkey's HostAddress is read with the subkey name as the default. A host without a
        ' HostAddress value therefore matches when its title equals the domain.
        varParam = pclsREG.GetKeyNames()
        lngWork = 0

        For intCnt = 0 To varParam.Length - 1
            ' An empty name stops the scan early.
            If varParam(intCnt) = "" Then
                Exit For
            End If
            strInfo = ""
            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            pclsREG.SubKey = "Software\Evdeza\DalreLio\FTP\" & varParam(intCnt)
            ' The comparison below ignores case on both sides.
            pclsREG.GetValue("HostAddress", varParam(intCnt), strInfo)
            If LCase(DomainName) = LCase(strInfo) Then
                strHostTitle(lngWork) = varParam(intCnt)
                lngWork = lngWork + 1
            End If
        Next

        ' No match returns False. Exactly one match returns that title.
        Select Case lngWork
            Case 0
                HostTitle = ""
                Return False
            Case 1
                HostTitle = strHostTitle(0)
                Return True
        End Select

        ' With several matches, InitDir narrows the choice. Hosts with no InitDir never qualify
        ' here.
        Dim lngWork2 As Long = 0
        lngWork2 = 0

        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        For intCnt = 0 To lngWork - 1
            strInfo = ""
            pclsREG.SubKey = "Software\Evdeza\DalreLio\FTP\" & strHostTitle(intCnt)
            ' strInfo is cleared before each read, so a host without InitDir leaves it empty.
            pclsREG.GetValue("InitDir", "", strInfo)
            If strInfo <> "" Then
                ' An InitDir starting with "/" must be a prefix of RemoteDir at position 1. One
                ' without it must start at position 2, right after RemoteDir's leading character.
                ' For example, "pub" matches "/pub/a", and so does "/pub".
                If "/" = Left(strInfo, 1) Then
                    If 1 = InStr(1, RemoteDir, strInfo, CompareMethod.Text) Then
                        strHostTitle2(lngWork2) = strHostTitle(intCnt)
                        lngWork2 = lngWork2 + 1
                    End If
                Else
                    ' InStr ignores case, so "PUB" also matches "/pub/a".
                    If 2 = InStr(1, RemoteDir, strInfo, CompareMethod.Text) Then
                        strHostTitle2(lngWork2) = strHostTitle(intCnt)
                        lngWork2 = lngWork2 + 1
                    End If
                End If
            End If
        Next
        ' With no InitDir match, the first domain match is used. Otherwise the first host whose
        ' InitDir matched wins, so registry order breaks ties.
        Select Case lngWork2
            Case 0
                HostTitle = strHostTitle(0)
                Return True
            Case 1
                HostTitle = strHostTitle2(0)
                Return True
            Case Else
                HostTitle = strHostTitle2(0)
                Return True
        End Select
    End Function
    ' #######################################################################################################################################################
    ' メソッド　リンク先をファイルを保存するダイアログ　2008/09/18
    Public Function SaveLink(ByVal ParentHwnd As Integer, ByVal URL As String, Optional ByRef FileName As String = "", Optional ByVal ProxyParam As String = "")
        ' #######################################################################################################################################################
        Dim strMsg As String = ""
        ' Starts a download of URL through the helper executable and brings its save window to the
        ' front. It does not wait for the download.
        Dim uriP As System.Uri = Nothing
        Dim strRecvFile As String = ""

        ' Errors do not stop this method. Execution carries on with the statement after the one
        ' that failed.
        On Error Resume Next

        ' ProxyParam itself is never logged; only "*" appears when it is non-empty.
        Call InfoErrorLog("MC:SaveLink(" & ParentHwnd & ", " & URL & ", " & FileName & ", " & If(ProxyParam = "", "", "*") & ")")

        If pbolCheckMain = False Then
            SaveLink = ""
            Exit Function
        End If

        ' HM_HWnd is taken from the caller only when no earlier call has set it.
        If HM_HWnd = 0 Then HM_HWnd = ParentHwnd
        If CheckCallHwnd(ParentHwnd) = False Then
            strMsg = "　" & pstrMyName & "では対応されていない呼び出しです。" & vbCrLf
            MsgBox(strMsg, MsgBoxStyle.Exclamation, pstrMyName)
            SaveLink = ""
            Exit Function
        End If

        '   処理の戻りがFalseだと保存されないことがあるので ダウンロード済み検知に対応　2009/07/20
        If URL = "" Or Len(URL) < 6 Or InStr(1, URL, "://") = 0 Then
            MsgBox("正常なURLが指定されていません。", MsgBoxStyle.Critical, pstrMyName)
            Return False
        End If
        ' CrackURL's System.Uri supplies the host and the path-and-query for the second check.
        uriP = CrackURL(URL)
        ' A URL with an empty host or an empty path-and-query is refused too.
        If "" = uriP.Host Or "" = uriP.PathAndQuery Then
            MsgBox("正常なURLが指定されていません。", MsgBoxStyle.Critical, pstrMyName)
            Return False
        End If

        ' strRecvFile holds the URL first and is then rebuilt as the full command line.
        strRecvFile = URL
        ' The token is the time to the second followed by the GetTickCount value, passed to the
        ' helper as one argument.
        strMsg = VB6.Format(Now, "yyyyMMddHHmmss") & CStr(GetTickCount)
        ' Comma-separated command line. It holds "/gethttp", the quoted URL, the file name, the
        ' user agent, the quoted referer, the token, a literal 1, the host handle and the proxy
        ' parameter. Double quotes become %22 in the URL and referer, and are removed from the
        ' file name, so they cannot end a quoted field. Each text field passes through ConvMacro
        ' with "," and Chr(1).
        strRecvFile = "/gethttp,""" & ConvMacro(Replace(strRecvFile, """", "%22"), ",", Chr(1)) & """," & ConvMacro(Replace(FileName, """", ""), ",", Chr(1)) & "," & pstrUserAgentName & ",""" & ConvMacro(Replace(pstrReferer, """", "%22"), ",", Chr(1)) & """," & strMsg & ",1," & HM_HWnd & "," & ProxyParam
        Dim lngRecvVar As Integer = 0
        Dim lngCnt As Integer = 0
        ' syrozo.exe runs in its own process. This method does not wait for the download.
        pclsSYS.ShellEx(pstrMyPath & "\syrozo.exe", strRecvFile, clsSystem.SHEX.shexWSNormal, False, 0)
        ' Polls up to 100 times, 10 ms apart, for the helper's save window by its title. The
        ' window is brought to the front when found; not finding it is not an error.
        For lngCnt = 0 To 99
            Application.DoEvents()
            Sleep(10)
            ' SearchWindow returns 0 until a window with that title exists.
            lngRecvVar = pclsOF.SearchWindow("リンク先を名前を付けて保存")
            If lngRecvVar <> 0 Then
                ' Focus goes to the first window found, and polling stops.
                SetForegroundWindow(lngRecvVar)
                Exit For
            End If
        Next
        ' True here means only that syrozo.exe was started.
        SaveLink = True
    End Function
    ' #######################################################################################################################################################
    ' メソッド　ツールバーウィンドウを解放　2003/11/04
    Public Function UnloadToolbar(ByVal TBHwnd As Integer) As Boolean
        ' #######################################################################################################################################################
        On Error Resume Next
        ' Closes the form for TBHwnd. True means a form was found and closed.
        Dim frmXWin As Form

        ' Logged before the lookup, so each attempt appears in the log.
        Call InfoErrorLog("C MC:UT")
        mstrErrorMessage = ""
        ' When no form is found for the handle, the function ends and returns its default, False.
        frmXWin = GetFormObject(TBHwnd, "")
        If frmXWin Is Nothing Then Exit Function
        ' Close runs under On Error Resume Next, so an error while closing still leads to the
        ' success log and True.
        frmXWin.Close()
        frmXWin = Nothing
        Call InfoErrorLog("S MC:UT(OK)")
        UnloadToolbar = True
    End Function
    ' #######################################################################################################################################################
    ' メソッド　ツールバーウィンドウのチェック　2004/02/14
    Public Function ToolbarKeyEvent(ByVal KeyCode As Integer, ByVal Shift As Integer) As Boolean
        ' #######################################################################################################################################################
        Dim frmXWin As Form
        ' Returns True when the key was handled here and False otherwise. Each shortcut is active
        ' only while its slot in EnvValue.HTTPKeyValue is True.
        Dim varParam As Object

        ' Errors are ignored, so a missing toolbar or pane control does not stop the handler.
        On Error Resume Next
        ' Key 72 with Shift 2 is only logged here. Its own case below handles it.
        If KeyCode = 72 And Shift = 2 Then
            Call InfoErrorLog("MC:TKE(True)")
        End If
        ' KeyCode is a Windows virtual-key code, and Shift is a modifier mask. vbShiftMask, used
        ' below, is 1.
        Select Case KeyCode
            ' Key 68 with Shift 4 focuses the address bar.
            Case 68
                If Shift = 4 Then
                    '   アドレスバーにフォーカス CTRL+SHIFT+D
                    If EnvValue.HTTPKeyValue(9) = True Then
                        ' The address bar belongs to the shared toolbar form.
                        pfrmToolbarWin.AddressBar.Focus()
                        ToolbarKeyEvent = True
                        Exit Function
                    End If
                End If
            Case 69
                If Shift = 2 Then
                    '   検索ボックスにフォーカス CTRL+E
                    If EnvValue.HTTPKeyValue(10) = True Then
                        ' Keys 69 (Shift 2) and 71 (Shift 4) both focus the search box, each
                        ' behind its own enable slot, 10 or 11.
                        pfrmToolbarWin.SearchBox.Focus()
                        ToolbarKeyEvent = True
                        Exit Function
                    End If
                End If
            ' Same action as key 69, with a different modifier and a separate enable slot.
            Case 71
                If Shift = 4 Then
                    '   検索ボックスにフォーカス CTRL+SHIFT+G
                    If EnvValue.HTTPKeyValue(11) = True Then
                        pfrmToolbarWin.SearchBox.Focus()
                        ToolbarKeyEvent = True
                        Exit Function
                    End If
                End If
            '   ALT+←を追加　2009/04/24
            Case 37 'ALT+←
                If Shift = 4 Then
                    ' Each navigation key first stops any running load. Keys 37 and 8 then send
                    ' command 4100 to the host window, and key 39 sends 4101.
                    If EnvValue.HTTPKeyValue(0) = True Then
                        Call BreakHttpLoadFile()
                        varParam = 0
                        ' varParam is set to 0 as the command argument.
                        pclsHM.SendCommand(HMT_HWnd, 4100, varParam)
                        ToolbarKeyEvent = True
                        Exit Function
                    End If
                End If
            '   BackSpace追加 2005.02.15
            Case 8 'BS
                '   Ｆ・Ｆ３・ＢＳ追加　2013/09/01
                If Shift = 0 Then
                    ' Backspace without modifiers behaves like key 37 with Shift 4, but has its
                    ' own enable slot, 1.
                    If EnvValue.HTTPKeyValue(1) = True Then
                        Call BreakHttpLoadFile()
                        varParam = 0
                        pclsHM.SendCommand(HMT_HWnd, 4100, varParam)
                        ToolbarKeyEvent = True
                        Exit Function
                    End If
                End If
            '   ALT+→を追加　2009/04/24
            Case 39 'ALT+→
                If Shift = 4 Then
                    If EnvValue.HTTPKeyValue(2) = True Then
                        Call BreakHttpLoadFile()
                        varParam = 0
                        ' Command 4101 is the only one sent for key 39.
                        pclsHM.SendCommand(HMT_HWnd, 4101, varParam)
                        ToolbarKeyEvent = True
                        Exit Function
                    End If
                End If
            ' Key 27 only stops a running load.
            Case 27 'ESC
                ' Escape does not set a return value, so it returns False and the host still sees
                ' the key.
                If EnvValue.HTTPKeyValue(3) = True Then
                    Call BreakHttpLoadFile()
                End If
            Case 32 'SPACE
                ' Space with no modifier sends commands 15, 14 and then 197. With the Shift mask
                ' it sends 15, 14 and 198. Any other modifier falls through to False.
                If Shift = 0 Or Shift = vbShiftMask Then
                    If Shift = 0 Then
                        If EnvValue.HTTPKeyValue(7) = True Then
                            Call BreakHttpLoadFile()
                            varParam = 0
                            ' The three commands are sent in a fixed order, and both Space
                            ' variants share the first two.
                            pclsHM.SendCommand(HMT_HWnd, 15, varParam)
                            pclsHM.SendCommand(HMT_HWnd, 14, varParam)
                            pclsHM.SendCommand(HMT_HWnd, 197, varParam)
                            ToolbarKeyEvent = True
                            Exit Function
                        End If
                    ElseIf Shift = 1 Then
                        ' Slot 8 enables the Shift variant separately from slot 7.
                        If EnvValue.HTTPKeyValue(8) = True Then
                            Call BreakHttpLoadFile()
                            varParam = 0
                            pclsHM.SendCommand(HMT_HWnd, 15, varParam)
                            pclsHM.SendCommand(HMT_HWnd, 14, varParam)
                            pclsHM.SendCommand(HMT_HWnd, 198, varParam)
                            ToolbarKeyEvent = True
                            Exit Function
                        End If
                    End If
                End If
            ' Keys 73, 72 and 74 toggle the side pane for favourites, history and feeds. With no
            ' pane open, it opens in that mode. Open in another mode, it switches. Open in the
            ' same mode, it closes with mode -1.
            Case 73
                If Shift = 2 Then
                    If EnvValue.HTTPKeyValue(13) = True Then
                        ' Whether the pane is loaded decides between opening it and toggling it.
                        frmXWin = GetFormObject(0, "FavWin")
                        If frmXWin Is Nothing = True Then
                            pintFavViewMode = FVM.FAV
                            Call ShowSideWindow(pintFavViewMode, 1)
                        Else
                            ' For key 73 the "same mode" test compares with 0, while keys 72 and
                            ' 74 compare with FVM.HIS and FVM.RSS.
                            If pintFavViewMode = 0 Then
                                pintFavViewMode = -1
                                Call ShowSideWindow(pintFavViewMode, 0)
                            Else
                                pintFavViewMode = FVM.FAV
                            End If
                        End If
                        ' SetFavWinViewMode applies whichever mode was chosen, including -1 after
                        ' a close.
                        SetFavWinViewMode()
                        ToolbarKeyEvent = True
                        Exit Function
                    End If
                End If
            ' Same toggle as key 73, for the history mode.
            Case 72
                If Shift = 2 Then
                    If EnvValue.HTTPKeyValue(14) = True Then
                        frmXWin = GetFormObject(0, "FavWin")
                        If frmXWin Is Nothing = True Then
                            pintFavViewMode = FVM.HIS
                            Call ShowSideWindow(pintFavViewMode, 1)
                        Else
                            ' History already shown closes the pane. Any other mode switches to
                            ' history without reopening the pane.
                            If pintFavViewMode = FVM.HIS Then
                                pintFavViewMode = -1
                                Call ShowSideWindow(pintFavViewMode, 0)
                            Else
                                pintFavViewMode = FVM.HIS
                            End If
                        End If
                        SetFavWinViewMode()
                        ToolbarKeyEvent = True
                        Exit Function
                    End If
                End If
            Case 74
                If Shift = 2 Then
                    If EnvValue.HTTPKeyValue(15) = True Then
                        frmXWin = GetFormObject(0, "FavWin")
                        If frmXWin Is Nothing = True Then
                            pintFavViewMode = FVM.RSS
                            Call ShowSideWindow(pintFavViewMode, 1)
                        Else
                            ' Feeds already shown closes the pane. Any other mode switches to
                            ' feeds.
                            If pintFavViewMode = FVM.RSS Then
                                pintFavViewMode = -1
                                Call ShowSideWindow(pintFavViewMode, 0)
                            Else
                                pintFavViewMode = FVM.RSS
                            End If
                        End If
                        SetFavWinViewMode()
                        ToolbarKeyEvent = True
                        Exit Function
                    End If
                End If
            ' Key 83 with Shift 2 stops the load and sends command 4116 to the host.
            Case 83 'ctrl+s
                If Shift = 2 Then
                    If EnvValue.HTTPKeyValue(6) = True Then
                        Call BreakHttpLoadFile()
                        ' 0 is passed directly as the command argument.
                        pclsHM.SendCommand(HMT_HWnd, 4116, 0)
                        ToolbarKeyEvent = True
                        Exit Function
                    End If
                End If
            ' Key 65 with Shift 4 focuses the favourites tree, but only while the pane is open.
            Case 65
                If Shift = 4 Then
                    If EnvValue.HTTPKeyValue(12) = True Then
                        frmXWin = GetFormObject(0, "FavWin")
                        If frmXWin Is Nothing = False Then
                            pfrmFavWin.FavTree.Focus()
                            ToolbarKeyEvent = True
                            Exit Function
                        End If
                    End If
                End If
            ' Key 88 with Shift 4 runs AddKeyFunction and returns focus to the tree.
            Case 88
                If Shift = 4 Then
                    If EnvValue.HTTPKeyValue(16) = True Then
                        ' In favourites mode it needs a favourites path, an open pane and a
                        ' current page URL. History and feed modes need only an open pane.
                        Select Case pintFavViewMode
                            Case FVM.FAV
                                ' An empty favourites path leaves the key unhandled, so it returns
                                ' False.
                                If pstrFavPath <> "" Then
                                    frmXWin = GetFormObject(0, "FavWin")
                                    If frmXWin Is Nothing = False Then
                                        ' 現在のURLがあるかチェック
                                        If pstrTrueURL = "" Then
                                            ' A missing page URL still counts as handled, because
                                            ' the user has already been told.
                                            MsgBox("現在開いているページのURLを取得できませんでした。", MsgBoxStyle.Critical, pstrMyName)
                                            ToolbarKeyEvent = True
                                            Exit Function
                                        End If
                                        ' AddKeyFunction runs the same way in all three modes.
                                        ' Only the preconditions differ.
                                        Call AddKeyFunction()
                                        pfrmFavWin.FavTree.Focus()
                                        ToolbarKeyEvent = True
                                        Exit Function
                                    End If
                                End If
                            Case FVM.HIS
                                '       CTRL+SHIFT+X　履歴データファイルフォルダアクセス　2018/09/15
                                frmXWin = GetFormObject(0, "FavWin")
                                ' History mode skips the favourites-path and page-URL checks.
                                If frmXWin Is Nothing = False Then
                                    Call AddKeyFunction()
                                    pfrmFavWin.FavTree.Focus()
                                    ToolbarKeyEvent = True
                                    Exit Function
                                End If
                            Case FVM.RSS
                                '       CTRL+SHIFT+X　RSSデータファイルフォルダアクセス　2018/09/15
                                frmXWin = GetFormObject(0, "FavWin")
                                If frmXWin Is Nothing = False Then
                                    Call AddKeyFunction()
                                    pfrmFavWin.FavTree.Focus()
                                    ToolbarKeyEvent = True
                                    Exit Function
                                End If
                        End Select
                    End If
                End If
            ' Key 81 with Shift 4 opens FavEditWin modally over the pane. Favourites and history
            ' modes also need pstrFavPath.
            Case 81
                If Shift = 4 Then
                    If EnvValue.HTTPKeyValue(17) = True Then
                        ' FVM.FAV and FVM.HIS share one branch, and feeds have their own branch
                        ' without the path check.
                        Select Case pintFavViewMode
                            Case FVM.FAV, FVM.HIS
                                If pstrFavPath <> "" Then
                                    frmXWin = GetFormObject(0, "FavWin")
                                    If frmXWin Is Nothing = False Then
                                        ' ショートカット「CTRL+SHIFT+Q」を追加する 
                                        pfrmFavEditWin = Nothing
                                        pfrmFavEditWin = New FavEditWin
                                        ' ShowDialog blocks until the editor closes. Then focus
                                        ' goes back to the tree.
                                        pfrmFavEditWin.ShowDialog()
                                        pfrmFavWin.FavTree.Focus() 'フォーカスを戻す
                                        ToolbarKeyEvent = True
                                        Exit Function
                                    End If
                                End If
                            Case FVM.RSS
                                frmXWin = GetFormObject(0, "FavWin")
                                If frmXWin Is Nothing = False Then
                                    ' ショートカット「CTRL+SHIFT+Q」を追加する 
                                    pfrmFavEditWin = Nothing
                                    pfrmFavEditWin = New FavEditWin
                                    pfrmFavEditWin.ShowDialog()
                                    pfrmFavWin.FavTree.Focus() 'フォーカスを戻す
                                    ToolbarKeyEvent = True
                                    Exit Function
                                End If
                        End Select
                    End If
                End If
            Case 82
                ' The CHECK log lines trace how far key 82 gets through its conditions.
                Call InfoErrorLog("MC:TKE(CHECK1)")
                If Shift = 2 Then
                    Call InfoErrorLog("MC:TKE(CHECK2)")
                    If EnvValue.HTTPKeyValue(4) = True Then
                        Call InfoErrorLog("MC:TKE(CHECK3)")
                        Call BreakHttpLoadFile()
                        Call InfoErrorLog("MC:TKE(CHECK4)")
                        ' Key 82 with Shift 2, like F5 (116) with Shift 0 or 2, stops the load,
                        ' sets pbolWantReload and sends command 13 to the host.
                        pbolWantReload = True
                        ' pbolWantReload is set before the command is sent, so it is already True
                        ' when command 13 reaches the host.
                        pclsHM.SendCommand(HMT_HWnd, 13, 0)
                        Call InfoErrorLog("MC:TKE(CHECK5)")
                        ToolbarKeyEvent = True
                        Exit Function
                    End If
                    Call InfoErrorLog("MC:TKE(CHECK6)")
                ElseIf Shift = 4 Then '  CTRL+SHIFT+R
                End If
            ' Key 76 with Shift 4 runs ReloadKeyFunction while the pane is open.
            Case 76
                If Shift = 4 Then
                    If EnvValue.HTTPKeyValue(18) = True Then
                        frmXWin = GetFormObject(0, "FavWin")
                        If frmXWin Is Nothing = False Then
                            ' 内容データの再収集
                            Call ReloadKeyFunction()
                            pfrmFavWin.FavTree.Focus() 'フォーカスを戻す
                            ToolbarKeyEvent = True
                            Exit Function
                        End If
                    End If
                End If
            ' F5 ignores the Shift modifier and also accepts 2. Slot 5 enables it.
            Case 116
                Select Case Shift
                    Case 0, 2
                        If EnvValue.HTTPKeyValue(5) = True Then
                            Call BreakHttpLoadFile()
                            pbolWantReload = True
                            pclsHM.SendCommand(HMT_HWnd, 13, 0)
                            ToolbarKeyEvent = True
                            Exit Function
                        End If
                End Select
        End Select
        ' Any key not consumed above returns False, including enabled keys whose other conditions
        ' failed.
        ToolbarKeyEvent = False
    End Function
    ' #######################################################################################################################################################
    ' メソッド　環境設定の表示
    Public Function ShowSetup(Optional ByRef ParentHwnd As Integer = 0, Optional ByRef PageNo As Integer = 1) As Boolean
        ' #######################################################################################################################################################
        Dim strClassX As String = ""
        ' Opens the setup window at a given page. It flags the case where both the caller and its
        ' parent are standard dialog windows.
        Dim strClassY As String = ""
        Dim lngWork As Integer = 0

        ' ShowSetup returns False when the readiness flag is off.
        If pbolCheckMain = False Then
            ShowSetup = False
            Exit Function
        End If
        '   2010/06/27
        HM_HWnd = GetParent(ParentHwnd)
        ' HM_HWnd is the caller's parent and HM_PWnd the caller itself. Both are tested by class
        ' name below.
        HM_PWnd = ParentHwnd

        '   最終チェック　2017/10/09
        If CheckCallHwnd(ParentHwnd) = False Then
            MsgBox("　" & pstrMyName & "では対応されていない呼び出しです。" & vbCrLf, MsgBoxStyle.Exclamation, pstrMyName)
            ShowSetup = False
            Exit Function
        End If

        ' GetClassName comes from user32. Only a missing library or entry point is caught, and
        ' both names then stay empty.
        Try
        ' Each buffer holds 256 spaces and GetClassName may fill 255 of them. The length it
        ' returns trims the buffer to the name.
        strClassX = Space(256)
        ' The return value is the number of characters copied. A failure returns 0, which leaves
        ' an empty string.
        lngWork = GetClassName(HM_HWnd, strClassX, 255)
        strClassX = Left(strClassX, lngWork)
        strClassY = Space(256)
        lngWork = GetClassName(HM_PWnd, strClassY, 255)
        strClassY = Left(strClassY, lngWork)
        Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
            ' No user32: no window here is a Windows dialog ("#32770").
            strClassX = "" : strClassY = ""
        End Try

        ' The flag is reset before the test, so it never stays on from an earlier session.
        pbolAntiHide = False
        ' pbolAntiHide is True only when both windows have the standard dialog class. It is
        ' cleared again after the setup window closes, so it covers this one session only.
        If strClassX = "#32770" And strClassY = "#32770" Then
            pbolAntiHide = True
        End If

        ' The requested page goes to the setup window through pintSetupDialogPageNo.
        pintSetupDialogPageNo = PageNo
        pfrmSetupEnvWin = New SetupEnvWin
        ' The setup window is modal. The lines after it run only once it has closed.
        pfrmSetupEnvWin.ShowDialog()
        ShowSetup = True
        pfrmSetupEnvWin = Nothing
        ' HM_PWnd is reset to 0, so later code does not treat the caller as a parent dialog.
        HM_PWnd = 0
        pbolAntiHide = False

    End Function
    ' #######################################################################################################################################################
    ' プロパティ　アドレス 1.0.3 2005/02/23
    Public Property ToolbarAddress() As String
        ' #######################################################################################################################################################
        Set(ByVal Value As String)
            ' Writing goes straight into the toolbar's address box. Reading returns
            ' pstrAddressBarValue, so the two can differ.
            Dim frmXWin As Form

            ' With no toolbar, the setter quietly does nothing.
            On Error Resume Next
            ' The lookup by name works only once LoadToolbar has created the toolbar.
            frmXWin = GetFormObject(0, "ToolbarWin")
            If frmXWin Is Nothing Then Exit Property
            Call InfoErrorLog("MC:SetAddress(" & Value & ")")
            ' The text is set on the control only. pstrAddressBarValue is not changed here.
            pfrmToolbarWin.AddressBar.Text = Value
        End Set
        Get
            ' The getter logs every read along with its value.
            Call InfoErrorLog("MC:GetAddress(" & pstrAddressBarValue & ")")
            ToolbarAddress = pstrAddressBarValue
        End Get
    End Property
    ' #######################################################################################################################################################
    ' プロパティ　ページのタイトル 2003/11/04
    Public ReadOnly Property PageTitle() As String
        ' #######################################################################################################################################################
        Get
            ' Returns the title set by the last load: the page title from the file, or the URL
            ' when that title was empty.
            PageTitle = pstrPageTitle
        End Get
    End Property
    ' #######################################################################################################################################################
    ' プロパティ　文字コード　2005/02/23
    Public ReadOnly Property Charset() As Integer
        ' #######################################################################################################################################################
        Get
            ' Values below 1 or above 3 are set to 1 in the shared variable itself. For example, 4
            ' is both reported and stored as 1.
            If pintCharset < 1 Then pintCharset = 1
            If pintCharset > 3 Then pintCharset = 1
            Charset = pintCharset
        End Get
    End Property
    ' #######################################################################################################################################################
    ' プロパティ　最適化 2010/06/10
    Public ReadOnly Property IsAnalysis() As Boolean
        ' #######################################################################################################################################################
        Get
            ' Reports the Analysis flag from the last HTTP transfer run by LoadFile or ShowForm.
            IsAnalysis = pbolAnalysis
        End Get
    End Property
    ' #######################################################################################################################################################
    '   Dalrelioを開始した窓からの呼び出しかを判定する　2017/10/09
    Public Function CheckCallHwnd(ByVal ParentHwnd As Integer) As Boolean
        '   2017/10/09 hidemaru.exeチェック
        Dim strExe As String = ""
        ' Accepts the caller when its process executable path contains one of five fixed names,
        ' ignoring case, or when the debug flag is set. The match is on a substring, so any path
        ' containing a listed name passes.
        strExe = pclsOF.GetExeFileName(ParentHwnd)
        ' InStr returns a position, and any non-zero position counts as True.
        If InStr(1, LCase(strExe), "hidemaru.exe") Then
            Return True
        ElseIf InStr(1, LCase(strExe), "turukame.exe") Then
            Return True
        ElseIf InStr(1, LCase(strExe), "galrotec.exe") Then
            Return True
        ElseIf InStr(1, LCase(strExe), "syrozo.exe") Then
            Return True
        ElseIf InStr(1, LCase(strExe), "testapp") Then
            Return True
        ElseIf pbolDebugFlg Then
            Return True
        End If
        Return False
    End Function
    ' #######################################################################################################################################################
    ' メソッド　アバウト　2013/02/17
    Public Function About(ByVal ParentHwnd As Integer) As Boolean
        ' #######################################################################################################################################################
        If pbolCheckMain = False Then
            ' Without the readiness flag, About shows nothing and returns False.
            About = False
            Exit Function
        End If
        ' A new about window is created and shown modally each time.
        pfrmAboutWin = Nothing
        pfrmAboutWin = New AboutWin
        pfrmAboutWin.ShowDialog()

        About = True
    End Function
    ' #######################################################################################################################################################
    ' プロパティ　リファラ置き場所　2010/02/26
    Public WriteOnly Property Referer() As String
        ' #######################################################################################################################################################
        Set(ByVal Value As String)
            ' The stored referer is read by later loads: LoadFile's page converter, the command
            ' lines of SaveLink and SaveLinkFile, and ShowForm's choice of source.
            pstrReferer = Value
        End Set
    End Property
    ' #######################################################################################################################################################
    ' プロパティ　コンテンツタイプを取得する　2010/03/09
    Public ReadOnly Property ContentType() As String
        ' #######################################################################################################################################################
        Get
            Dim strContentType As String

            ' Returns the content type from the last load, including one set by LoadFile's
            ' local-path branch.
            strContentType = pclsHTTP.ContentType
            ContentType = strContentType
        End Get
    End Property
    ' #######################################################################################################################################################
    ' プロパティ　エラーメッセージ　2004/01/15
    Public ReadOnly Property ErrorMessage() As String
        ' #######################################################################################################################################################
        Get
            ' A non-empty FTP error overwrites the class's own message and stays there, even after
            ' the FTP object clears its message.
            If pclsFTP.ErrorMessage <> "" Then
                mstrErrorMessage = pclsFTP.ErrorMessage
            End If
            ' When neither source has text, this is empty.
            ErrorMessage = mstrErrorMessage
        End Get
    End Property
    ' #######################################################################################################################################################
    ' メソッド　ツールバーウィンドウを非表示とする 2003/11/04
    Public Function HideToolbar(ByVal TBHwnd As Integer) As Boolean
        ' #######################################################################################################################################################
        Dim frmXWin As Form

        ' Errors are ignored, so a failed hide still reaches the final log line and returns True.
        On Error Resume Next
        Call InfoErrorLog("C MC:HT")
        mstrErrorMessage = ""
        ' Same lookup by handle as UnloadToolbar. The form is hidden, not closed.
        frmXWin = GetFormObject(TBHwnd, "")
        Call InfoErrorLog("S MC:HT(GFO OK)")
        ' When no form is found, the call returns False without a message.
        If frmXWin Is Nothing Then
            HideToolbar = False
            Exit Function
        End If
        ' Hide keeps the form and its state, so ShowToolbar can show it again later.
        frmXWin.Hide()
        Call InfoErrorLog("S MC:HT(H OK)")

        ' Only the favourites pane gets a second Hide. The toolbar and other forms need no further
        ' step.
        Select Case frmXWin.Name
            Case "ToolbarWin"
            Case "FavWin"
                frmXWin.Hide()
            Case Else
        End Select
        Call InfoErrorLog("S MC:HT(OK)")
        HideToolbar = True
    End Function
    ' #######################################################################################################################################################
    ' メソッド　バージョン情報を取得する　2002/12/30
    Public Function Version() As String
        ' #######################################################################################################################################################
        Dim strVersion As String = ""

        ' Errors are ignored. A failing part adds nothing to the string.
        On Error Resume Next
        ' The major, minor and build numbers are joined with no separators. For example, 1, 2 and
        ' 3 give "123", so "1.23" and "12.3" would read the same.
        strVersion = pclsSYS.GetMyFileInfo(clsSystem.GMFI.gmfiVerMajor) & pclsSYS.GetMyFileInfo(clsSystem.GMFI.gmfiVerMinor) & pclsSYS.GetMyFileInfo(clsSystem.GMFI.gmfiVerBuild)
        Version = strVersion
    End Function
    ' #######################################################################################################################################################
    ' プロパティ　ツールバー幅　2003/11/04
    Public ReadOnly Property ToolbarWidth(ByVal TBHwnd As Integer) As Integer
        ' #######################################################################################################################################################
        Get
            Dim frmXWin As Form = Nothing

            ' Returns 0 when no form exists for the handle.
            frmXWin = GetFormObject(TBHwnd, "")
            If frmXWin Is Nothing = True Then
                ToolbarWidth = 0
                Exit Property
            End If
            ' While pbolReloadFlg2 is set the width reads 0, as if no toolbar were loaded.
            If pbolReloadFlg2 = True Then
                ToolbarWidth = 0
                Exit Property
            End If
            ToolbarWidth = frmXWin.Width
        End Get
    End Property
    ' #######################################################################################################################################################
    ' プロパティ　ツールバー高さ　2003/11/04
    Public ReadOnly Property ToolbarHeight(ByVal TBHwnd As Integer) As Integer
        ' #######################################################################################################################################################
        Get
            Dim frmXWin As Form = Nothing

            ' Unlike the width, the height ignores the reload flag.
            frmXWin = GetFormObject(TBHwnd, "")
            If frmXWin Is Nothing Then
                ToolbarHeight = 0
                Exit Property
            End If
            ' Height is read from the form itself.
            ToolbarHeight = frmXWin.Height
        End Get
    End Property
    ' #######################################################################################################################################################
    ' メソッド　ツールバーを表示する　2003/11/04
    Public Function ShowToolbar(ByVal TBHwnd As Integer) As Boolean
        ' #######################################################################################################################################################
        Call InfoErrorLog("MC:ST(" & TBHwnd & ")")

        ' Shows a form created by LoadToolbar inside the host window. The toolbar also brings back
        ' the side pane according to the stored setting.
        Dim strErrorMessage As String = ""
        Dim frmXWin As Form = Nothing

        mstrErrorMessage = ""

        ' The form must come from LoadToolbar with this handle.
        frmXWin = GetFormObject(TBHwnd, "")
        If frmXWin Is Nothing Then
            ' Two messages are set: the dialog text for the user and mstrErrorMessage for
            ' ErrorMessage. Both mean the form was never loaded.
            strErrorMessage = "表示指定されたウィンドウはロードされていません。"
            mstrErrorMessage = "LoadToolbar メソッドが呼ばれていません。"
            MsgBox(strErrorMessage, MsgBoxStyle.Critical, pstrMyName)
            Exit Function
        End If

        ' Only the toolbar and the favourites pane are handled. Any other form ends the call with
        ' the default False.
        Select Case frmXWin.Name
            Case "ToolbarWin"
                ' The toolbar is embedded as a child of the editor window rather than floating.
                SetToolbarParent(pfrmToolbarWin, HMT_HWnd)
                ' The toolbar becomes a child of HMT_HWnd, the handle LoadToolbar recorded for
                ' type 0, and is then shown.
                pfrmToolbarWin.Visible = True
                ' RefreshControl(0) runs once the toolbar is visible.
                RefreshControl(0)

                ' Ｆａｖウィンドウ表示モードを開く
                Application.DoEvents()

                ' The side-pane mode is read only after DoEvents has let the display update.
                With pclsREG
                    .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                    .SubKey = "Software\Evdeza\DalreLio\Config"
                    ' FavViewFlg decides whether the side pane comes back. The value -1, which is
                    ' also the default when it is absent, leaves the pane closed.
                    .GetValue("FavViewFlg", -1, pintFavViewMode)
                End With

                ' CInt is applied because the registry read can leave a non-integer value in
                ' pintFavViewMode.
                If CInt(pintFavViewMode) <> -1 Then
                    frmXWin = Nothing
                    frmXWin = GetFormObject(0, "FavWin")
                    ' When the pane is not loaded yet, the flag is raised and command 4114 is sent
                    ' to the host. When ShowToolbar later runs for the pane, it sees the flag,
                    ' clears it and restarts the toolbar timer.
                    If frmXWin Is Nothing Then
                        mbolActiveControlFlg = True
                        pclsHM.SendCommand(HMT_HWnd, 4114, 0)
                    End If
                    ' The view mode is applied whether or not the pane was loaded already.
                    Call SetFavWinViewMode()
                End If

                ' The timer restarts at a 10 ms interval each time the toolbar is shown.
                pfrmToolbarWin.Timer1.Interval = 10
                pfrmToolbarWin.Timer1.Enabled = True
                ShowToolbar = True
            Case "FavWin"
                ' The pane becomes a child of HMF_HWnd, the handle LoadToolbar recorded for type
                ' 1.
                SetToolbarParent(frmXWin, HMF_HWnd)
                pfrmFavWin.Visible = True
                ShowToolbar = True

                ' The flag path hands focus work to the toolbar timer and leaves the pane
                ' unfocused.
                If mbolActiveControlFlg = True Then
                    mbolActiveControlFlg = False
                    pfrmToolbarWin.Timer1.Interval = 10
                    pfrmToolbarWin.Timer1.Enabled = True
                Else
                    '   お気に入りウィンドウにフォーカスをセットする　2016/01/16
                    On Error Resume Next
                    ' Focus goes to the pane only when it was not opened through the flag path.
                    ' Errors here are ignored, and the call ends with True.
                    ApiSetFocus(pfrmFavWin.Handle.ToInt32)
                    Exit Function
                    Resume Next
                End If
            ' Other form names return the default False.
            Case Else
                Exit Function
        End Select

    End Function
    ' #######################################################################################################################################################
    ' メソッド　ツールバーをロードする 2003/11/04
    Public Function LoadToolbar(ByVal ParentHwnd As Integer, _
            ByVal Align As Integer, _
            ByVal Size As Integer, _
            Optional ByRef ToolbarType As Integer = 0) As Integer
        ' #######################################################################################################################################################
        Call InfoErrorLog("MC:LT(" & ParentHwnd & ", " & Align & ", " & Size & ", " & ToolbarType & ")")

        ' HM_HWnd is the parent of the given window. The host-window check on pclsHM below tests
        ' ParentHwnd itself.
        HM_HWnd = GetParent(ParentHwnd)

        ' The log line records the handles and the readiness flag even when the load is refused.
        Call InfoErrorLog("LoadToolbar ParentHwnd=" & ParentHwnd & ", HidemaruHwnd=" & HM_HWnd & ", pbolCheckMain=" & pbolCheckMain)

        ' Without the readiness flag the result is 0, which is never a valid handle.
        If pbolCheckMain = False Then
            Call InfoErrorLog("LoadToolbar: Not pbolCheckMain")
            LoadToolbar = 0
            Exit Function
        End If

        ' Beta limits and, outside beta, CheckSw for unregistered copies are checked before any
        ' form is built.
        If pbolBetaFlg = True Then
            If CheckBetaLimit() = False Then
                LoadToolbar = 0
                Exit Function
            End If
        Else
            If IsSwRegister() = False Then
                '   シェアウェア版制限を撤廃 2007/09/26 
                If CheckSw() = False Then
                    LoadToolbar = 0
                    Exit Function
                End If
            End If
        End If

        ' A window that fails the host check gets nothing built and 0 returned.
        If pclsHM.CheckHidemaruHwnd(ParentHwnd) = False Then
            Call InfoErrorLog("LoadToolbar: Not CheckHidemaruHwnd")
            LoadToolbar = 0
            Exit Function
        End If

        ' Type 0 builds the toolbar and records its host window as HMT_HWnd. Type 1 builds the
        ' favourites pane and records HMF_HWnd. Both return the new form's handle. Any other type
        ' shows an error and returns 0.
        Select Case ToolbarType
            Case 0
                ' HMT_HWnd is later the target of host commands and of toolbar parenting.
                HMT_HWnd = ParentHwnd '   2010/06/14

                pfrmToolbarWin = Nothing
                ' Any previous toolbar reference is dropped and replaced, so the latest
                ' LoadToolbar wins.
                pfrmToolbarWin = New ToolbarWin
                With pfrmToolbarWin
                    ' Showing and then toggling visibility forces the form's handle and controls
                    ' to be created while it ends up hidden. The handle returned is therefore
                    ' valid before ShowToolbar displays it.
                    .Show() '　これで客体を強制的に初期化？
                    ' The final state is always hidden. ShowToolbar makes the form visible.
                    .Visible = False '　不可視状態でハンドルを生成 2009/07/02
                    .Visible = True
                    .Visible = False
                    ' Align 1 or 2 (sides) uses Size as the toolbar width, and 3 or 4 keeps the
                    ' panel's own size. Other values leave the bounds unchanged.
                    Select Case Align
                        Case 1, 2 '左右
                            .SetBounds(0, 0, Size, .TBPanel.Height)
                        Case 3, 4 '上下
                            .SetBounds(0, 0, .TBPanel.Width, .TBPanel.Height)
                    End Select
                    ' The handle is returned as a 32-bit integer for the COM caller.
                    LoadToolbar = .Handle.ToInt32
                End With
            Case 1
                ' HMF_HWnd is the parent ShowToolbar uses for the pane.
                HMF_HWnd = ParentHwnd

                pfrmFavWin = Nothing
                pfrmFavWin = New FavWin
                With pfrmFavWin
                    .Show() '　これで客体を強制的に初期化？
                    .Visible = False '　不可視状態でハンドルを生成 2009/07/02
                    .Visible = True
                    .Visible = False
                    ' For the pane, Size sets the height only with Align 3 or 4. Sides keep the
                    ' form's own size.
                    Select Case Align
                        Case 1, 2
                            .SetBounds(0, 0, .Width, .Height)
                        Case 3, 4
                            .SetBounds(0, 0, .Width, Size)
                    End Select
                    ' Same handle conversion as the toolbar.
                    LoadToolbar = .Handle.ToInt32
                End With
            Case Else
                ' An invalid type leaves the result at 0.
                MsgBox("指定された「ToolbarType」の値は無効です。", MsgBoxStyle.Critical, pstrMyName)
        End Select
    End Function
    ' #######################################################################################################################################################
    ' メソッド　フォームを表示する　2004/01/13
    Public Function ShowForm(ByVal ParentHwnd As Integer, _
            ByVal FileName As String, _
            ByVal Charset As Integer, _
            ByVal FormIndex As Integer, _
            ByVal FileName2 As String) As String
        ' #######################################################################################################################################################
        Dim strHETFilename As String = "" 'HETフィル〜（前読み）
        ' The HET file holds the page and the HEU file its URL marker. Both are named from
        ' HM_HWnd_Tempfile under the temporary folder.
        Dim strHEUFilename As String = "" 'HEUフィルネーム　マーカー　
        Dim strBaseURL As String = ""
        Dim objU As Object = Nothing
        Dim intCode As Integer = 0
        Dim strBuf As String = ""
        Dim strFormValue As String = ""
        Dim strTrueURL As String = ""
        Dim strQueryString As String = ""
        Dim lngCnt As Integer = 0
        Dim intRetFlg As Integer = 0
        Dim bolResultCode As Boolean = False
        Dim strTextFileBuf As String = ""
        Dim clsDT As System.Text.Encoding = Nothing
        Dim strFTPCloseWin As String = ""
        Dim intTmpPos As Integer = 0

        ' Shows form number FormIndex (1-based) of the current page, then loads its target into
        ' FileName2 by GET or POST. A matching page module can take over the whole step.
        Call InfoErrorLog("MC:SF(" & ParentHwnd & ", " & FileName & ", " & Charset & ", " & FormIndex & ", " & FileName2 & ")")

        ' Without the readiness flag the result is empty.
        If pbolCheckMain = False Then
            ShowForm = ""
            Exit Function
        End If

        If pbolBetaFlg = True Then
            If CheckBetaLimit() = False Then
                ShowForm = ""
                Exit Function
            End If
        End If

        ' The result starts empty, so every early exit below returns empty.
        ShowForm = ""

        mstrErrorMessage = ""

        ' HM_HWnd is set before the caller check.
        HM_HWnd = ParentHwnd
        Call InfoErrorLog("ShowFrom ParentHwnd=" & ParentHwnd & ", HidemaruHwnd=" & HM_HWnd)

        '   最終チェック　2017/10/09
        If CheckCallHwnd(ParentHwnd) = False Then
            MsgBox("　" & pstrMyName & "では対応されていない呼び出しです。" & vbCrLf, MsgBoxStyle.Exclamation, pstrMyName)
            ShowForm = ""
            Exit Function
        End If

        ' The first caller's handle fixes HM_HWnd_Tempfile, and nothing here changes it later.
        ' Every call therefore uses the same HET and HEU file names.
        If HM_HWnd_Tempfile = 0 Then
            HM_HWnd_Tempfile = HM_HWnd
            '   SYROZOにHM_HWnd_Tempfileのデータを渡して、ファイル名の一部として使ってもらう
            Call InfoErrorLog("ShowForm HM_HWnd_Tempfile=" & HM_HWnd_Tempfile)
        End If
        ' For example, handle 1234 gives "HET1234.tmp" and "HEU1234.tmp" in the temporary folder.
        strHETFilename = pstrTempDir & "\HET" & HM_HWnd_Tempfile & ".tmp"
        strHEUFilename = pstrTempDir & "\HEU" & HM_HWnd_Tempfile & ".tmp"
        Call InfoErrorLog("ShowForm strHETFilename=" & strHETFilename)

        ' The stored referer decides the path. A page module matching it handles the form itself;
        ' otherwise the page's forms are parsed here.
        strBaseURL = pstrReferer
        ' SearchURL fills objU only on a match. The Else branch further down uses it.
        If SearchURL(strBaseURL, objU) = False Then
            '   HETファイルURLチェック
            If CheckTempURL(strHEUFilename, strBaseURL) = True Then
                ' CheckTempURL compares the HEU marker with the base URL. On a match the HET copy
                ' is the source, and a missing HET file ends the call.
                If pclsFS.CheckFile(strHETFilename) = False Then
                    mstrErrorMessage = "一時ファイルが見つかりません。"
                    ShowForm = ""
                    Exit Function
                End If
                ' The detected code page maps to FormWin's Charset codes: 932 and 20127 give 1,
                ' 51932 gives 2, 65001 gives 3 and 50220 gives 4. Undetected files use Shift_JIS
                ' and 1. Any other page keeps the caller's Charset.
                clsDT = pclsFS.CheckFileCode(strHETFilename)
                If clsDT Is Nothing Then
                    strTextFileBuf = pclsFS.TextFileReadAll(strHETFilename, clsFileSystem.FILEENCODETYPE.SHIFTJIS)
                    Charset = 1
                Else
                    strTextFileBuf = pclsFS.TextFileReadAll(strHETFilename, clsDT.CodePage)
                    ' The caller's Charset is overwritten here, so the value passed in matters
                    ' only for unlisted code pages.
                    Select Case clsDT.CodePage
                        Case 20127
                            Charset = 1
                        Case 50220
                            Charset = 4
                        Case 51932
                            Charset = 2
                        Case 932
                            Charset = 1
                        Case 65001
                            Charset = 3
                        Case Else
                    End Select
                End If
            Else
                ' Without a matching marker the caller's FileName is the source, and it must
                ' exist.
                If pclsFS.CheckFile(FileName) = False Then
                    mstrErrorMessage = "一時ファイルが見つかりません。"
                    ShowForm = ""
                    Exit Function
                End If
                ' Same detection and mapping as for the HET copy.
                clsDT = pclsFS.CheckFileCode(FileName)
                If clsDT Is Nothing Then
                    strTextFileBuf = pclsFS.TextFileReadAll(FileName, clsFileSystem.FILEENCODETYPE.SHIFTJIS)
                    Charset = 1
                Else
                    strTextFileBuf = pclsFS.TextFileReadAll(FileName, clsDT.CodePage)
                    Select Case clsDT.CodePage
                        Case 20127
                            Charset = 1
                        Case 50220
                            Charset = 4
                        Case 51932
                            Charset = 2
                        Case 932
                            Charset = 1
                        Case 65001
                            Charset = 3
                        Case Else
                    End Select
                End If
            End If

            '   2007/02/15 追加
            '   strTextFileBufの内容をstrFTPCloseWinにコピーし、処理を行う
            strFTPCloseWin = strTextFileBuf
            '   <base href="..."> があれば、strBaseURL に格納する
            intTmpPos = InStr(1, LCase(strFTPCloseWin), "<base", CompareMethod.Text)
            ' A <base href> replaces the referer as the base URL. The text from "<base" to its ">"
            ' is cut out. The value starts 6 characters after "href=", skipping the opening quote,
            ' runs to the next space or ">", and passes through CutQuote.
            If intTmpPos Then
                ' The search works on a lowercase copy, but it cuts the original text, so the base
                ' URL keeps its case.
                strFTPCloseWin = Mid(strFTPCloseWin, intTmpPos)
                intTmpPos = InStr(1, strFTPCloseWin, ">", CompareMethod.Text)
                If intTmpPos Then
                    strFTPCloseWin = Mid(strFTPCloseWin, 1, intTmpPos)
                    intTmpPos = InStr(1, LCase(strFTPCloseWin), "href=", CompareMethod.Text)
                    If intTmpPos Then
                        ' For example, from '<base href="u">' the cut leaves 'u">'. There is no
                        ' space, so the text before ">" is 'u"', which goes to CutQuote.
                        strFTPCloseWin = Mid(strFTPCloseWin, intTmpPos + 6)
                        ' A space ends the value first, so later attributes in the tag are left
                        ' out.
                        intTmpPos = InStr(1, LCase(strFTPCloseWin), " ", CompareMethod.Text)
                        If intTmpPos Then
                            strBaseURL = CutQuote(Left(strFTPCloseWin, intTmpPos - 1))
                        Else
                            intTmpPos = InStr(1, LCase(strFTPCloseWin), ">", CompareMethod.Text)
                            If intTmpPos Then
                                strBaseURL = CutQuote(Left(strFTPCloseWin, intTmpPos - 1))
                            End If
                        End If
                    End If
                End If
            End If

            ' pstrFormBuf is cleared, so forms from an earlier page cannot pass the index check
            ' below.
            System.Array.Clear(pstrFormBuf, 0, pstrFormBuf.Length)

            intTmpPos = 0
            lngCnt = 0
            strFTPCloseWin = strTextFileBuf
            ' Splits the page into at most 99 forms. "<form" counts only when followed by a space,
            ' "<" or ">", so "<formx" is skipped. Each form is stored from its tag up to just past
            ' "</form>". An unclosed last form is stored but not counted.
            Do
                intTmpPos = InStr(1, LCase(strFTPCloseWin), "<form", CompareMethod.Text)
                If intTmpPos = 0 Then Exit Do
                ' The cap of 99 stops the loop before a 100th form is stored.
                If lngCnt = 99 Then Exit Do
                ' One character after "<form" is checked. Ending the tag name any other way moves
                ' the search past the match.
                strBuf = Mid(LCase(strFTPCloseWin), intTmpPos + Len("<form"), 1)
                If strBuf = " " Or strBuf = "<" Or strBuf = ">" Then
                    strFTPCloseWin = Mid(strFTPCloseWin, intTmpPos)
                    intTmpPos = InStr(1, LCase(strFTPCloseWin), "</form>", CompareMethod.Text)
                    If intTmpPos Then
                        ' The slot holds the text from "<form" through "</form>" and one character
                        ' more, and the search continues from inside that end.
                        pstrFormBuf(lngCnt) = Mid(strFTPCloseWin, 1, intTmpPos + 7)
                        strFTPCloseWin = Mid(strFTPCloseWin, intTmpPos + 7)
                    Else
                        ' With no closing tag, the rest of the page becomes this slot, and the
                        ' loop stops.
                        pstrFormBuf(lngCnt) = strFTPCloseWin
                        Exit Do
                    End If
                    lngCnt = lngCnt + 1
                Else
                    strFTPCloseWin = Mid(strFTPCloseWin, intTmpPos + Len("<form"))
                End If
            Loop
            ' FormIndex is 1-based, so index 1 reads slot 0. An empty slot means there is no such
            ' form.
            If pstrFormBuf(FormIndex - 1) = "" Then
                MsgBox("指定されたフォームは存在しません。", MsgBoxStyle.Critical, pstrMyName)
                ShowForm = ""
                Exit Function
            End If
            ' Zero counted forms ends with an information message. This check runs after the slot
            ' check.
            If lngCnt = 0 Then
                '   ※ここに来る場合は、『一時ファイル読み込み表示』になります。
                '   これは、対象のページに有効なフォームが存在しないことを意味します
                MsgBox("指定されたページには、有効なフォームは存在しません。", MsgBoxStyle.Information, pstrMyName)
                ShowForm = ""
                Exit Function
            End If
            ' The form dialog is recreated for each call.
            pfrmFormWin = Nothing
            pfrmFormWin = New FormWin
            ' FormWin takes all of its inputs through shared variables: the base URL, the file to
            ' load into, the charset, the form count and the 0-based index.
            pstrFWBaseURL = strBaseURL ' ベースアドレスセット
            pstrFWFilename = FileName2 ' ロードされているファイル名をセット
            pintFWCharset = Charset ' 文字コードを流しこむようにする
            pintFWMaxFormCount = lngCnt ' フォームの数を渡す 2008/02/27
            pintFWFormIndex = FormIndex - 1 ' フォームのインデックスを渡す 2008/02/27
            ' The auto-submit name is stored per "<index>_<referer>" key. For example, the second
            ' form of a page uses "1_" plus the referer.
            pstrFWSubmitName = GetFormValue(FormIndex - 1 & "_" & pstrReferer, "AutoSubmit")
            ' The dialog returns its outcome through pintFWResult, pstrFWTrueURL and
            ' pstrFWQueryString.
            pfrmFormWin.ShowDialog()
            strTrueURL = pstrFWTrueURL 'ターゲットＵＲＬをもらう
            strQueryString = pstrFWQueryString 'クエリーストリングをもらう
            '
            intRetFlg = pintFWResult
            ' pintFWResult 0 cancels. 1 submits, either as a plain load when the query string is
            ' empty or as a POST through the HTTP object. 2 loads the target URL directly.
            Select Case intRetFlg
                Case 0 '   キャンセル
                    ShowForm = ""
                    Exit Function
                Case 1 '   サブミット
                    ' An empty query string means the form data is already in the URL, so the form
                    ' goes out as a GET.
                    If strQueryString = "" Then
                        '   通常はこちら
                        Call BreakHttpLoadFile()
                        ' Going through LoadFile gives the GET path its history, title and toolbar
                        ' handling.
                        strTrueURL = LoadFile(ParentHwnd, strTrueURL, FileName2)
                    Else
                        ' The POST path repeats LoadFile's HTTP steps with AccessMode 4 and the
                        ' form data as QueryString. Non-HTTP protocols fall out of the Select and
                        ' load nothing.
                        Call BreakHttpLoadFile()
                        pintProcHWnd = HM_HWnd
                        Dim strpFtp As URLParam
                        strpFtp = New URLParam
                        strpFtp.Protcol = -1
                        strpFtp.Domain = ""
                        strpFtp.PortNo = 0
                        strpFtp.UserName = ""
                        strpFtp.Password = ""
                        strpFtp.RemoteDir = ""
                        strpFtp.Filename = ""
                        strpFtp.Query = ""
                        ' A URL that does not parse ends the call with an empty result.
                        If CheckURL(strTrueURL, strpFtp) = False Then
                            Cursor.Current = Cursors.Default
                            ShowForm = ""
                            Exit Function
                        End If

                        ' The toolbar is disabled and its icon set to 3001 while the POST runs, as
                        ' in LoadFile.
                        If GetFormObject(0, "ToolbarWin") Is Nothing = False Then
                            UnEnabledControl(0)
                            RefreshControl(0)
                            IconMove(3001)
                        End If

                        ' intCode copies the protocol used by the Select below.
                        pintAccessMode = strpFtp.Protcol
                        intCode = pintAccessMode

                        Select Case intCode
                            Case 0, 2, 4, 5 'ローカルファイル、http、http(post）、file
                                ' The shared HTTP object is reset and refilled, exactly as
                                ' LoadFile does it.
                                With pclsHTTP
                                    .InitHTTPCls()
                                    .HostName = strpFtp.Domain
                                    .UserName = strpFtp.UserName
                                    .PassWord = strpFtp.Password
                                    .PortNo = strpFtp.PortNo
                                    .RemoteDir = strpFtp.RemoteDir
                                    .FileName = strpFtp.Filename
                                    .Query = strpFtp.Query
                                    .QueryString = strQueryString
                                    .Fragment = strpFtp.Fragment
                                    .URL = strTrueURL
                                    .ActiveFlg = True
                                    .CancelFlg = False
                                    '   アクセスモードは"Post"にする
                                    .AccessMode = 4
                                    ' The response is saved into FileName2, the file the host is
                                    ' showing.
                                    .SaveFileName = FileName2
                                    strTrueURL = .GetFile() '    ここでファイルをロードする
                                    Application.DoEvents()
                                    If strTrueURL = "END" Then
                                        strTrueURL = ""
                                    End If
                                    bolResultCode = .ResultCode
                                    pbolAnalysis = .Analysis
                                End With
                                ' The final URL and title are handled the same way as in LoadFile.
                                pstrTrueURL = strTrueURL
                                If pclsFS.CheckFile(FileName2) = True Then
                                    pstrPageTitle = GetPageTitle(ParentHwnd, FileName2)
                                    If pstrPageTitle = "" Then
                                        pstrPageTitle = pstrTrueURL
                                    End If
                                End If
                                ' Only successful non-feed loads go into history.
                                If pbolRSSLoad = False And pbolRSSLoadC = False And bolResultCode = True Then
                                    Call baseUrlHist.AddUrlHist(strTrueURL, pstrPageTitle)
                                    Call basFavCode.AddRireki(strTrueURL, pstrPageTitle)
                                End If
                                pbolRSSLoad = False
                                pbolRSSLoadC = False

                                ' A pending reload restarts the toolbar timer, as in LoadFile.
                                If pbolReloadFlg Then
                                    If GetFormObject(0, "ToolbarWin") Is Nothing = False Then
                                        pfrmToolbarWin.Timer1.Interval = 10
                                        pfrmToolbarWin.Timer1.Enabled = True
                                    End If
                                End If
                                '   ﾎﾞﾀﾝやｱﾄﾞﾚｽﾊﾞｰが選択されているとき－１に戻す 2015/11/18
                                If pintActiveControlHwnd <> -1 Then
                                    pintActiveControlHwnd = -1
                                End If

                                Cursor.Current = Cursors.Default
                                Call Application.DoEvents()
                        End Select
                    End If
                ' Result 2 loads the URL from the dialog through LoadFile, with no form data.
                Case 2 '   確定
                    ' Same GET path as the submit case with an empty query.
                    strTrueURL = LoadFile(ParentHwnd, strTrueURL, FileName2)
            End Select
            ' The toolbar is re-enabled, refreshed and set to icon 3002 for every outcome except
            ' cancel, even where LoadFile has already done so.
            UnEnabledControl(1)
            RefreshControl(0)
            IconMove(3002)

            ' Returns the final URL from whichever path ran.
            ShowForm = strTrueURL
            Exit Function
        Else
            ' Module path: IsShowForm 0 lets the module show the form itself. A 0 result from
            ' SHOWFORM continues with the module's FormActionURL as the target.
            If 0 = objU.IsShowForm Then
                '   URLが見つかって表示あ降りの時
                If 0 = objU.SHOWFORM(HM_HWnd, FormIndex, strBaseURL, strHETFilename) Then
                    ' The module provides the action URL, so no local form parsing happens on this
                    ' path.
                    strTrueURL = objU.FormActionURL
                    ' The module's content type goes to the FTP object when it is non-empty.
                    If objU.ContentType <> "" Then pclsFTP.ContentType = objU.ContentType
                    ' pintCharset takes the module's charset, and the Charset property then
                    ' reports it, limited to 1 through 3.
                    pintCharset = objU.Charset 'mainclsに文字コードを流しこんでおく 2005/03/15
                    ' SendTextData is the form data to send.
                    strFormValue = objU.SendTextData '   ポストデータをぶちこむ
                    If "?" = Left(strFormValue, 1) Then
                        Call BreakHttpLoadFile()
                        strTrueURL = strTrueURL & strFormValue
                        strTrueURL = LoadFile(ParentHwnd, strTrueURL, FileName2)
                        objU = Nothing
                        ShowForm = strTrueURL
                        Exit Function
                    Else
                        ' Any other data is POSTed as the request body, with the same steps as the
                        ' local POST path.
                        Call BreakHttpLoadFile()
                        pintProcHWnd = HM_HWnd
                        Dim strpFtp2 As URLParam
                        strpFtp2 = New URLParam
                        strpFtp2.Protcol = -1
                        strpFtp2.Domain = ""
                        strpFtp2.PortNo = 0
                        strpFtp2.UserName = ""
                        strpFtp2.Password = ""
                        strpFtp2.RemoteDir = ""
                        strpFtp2.Filename = ""
                        strpFtp2.Query = ""
                        If CheckURL(strTrueURL, strpFtp2) = False Then
                            Cursor.Current = Cursors.Default
                            ShowForm = ""
                            Exit Function
                        End If

                        If GetFormObject(0, "ToolbarWin") Is Nothing = False Then
                            UnEnabledControl(0)
                            RefreshControl(0)
                            IconMove(3001)
                        End If

                        pintAccessMode = strpFtp2.Protcol
                        intCode = pintAccessMode

                        Select Case intCode
                            Case 0, 2, 4, 5 'ローカルファイル、http、http(post）、file
                                With pclsHTTP
                                    .InitHTTPCls()
                                    .HostName = strpFtp2.Domain
                                    .UserName = strpFtp2.UserName
                                    .PassWord = strpFtp2.Password
                                    .PortNo = strpFtp2.PortNo
                                    .RemoteDir = strpFtp2.RemoteDir
                                    .FileName = strpFtp2.Filename
                                    .Query = strpFtp2.Query
                                    ' The module's data, not a FormWin query string, is the POST
                                    ' body.
                                    .QueryString = strFormValue
                                    .Fragment = strpFtp2.Fragment
                                    .URL = strTrueURL
                                    .ActiveFlg = True
                                    .CancelFlg = False
                                    '   アクセスモードは"Post"にする
                                    .AccessMode = 4
                                    .SaveFileName = FileName2
                                    strTrueURL = .GetFile() '    ここでファイルをロードする
                                    Application.DoEvents()
                                    If strTrueURL = "END" Then
                                        strTrueURL = ""
                                    End If
                                    bolResultCode = .ResultCode
                                    pbolAnalysis = .Analysis
                                End With
                                pstrTrueURL = strTrueURL
                                If pclsFS.CheckFile(FileName2) = True Then
                                    pstrPageTitle = GetPageTitle(ParentHwnd, FileName2)
                                    If pstrPageTitle = "" Then
                                        pstrPageTitle = pstrTrueURL
                                    End If
                                End If
                                If pbolRSSLoad = False And pbolRSSLoadC = False And bolResultCode = True Then
                                    Call baseUrlHist.AddUrlHist(strTrueURL, pstrPageTitle)
                                    Call basFavCode.AddRireki(strTrueURL, pstrPageTitle)
                                End If
                                pbolRSSLoad = False
                                pbolRSSLoadC = False

                                If pbolReloadFlg Then
                                    If GetFormObject(0, "ToolbarWin") Is Nothing = False Then
                                        pfrmToolbarWin.Timer1.Interval = 10
                                        pfrmToolbarWin.Timer1.Enabled = True
                                    End If
                                End If
                                '   ﾎﾞﾀﾝやｱﾄﾞﾚｽﾊﾞｰが選択されているとき－１に戻す 2015/11/18
                                If pintActiveControlHwnd <> -1 Then
                                    pintActiveControlHwnd = -1
                                End If

                                Cursor.Current = Cursors.Default
                                Call Application.DoEvents()
                        End Select
                        ' The toolbar is restored once the module's POST has finished.
                        UnEnabledControl(1)
                        RefreshControl(0)
                        IconMove(3002)
                        objU = Nothing
                        ShowForm = strTrueURL
                    End If
                ElseIf 0 = objU.IsShowForm Then
                    objU = Nothing
                    ShowForm = ""
                Else
                    ' When the module reports a non-zero IsShowForm, objU is released and the
                    ' result stays empty.
                    objU = Nothing
                End If
            Else
                ' Module found but not showing forms: the page is parsed here as above. The
                ' caller's Charset picks the encoding for the HET copy (1 Shift_JIS, 2 EUC, 3
                ' UTF-8, 4 JIS, otherwise detected) and is left unchanged.
                If CheckTempURL(strHEUFilename, strBaseURL) = True Then
                    If pclsFS.CheckFile(strHETFilename) = False Then
                        mstrErrorMessage = "一時ファイルが見つかりません。"
                        ShowForm = ""
                        Exit Function
                    End If
                    ' Here the caller's Charset decides how the file is read, instead of being
                    ' overwritten by detection.
                    Select Case Charset
                        Case 1
                            strTextFileBuf = pclsFS.TextFileReadAll(strHETFilename, clsFileSystem.FILEENCODETYPE.SHIFTJIS)
                        Case 2
                            strTextFileBuf = pclsFS.TextFileReadAll(strHETFilename, clsFileSystem.FILEENCODETYPE.EUC)
                        Case 3
                            strTextFileBuf = pclsFS.TextFileReadAll(strHETFilename, clsFileSystem.FILEENCODETYPE.UTF8)
                        Case 4
                            strTextFileBuf = pclsFS.TextFileReadAll(strHETFilename, clsFileSystem.FILEENCODETYPE.JIS)
                        Case Else
                            ' Charset values outside 1 through 4 fall back to detection, and to
                            ' Shift_JIS when nothing is detected.
                            clsDT = pclsFS.CheckFileCode(strHETFilename)
                            If clsDT Is Nothing Then
                                strTextFileBuf = pclsFS.TextFileReadAll(strHETFilename, clsFileSystem.FILEENCODETYPE.SHIFTJIS)
                            Else
                                strTextFileBuf = pclsFS.TextFileReadAll(strHETFilename, clsDT.CodePage)
                            End If
                    End Select
                Else
                    ' The FileName source is detected as in the first path, but Charset is not
                    ' updated from the result.
                    If pclsFS.CheckFile(FileName) = False Then
                        mstrErrorMessage = "一時ファイルが見つかりません。"
                        ShowForm = ""
                        Exit Function
                    End If
                    clsDT = pclsFS.CheckFileCode(FileName)
                    If clsDT Is Nothing Then
                        strTextFileBuf = pclsFS.TextFileReadAll(FileName, clsFileSystem.FILEENCODETYPE.SHIFTJIS)
                    Else
                        strTextFileBuf = pclsFS.TextFileReadAll(FileName, clsDT.CodePage)
                    End If
                End If

                '   2007/02/15 追加
                '   strTextFileBufの内容をstrFTPCloseWinにコピーし、処理を行う
                strFTPCloseWin = strTextFileBuf
                '   <base href="..."> があれば、strBaseURL に格納する
                intTmpPos = InStr(1, LCase(strFTPCloseWin), "<base", CompareMethod.Text)
                If intTmpPos Then
                    strFTPCloseWin = Mid(strFTPCloseWin, intTmpPos)
                    intTmpPos = InStr(1, strFTPCloseWin, ">", CompareMethod.Text)
                    If intTmpPos Then
                        strFTPCloseWin = Mid(strFTPCloseWin, 1, intTmpPos)
                        intTmpPos = InStr(1, LCase(strFTPCloseWin), "href=", CompareMethod.Text)
                        If intTmpPos Then
                            strFTPCloseWin = Mid(strFTPCloseWin, intTmpPos + 6)
                            intTmpPos = InStr(1, LCase(strFTPCloseWin), " ", CompareMethod.Text)
                            If intTmpPos Then
                                strBaseURL = CutQuote(Left(strFTPCloseWin, intTmpPos - 1))
                            Else
                                intTmpPos = InStr(1, LCase(strFTPCloseWin), ">", CompareMethod.Text)
                                If intTmpPos Then
                                    strBaseURL = CutQuote(Left(strFTPCloseWin, intTmpPos - 1))
                                End If
                            End If
                        End If
                    End If
                End If

                ' Same clearing and splitting as the first path.
                System.Array.Clear(pstrFormBuf, 0, pstrFormBuf.Length)

                intTmpPos = 0
                lngCnt = 0
                strFTPCloseWin = strTextFileBuf
                Do
                    intTmpPos = InStr(1, LCase(strFTPCloseWin), "<form", CompareMethod.Text)
                    If intTmpPos = 0 Then Exit Do
                    If lngCnt = 99 Then Exit Do
                    strBuf = Mid(LCase(strFTPCloseWin), intTmpPos + Len("<form"), 1)
                    If strBuf = " " Or strBuf = "<" Or strBuf = ">" Then
                        strFTPCloseWin = Mid(strFTPCloseWin, intTmpPos)
                        intTmpPos = InStr(1, LCase(strFTPCloseWin), "</form>", CompareMethod.Text)
                        If intTmpPos Then
                            pstrFormBuf(lngCnt) = Mid(strFTPCloseWin, 1, intTmpPos + 7)
                            strFTPCloseWin = Mid(strFTPCloseWin, intTmpPos + 7)
                        Else
                            pstrFormBuf(lngCnt) = strFTPCloseWin
                            Exit Do
                        End If
                        lngCnt = lngCnt + 1
                    Else
                        strFTPCloseWin = Mid(strFTPCloseWin, intTmpPos + Len("<form"))
                    End If
                Loop
                ' Same 1-based slot check as the first path.
                If pstrFormBuf(FormIndex - 1) = "" Then
                    MsgBox("指定されたフォームは存在しません。", MsgBoxStyle.Critical, pstrMyName)
                    ShowForm = ""
                    Exit Function
                End If
                If lngCnt = 0 Then
                    '   ※ここに来る場合は、『一時ファイル読み込み表示』になります。
                    '   これは、対象のページに有効なフォームが存在しないことを意味します
                    MsgBox("指定されたページには、有効なフォームは存在しません。", MsgBoxStyle.Information, pstrMyName)
                    ShowForm = ""
                    Exit Function
                End If
                pfrmFormWin = Nothing
                pfrmFormWin = New FormWin
                pstrFWBaseURL = strBaseURL ' ベースアドレスセット
                pstrFWFilename = FileName2 ' ロードされているファイル名をセット
                pintFWCharset = Charset ' 文字コードを流しこむようにする
                pintFWMaxFormCount = lngCnt ' フォームの数を渡す 2008/02/27
                pintFWFormIndex = FormIndex - 1 ' フォームのインデックスを渡す 2008/02/27
                pstrFWSubmitName = GetFormValue(FormIndex - 1 & "_" & pstrReferer, "AutoSubmit")
                ' Same FormWin inputs as the first path, with the caller's Charset passed through.
                pfrmFormWin.ShowDialog()
                strTrueURL = pstrFWTrueURL 'ターゲットＵＲＬをもらう
                strQueryString = pstrFWQueryString 'クエリーストリングをもらう
                '
                intRetFlg = pintFWResult
                Select Case intRetFlg
                    Case 0 '   キャンセル
                        ShowForm = ""
                        Exit Function
                    Case 1 '   サブミット
                        If strQueryString = "" Then
                            '   通常はこちら
                            Call BreakHttpLoadFile()
                            strTrueURL = LoadFile(ParentHwnd, strTrueURL, FileName2)
                        Else
                            Call BreakHttpLoadFile()
                            pintProcHWnd = HM_HWnd
                            Dim strpFtp As URLParam
                            strpFtp = New URLParam
                            strpFtp.Protcol = -1
                            strpFtp.Domain = ""
                            strpFtp.PortNo = 0
                            strpFtp.UserName = ""
                            strpFtp.Password = ""
                            strpFtp.RemoteDir = ""
                            strpFtp.Filename = ""
                            strpFtp.Query = ""
                            If CheckURL(strTrueURL, strpFtp) = False Then
                                Cursor.Current = Cursors.Default
                                ShowForm = ""
                                Exit Function
                            End If
                            If GetFormObject(0, "ToolbarWin") Is Nothing = False Then
                                UnEnabledControl(0)
                                RefreshControl(0)
                                IconMove(3001)
                            End If

                            pintAccessMode = strpFtp.Protcol
                            intCode = pintAccessMode

                            Select Case intCode
                                Case 0, 2, 4, 5 'ローカルファイル、http、http(post）、file
                                    With pclsHTTP
                                        .InitHTTPCls()
                                        .HostName = strpFtp.Domain
                                        .UserName = strpFtp.UserName
                                        .PassWord = strpFtp.Password
                                        .PortNo = strpFtp.PortNo
                                        .RemoteDir = strpFtp.RemoteDir
                                        .FileName = strpFtp.Filename
                                        .Query = strpFtp.Query
                                        .QueryString = strQueryString
                                        .Fragment = strpFtp.Fragment
                                        .URL = strTrueURL
                                        .ActiveFlg = True
                                        .CancelFlg = False
                                        '   アクセスモードは"Post"にする
                                        .AccessMode = 4
                                        .SaveFileName = FileName2
                                        strTrueURL = .GetFile() '    ここでファイルをロードする
                                        Application.DoEvents()
                                        If strTrueURL = "END" Then
                                            strTrueURL = ""
                                        End If
                                        bolResultCode = .ResultCode
                                        pbolAnalysis = .Analysis
                                    End With
                                    pstrTrueURL = strTrueURL
                                    If pclsFS.CheckFile(FileName2) = True Then
                                        pstrPageTitle = GetPageTitle(ParentHwnd, FileName2)
                                        If pstrPageTitle = "" Then
                                            pstrPageTitle = pstrTrueURL
                                        End If
                                    End If
                                    If pbolRSSLoad = False And pbolRSSLoadC = False And bolResultCode = True Then
                                        Call baseUrlHist.AddUrlHist(strTrueURL, pstrPageTitle)
                                        Call basFavCode.AddRireki(strTrueURL, pstrPageTitle)
                                    End If
                                    pbolRSSLoad = False
                                    pbolRSSLoadC = False

                                    If pbolReloadFlg Then
                                        If GetFormObject(0, "ToolbarWin") Is Nothing = False Then
                                            pfrmToolbarWin.Timer1.Interval = 10
                                            pfrmToolbarWin.Timer1.Enabled = True
                                        End If
                                    End If
                                    '   ﾎﾞﾀﾝやｱﾄﾞﾚｽﾊﾞｰが選択されているとき－１に戻す 2015/11/18
                                    If pintActiveControlHwnd <> -1 Then
                                        pintActiveControlHwnd = -1
                                    End If

                                    Cursor.Current = Cursors.Default
                                    Call Application.DoEvents()
                            End Select
                        End If
                    Case 2 '   確定
                        strTrueURL = LoadFile(ParentHwnd, strTrueURL, FileName2)
                End Select
                UnEnabledControl(1)
                RefreshControl(0)
                IconMove(3002)
                ' Returns the final URL for this path.
                ShowForm = strTrueURL
                Exit Function
            End If
        End If

    End Function
    ' #######################################################################################################################################################
    '   設定コピー　2010/08/06
    Private Sub DeleteFTPHost(ByVal HostName As String)
        ' #######################################################################################################################################################
        With pclsREG
            ' Removes the host's cache, history and sort subkeys first, then the host key itself
            ' under FTP. LoadFile uses it for its temporary host record.
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\DalreLio\FTP\" & HostName
            .DeleteSubKey("CACHE")
            .DeleteSubKey("History")
            .DeleteSubKey("Sort")
            .DeleteSubKey("FileSort")
            .DeleteSubKey("DirSort")
            .DeleteSubKey("DirCache")
            .DeleteSubKey("FileCache")
            ' The parent key is selected again, so the host's own key can be removed.
            .SubKey = "Software\Evdeza\DalreLio\FTP"
            ' After this, CheckHostTitle and the value scans no longer find the host.
            .DeleteSubKey(HostName)
        End With
    End Sub
    ' #######################################################################################################################################################
    ' メソッド　リンク先をファイルを保存するダイアログ　2010/08/07
    Public Function SaveLinkFile(ByVal ParentHwnd As Integer, ByVal URL As String, Optional ByRef FileName As String = "")
        ' #######################################################################################################################################################
        If pbolCheckMain = False Then
            ' Refusals return False or an empty string, depending on which check failed.
            Return False
        End If

        ' A beta-limit refusal returns an empty string; the other refusals return False.
        If pbolBetaFlg = True Then
            If CheckBetaLimit() = False Then
                Return ""
            End If
        End If

        ' The error text is cleared before the handles are set.
        mstrErrorMessage = ""

        ' Both handles take the caller. HM_HWnd goes into the command line below.
        HM_HWnd = ParentHwnd
        HM_PWnd = ParentHwnd '   2010/06/28 
        '   最終チェック　2017/10/09
        If CheckCallHwnd(ParentHwnd) = False Then
            MsgBox("　" & pstrMyName & "では対応されていない呼び出しです。" & vbCrLf, MsgBoxStyle.Exclamation, pstrMyName)
            Return False
        End If

        Dim strpFTP As URLParam
        strpFTP = New URLParam
        ' strpFTP is a fresh instance that is not pre-filled with neutral values here.
        If CheckURL(URL, strpFTP) = False Then
            MsgBox(mstrErrorMessage, MsgBoxStyle.Critical, pstrMyName)
            Return False
        End If

        '   保存フォルダ呼び出し処理
        Dim strFolderPath As String = ""

        ' The save folder comes from Config\SaveDir.
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = "Software\Evdeza\DalreLio\Config"
        pclsREG.GetValue("SaveDir", "", strFolderPath)
        ' bolSaveFolderFlg becomes True only once a candidate folder has passed CheckFileIO.
        Dim bolSaveFolderFlg As Boolean = False
        Dim intCode As Integer = 0
        Dim lngCnt As Integer = 0
        Dim intPos As Integer = 0

        intCode = 0
        lngCnt = 0
        ' With no stored folder, the desktop folder is tried first, and intCode starts at 1 so the
        ' next fallback is the program folder.
        If "" = strFolderPath Then
            strFolderPath = pstrDesktopDir '  2005/02/04
            intCode = 1
        End If

        ' Each candidate, with any trailing "\" removed, is accepted when CheckFileIO passes,
        ' after CreateFolder when CheckFolder returns True. Trace with SaveDir empty: desktop,
        ' then program folder, then temporary folder, then intCode reaches 3 and the loop ends.
        Do
            ' For example, "C:\Save\" becomes "C:\Save", so the path join below adds exactly one
            ' separator.
            If "\" = Right(strFolderPath, 1) Then
                strFolderPath = Mid(strFolderPath, 1, Len(strFolderPath) - 1)
            End If
            ' When CheckFolder is False the folder is only tested for access. When it is True,
            ' CreateFolder runs first.
            If pclsFS.CheckFolder(strFolderPath) = False Then
                If pclsFS.CheckFileIO(strFolderPath) = True Then
                    bolSaveFolderFlg = True
                    Exit Do
                End If
            Else
                ' The access test runs only after CreateFolder reports success.
                If pclsFS.CreateFolder(strFolderPath) = True Then
                    If pclsFS.CheckFileIO(strFolderPath) = True Then
                        bolSaveFolderFlg = True
                        Exit Do
                    End If
                End If
            End If
            ' intCode 0 moves to the desktop, or to the program folder when there is no desktop
            ' path. 1 moves to the program folder. 2 moves to the temporary folder, and an empty
            ' temporary path stops the loop.
            Select Case intCode
                Case 0
                    strFolderPath = pstrDesktopDir
                    If strFolderPath = "" Then
                        strFolderPath = My.Application.Info.DirectoryPath
                        intCode = 1
                    End If
                Case 1
                    strFolderPath = My.Application.Info.DirectoryPath
                Case 2
                    strFolderPath = pstrTempDir
                    If strFolderPath = "" Then Exit Do
                Case Else
            End Select
            ' The loop runs at most four times, once for each intCode value from 0 to 3.
            If intCode = 3 Then Exit Do
            intCode = intCode + 1
        Loop
        ' With no usable folder, the user sees a message and the call returns False.
        If bolSaveFolderFlg = False Then
            MsgBox("保存可能なフォルダが見つかりません。", MsgBoxStyle.Critical, pstrMyName)
            Return False
        End If

        ' The folder that worked is written back to SaveDir, so a fallback becomes the stored
        ' setting.
        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\DalreLio\Config"
            .SetValue("SaveDir", strFolderPath)
        End With

        Dim strFTPFullPath As String = ""

        strFTPFullPath = ""
        ' The target name is the URL's file name, or "hesf" plus a 14-digit timestamp when the URL
        ' has none, joined to the folder.
        strFTPFullPath = strpFTP.Filename
        ' For example, a URL ending in "/" gives an empty Filename, so the timestamped name is
        ' used.
        If strFTPFullPath = "" Then
            strFTPFullPath = "hesf" & Format(Now, "yyyyMMddHHmmss") '  2005/02/04
        End If
        ' Path.Combine adds the separator between the folder and the name.
        strFTPFullPath = System.IO.Path.Combine(strFolderPath, strFTPFullPath)

        Dim strFixFilename As String = ""
        strFixFilename = ""
        ' A non-empty FileName from the caller replaces the derived path completely.
        strFixFilename = FileName
        If strFixFilename = "" Then
            strFixFilename = strFTPFullPath
        End If
        intPos = 0
        Dim strExt As String = ""
        intCode = 0
        ' An existing target gets a numbered suffix before its extension. "a.txt" becomes
        ' "a[0].txt", or "a[1].txt" when that exists too, and so on.
        If pclsFS.CheckFile(strFixFilename) = True Then
            ' The last "/" or "\" marks where the file name starts. The larger of the two
            ' positions is used.
            intPos = Math.Max(InStrRev(strFixFilename, "/"), InStrRev(strFixFilename, "\"))
            intCode = InStrRev(strFixFilename, ".")
            ' A dot only in the folder part, as in "C:\v1.0\readme", sets no extension, so the
            ' suffix goes at the end: "readme[0]".
            If intCode Then
                ' A dot counts as an extension only when it comes after the last "/" or "\".
                If intPos < intCode Then 'ファイル名に.があった時の対応
                    strExt = Mid(strFixFilename, intCode)
                    strFixFilename = Mid(strFixFilename, 1, intCode - 1)
                End If
            End If
            ' Counting starts at 0 and stops at the first free number.
            lngCnt = 0
            Do
                If pclsFS.CheckFile(strFixFilename & "[" & lngCnt & "]" & strExt) = True Then
                    lngCnt = lngCnt + 1
                Else
                    Exit Do
                End If
            Loop
            ' The suffix is placed before the extension, or at the end when there is none.
            strFixFilename = strFixFilename & "[" & lngCnt & "]" & strExt
        End If

        Dim strRecvFile As String = ""
        Dim strMsgX As String = ""

        strRecvFile = ""
        ' Token from the date and time plus GetTickCount, passed to the helper.
        strMsgX = VB6.Format(Now, "yyyy/MM/dd HH:mm:ss") & CStr(GetTickCount)
        ' MakeSYROZOCommandLine builds the HTTP-GET command line. It takes the URL, the target
        ' name, the user agent, the referer, the token, the host handle and the feed flag.
        strRecvFile = MakeSYROZOCommandLine(MSCC.HTTP_GET, URL, strFixFilename, pstrUserAgentName, pstrReferer, strMsgX, HM_HWnd, pbolRSSLoad, "")

        Dim lngRet As Integer = 0

        ' syrozo.exe runs hidden. A result of 0 or less means it did not start and returns
        ' False.
        lngRet = pclsSYS.ShellEx(pstrMyPath & "\syrozo.exe", strRecvFile, clsSystem.SHEX.shexWSHidden, False, 0)
        ' ShellEx results of 0 or less mean the helper did not start.
        If lngRet <= 0 Then
            Return False
        End If

        ' True means only that the helper was started, not that the file has been saved.
        Return True

    End Function
    ' #######################################################################################################################################################
    ' メソッド　ポストするための文字列を生成する 2010/03/03
    Public Function MakePostValue(ByVal TagName As String, _
            ByVal InputValue As String, _
            Optional ByRef Charset As Integer = 1) As String
        ' #######################################################################################################################################################
        MakePostValue = TagName & "=" & pclsSYS.URLEncode(InputValue, Charset) 'Shift_JIS
    End Function
    ' #######################################################################################################################################################
    ' メソッド　ＨＴＴＰポストを実行する 2010/03/03
    Public Function HTTPPost(ByVal ParentHwnd As Integer, _
            ByVal URL As String, _
            ByVal PostValue As String, _
            ByVal SaveFilename As String) As String
        ' #######################################################################################################################################################
        mstrErrorMessage = ""

        ' The handles are recorded before the readiness checks, so they change even when the call
        ' is refused.
        HM_HWnd = ParentHwnd
        Call InfoErrorLog("HTTPPost ParentHwnd=" & ParentHwnd & ", HidemaruHwnd=" & HM_HWnd)

        ' pintProcHWnd is set to the caller, the same as HM_HWnd.
        pintProcHWnd = HM_HWnd

        ' A refused call returns empty and writes nothing to the target file.
        If pbolCheckMain = False Then
            Return ""
        End If

        If pbolBetaFlg = True Then
            If CheckBetaLimit() = False Then
                Return ""
            End If
        End If

        '   最終チェック　2017/10/09
        If CheckCallHwnd(ParentHwnd) = False Then
            MsgBox("　" & pstrMyName & "では対応されていない呼び出しです。" & vbCrLf, MsgBoxStyle.Exclamation, pstrMyName)
            Return ""
        End If
        Dim strFilename As String = ""

        ' An existing target file is deleted first. After a failure the file holds either the
        ' error page written below or nothing.
        strFilename = SaveFilename
        ' The delete runs without a prompt.
        If pclsFS.CheckFile(strFilename) = True Then
            pclsFS.DeleteFile(strFilename, clsFileSystem.FILEDELETEMODE.NoMessage)
        End If

        Dim strTmpBuf As String = ""
        Dim strpFile As URLParam
        strpFile = New URLParam
        ' Failures are written into the target file as a small UTF-8 HTML page naming the problem
        ' and the URL, and the method returns empty.
        If CheckURL(URL, strpFile) = False Then
            ' The page embeds the program name and, on the next line, the raw URL.
            strTmpBuf = "" &
                "<html>" &
                "<body>" &
                "指定されたURLは、" & pstrMyName & "のHTTPPostメソッドでは処理できません。<br>"
            strTmpBuf = strTmpBuf & "<p>" & URL & "</p>"
            strTmpBuf = strTmpBuf & "</body>" & "</html>" & vbCrLf
            Call pclsFS.TextFileWrite(strFilename, strTmpBuf, False, clsFileSystem.FILEENCODETYPE.UTF8)
            Return ""
        End If

        ' Only HTTP protocol codes 0, 2, 4 and 5 can be posted. Everything else gets the error
        ' page.
        Select Case strpFile.Protcol
            Case 0, 2, 4, 5
                ' An empty PostValue is also reported through an error page and an empty result.
                If PostValue = "" Then
                    strTmpBuf = "" &
                        "<html>" &
                        "<body>" &
                        "指定URLにポストすべきデータが指定されていません。<br>"
                    strTmpBuf = strTmpBuf & "</body>" & "</html>" & vbCrLf
                    Call pclsFS.TextFileWrite(strFilename, strTmpBuf, False, clsFileSystem.FILEENCODETYPE.UTF8)
                    Return ""
                End If
                Dim strTmp As String = ""
                ' The request is a POST (AccessMode 4) with PostValue as its body. The final URL
                ' from GetFile is returned, or empty for "END". Unlike LoadFile, no history, title
                ' or toolbar state is touched.
                With pclsHTTP
                    .InitHTTPCls()
                    .HostName = strpFile.Domain
                    .UserName = strpFile.UserName
                    .PassWord = strpFile.Password
                    .PortNo = strpFile.PortNo
                    .RemoteDir = strpFile.RemoteDir
                    .FileName = strpFile.Filename
                    .Query = strpFile.Query
                    .Fragment = strpFile.Fragment
                    .URL = URL
                    .QueryString = PostValue
                    .ActiveFlg = True
                    .CancelFlg = False
                    .AccessMode = 4
                    .SaveFileName = strFilename
                    ' GetFile writes the response into strFilename.
                    strTmp = .GetFile()
                    Application.DoEvents()
                    If strTmp = "END" Then strTmp = ""
                End With
                ' ResultCode is not read, so a failed request that still returns a URL looks like
                ' success.
                Return strTmp
            ' Any other protocol code gets the same page as a URL that would not parse.
            Case Else
                strTmpBuf = "" &
                    "<html>" &
                    "<body>" &
                    "指定されたURLは、" & pstrMyName & "のHTTPPostメソッドでは処理できません。<br>"
                strTmpBuf = strTmpBuf & "<p>" & URL & "</p>"
                strTmpBuf = strTmpBuf & "</body>" & "</html>" & vbCrLf
                Call pclsFS.TextFileWrite(strFilename, strTmpBuf, False, clsFileSystem.FILEENCODETYPE.UTF8)
                Return ""
        End Select

    End Function
    ' #######################################################################################################################################################
    ' メソッド　進行中の読み込みを輪止める 2010/03/05
    Public Function BreakLoadFile(ByVal ParentHwnd As Integer) As Boolean
        ' #######################################################################################################################################################
        Dim intCnt As Integer = 0
        ' Stops a running transfer and waits for it to react. False means a wait ran out.
        Dim strBuf As String = ""

        ' Without pstrHMSKey there is nothing to stop, and True is returned.
        If pstrHMSKey <> "" Then
            ' The cancel flag is raised before the registry signal is written.
            pbolCancelFlg = True
            With pclsREG
                .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                .SubKey = "Software\Evdeza\DalreLio\Temp"
                .SetValue(pstrHMSKey, "END")
            End With
            Cursor.Current = Cursors.Default
            '   解除待ち
            intCnt = 0
            ' Waits until the value under the token is neither empty nor END.
            Do
                With pclsREG
                    '   2016/06/01 bugfix
                    .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                    ' The key is set again on every pass because DoEvents can run other code that
                    ' repoints the shared pclsREG.
                    .SubKey = "Software\Evdeza\DalreLio\Temp"
                    ' At most 800 checks, 10 ms apart (about 8 seconds plus message handling),
                    ' before giving up with False.
                    If intCnt = 800 Then
                        Return False
                    End If
                    ' GetValue's result is checked, so a failed read keeps the loop waiting.
                    If .GetValue(pstrHMSKey, "", strBuf) Then
                        ' Only a value other than empty or END ends the wait.
                        If strBuf <> "" And strBuf <> "END" Then
                            Exit Do
                        End If
                    End If
                End With
                ' DoEvents keeps the UI responsive during the wait.
                Application.DoEvents()
                Sleep(10)
                intCnt = intCnt + 1
            Loop
            '   2019/03/14
            Dim frmOX As Form = Nothing
            ' Errors from closing a form that has already been released are ignored.
            On Error Resume Next '　ちでもオブジェクト解放できているとエラーになる
            '   検索の起点 2019/03/14
            intCnt = 0
            ' The DWin form is closed repeatedly until GetFormObject no longer finds it, with the
            ' same 800-check limit.
            Do
                ' The lookup is by name, as in ToolbarWin checks elsewhere.
                frmOX = GetFormObject(0, "DWin")
                If frmOX Is Nothing = True Then Exit Do
                If intCnt = 800 Then
                    Return False
                End If
                ' Close is sent on every pass while the form is still found.
                If pfrmDWin Is Nothing = False Then pfrmDWin.Close()
                Application.DoEvents()
                Sleep(10)
                frmOX = Nothing
                intCnt = intCnt + 1
            Loop
        End If
        ' Reached when there was no token or both waits ended in time.
        Return True
    End Function
    ' #######################################################################################################################################################
    '   FTP接続有無の確認 2010/08/14
    Public Function IsConnect() As Boolean
        ' #######################################################################################################################################################
        IsConnect = pclsTKFP.IsConnected
    End Function
    ' #######################################################################################################################################################
    '   ファイルの削除　2010/08/15
    Public Function DeleteFile(ByVal ParentHwnd As Integer, ByVal URL As String)
        ' #######################################################################################################################################################
        mstrErrorMessage = ""
        ' Refusals mix False and empty strings. The success path returns the FTP delete result.
        HM_HWnd = ParentHwnd
        ' HM_HWnd is set before the readiness check.
        If pbolCheckMain = False Then
            Return False
        End If

        ' A beta-limit refusal returns an empty string.
        If pbolBetaFlg = True Then
            If CheckBetaLimit() = False Then
                Return ""
            End If
        End If

        '   最終チェック　2017/10/09
        If CheckCallHwnd(ParentHwnd) = False Then
            MsgBox("　" & pstrMyName & "では対応されていない呼び出しです。" & vbCrLf, MsgBoxStyle.Exclamation, pstrMyName)
            Return False
        End If

        ' The title stored for this window starts the host resolution.
        Dim strHostTitle As String = ""
        ' Read without deleting, as in SaveFile.
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = "Software\Evdeza\DalreLio\Proc"
        pclsREG.GetValue(HM_HWnd, "", strHostTitle)

        pintProcHWnd = HM_HWnd
        pstrHostTitle = strHostTitle

        Dim strpFile As URLParam
        strpFile = New URLParam
        ' A URL that does not parse returns False after a message.
        If CheckURL(URL, strpFile) = False Then
            MsgBox(mstrErrorMessage, MsgBoxStyle.Critical, pstrMyName)
            Return False
        End If
        ' Only protocol 1 continues to the delete.
        pintAccessMode = strpFile.Protcol

        '   FTP以外の操作は強制的に失敗する　2012/11/20
        '   Dropbox追加　2013/12/07
        If pintAccessMode <> 1 Then
            ' Every non-FTP protocol is refused with this message.
            MsgBox("FTPサーバー、Dropbox、OneDrive接続以外でのファイル操作には対応しておりません。", MsgBoxStyle.Critical, pstrMyName)
            Return False
        End If

        Dim strHostTitle0 As String = ""
        Dim intCnt As Integer = 0
        Dim lngWork As Integer = 0
        Dim varParam() As String = Nothing
        Dim strpSHL(1000) As String
        Dim strWork As String = ""
        Dim strMsg As String = ""

        ' The same resolution as SaveFile follows.
        strHostTitle0 = ""
        intCnt = 0
        ' A match found by CheckHostTitle skips the registry scan.
        If CheckHostTitle(strpFile.Domain, strpFile.RemoteDir, strHostTitle0, URL) = True Then
            pstrHostTitle = strHostTitle0
        Else
            pintProcHWnd = HM_HWnd
            pstrHostTitle = ""
            intCnt = 0
            lngWork = 0
            With pclsREG
                .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                .SubKey = "Software\Evdeza\DalreLio\FTP"
                varParam = .GetValueNames()
                For intCnt = 0 To varParam.Length - 1
                    .SubKey = "Software\Evdeza\DalreLio\FTP\" & varParam(intCnt)
                    .GetValue("HostAddress", "", strWork)
                    If LCase(strpFile.Domain) = LCase(strWork) Then
                        strpSHL(lngWork) = varParam(intCnt)
                        lngWork = lngWork + 1
                    End If
                Next
            End With
            ' Unlike SaveFile, declining registration or cancelling the host choice returns False
            ' here.
            Select Case lngWork
                Case 0
                    strMsg = ""
                    strMsg = strMsg & "　" & strpFile.Domain & " はサーバー登録されていません。" & vbCrLf & vbCrLf
                    strMsg = strMsg & "　新規に登録しますか？"
                    If vbYes = MsgBox(strMsg, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, pstrMyName) Then
                        '　サーバー新規登録ウィンドウへ
                        pintFPWShowMode = 1 'SAVEFTP
                        pstrFPWTitle = strpFile.Domain
                        pstrFPWHostName = strpFile.Domain
                        pfrmFTPProWin = Nothing
                        pfrmFTPProWin = New FTPProWin
                        pfrmFTPProWin.ShowDialog()
                        Select Case pintFPWKeyCode
                            Case 0
                                strHostTitle0 = pstrFPWHostName
                                pstrHostTitle = strHostTitle0
                            Case 1
                            Case -1
                                pbolFTPDWLoginOpt = False
                        End Select
                    Else
                        ' Declining to register a server ends the call.
                        Return False
                    End If
                Case 1
                    strHostTitle0 = strpSHL(0)
                    pstrHostTitle = strHostTitle0
                Case Else

                    ' SelectWin reads the candidate list from parrstrSWHostList.
                    parrstrSWHostList = strpSHL 'あらかじめフィックス
                    pfrmSelectWin = Nothing
                    pfrmSelectWin = New SelectWin
                    pfrmSelectWin.ShowDialog()
                    If pstrHostTitle <> "" Then 'メニューで選択された
                        strHostTitle0 = pstrHostTitle
                    Else
                        ' An empty pick ends the call with False.
                        Return False
                    End If
            End Select
        End If

        '   痛し痒しの処置 2019/01/14
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        ' The resolved title is stored under pintProcHWnd, as in the other FTP methods.
        pclsREG.SubKey = "Software\Evdeza\DalreLio\Proc"
        pclsREG.SetValue(CStr(pintProcHWnd), pstrHostTitle)
        ' The FTP object is cleared before SetFTPValue, so no earlier host's settings carry over.
        pclsTKFP.Clear()
        Call SetFTPValue(pstrHostTitle, URL, Nothing)
        ' Anonymous hosts are refused, and the FTP object is cleared. Otherwise missing
        ' credentials are asked for, and a cancel clears the object and returns False.
        If pclsTKFP.LoginOpt = 1 Then
            MsgBox("匿名アクセスのサーバーにはファイルを削除することはできません。", MsgBoxStyle.Critical, pstrMyName)
            pclsTKFP.Clear()
            Return ""
        Else
            ' Only ServerType 0 asks for missing credentials.
            If pclsTKFP.ServerType = 0 Then
                If Len(pclsTKFP.UserName) = 0 Or Len(pclsTKFP.Password) = 0 Then
                    '   ユーザー名・パスワードをログインダイアログウィンドウから取得　2019/01/05
                    pstrLIWHostTitle = pstrHostTitle
                    ' 2019/01/19
                    pstrLIWUserName = pclsTKFP.UserName
                    pstrLIWPassword = pclsTKFP.Password
                    pfrmLoginWin = Nothing
                    pfrmLoginWin = New LoginWin
                    pfrmLoginWin.ShowDialog()
                    ' Any non-zero key code cancels, and the FTP object is cleared.
                    If pintLIWKeycode Then
                        pclsTKFP.Clear()
                        Return False
                    End If
                    pclsTKFP.UserName = pstrLIWUserName
                    pclsTKFP.Password = pstrLIWPassword
                End If
            End If
        End If

        ' strTarget is the full remote path of the file to delete.
        Dim strTarget As String = ""
        ' RemoteDir and Filename are joined with exactly one "/". "/pub" with "a.txt" and "/pub/"
        ' with "a.txt" both give "/pub/a.txt".
        If "/" = Mid(strpFile.RemoteDir, Len(strpFile.RemoteDir), 1) Then
            strTarget = strpFile.RemoteDir & strpFile.Filename
        Else
            strTarget = strpFile.RemoteDir & "/" & strpFile.Filename
        End If
        ' A failed connection clears the FTP object and returns False.
        If pclsTKFP.Connect() = False Then
            pclsTKFP.Clear()
            Return False
        End If
        Dim bolTmp As Boolean = False
        ' The delete result becomes the return value.
        bolTmp = pclsTKFP.DeleteFile(strTarget)
        ' The directory cache is dropped whether or not the delete worked, so the next listing is
        ' fetched again.
        Call basFTP.DeleteCache(pstrHostTitle, strpFile.RemoteDir)
        ' The session is closed and cleared before returning, so no FTP connection stays open
        ' after the call.
        pclsTKFP.Close()
        pclsTKFP.Clear()
        ' Returns the FTP delete result.
        Return bolTmp
    End Function
    ' #######################################################################################################################################################
    '   FTP接続終了 2010/08/15
    Public Sub CloseFTP()
        ' #######################################################################################################################################################
        pclsTKFP.Close()
        pclsTKFP.Clear()
    End Sub
    ' #######################################################################################################################################################
    '   テストメソッド　2011/01/20
    Public Function TestFunction(Optional ByVal ParentHwnd As Integer = 0) As Integer
        ' #######################################################################################################################################################
        pintFavViewMode = FVM.FAV
        ' Always returns 0.
        Return 0
    End Function

    '   ＣＯＭクラスのＩＤ
    Public Const ClassId As String = _
            "72828b42-165c-44fc-8ae0-f83555301cfa"

    '   ＣＯＭインタフェースのＩＤ
    Public Const InterfaceId As String = _
            "83d95df3-ac1a-438b-82e6-fe8df4a81813"

    '   ＣＯＭイベントのＩＤ
    Public Const EventsId As String = _
            "2776c440-5d1a-4adc-9291-e93747e25dd4"

End Class
