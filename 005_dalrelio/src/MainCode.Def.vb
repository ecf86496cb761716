Imports dalrelio.MainCode

Partial Module MainCode
#Region "定数"
    ''' <summary>
    ''' Registry subkey paths. Every deeper path in this group repeats this base path as literal
    ''' text, so changing the base means editing each constant nested under it.
    ''' </summary>
    Public Const REGSUBKEY_BASE As String = "Software\Evdeza\DalreLio"
    Public Const REGSUBKEY_HTTP As String = "Software\Evdeza\DalreLio\HTTP"
    Public Const REGSUBKEY_HTTPHISTORY As String = "Software\Evdeza\DalreLio\HTTP\_History"
    Public Const REGSUBKEY_HTTPSEAHISTORY As String = "Software\Evdeza\DalreLio\HTTP\_SeaHistory"
    Public Const REGSUBKEY_WINSIZE As String = "Software\Evdeza\DalreLio\WinSize"
    Public Const REGSUBKEY_FAV As String = "Software\Evdeza\DalreLio\HTTP\Fav"
    Public Const REGSUBKEY_RSS As String = "Software\Evdeza\DalreLio\RSS"
    Public Const REGSUBKEY_AUTHORIZATION As String = "Software\Evdeza\DalreLio\Authorization"
    Public Const REGSUBKEY_FTP As String = "Software\Evdeza\DalreLio\FTP"
    Public Const REGSUBKEY_FTPA As String = "Software\Evdeza\DalreLio\FTPA"
    Public Const REGSUBKEY_FTPC As String = "Software\Evdeza\DalreLio\FTPC"

    Public Const REGKEY_TOOLBARBUTTONOPTION As String = "TBO2"
    ''' <summary>
    ''' The last segments of REGSUBKEY_HTTPHISTORY and REGSUBKEY_HTTPSEAHISTORY are the same strings
    ''' as these two value names ("_History", "_SeaHistory"). If either pair is renamed, keep them
    ''' in step.
    ''' </summary>
    Public Const REGKEY_HTTPHISTORY As String = "_History"
    Public Const REGKEY_HTTPSEARCHHISTORY As String = "_SeaHistory"

    ''' <summary>
    ''' These are three different one-character strings built from control codes 1, 2 and 3. They do
    ''' not print, so they are unlikely to match text a user types. They must stay different from
    ''' each other, or comparisons against them can no longer tell them apart.
    ''' </summary>
    Public Const CACHE_DF As String = ChrW(1)
    Public Const CACHE_D As String = ChrW(2)
    Public Const CACHE_F As String = ChrW(3)

    ''' <summary>
    ''' One comma-separated string of twelve toolbar item names. A name added here must not contain
    ''' a comma, because the commas are the only thing separating the items.
    ''' </summary>
    Public Const TB_DEF_IMAGE As String = "PREV,NEXT,ADDRESS,RELOAD,STOP,SRC,SEARCHBOX,FAV,HIST,RSS,SETUP,HELP"
    ''' <summary>
    ''' Each TB_ constant's value is the same text as its own name, so the string can be used
    ''' directly as a key. Values must stay unique across the group.
    ''' </summary>
    Public Const TB_HTTP_STOP As String = "TB_HTTP_STOP"
    Public Const TB_HTTP_SAVE As String = "TB_HTTP_SAVE"
    Public Const TB_HTTP_FORM As String = "TB_HTTP_FORM"
    Public Const TB_HTTP_SRC As String = "TB_HTTP_SRC"
    Public Const TB_HTTP_ADDRESS As String = "TB_HTTP_ADDRESS"
    Public Const TB_HTTP_SEARCHBOX As String = "TB_HTTP_SEARCHBOX"
    Public Const TB_MENU_HELP As String = "TB_MENU_HELP"
    Public Const TB_MENU_ABOUT As String = "TB_MENU_ABOUT"
    Public Const TB_MENU_SWDLG As String = "TB_MENU_SWDLG"
    Public Const TB_MENU_SWDLG_LINE As String = "TB_MENU_SWDLG_LINE"
    Public Const TB_MENU_VERSIONCHECK As String = "TB_MENU_VERSIONCHECK"
    ''' <summary>
    ''' The TBIMG_ image keys follow the same pattern, with each value equal to its name.
    ''' </summary>
    Public Const TBIMG_HTTP_PREV As String = "TBIMG_HTTP_PREV"
    Public Const TBIMG_HTTP_NEXT As String = "TBIMG_HTTP_NEXT"
    Public Const TBIMG_HTTP_STOP As String = "TBIMG_HTTP_STOP"
    Public Const TBIMG_HTTP_FAV As String = "TBIMG_HTTP_FAV"
    Public Const TBIMG_HTTP_RELOAD As String = "TBIMG_HTTP_RELOAD"
    Public Const TBIMG_HTTP_SAVE As String = "TBIMG_HTTP_SAVE"
    Public Const TBIMG_HTTP_FORM As String = "TBIMG_HTTP_FORM"
    Public Const TBIMG_PUBLIC_SETUP As String = "TBIMG_PUBLIC_SETUP"
    Public Const TBIMG_PUBLIC_HELP As String = "TBIMG_PUBLIC_HELP"
    Public Const TBIMG_HTTP_HIST As String = "TBIMG_HTTP_HIST"
    Public Const TBIMG_HTTP_RSS As String = "TBIMG_HTTP_RSS"
    Public Const TBIMG_HTTP_SRC As String = "TBIMG_HTTP_SRC"
    Public Const TBIMG_HTTP_BOX As String = "TBIMG_HTTP_BOX"

    ''' <summary>
    ''' Favourite-type codes are Short and run from 0 to 3 with no gaps.
    ''' </summary>
    Public Const ENV_FAVTYPE_IE As Short = 0
    Public Const ENV_FAVTYPE_FF As Short = 1
    Public Const ENV_FAVTYPE_OP As Short = 2
    Public Const ENV_FAVTYPE_ETC As Short = 3

    ''' <summary>
    ''' Search-site codes run from 0 to 7 with no gaps, so they can index an eight-entry table. A
    ''' new site would take 8.
    ''' </summary>
    Public Const ENV_SEASITE_GOOGLE As Integer = 0
    Public Const ENV_SEASITE_YAHOO As Integer = 1
    Public Const ENV_SEASITE_GOO As Integer = 2
    Public Const ENV_SEASITE_EXCITE As Integer = 3
    Public Const ENV_SEASITE_LIVEDOOR As Integer = 4
    Public Const ENV_SEASITE_INFOSEEK As Integer = 5
    Public Const ENV_SEASITE_FRESHEYE As Integer = 6
    Public Const ENV_SEASITE_BING As Integer = 7

    ''' <summary>
    ''' Encoding codes are Short, like the favourite types, and run from 0 to 2.
    ''' </summary>
    Public Const ENV_SEASITE_SHIFTJIS As Short = 0
    Public Const ENV_SEASITE_EUC As Short = 1
    Public Const ENV_SEASITE_UTF8 As Short = 2

    ''' <summary>
    ''' Key codes skip 10: ALT_D is 9 and ALT_G is 11. Main sizes EnvValue.HTTPKeyValue to indices 0
    ''' through 50, so any new code must stay at or below 50.
    ''' </summary>
    Public Const ENV_HTTPKEY_ALT_LEFT As Integer = 0
    Public Const ENV_HTTPKEY_BACKSPACE As Integer = 1
    Public Const ENV_HTTPKEY_ALT_RIGHT As Integer = 2
    Public Const ENV_HTTPKEY_ESC As Integer = 3
    Public Const ENV_HTTPKEY_CTRL_R As Integer = 4
    Public Const ENV_HTTPKEY_F5 As Integer = 5
    Public Const ENV_HTTPKEY_CTRL_S As Integer = 6
    Public Const ENV_HTTPKEY_SPACE As Integer = 7
    Public Const ENV_HTTPKEY_SHIFT_SPACE As Integer = 8
    Public Const ENV_HTTPKEY_ALT_D As Integer = 9
    Public Const ENV_HTTPKEY_ALT_G As Integer = 11
    Public Const ENV_HTTPKEY_ALT_A As Integer = 12
    Public Const ENV_HTTPKEY_CTRL_I As Integer = 13
    Public Const ENV_HTTPKEY_CTRL_H As Integer = 14
    Public Const ENV_HTTPKEY_CTRL_J As Integer = 15
    Public Const ENV_HTTPKEY_ALT_X As Integer = 16
    Public Const ENV_HTTPKEY_ALT_Q As Integer = 17
    Public Const ENV_HTTPKEY_ALT_L As Integer = 18

    ''' <summary>
    ''' IWM_ codes occupy 2001–2008. This range is separate from the IM_ codes at 3001–3002, so
    ''' values from the two groups never collide.
    ''' </summary>
    Public Const IWM_MAKEFOLDER As Integer = 2001
    Public Const IWM_INPUTADDRESS As Integer = 2002
    Public Const IWM_FAVMAKEFOLDER As Integer = 2003
    Public Const IWM_FAVRENAME As Integer = 2004
    Public Const IWM_RENAME As Integer = 2005
    Public Const IWM_MAKEFIlE As Integer = 2006
    Public Const IWM_RENAMEFILE As Integer = 2007
    Public Const IWM_MAKEFOLDER_LOCAL As Integer = 2008

    ''' <summary>
    ''' ACCESS_ codes run from 0 to 5. ACCESS_NONE is -1, outside that range, so it cannot be
    ''' mistaken for a real access kind.
    ''' </summary>
    Public Const ACCESS_HTTP As Integer = 0
    Public Const ACCESS_FTP As Integer = 1
    Public Const ACCESS_HTTPS As Integer = 2
    Public Const ACCESS_FILE As Integer = 3
    Public Const ACCESS_RTSP As Integer = 4
    Public Const ACCESS_MMS As Integer = 5
    Public Const ACCESS_NONE As Integer = -1

    Public Const IM_START As Integer = 3001
    Public Const IM_END As Integer = 3002

    ''' <summary>
    ''' DM_ codes run from 0 to 2.
    ''' </summary>
    Public Const DM_OPEN As Integer = 0
    Public Const DM_SAVE As Integer = 1
    Public Const DM_HTTP As Integer = 2

    ''' <summary>
    ''' NETMODE_HTTP_POST is 4 and comes after the FTP codes. The HTTP modes are therefore 0 and 4,
    ''' not a contiguous range, and a range test cannot pick them out.
    ''' </summary>
    Public Const NETMODE_HTTP_GET As Integer = 0
    Public Const NETMODE_FTP_GET As Integer = 1
    Public Const NETMODE_FTP_PUT As Integer = 2
    Public Const NETMODE_FTP_DELETE As Integer = 3
    Public Const NETMODE_HTTP_POST As Integer = 4
#End Region

#Region "パラメータ"
    ''' <summary>
    ''' Window handles are stored as Integer, with 0 used as the "not set" value.
    ''' </summary>
    Public HM_HWnd As Integer = 0

    Public HMT_HWnd As Integer = 0
    Public HMF_HWnd As Integer = 0
    Public HM_PWnd As Integer = 0
    Public HM_HWnd_Tempfile As Integer = 0

    ''' <summary>
    ''' These stay "" until Main fills them from pclsSYS.GetMyFileInfo. Code that reads them before
    ''' Main runs gets empty strings.
    ''' </summary>
    Public pstrMyPath As String = ""
    Public pstrMyName As String = ""

    ''' <summary>
    ''' Main fills these from the major, minor and build parts, in that order. It then stores them
    ''' in the registry as "major.minorbuild": for example 1, 2 and 3 become "1.23".
    ''' </summary>
    Public pintVer As Integer = 0
    Public pintVer2 As Integer = 0
    Public pintVer3 As Integer = 0

    ''' <summary>
    ''' Main sets the first to pstrMyPath &amp; "\dalrelio.chm" and the second to that same path
    ''' plus "::/popup.txt".
    ''' </summary>
    Public pstrHTMLHelpPath As String = ""
    Public pstrHTMLHelpPopupPath As String = ""

    ''' <summary>
    ''' Main fills both from pclsSYS before any other startup step reads them.
    ''' </summary>
    Public pstrTempDir As String = ""
    Public pstrDesktopDir As String = ""

    Public pbolDestroyFlg As Boolean = False
    Public pintButtonWidth As Integer = 0
    Public pbolFavWinLoadFlg As Boolean = False

    ''' <summary>
    ''' Main resolves this from the registry "DataFolder" value. If that value is empty, it uses the
    ''' per-user application data folder plus a fixed subpath. Main then writes the result back and
    ''' creates the folder if it does not exist.
    ''' </summary>
    Public pstrDataFolder As String = ""

    Public pstrRegistToolPath As String = ""
    Public pintTopWindowHwnd As Integer = 0
    ''' <summary>
    ''' Main sets this to EnvValue.LogDir &amp; "\DALRELIO.ERR". Because it is assigned only after
    ''' LoadEnvInfo, it is still "" when Main's own error handler logs an earlier failure.
    ''' </summary>
    Public pstrErrorLogFileName As String = ""

    ''' <summary>
    ''' Fields from here on have no initializer. Strings start as Nothing rather than "", Integers
    ''' as 0 and Booleans as False. VB's = treats Nothing and "" as equal, but calling a String
    ''' method on one of these fails until it is assigned.
    ''' </summary>
    Public pintTickCount As Integer
    Public pbolFTPClientMode As Boolean
    Public pintOpenTypeOpt As Integer
    Public pbolShowOpenType As Boolean
    Public pstrKey_Revlist As String
    Public pbolSDShareLinkMode As Boolean
    Public pstrSDShareLinkResult As String
    Public pbolFTPRWResult As Boolean
    Public pintHMMHandle As Integer
    Public pstrSDSHost As String
    Public pstrKey_Connect As String
    Public pstrKey_DisConnect As String
    Public pstrKey_HostProp As String
    Public pstrKey_AddFolder As String
    Public pstrKey_Delete As String
    Public pstrKey_Reload As String
    Public pstrKey_Setup As String
    Public pstrKey_View As String
    Public pstrKey_Help As String
    Public pstrKey_Rename As String
    Public pstrKey_Permission As String

#Region "HMEE"
    Public pstrFavPath As String = ""
    Public pstrHisPath As String = ""
    ''' <summary>
    ''' Main sets this to a file under EnvValue.LogDir once LoadEnvInfo has run.
    ''' </summary>
    Public pstrFormFilename As String = ""

    Public pbolReloadFlg2 As Boolean = False

    Public pstrReferer As String = ""
    Public pbolAnalysis As Boolean = False

    Public pintCharset As Integer = 0
    Public pstrPageTitle As String = ""
    Public pstrTrueURL As String = ""
    Public pstrAddressBarValue As String = ""

    Public pbolAntiHide As Boolean = False

    Public pintSetupDialogPageNo As Integer = 0

    Public pstrHMSKey As String = ""

    Public pbolCancelFlg As Boolean = False

    Public pbolRSSLoad As Boolean = False

    Public pintPanelHeight As Integer = 0

    Public pstrAboutString As String = ""

    ''' <summary>
    ''' At the end of startup, Main calls ClearRegistory only when this is False.
    ''' </summary>
    Public pbolDebugFlg As Boolean = False
#End Region

#Region "ディレクトリウィンドウ"
    Public pobjHTMLExpDll As Object = Nothing
    Public pintSelectBackColor As Integer = 0
    Public pintSelectForeColor As Integer = 0
    Public pintSelectBackColor2 As Integer = 0
    Public pintSelectForeColor2 As Integer = 0

#Region "HTMLExpDll定義"
    ''' <summary>
    ''' A VB array bound of 1000 gives 1001 slots, indexed 0 through 1000.
    ''' </summary>
    Public HEDLL(1000) As HTMLExpDLL
#End Region

#End Region

#Region "レイアウト"
    Public pintFTButton As Integer = 0
    Public pbolFTActiveFlg As Boolean = False

#End Region

#Region "RSS関連"
    Public pbolRSSLoadC As Boolean = False
#End Region

#Region "FavEditWin用"
    Public pbolEditFavFlg As Boolean = False
#End Region

#Region "InputWin用"
    ''' <summary>
    ''' These are shared module fields, so only one set of input-window values exists at a time. A
    ''' second use overwrites the values of the first.
    ''' </summary>
    Public pintIWInputMode As Integer = 0                       '入力モード
    Public pstrIWInputString As String = ""                     '入力文字列
    Public pintIWKeyCode As Integer = 0                         '入力キーコード
    Public pintIWCType As Integer = 0                           'Cacheフォルダタイプ
    Public pstrIWCFolder As String = ""                         'Cacheフォルダ
    Public pbolIWReturnCode As Boolean = False                  '戻りコード
#End Region

#Region "FavMoveWin用"
    Public pintFMKeyCode As Integer = 0                         '入力キーコード
    Public pstrFMSelectPath As String = ""                      '選択パス

    Public pintFMWKeyCode As Integer = 0                        '入力キーコード
    Public pstrFMWSelectPath As String = ""                     '選択パス

#End Region

#Region "ImageWindow用"
    Public pintImageWindowHandle As Integer = 0
    Public pbolReloadFlg As Boolean = False
#End Region

#Region "プロセス管理用情報"
    Public pintProcHWnd As Integer = 0
    Public pstrHostTitle As String = ""
#End Region

#Region "ダウンロード管理用"
    Public pintAccessMode As Integer = 0
    Public pstrDWTrueURL As String = ""
    Public pstrDWCallKey As String = ""
    Public pobjDWRC As Object = Nothing
#End Region

#Region "フォーカス管理"
    Public pintActiveControlHwnd As Integer = 0
#End Region

#Region "ダウンロード先決定ウィンドウ"
    Public pstrDLWURLInfo As String = ""
    Public pstrDLWCTInfo As String = ""
    Public pstrDLWResult As String = ""
#End Region

#Region "BasicWin用情報"
    Public pstrBasicURL As String = ""
    Public pstrBWResult As String = ""
    Public pstrBWURL As String = ""
#End Region

#Region "FormWin用"
    ''' <summary>
    ''' The bound of 100 gives 101 slots, indexed 0 through 100.
    ''' </summary>
    Public pstrFormBuf(100) As String

    Public pstrFWTrueURL As String = ""
    Public pstrFWQueryString As String = ""
    Public pintFWResult As Integer = 0
    Public pstrFWBaseURL As String = ""
    Public pstrFWFilename As String = ""
    Public pintFWCharset As Integer = 0
    Public pintFWMaxFormCount As Integer = 0
    Public pintFWFormIndex As Integer = 0
    Public pstrFWSubmitName As String = ""
#End Region

#Region "AddHTMLDllWin用"
    Public pbolAHDWAddWinFlg As Boolean = False
#End Region

#Region "FavPassWin用"
    Public pstrFPWTitle As String = ""
    Public pstrFPWHostName As String = ""

    Public pintFPWKeyCode As Integer = 0
    Public pintFPWShowMode As Integer = 0
    Public pstrFPWPassword As String = ""
#End Region

#Region "共通ログインウィンドウ"
    Public pintLIWKeycode As Integer = 0                                        'キーコード
    Public pstrLIWUserName As String = ""                                       'ユーザー名
    Public pstrLIWPassword As String = ""                                       'パスワード
    Public pstrLIWHostTitle As String = ""                                      'ホスト名
#End Region

#Region "共通ログインウィンドウ"
    Public pstrIFWMessage As String = ""
    Public pbolIFWCancelFlg As Boolean = False
#End Region

#Region "ソケット関連"
    Public pstrSockLogFilename As String = ""
    Public pstrFSWTitle As String = ""
#End Region

#Region "SendWebWin関連"
    Public pstrOpenURL As String = ""
#End Region

#Region "FTP-DW関連の変数"
    Public pbolFTPDWLoginOpt As Boolean = False
    Public pintFTPDWMode As Integer = 0
    Public pstrFTPDWErrorMessage As String = ""
    Public pintFTPDWKeyCode As Integer = 0
    Public pstrFTPDWFileName As String = ""
#End Region

#Region "FTPSite 関連"
    ''' <summary>
    ''' This starts as an empty array rather than Nothing, so Length reads 0 and For Each runs zero
    ''' times before the list is filled.
    ''' </summary>
    Public parrstrSWHostList() As String = {}
#End Region

#Region "FTP-AllInOne関連"
    Public pintFTPIWMode As Integer = 0
    Public pstrFTPIWUrl As String = ""
    Public pstrFTPIWFileName As String = ""
    Public pbolFTPIWResult As Boolean = False
#End Region

#Region "起動後更新チェック関連"
    Public pbolCheckMain As Boolean = False
#End Region

#Region "ツールバーウィンドウポジション及び制御変数"
    Public pbolTBWFocusFlg As Boolean = False
#End Region

#Region "その他"
    ''' <summary>
    ''' When this is True, Main sets the about string and pdateBetaLimit. Otherwise Main leaves the
    ''' about string empty.
    ''' </summary>
    Public pbolBetaFlg As Boolean = False

    Public pbolFTPIWNFFlg As Boolean = False

    ''' <summary>
    ''' Assigning Nothing to a Date gives the type's default value, not a null, so this cannot be
    ''' tested for "unset" with IsNothing.
    ''' </summary>
    Public pdateBetaLimit As Date = Nothing

    Public pbolBWRunFlg As Boolean = False
#End Region
#End Region

#Region "ウインドウハンドル配置"

    ''' <summary>
    ''' Form references are declared without New, so each one is Nothing until some code creates and
    ''' assigns its window.
    ''' </summary>
    Public pfrmRSSAddWin As RSSAddWin
    Public pfrmAboutWin As AboutWin
    Public pfrmDialogWin As DialogWin

    Public pfrmSetupEnvWin As SetupEnvWin
    Public pfrmRSSInfoWin As RSSInfoWin
    Public pfrmFavEditWin As FavEditWin
    Public pfrmFavAddWin As FavAddWin
    Public pfrmSetupToolbarWin As SetupToolbarWin

    Public pfrmAddHTMLDllWin As AddHTMLDllWin
    Public pfrmInputWin As InputWin
    Public pfrmFavMoveWin As FavMoveWin
    Public pfrmDWin As DWin
    Public pfrmDownloadWin As DownloadWin

    Public pfrmBasicWin As BasicWin
    Public pfrmFormWin As FormWin
    Public pfrmFormDWin As FormDWin
    Public pfrmFTPProWin As FTPProWin
    Public pfrmSelectWin As SelectWin
    Public pfrmFTPSetupWin As FTPSetupWin
    Public pfrmLoginWin As LoginWin
    Public pfrmInfoWin As InfoWin
    Public pfrmFTPLogViewerWin As FTPLogViewerWin
    Public pfrmFTPInfoWin As FTPInfoWin

    Public pfrmFTPRefWin As FTPRefWin
    Public pfrmFTPPermissionWin As FTPPermissionWin
    Public pfrmHTTPWin As HTTPWin
    Public pfrmFTPMainWin As FTPMainWin

    Public pfrmDBRevWin As DropboxRevisionsWin
    Public pfrmSDLinkWin As SDLinkWin
    Public pfrmSDShareLinkWin As SDShareLinkDlgWin
#End Region

#Region "クラス配置"
    Public parrbytPass() As Byte = {&H50, &H4C, &H41, &H43, &H45, &H48, &H4F, &H4C, &H44, &H45, &H52}

    ''' <summary>
    ''' These helper objects are created by the module's own shared initialization, not by Main.
    ''' Main's statements use them directly without constructing anything first.
    ''' </summary>
    Public pclsHM As New clsHidemaru
    Public pclsREG As New clsRegistory
    Public pclsSYS As New clsSystem
    Public pclsFS As New clsFileSystem
    Public pclsOF As New clsOldFunction
    Public pclsFTP As New clsFTP
    Public pclsCONTROL As New clsControl
    Public pclsHTTP As New clsHTTP  '.net move
    Public pclsNETFTP As New clsNETFTP
    ''' <summary>
    ''' This declaration is written differently from the others but has the same effect: an instance
    ''' created at module initialization.
    ''' </summary>
    Public pclsTKFP As clsTKFP = New clsTKFP
    Public pclsDB As New clsDropbox
    Public pclsSD As New pelnevex.SkyDrive
    Public pclsHMM As New clsTuruKame
#End Region

    ''' <summary>
    ''' Starts as False. Nothing in Main sets it.
    ''' </summary>
    Public pbolWantReload As Boolean = False

End Module
