Option Strict Off
Option Explicit On

Imports System.Windows.Forms

''' <summary>DALRELIOクラスモジュール</summary>
''' <remarks>秀丸マクロ用DALRELIO</remarks>
<ComClass("06f8212a-7355-41cf-9194-8f052bc280d4", "36b3b159-9de3-493b-920d-7f4eb83f1a84", "5406eb56-0c6c-4cae-b855-7750ef7bb27c")> Public Class dalrelio

    '
    'プロジェクトの GUID が変更された場合は、この ClassID の値を変更してください。
    '
    Public Const ClassId As String = "06f8212a-7355-41cf-9194-8f052bc280d4"
    ''' <summary>
    ''' InterfaceId and EventsId repeat the second and third GUIDs of the ComClass attribute above,
    ''' and the two must stay equal for COM clients to bind to the interface and its events.
    ''' </summary>
    Public Const InterfaceId As String = "36b3b159-9de3-493b-920d-7f4eb83f1a84"
    Public Const EventsId As String = "5406eb56-0c6c-4cae-b855-7750ef7bb27c"

    'DLL取り込み宣言
    Private Declare function GetTickCount Lib "kernel32" alias "GetTickCount"() as integer
    Private Declare sub Sleep Lib "kernel32" alias "Sleep"(ByVal dwMilliseconds as integer) '待ち時間（ミリ秒）

    'エラーメッセージクラス内変数定義
    Private msErrorMessage As String = ""
    ''' <summary>
    ''' RequestURL sets HM_HWnd from its caller's window handle. It is checked against the owning
    ''' executable, used to name the temp files and the helper window, and used as a registry value
    ''' name.
    ''' </summary>
    Private HM_HWnd  As Integer = 0
    ''' <summary>
    ''' RequestURL records the handle and the protocol code of the last request here once the URL
    ''' has passed its checks. No other member shown reads these two fields.
    ''' </summary>
    Private mintProcHWnd As Integer = 0
    Private mintAccessMode As Integer = 0
    ''' <summary>
    ''' mstrTrueURL and mstrContextType come from the helper's reply in RequestURL, so they keep the
    ''' values of the last successful request until the next one succeeds.
    ''' </summary>
    Private mstrTrueURL As String = ""
    Private mstrContextType As String = ""

    ' レジストリサブキー
    Const REGSUBKEY_BASE As String = "Software\Hidemaruo\DalreLio"
    Const REGSUBKEY_FTP As String = "Software\Hidemaruo\DalreLio\FTP"
    Const REGSUBKEY_HTTP As String = "Software\Hidemaruo\DalreLio\HTTP"
    Const REGSUBKEY_WINSIZE As String = "Software\Hidemaruo\DalreLio\WinSize"
    Const REGSUBKEY_CONF As String = "Software\Evdeza\DalreLio\Config"
    ''' <summary>
    ''' RequestURL reads PROC, and it exchanges commands and replies with the helper through TEMP.
    ''' GetEnvValue reads its settings from CONF.
    ''' </summary>
    Const REGSUBKEY_PROC As string = "Software\Evdeza\DalreLio\Proc"
    Const REGSUBKEY_TEMP As String = "Software\Evdeza\DalreLio\Temp"
    Const REGSUBKEY_HTMLDll As String = "Software\Hidemaruo\DalreLio\HTMLExpDll"
    Const REGSUBKEY_HM_ENV As String = "Software\Hidemaruo\Hidemaru\Env"

    ''' <summary>
    ''' CheckURL stores these protocol codes in URLParam.Protcol, and RequestURL continues only for
    ''' ACCESS_HTTP and ACCESS_HTTPS. ACCESS_NONE marks an unrecognised scheme.
    ''' </summary>
    Const ACCESS_HTTP = 0
    Const ACCESS_FTP = 1
    Const ACCESS_HTTPS = 2
    Const ACCESS_FILE = 3
    Const ACCESS_RTSP = 4
    Const ACCESS_MMS = 5
    Const ACCESS_NONE = -1

    ''' <summary>
    ''' CPCM selects the direction in ConvPassword. GetEnvValue passes clsSystem.CPCM to
    ''' pclsSYS.ConvPassword2, not this enum.
    ''' </summary>
    Enum CPCM
        ENCODE
        DECODE
    End Enum

    ''' <summary>
    ''' MakeSYROZOCommandLine chooses the argument layout by this value, and any other value gives
    ''' an empty command line.
    ''' </summary>
    Private Enum MSCC
        HTTP_GET = 1
        HTTP_POST = 2
        SHOWIMAGE = 3
    End Enum

    ''' <summary>
    ''' CheckURL fills this structure when it parses a URL. RequestURL resets every field except
    ''' Fragment before each parse, so missing parts stay empty or zero.
    ''' </summary>
    Private Structure URLParam
        Dim Protcol As Integer
        Dim Domain As String
        Dim PortNo As Integer
        Dim UserName As String
        Dim Password As String
        Dim RemoteDir As String
        Dim Filename As String
        Dim Query As String
        Dim Fragment As String
    End Structure

    ' 作成可能な COM クラスは、パラメーターなしの Public Sub New() を指定しなければなりません。
    Public Sub New()
        MyBase.New()
        ' Main runs on every construction, before any member of the instance is called.
        Main()
    End Sub

    ''' <summary>HTMLExpDllから取り込んだEUCをSJISに変換します。</summary>
    ''' <param name="FileName">HTMLExpDll処理結果ファイルパス</param>
    ''' <returns>SJISの文字列</returns>
    ''' <remarks>基本的にマクロ作成用</remarks>
    Public Function EucToSJis(FileName As String) As String

        ' EucToSJis reads the EUC file, writes the text to the shared temp file as Shift-JIS and
        ' reads it back. The returned string is therefore whatever survives that Shift-JIS round
        ' trip, not the raw decoded text.
        Dim strBrowserSourse As String = ""
        Dim strFile As String = ""

        EucToSJis = ""

        ' Utf8Decode uses the same temp file name. Each method deletes the file first and rewrites
        ' it, so the file only holds the last conversion.
        strBrowserSourse = TempPath & "\hmnetast.tmp"

        'ファイル存在チェック
        If pclsFS.CheckFile(strBrowserSourse) = True Then
            pclsFS.DeleteFile(strBrowserSourse, clsFileSystem.FILEDELETEMODE.NoMessage)
        End If

        strFile = pclsFS.TextFileReadAll(FileName, clsFileSystem.FILEENCODETYPE.EUC)
        pclsFS.TextFileWrite(strBrowserSourse, strFile, False, clsFileSystem.FILEENCODETYPE.SHIFTJIS)

        EucToSJis = pclsFS.TextFileReadAll(strBrowserSourse, clsFileSystem.FILEENCODETYPE.SHIFTJIS)

    End Function

    ''' <summary>HTMLExpDllに渡す文字列をSJISからEUCに変換します。</summary>
    ''' <param name="SJisString">変換したいSJISの文字列</param>
    ''' <param name="FileName">EUCで保存するファイルパス</param>
    ''' <returns>空文字列</returns>
    ''' <remarks>基本的にマクロ作成用</remarks>
    Public Function SJisToEUC(SJisString As String, FileName As String) As String

        'ファイル存在チェック
        If pclsFS.CheckFile(FileName) = True Then
            ' The target is deleted first and then written with append set to False, so the file
            ' ends up holding only SJisToEUC's text. The return value is always an empty string.
            pclsFS.DeleteFile(FileName, clsFileSystem.FILEDELETEMODE.NoMessage)
        End If

        pclsFS.TextFileWrite(FileName, SJisString, False, clsFileSystem.FILEENCODETYPE.EUC)

        SJisToEUC = ""

    End Function

    ''' <summary>UTF-8エンコードされたファイルを読み込んでShift JISに変換します。</summary>
    ''' <param name="FileName">エンコードしたいファイルのパス</param>
    ''' <returns>UTF-8をデコードした文字列(Shift JIS)</returns>
    Public Function Utf8Decode(FileName As String, Optional ByRef strDefaultChar As String = "?") As String

        ' Utf8Decode works like EucToSJis but reads UTF-8: it decodes the file, writes it to the
        ' shared temp file as Shift-JIS and rereads it. Characters the Shift-JIS step cannot keep
        ' are lost in the result.
        Dim strBrowserSourse As String = ""
        Dim strFile As String = ""

        Utf8Decode = ""

        'SJIS出力
        strBrowserSourse = TempPath & "\hmnetast.tmp"

        'ファイル存在チェック
        If pclsFS.CheckFile(strBrowserSourse) = True Then
            pclsFS.DeleteFile(strBrowserSourse, clsFileSystem.FILEDELETEMODE.NoMessage)
        End If

        'Utf8
        strFile = pclsFS.TextFileReadAll(FileName, clsFileSystem.FILEENCODETYPE.UTF8)

        '一旦ANSI(SJIS)で書き込み
        pclsFS.TextFileWrite(strBrowserSourse, strFile, False, clsFileSystem.FILEENCODETYPE.SHIFTJIS)

        '再度SJISで読み込み
        strFile = pclsFS.TextFileReadAll(strBrowserSourse, clsFileSystem.FILEENCODETYPE.SHIFTJIS)

        Utf8Decode = strFile

    End Function

    ''' <summary>UNICODE文字列をUTF-8エンコードして保存します。</summary>
    ''' <param name="UnicodeString">エンコードしたい文字列</param>
    ''' <param name="FileName">保存ファイルパス</param>
    ''' <returns>保存したファイルのバイト数</returns>
    Public Function Utf8Encode(UnicodeString As String, FileName As String) As Integer

        'ファイル存在チェック
        If pclsFS.CheckFile(FileName) = True Then
            ' Deleting first means an existing file never adds bytes to the length returned below.
            pclsFS.DeleteFile(FileName, clsFileSystem.FILEDELETEMODE.NoMessage)
        End If

        pclsFS.TextFileWrite(FileName, UnicodeString, False, clsFileSystem.FILEENCODETYPE.UTF8)

        ' The returned count is the byte length of the written UTF-8 file, as reported by
        ' GetFileInfo and narrowed with CInt.
        Utf8Encode = CInt(pclsFS.GetFileInfo(FileName, clsFileSystem.GFIII.Length))

    End Function

    ''' <summary>最後にエラーとなった原因を返します。</summary>
    Public ReadOnly Property ErrorMessage As String
        Get
            ' ErrorMessage is empty after a successful RequestURL, because RequestURL clears the
            ' message at its start. CheckURL can also set it, for example for an empty URL.
            ErrorMessage = msErrorMessage
        End Get
    End Property

    ''' <summary>ダウンロードしたファイルのコンテキストタイプを返します。</summary>
    Public ReadOnly Property ContextType As String
        Get
            ContextType = mstrContextType
        End Get
    End Property

    ''' <summary>ヒデマルネットエクスプローラのバージョンを返します。</summary>
    Public ReadOnly Property Version As String
        Get
            Version = pclsSYS.GetMyFileInfo(clsSystem.GMFI.gmfiVerMajor) & "." & pclsSYS.GetMyFileInfo(clsSystem.GMFI.gmfiVerMajor) & "." & pclsSYS.GetMyFileInfo(clsSystem.GMFI.gmfiVerBuild)
        End Get
    End Property

    ''' <summary>URLとして使用できる形に変換します。</summary>
    ''' <param name="BaseString">変換したい文字列</param>
    ''' <param name="Charset">キャラクタセット 1=Shift-JIS 2=EUC-JP 3=UTF-8</param>
    ''' <returns>変換した文字列</returns>
    ''' <remarks>特に日本語、KANJIを16進変換します。</remarks>
    Public Function URLEncode(BaseString As String, Charset As Long) As String

        ' URLEncode turns the text into bytes in the chosen charset and then builds the result one
        ' byte at a time. Letters, digits and _ * - @ are kept as they are, a space becomes +, and
        ' every other byte becomes % and two hex digits.
        Dim strCodeFile As String = ""
        Dim bytDoubleByteString As Byte() = Nothing
        Dim strHex As String = ""
        Dim strString As String = ""
        Dim strTemp As String = ""
        Dim intMcount As Integer

        URLEncode = ""

        ' Runtime errors in the rest of this method are not raised to the caller.
        On Error Resume Next

        strTemp = BaseString

        strCodeFile = TempPath & "\hmnet2ch.tmp"

        'ファイル存在チェック
        If pclsFS.CheckFile(strCodeFile) = True Then
            pclsFS.DeleteFile(strCodeFile, clsFileSystem.FILEDELETEMODE.NoMessage)
        End If

        ' Charset 1 means Shift-JIS, 2 means EUC and 3 means UTF-8. Any other value, including 0,
        ' falls back to Shift-JIS.
        Select Case Charset
            Case 1
                bytDoubleByteString = pclsSYS.StringToBytes(strTemp, clsSystem.STRINGENCODETYPE.SHIFTJIS)
            Case 2
                bytDoubleByteString = pclsSYS.StringToBytes(strTemp, clsSystem.STRINGENCODETYPE.EUC)
            Case 3
                bytDoubleByteString = pclsSYS.StringToBytes(strTemp, clsSystem.STRINGENCODETYPE.UTF8)
            Case Else
                bytDoubleByteString = pclsSYS.StringToBytes(strTemp, clsSystem.STRINGENCODETYPE.SHIFTJIS)
        End Select

        ' The loop stops at the first zero byte, so nothing after an embedded NUL character is
        ' encoded.
        For intMcount = 0 To UBound(bytDoubleByteString)

            If 0 = bytDoubleByteString(intMcount) Then
                Exit For
            End If

            ' Each byte is classed by its character. For example, "a b/" with charset 1 gives the
            ' bytes 61 20 62 2F, which encode to "a+b%2F". A dot, byte 2E, becomes "%2E" because
            ' it is not in the kept set.
            Select Case Chr(bytDoubleByteString(intMcount))
                Case "A" To "Z", "a" To "z", "0" To "9", "_", "*", "-", "@"
                    strString = strString & Chr(bytDoubleByteString(intMcount))
                Case " "
                    strString = strString & "+"
                Case Else
                    strHex = Hex(bytDoubleByteString(intMcount))
                    ' Hex gives no leading zero, so a byte below 16, such as 0A, would come out as
                    ' one digit. The "%0" branch pads it to "%0A".
                    If Len(strHex) < 2 Then
                        strString = strString & "%0" & strHex
                    Else
                        strString = strString & "%" & strHex
                    End If

            End Select

        Next intMcount

        URLEncode = strString

    End Function

    ''' <summary>ヒデマルネットエクスプローラで必要なリソースをダウンロードします。</summary>
    ''' <param name="HidemaruHwnd">秀丸エディタのウインドウハンドル</param>
    ''' <param name="URL">ダウンロードしたいURL</param>
    ''' <param name="RefURL">リクエストに渡すリファラーURL</param>
    ''' <param name="AgentName">リクエストに渡すエージェント名</param>
    ''' <param name="FileName">ファイルのダウンロードパス</param>
    ''' <param name="SFlg">ローカルファイルを保存するかのフラグ</param>
    ''' <returns>ダウンロードしたURL</returns>
    Public Function RequestURL(HidemaruHwnd As Long, URL As String, RefURL As String, AgentName As String, FileName As String, SFlg as Long) As String

        ' With 500 polls and at least 10 ms of sleep each, RequestURL waits at least about five
        ' seconds for the helper's reply before giving up.
        Const SLEEPTIME As Integer = 10
        Const TIMEOUTTIME As Integer = 500

        Dim strSourceHtml As String = ""
        Dim strSourceFilePath As String = ""
        Dim strUpDateFilePath As String = ""
        Dim strKey As String = ""
        Dim URLInfo As URLParam
        Dim intMCount As Integer
        Dim Val() As String = Nothing

        RequestURL = ""

        'register
        msErrorMessage = ""
        HM_HWnd = HidemaruHwnd

        '呼び出し元チェック
        If Not CheckCallHwnd(HM_HWnd) Then
            msErrorMessage = "　Hidemarnet Explorerでは対応されていない呼び出しです。" & vbCrLf
            Exit Function
        End If

        strSourceHtml = ""
        ' Fields are reset to neutral values before parsing. CheckURL only assigns the parts it
        ' finds, for example UserName only when the user info holds a colon.
        URLInfo = New URLParam
        URLInfo.Protcol = ACCESS_NONE
        URLInfo.Domain = ""
        URLInfo.PortNo = 0
        URLInfo.UserName = ""
        URLInfo.Password = ""
        URLInfo.RemoteDir = ""
        URLInfo.Filename = ""
        URLInfo.Query = ""

        If Not CheckURL(URL, URLInfo) Then
            Cursor.Current = Cursors.Default
            RequestURL = ""
            msErrorMessage = "Hidemarnet Explorerが処理できないURLが指定されました。"
            Exit Function
        End If

        ' Only HTTP and HTTPS go on. FTP, file and other schemes return an empty string without
        ' setting an error message.
        Select Case URLInfo.Protcol
            Case ACCESS_HTTP, ACCESS_HTTPS
                Exit Select
            Case ACCESS_FTP
                RequestURL = ""
                'FTPのプログレスパラメーターは取り扱わないため削除
                Exit Function
            Case Else
                RequestURL = ""
                Exit Function
        End Select

        'レジストリから呼び元秀丸ハンドルの内容を取得
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = REGSUBKEY_PROC
        pclsREG.GetValue(HM_HWnd, "", strSourceHtml)
        If strSourceHtml = "" Then
            pclsREG.GetValue(URL, "", strSourceHtml)
            pclsREG.DeleteKey(URL)

        End If

        mintProcHWnd = HM_HWnd
        mintAccessMode = URLInfo.Protcol

        strKey = ""
        strSourceFilePath = ""
        strUpDateFilePath = ""
        Val = Nothing
        intMCount = 0

        ' mintAccessMode was just copied from URLInfo.Protcol, so this repeats the protocol filter
        ' above with the same outcome.
        Select Case mintAccessMode
            Case ACCESS_HTTP, ACCESS_HTTPS
                Exit Select
            Case ACCESS_FTP
                RequestURL = ""
                'FTPのプログレスパラメーターは取り扱わない
                Exit Function
            Case Else
                RequestURL = ""
                Exit Function
        End Select

        ' CheckURL already fails when Uri.Host is empty, so this guards the parsed domain a second
        ' time and sets an error message.
        If URLInfo.Domain = "" Then
            msErrorMessage = "不正なURLです。"
            Exit Function
        End If
        strSourceHtml = URL
        Try
            ' The key is a timestamp followed by the tick count. It names the registry value the
            ' helper answers under, so two requests started in the same second still differ.
            strKey = Format$(Now, "YYYYMMDDHHNNSS") & GetTickCount()
        Catch ex As Exception When TypeOf ex Is DllNotFoundException Or TypeOf ex Is EntryPointNotFoundException
            strKey = Format$(Now, "YYYYMMDDHHNNSS") & Environment.TickCount
        End Try
        ' The command line carries the URL, the save path, the agent, the referrer, the reply key
        ' and the caller's handle. Commas inside the URLs are hidden as Chr(1) so the helper can
        ' split on commas.
        strSourceHtml = MakeSYROZOCommandLine(MSCC.HTTP_GET, strSourceHtml, FileName, AgentName, RefURL, strKey, HM_HWnd, False, "")

        ' When a window titled "DALRELIO" plus the handle is already open, the command is handed
        ' over by writing it to TEMP under the handle. Otherwise a new hidden helper process is
        ' started.
        If 0 <> pclsSYS.IsOpenWindow("", "DALRELIO" & HM_HWnd, "") Then
            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            pclsREG.SubKey = REGSUBKEY_TEMP
            pclsREG.SetValue(HM_HWnd, strSourceHtml)
        Else
            ' The helper runs from the program's own folder. A ShellEx result of zero or less
            ' counts as a failed start, and the method returns an empty string.
            If 0 >= pclsSYS.ShellEx(System.IO.Path.Combine(pstrMyPath, "syrozo.exe"), strSourceHtml, clsSystem.SHEX.shexWSHidden, False, 0) Then
                Exit Function
            End If
        End If

        intMCount = 0

        ' The method polls TEMP for a value under the reply key until it appears or 500 rounds
        ' pass.
        Do Until intMCount = TIMEOUTTIME

            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            pclsREG.SubKey = REGSUBKEY_TEMP
            ' Only a non-empty value other than "END" counts as an answer. "END" keeps the loop
            ' polling, and after the loop it counts as no answer.
            If pclsREG.GetValue(strKey, "", strSourceHtml) _
                AndAlso (strSourceHtml <> "" _
                And strSourceHtml <> "END") Then
                Exit Do
            End If

            ' DoEvents keeps the calling thread's message loop running while it waits, so the UI
            ' does not freeze during the wait.
            Application.DoEvents()
            Try
                Sleep(SLEEPTIME)
            Catch ex As Exception When TypeOf ex Is DllNotFoundException Or TypeOf ex Is EntryPointNotFoundException
                System.Threading.Thread.Sleep(SLEEPTIME)
            End Try
            intMCount = intMCount + 1
        Loop

        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = REGSUBKEY_TEMP
        ' The reply value is deleted whether or not an answer came, so its key never stays behind
        ' in TEMP.
        pclsREG.DeleteKey(strKey)
        ' No answer within the wait, or END: nothing was fetched.
        If strSourceHtml = "" Or strSourceHtml = "END" Then Exit Function

        ' With SFlg = 1, the downloaded file is copied to a hidden HET<handle>.tmp file and the
        ' URL is written to a hidden HEU<handle>.tmp file in UTF-8. This keeps one pair of files
        ' per editor window.
        If SFlg = 1 Then
            strSourceFilePath = TempPath & "\HET" & HM_HWnd & ".tmp"
            strUpDateFilePath = TempPath & "\HEU" & HM_HWnd & ".tmp"

            ' Both files are deleted only when the HET file exists. Their attributes are reset to
            ' Normal first, since an earlier call left them hidden.
            If pclsFS.CheckFile(strSourceFilePath) Then
                SetAttr(strSourceFilePath, FileAttribute.Normal)
                pclsFS.DeleteFile(strSourceFilePath, clsFileSystem.FILEDELETEMODE.NoMessage)
                SetAttr(strUpDateFilePath, FileAttribute.Normal)
                pclsFS.DeleteFile(strUpDateFilePath, clsFileSystem.FILEDELETEMODE.NoMessage)
            End If

            My.Computer.FileSystem.CopyFile(FileName, strSourceFilePath, True)
            SetAttr(strSourceFilePath, FileAttribute.Hidden)
            pclsFS.TextFileWrite(strUpDateFilePath, URL, False, clsFileSystem.FILEENCODETYPE.UTF8)
            SetAttr(strUpDateFilePath, FileAttribute.Hidden)
        End If

        Val = Split(strSourceHtml, ",")

        mstrTrueURL = ConvMacro(Val(0), Chr(1), ",")
        mstrContextType = Val(1)

        RequestURL = mstrTrueURL
    End Function

    ''' <summary>ヒデマルネットエクスプローラのテンポラリパスを返します。</summary>
    Public ReadOnly Property TempPath As String
        Get
            ' TempPath is evaluated on every use, so each call asks pclsSYS for the path again.
            TempPath = pclsSYS.GetTempPath(True)
        End Get
    End Property

    ''' <summary>syrozo.exeを呼び出すためのパラメーターを作成します。</summary>
    ''' <param name="Command">MSCC</param>
    ''' <param name="URL">処理を行うURL</param>
    ''' <param name="SaveFilename">保存ファイル名</param>
    ''' <param name="AgentName">リクエストに渡すエージェント名</param>
    ''' <param name="RefererURL">リクエストに渡すリファラーURL</param>
    ''' <param name="Key">一意検索キー</param>
    ''' <param name="HMHandle">秀丸エディタのウインドウハンドル</param>
    ''' <param name="RSSFlg">RSSフラグ</param>
    ''' <param name="QueryString">HTTPのクエリー</param>
    ''' <returns>作成したパラメーター</returns>
    Private Function MakeSYROZOCommandLine(Command As MSCC, URL As String, SaveFilename As String, AgentName As String, RefererURL As String, Key As String, HMHandle As Integer, RSSFlg As Boolean, QueryString As String) As String

        ' Each command is a comma-separated list. Fields that may contain commas (the URL and the
        ' referrer) are quoted and have their commas turned into Chr(1), while the agent is only
        ' quoted.
        Dim strParam As String = ""

        Select Case Command
            Case MSCC.HTTP_GET
                strParam = "/gethttp,""" & ConvMacro(URL, ",", Chr(1)) & """," & SaveFilename & ",""" & AgentName & """,""" & ConvMacro(RefererURL, ",", Chr(1)) & """," & Key & ",0," & HMHandle

                If RSSFlg Then
                    strParam = strParam & ",1"
                Else
                    strParam = strParam & ",0"
                End If

                MakeSYROZOCommandLine = strParam
            Case MSCC.HTTP_POST
                ' The POST layout puts the key before a get or post token and ends with the
                ' handle. QueryString only decides that token: an empty query gives "get". Its
                ' text is not placed in the command line.
                strParam = "/posthttp,""" & ConvMacro(URL, ",", Chr(1)) & """," & SaveFilename & ",""" & AgentName & """,""" & ConvMacro(RefererURL, ",", Chr(1)) & """," & Key
                If QueryString = "" Then
                    strParam = strParam & ",get"
                Else
                    strParam = strParam & ",post"
                End If
                strParam = strParam & "," & HMHandle
                MakeSYROZOCommandLine = strParam
            Case MSCC.SHOWIMAGE
                ' SHOWIMAGE leaves the agent, referrer, key and flag fields empty, so the handle
                ' stays in the same last position as in the GET layout.
                strParam = "/showimage,""" & ConvMacro(URL, ",", Chr(1)) & """," & SaveFilename & ",,,,," & HMHandle
                MakeSYROZOCommandLine = strParam
            Case Else
                MakeSYROZOCommandLine = ""
        End Select

    End Function

    ''' <summary>置換マクロ\nの処理を行います。</summary>
    ''' <param name="BaseString">置換したい文字列</param>
    ''' <param name="OldString">検索文字列</param>
    ''' <param name="NewString">置換文字列</param>
    ''' <returns>処理後の文字列</returns>
    Private Function ConvMacro(BaseString As String, OldString As String, NewString As String) As String

        ' ConvMacro has two modes. When it maps "\n" (any case) to CRLF, it scans and skips each
        ' "\n" preceded by a backslash. Otherwise it does a plain case-insensitive replace.
        Dim strWork As String
        Dim LngLen As Integer, lngWork02 As Integer
        Dim lngWark01 As Integer, lngWork03 As Integer
        ' In this mode "a\nb" becomes "a" & vbCrLf & "b", while "a\\nb" keeps its "\n" because the
        ' match is preceded by a backslash.
        if lcase(oldstring)= "\n" and newstring = vbcrlf then
            strWork = BaseString
            LngLen = Len(OldString)
            lngWork02 = 1
            Do
                lngWork03 = Instr(lngWork02, strWork, OldString, vbTextCompare)
                ' The loop ends when no match is left or when InStr returns the same position
                ' twice in a row. The second condition stops repeated hits on the same spot.
                If lngWork03 = lngWark01 OrElse lngWork03 = 0 Then
                    Exit Do
                Else
                    lngWark01 = lngWork03
                End If
                ' A skipped, escaped match moves the search start past it. A replaced match leaves
                ' the start unchanged, because the text before the CRLF has not moved.
                If Mid(strWork, lngWork03 - 1, 1) = "\" Then
                    lngWork02 = lngWork03 + LngLen
                Else
                    strWork = Left(strWork, lngWork03 - 1) & NewString & Mid(strWork, lngWork03 + LngLen)
                End If
            Loop
        else
            ' vbTextCompare makes the replace case-insensitive, so replacing "abc" also hits
            ' "ABC". A comma or Chr(1) has no case, so that escaping is not affected.
            strWork = Replace(BaseString, OldString, NewString, 1, , vbTextCompare)
        end if
        ConvMacro = strWork
    End Function

    ''' <summary>URLを解析してプロトコル、ドメイン、ポート番号、パス等を取得します。</summary>
    ''' <param name="URL">処理がされているURL</param>
    ''' <param name="URLInfo">解析結果を格納するURL情報</param>
    ''' <returns>処理できるURLならTrue</returns>
    Private Function CheckURL(URL As String, ByRef URLInfo As URLParam) As Boolean

        ' CheckURL returns True for file URLs and drive paths, and also for HTTP, HTTPS, FTP,
        ' RTSP, MMS and unknown schemes that have a host. For non-file URLs it fills the protocol,
        ' default port, host, credentials, explicit port, path, file name, query and fragment.
        Dim wkURL As Uri = Nothing
        Dim wkVal() As String = Nothing
        Dim strWork As String = ""
        Dim intMCount As Integer = 0

        If URL = "" Then
            msErrorMessage = "URLが指定されていません。"
            CheckURL = False
            Exit Function
        End If

        ' Entity-encoded ampersands copied from HTML are turned back into "&" before any check, so
        ' "a?x=1&amp;y=2" is parsed as "a?x=1&y=2".
        URL = URL.Replace("&amp;", "&")

        ' A bare scheme with no host is rejected here. These return False without setting an error
        ' message.
        Select Case LCase(URL)
            Case "http://", "ftp://", "http:", "ftp:", "https://", "https:", ""
                CheckURL = False
                Exit Function
            Case Else
        End Select

        If "file://" = LCase(Mid(URL, 1, 7)) Then
            URLInfo.Protcol = ACCESS_FILE
            URLInfo.PortNo = 80
            CheckURL = True
            Exit Function
        Else
            If LCase(URL) Like "[a-z]:\*" Then
                URLInfo.Protcol = ACCESS_FILE
                URLInfo.PortNo = 80
                CheckURL = True
                Exit Function
            End If
        End If
        
        intMCount = InStr(1, URL, "//")
        If intMCount = 0 Then
            URL = "http://" & URL
        Else
            strWork = Mid(URL, intMCount + 2)
            ' After "//", text that is exactly a drive root such as "c:\" is also treated as a
            ' file access.
            If LCase(strWork) Like "[a-z]:\" Then
                URLInfo.Protcol = ACCESS_FILE
                URLInfo.PortNo = 80
                CheckURL = True
                Exit Function
            End If
        End If
        On Error Resume Next
        ' If Uri rejects the string, the error is skipped and wkURL stays Nothing, so the method
        ' returns False.
        wkURL = New Uri(URL)
        If wkURL Is Nothing Then
            CheckURL = False
            Exit Function
        End If
        On Error GoTo 0

        ' Each scheme gets its default port. An explicit port in the URL replaces it further down.
        Select Case LCase(wkURL.Scheme)
            Case "http"
                URLInfo.Protcol = ACCESS_HTTP
                URLInfo.PortNo = 80
            Case "https"
                URLInfo.Protcol = ACCESS_HTTPS
                URLInfo.PortNo = 443
            Case "ftp"
                URLInfo.Protcol = ACCESS_FTP
                URLInfo.PortNo = 21
            Case "file"
                URLInfo.Protcol = ACCESS_FILE
                URLInfo.PortNo = 80
                CheckURL = True
                Exit Function
            Case "rtsp"
                URLInfo.Protcol = ACCESS_RTSP
                URLInfo.PortNo = 554
            Case "mms"
                URLInfo.Protcol = ACCESS_MMS
                URLInfo.PortNo = 1755
            Case Else
                URLInfo.Protcol = ACCESS_NONE
                URLInfo.PortNo = 0
        End Select

        ' Parsing continues only with a host. This applies to unknown schemes too, which come back
        ' with ACCESS_NONE and True.
        If wkURL.Host = "" Then
            CheckURL = False
            Exit Function
        Else
            URLInfo.Domain = wkURL.Host
        End If

        ' User name and password are taken only when the user info splits into at least two parts
        ' at a colon. "user" alone leaves both fields empty.
        wkVal = Split(wkURL.UserInfo, ":")

        If wkVal.Length > 1 Then
            URLInfo.UserName = wkVal(0)
            URLInfo.Password = wkVal(1)
        End If

        If wkURL.Port <> -1 Then
            URLInfo.PortNo = wkURL.Port
        End If

        If wkURL.PathAndQuery = "" Then
            URLInfo.RemoteDir = "/"
            CheckURL = True
            Exit Function
        Else
            URLInfo.Fragment = wkURL.Fragment
            URLInfo.Query = wkURL.Query
            URLInfo.RemoteDir = wkURL.AbsolutePath

            If wkURL.AbsolutePath = "" Then
                CheckURL = True
                Exit Function
            End If

            ' A dot anywhere in the path makes the last segment the file name. For example,
            ' "/dir/page.html" gives Filename "page.html" and RemoteDir "/dir", and "/x.htm" gives
            ' "x.htm" and "/".
            intMCount = InStr(1, URLInfo.RemoteDir, ".", vbTextCompare)
            If intMCount <> 0 Then
                intMCount = InStrRev(URLInfo.RemoteDir, "/")
                Select Case intMCount
                    Case 0
                        URLInfo.Filename = URLInfo.RemoteDir
                        URLInfo.RemoteDir = "/"
                    Case 1
                        URLInfo.Filename = Mid(URLInfo.RemoteDir, 2)
                        URLInfo.RemoteDir = "/"
                    Case else
                        URLInfo.Filename = Mid(URLInfo.RemoteDir, intMCount + 1)
                        URLInfo.RemoteDir = Mid(URLInfo.RemoteDir, 1, intMCount - 1)
                End Select
            Else
                ' Without a dot, a path ending in "/" has no file name. Its trailing slash is
                ' dropped and a slash is put in front of what remains.
                If "/" = Right(URLInfo.RemoteDir, 1) Then
                    URLInfo.Filename = ""
                    URLInfo.RemoteDir = "/" & Mid(URLInfo.RemoteDir, 1, Len(URLInfo.RemoteDir) - 1)
                Else
                    intMCount = InStrRev(URLInfo.RemoteDir, "/")
                    If intMCount = 0 Then
                        URLInfo.Filename = URLInfo.RemoteDir
                        URLInfo.RemoteDir = "/"
                    Else
                        URLInfo.Filename = Mid(URLInfo.RemoteDir, intMCount + 1)
                        URLInfo.RemoteDir = Mid(URLInfo.RemoteDir, 1, intMCount - 1)
                    End If
                End If
            End If
        End If

        CheckURL = True
        
    End Function

    ''' <summary>呼び出し元が対応しているアプリケーションかチェックします。</summary>
    ''' <param name="ParentHwnd">チェック対象の秀丸ハンドル</param>
    ''' <returns>対応している呼び出し元ならTrue</returns>
    Private Function CheckCallHwnd(ParentHwnd As Integer) As Boolean

        ' CheckCallHwnd finds the executable name behind the handle with pclsOF and accepts it if,
        ' ignoring case, the name contains either of two accepted file names.
        Dim strMyName As String = ""

        strMyName = pclsOF.GetExeFileName(ParentHwnd)

        If 0 <> InStr(1, LCase(strMyName), "hidemaru.exe") Then
            CheckCallHwnd = True
            Exit Function
        End If

        If 0 <> InStr(1, LCase(strMyName), "turukame.exe") Then
            CheckCallHwnd = True
            Exit Function
        End If

        ' With pbolDebugFlg set, any caller passes, including a handle whose executable name is
        ' not accepted.
        If pbolDebugFlg Then
            CheckCallHwnd = True
            Exit Function
        End If

        CheckCallHwnd = False

    End Function

    ''' <summary>環境設定の値を返します。</summary>
    ''' <param name="EnvType">取得する設定の種類</param>
    ''' <returns>設定値</returns>
    Public Function GetEnvValue(EnvType As Integer) As Object
        ' GetEnvValue reads one setting from the CONF subkey by number. It returns a string, an
        ' integer or a Boolean depending on the case, and -1 for an unknown number.
        Dim strDataFolder As String = ""
        Dim intWork As Integer = 0
        Dim bolWork As Boolean = False
        Dim strWork As String = ""

        'register
        strDataFolder = ""
        intWork = 0
        bolWork = False

        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = REGSUBKEY_CONF
        ' If no DataFolder is stored, the folder defaults to the program's directory under the
        ' user's ApplicationData folder.
        pclsREG.GetValue("DataFolder", "", strDataFolder)
        If strDataFolder = "" Then
            strDataFolder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Hidemaruo\DalreLio"
        End If

        ' The data folder is kept in strWork because strDataFolder is reused below to receive
        ' string settings. strWork is the default for LogDir in case 7.
        strWork = strDataFolder

        Select Case EnvType
            Case 1 'メールアドレス
                ' Each GetValue passes a default as its second argument. For example,
                ' HttpTimeOutTime yields 15 and RSSGetItemCount yields 30 when they are not
                ' stored.
                pclsREG.GetValue("MailAddress", "", strDataFolder)
                GetEnvValue = strDataFolder
            Case 2 'フォルダオプション
                pclsREG.GetValue("FolderViewOpt", 1, intWork)
                GetEnvValue = intWork
            Case 3 'キャッシュオプション
                pclsREG.GetValue("CasheOpt", True, bolWork)
                GetEnvValue = bolWork
            Case 4 'google cache オプション
                pclsREG.GetValue("COpt", False, bolWork)
                GetEnvValue = bolWork
            Case 5 'ログオプション
                pclsREG.GetValue("LogOpt", 0, intWork)
                GetEnvValue = intWork
            Case 6 'エラーログオプション
                pclsREG.GetValue("ErrorLogOpt", 0, intWork)
                GetEnvValue = intWork
            Case 7 'ログディレクトリ
                pclsREG.GetValue("LogDir", strWork, strDataFolder)
                GetEnvValue = strDataFolder
            Case 8
                pclsREG.GetValue("ProxyUserName", "", strDataFolder)
                GetEnvValue = strDataFolder
            Case 9
                pclsREG.GetValue("ProxyHostKey", "", strDataFolder)
                ' ProxyHostKey is stored encoded and is passed through pclsSYS.ConvPassword2 in
                ' DECODE mode before it is returned.
                GetEnvValue = pclsSYS.ConvPassword2(strDataFolder, clsSystem.CPCM.DECODE)
            Case 10
                '常に1を返す
                GetEnvValue = 1
            Case 11
                pclsREG.GetValue("ImgShowOpt", 0, intWork)
                GetEnvValue = intWork
            Case 12
                pclsREG.GetValue("HttpTimeOutTime", 15, intWork)
                GetEnvValue = intWork
            Case 13
                pclsREG.GetValue("SearchSite", 0, intWork)
                GetEnvValue = intWork
            Case 14
                pclsREG.GetValue("SearchSiteOpt", 0, intWork)
                GetEnvValue = intWork
            Case 15
                pclsREG.GetValue("SearchSiteURL", "", strDataFolder)
                GetEnvValue = strDataFolder
            Case 16
                pclsREG.GetValue("SearchSiteCharset", 0, intWork)
                GetEnvValue = intWork
            Case 17
                pclsREG.GetValue("FavType", 0, intWork)
                GetEnvValue = intWork
            Case 18
                pclsREG.GetValue("FavFilePath", "", strDataFolder)
                GetEnvValue = strDataFolder
            Case 19
                pclsREG.GetValue("RSSGetItemCount", 30, intWork)
                GetEnvValue = intWork
            Case 20
                pclsREG.GetValue("RSSItemViewOpt", 0, intWork)
                GetEnvValue = intWork
            Case Else
                ' Any number outside 1 to 20 gives -1.
                GetEnvValue = -1
        End Select

        '処理終了
    End Function

    ''' <summary>与えられたパスワードを暗号化/復号化処理 Base64エンコードを行います。</summary>
    ''' <param name="Password">暗号化/復号化するパスワード</param>
    ''' <param name="ConvMode">処理モード ENCODE=暗号化/DECODE=復号化</param>
    ''' <returns>処理後の文字列</returns>
    Private Function ConvPassword(Password As String, ConvMode As CPCM) As String
        ' ConvPassword swaps the case of ASCII letters and then stores the UTF-16 bytes as Base64.
        ' DECODE reverses this by decoding the Base64 and swapping the case back.
        Dim strSource As String = ""
        Dim strPassword As String = ""
        Dim byteSource As Byte() = Nothing
        Dim intLenAll As Integer = 0
        Dim intMCount As Integer = 0
        Dim strChar As String = ""

        ConvPassword = ""
        strPassword = ""
        intLenAll = 0
        intMCount = 0
        strChar = ""

        strSource = Password

        ' An empty password gives an empty string in both modes, so no Base64 decoding is tried on
        ' empty input.
        If strSource = "" Then
            Exit Function
        End If

        Select Case ConvMode
            Case CPCM.ENCODE
                ' Only A to Z and a to z change case. For example, "aB1" becomes "Ab1", and
                ' non-ASCII characters pass through unchanged.
                intLenAll = Len(Password)
                For intMCount = 1 To intLenAll

                    strChar = Mid(strSource, intMCount, 1)

                    Select Case Asc(strChar)

                        Case 65 To 90
                            strPassword = strPassword & LCase(strChar)

                        Case 97 To 122
                            strPassword = strPassword & UCase(strChar)

                        Case Else
                            strPassword = strPassword & strChar
                    End Select
                Next intMCount

                ' The Unicode encoding gives two bytes per UTF-16 code unit. DECODE must read the
                ' bytes with the same encoding for the round trip to hold.
                byteSource = System.Text.Encoding.Unicode.GetBytes(strPassword)
                strPassword = pclsSYS.Base64Encode(byteSource)

            Case CPCM.DECODE

                byteSource = pclsSYS.Base64Decode(Password)
                strSource = System.Text.Encoding.Unicode.GetString(byteSource)

                intLenAll = Len(strSource)

                For intMCount = 1 To intLenAll
                    strChar = Mid(strSource, intMCount, 1)

                    ' The case swap is its own inverse, so encoding "aB1" and then decoding the
                    ' result returns "aB1".
                    Select Case Asc(strChar)

                        Case 65 To 90
                            strPassword = strPassword & LCase(strChar)

                        Case 97 To 122
                            strPassword = strPassword & UCase(strChar)

                        Case Else
                            strPassword = strPassword & strChar
                    End Select
                Next intMCount

        End Select

        ConvPassword = strPassword

        '処理終了

    End Function

End Class
