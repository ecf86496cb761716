''' <summary>
''' Acts as the program's entry point: Main loads settings from the registry, reads a
''' comma-separated command, and hands it to a download, POST, image preview or share-link handler.
''' GetConf and LoadEnv fill the putConf and pEnvValue settings, which must be in place before any
''' request runs. Main then splits the command and turns each CACHE_DF character back into a comma
''' with ConvMacro. It passes the URL, file name, agent, referrer and key to pclsINET. Most paths
''' either end the process at once or, in GUI mode, enable MainWin.Timer1. Module-level fields carry
''' the paused save-link request, the preview image state and the log file path to the forms and to
''' InfoErrorLog.
''' </summary>
Module basMainCode

    '
    '   API関連
    '
    Public Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)
    Public Declare Function GetForegroundWindow Lib "user32" () As Integer
    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Integer) As Integer
    Public Declare Function ApiSetFocus Lib "user32" Alias "SetFocus" (ByVal hwnd As Integer) As Integer
    Public pclsREG As New clsRegistory
    Public pclsSYS As New clsSystem
    Public pclsFS As New clsFileSystem
    Public pclsCONTROL As New clsControl
    Public pclsOF As New clsOldFunction
    Public pclsINET As New clsWinInet
    Public pclsNETHTTP As New clsNETHTTP

    Public pstrDataFolder As String = ""
    Public pstrCommandLine As String = ""
    Public pbolRunMethodFlg As Boolean = False
    Public pstrRegCommand As String = ""
    Public pstrHMR_TempDir As String = ""
    Public pstrErrorLogFileName As String = ""
    Public HM_HWnd As Integer = 0
    Public pstrURL As String = ""
    Public pstrFileName As String = ""
    Public pstrMyName As String = ""
    Public pintInetHandle As Integer = 0
    Public pbolDebugFlg As Boolean = False

    '
    '   確定値定数宣言
    '
    Public Enum CPCM
        ENCODE = 0              '暗号化を行う
        DECODE = 1              '逆変換
    End Enum

    ''' <summary>
    ''' After the command is split on commas, ConvMacro turns each CACHE_DF character in the URL,
    ''' file name and referrer back into a comma.
    ''' </summary>
    Public Const CACHE_DF As String = Chr(1)
    Public Const CACHE_D As String = Chr(2)
    Public Const CACHE_F As String = Chr(3)
    Public Const REGSUBKEY_BASE As String = "Software\Evdeza\DalreLio"
    Public Const REGSUBKEY_FTP As String = "Software\Evdeza\DalreLio\FTP"
    Public Const REGSUBKEY_HTTP As String = "Software\Evdeza\DalreLio\HTTP"
    Public Const REGSUBKEY_WINSIZE As String = "Software\Evdeza\DalreLio\WinSize"
    Public Const REGSUBKEY_CONF As String = "Software\Evdeza\DalreLio\Config"
    Public Const REGSUBKEY_TEMP As String = "Software\Evdeza\DalreLio\Temp"
    Public Const REGSUBKEY_AUTHORIZATION As String = "Software\Evdeza\DalreLio\Authorization"
    Public Const REGSUBKEY_PROXY As String = "Software\Evdeza\DalreLio\Proxy"

    '
    '   設定関連
    '
    Public putConf As HMEXCONF
    Public pEnvValue As ENV

    '仕様：環境変数構造体
    Public Structure ENV
        Dim MailAddress As String           '仕様：メールアドレス
        Dim CACHE_Flg As Boolean            '仕様：キャッシュをクリアするかどうか（クリアする時にはTRUE）
        Dim CACHEKill_Flg As Boolean        '仕様：キャッシュの部分だけクリアするかどうか
        Dim LogOpt As Short                '仕様：ログ情報出力オプション(0/1)
        Dim ErrorLogOpt As Short           '仕様：エラーログ書き出しオプション
        Dim LogDir As String                '仕様：エラー、一般ログを吐くフォルダ
        Dim ProxyUserName As String         '仕様：プロキシサーバを経由する場合のユーザー名
        Dim ProxyPassword As String         '仕様：プロキシサーバを経由する場合のパスワード
        Dim SeaURLOpt As Short             '仕様：ダウンロード時にエラーになったらURLを再検索するかどうか
        Dim ImgShowOpt As Short            '仕様：画像ファイルを表示するオプション
        Dim HttpTimeOutTime As Integer      '仕様：HTTP接続時にタイムアウトとするタイムアウト時間（秒数）
    End Structure

    '仕様：プロキシ設定構造体
    Public Structure HMEXCONF
        Dim strProxyUserName As String
        Dim strProxyPassword As String
    End Structure

    '秀丸Ｘと連携する、DalreLioがデータ取得を一時停止する時に利用するハンドル
    Public pstrSLWURL As String = ""             '仕様：一時停止されていたURL
    Public pstrSLWRefURL As String = ""          '仕様：一時停止されていたリファラ情報
    Public pstrSLWFileName As String = ""        '仕様：一時停止されていた、保存ファイル名（一時）
    Public pstrSLWAgent As String = ""           '仕様：一時停止されていたエージェント名
    Public pstrSLWExeKey As String = ""          '仕様：一時停止されていた実行キー
    ''' <summary>
    ''' Set together with the other pstrSLW fields only when a /gethttp request carries "1" in
    ''' element 6, just before SaveLinkWin is shown.
    ''' </summary>
    Public pbolSLWSaveLinkFlg As Boolean = False '仕様：一時停止していたプロセスがSAVELINKのリクエストだったか判定
    Public pintHMHwnd As Integer = 0             '仕様：起動した秀丸メールのハンドル

    '画像ファイルのプレビュー関連
    Public pctlImagePanel As PictureBox = Nothing   '仕様：画像イメージをプレビューするためのコントロールの受け子
    ''' <summary>
    ''' Remembered so the next /showimage call can delete the file it previously loaded.
    ''' </summary>
    Public pstrPrevImageFilename As String = ""     '仕様：１個前に画像コントロールに渡されたファイル出力パス

    '団サーバに関連設定
    Public pstrBWResult As String = ""
    ''' <summary>
    ''' Assigning Nothing to an Integer stores 0, and /sdsharelinks treats 0 as no handle and falls
    ''' back to MainWin.Handle.
    ''' </summary>
    Public pintHMMHandle As Integer = Nothing '仕様：団サーバを呼び出す場合の、秀丸起動時のハンドル
    Public pbolWantReload As Boolean = False '仕様：呼び出し時のリロードを行うかどうか
    ''' <summary>
    ''' Under On Error Resume Next a failing statement is skipped, so a missing argument element
    ''' leaves its variable at the value set earlier rather than stopping the run.
    ''' </summary>
    Public Sub Main()

        Dim arrParentArgument() As String
        Dim bolGUIMode As Boolean = False
        Dim bolREGGET As Boolean
        Dim bolSAVELINK As Boolean
        Dim fseCode As System.Text.Encoding
        Dim intHTResponse As Integer
        Dim strUAString As String
        Dim strTempMsgString As String = ""
        arrParentArgument = Nothing

        Dim strSDWork As String
        Dim strDALRELIO As String
        Dim putParentArg As String
        Dim putCaches As String
        Dim putCurrentDir As String

        '秀丸メール一般設定
        Dim strDataStoreFolder As String = ""
        intHTResponse = 0

        'エラー発生時には無視して次の行へ読み込む
        On Error Resume Next
        strDataStoreFolder = ""
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = REGSUBKEY_CONF
        pclsREG.GetValue("DataFolder", "", strDataStoreFolder)

        ' An empty registry value falls back to the ApplicationData folder plus "\Evdeza\DalreLio".
        If strDataStoreFolder = "" Then
            strDataStoreFolder = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Evdeza\DalreLio"
        End If
        pstrDataFolder = strDataStoreFolder

        'カレントドライブ/フォルダの移動
        ChDrive(Microsoft.VisualBasic.Left(My.Application.Info.DirectoryPath, 1))
        My.Computer.FileSystem.CurrentDirectory = My.Application.Info.DirectoryPath

        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER

        'コンフィグ設定を取得
        GetConf()
        ' LoadEnv uses pstrDataFolder as the default log folder, so it must run after
        ' pstrDataFolder is set above.
        LoadEnv()

        '通信前の初期化
        bolGUIMode = False      'GUI動作状態を表すフラグ
        pbolRunMethodFlg = False
        '宣言部終了
        '起動フラグを立てる
        pbolRunMethodFlg = True

        Dim preVI As System.Diagnostics.FileVersionInfo

        ' The file description of dalrelio.dll becomes pstrMyName, which is later used as the
        ' message box title and as the window title searched for in /showimage.
        strDALRELIO = My.Application.Info.DirectoryPath & "\dalrelio.dll"
        If pclsFS.CheckFile(strDALRELIO) Then
            preVI = System.Diagnostics.FileVersionInfo.GetVersionInfo(strDALRELIO)
            If Not (preVI Is Nothing) Then
                pstrMyName = preVI.FileDescription
            End If
        End If
        If pstrMyName = "" Then
            pstrMyName = "Hidemarnet Explorer with FTPS"
        End If

        ' A pending registry command wins over the command line and is cleared once taken, so it
        ' is acted on only once.
        If pstrRegCommand = "" Then
            strTempMsgString = pstrCommandLine
        Else
            strTempMsgString = pstrRegCommand
            pstrRegCommand = ""
        End If

        ' This temp folder is where /posthttp looks for the "<key>.sdf" request body.
        pstrHMR_TempDir = pclsSYS.GetTempPath(True)
        ' Must follow LoadEnv, because InfoErrorLog writes to this path from the next call onward.
        pstrErrorLogFileName = pEnvValue.LogDir & "\DALRELIO.ERR"

        If strTempMsgString = "" Then
            'コマンド呼び出しがなかったので終了
            pbolRunMethodFlg = False
            End
        End If
        Call InfoErrorLog("Call SYROZO:MC:Main(CHECK1)")

        ' The argument list is logged through MaskProxyAuthArg so that proxy credentials in
        ' element 8 are not written to the log.
        Call InfoErrorLog("HNS:MC:Main(" & MaskProxyAuthArg(strTempMsgString) & ")")

        '先頭のコマンドが空文字の場合には、
        '処理は行わないので、抜けてもらう。
        arrParentArgument = Split(strTempMsgString, ",")
        ' For example, ",x" splits into "" and "x", and the empty first element ends the run.
        If "" = arrParentArgument(0) Then
            pbolRunMethodFlg = False
            End
        End If

        '起動元のウィンドウハンドル
        If UBound(arrParentArgument) > 6 Then
            If arrParentArgument(7) <> "" Then
                HM_HWnd = CInt(arrParentArgument(7))
                MainWin.Text = "DALRELIO" & arrParentArgument(7)
                bolGUIMode = True
            Else
                '起動元のハンドルがNullでやってくる処理の場合
                bolGUIMode = True
            End If
        End If
        strUAString = ""
        putParentArg = ""
        strSDWork = ""
        bolSAVELINK = False
        bolREGGET = False
        putCurrentDir = ""
        fseCode = Nothing
        putCaches = ""

        'WantReload初期化
        pbolWantReload = False
        ' /regethttp is rewritten to /gethttp with pbolWantReload set, so both commands share the
        ' branch below.
        If arrParentArgument(0) = "/regethttp" Then
            pbolWantReload = True
            arrParentArgument(0) = "/gethttp"
        End If

        Select Case arrParentArgument(0)       '子プログラムへの呼び出しコマンドを分解
            Case "/gethttp", "/regethttp"
                'http or https
                pstrURL = ConvMacro(arrParentArgument(1), CACHE_DF, ",")
                ' One quote is removed from each end independently, so a quoted value like
                ' "\"a.txt\"" becomes "a.txt".
                If Left(pstrURL, 1) = """" Then
                    pstrURL = Mid(pstrURL, 2)
                End If
                If Right(pstrURL, 1) = """" Then
                    pstrURL = Mid(pstrURL, 1, Len(pstrURL) - 1)
                End If

                pstrFileName = ConvMacro(arrParentArgument(2), CACHE_DF, ",")
                If Left(pstrFileName, 1) = """" Then
                    pstrFileName = Mid(pstrFileName, 2)
                End If
                If Right(pstrFileName, 1) = """" Then
                    pstrFileName = Mid(pstrFileName, 1, Len(pstrFileName) - 1)
                End If
                strUAString = arrParentArgument(3)
                putParentArg = ConvMacro(arrParentArgument(4), CACHE_DF, ",")
                If Mid(putParentArg, 1, 1) = """" Then
                    putParentArg = Mid(putParentArg, 2)
                End If
                If Right(putParentArg, 1) = """" Then
                    putParentArg = Mid(putParentArg, 1, Len(putParentArg) - 1)
                End If
                strSDWork = arrParentArgument(5)
                'ES126:団サーバへのリンク表示時のリファラーについて
                If UBound(arrParentArgument) > 5 Then
                    If arrParentArgument(6) = "1" Then
                        bolSAVELINK = True
                        '秀丸Ｘと連携
                        pstrSLWURL = pstrURL
                        pstrSLWRefURL = putParentArg
                        pstrSLWFileName = pstrFileName
                        pstrSLWAgent = strUAString
                        pstrSLWExeKey = strSDWork
                        pbolSLWSaveLinkFlg = bolSAVELINK
                        ' Length greater than 8 means element 8 exists. In a save-link request it
                        ' may hold "user:password", and both parts must be non-empty to replace
                        ' the proxy credentials GetConf loaded.
                        If arrParentArgument.Length > 8 Then
                            Dim strProxyAuth As String
                            Dim strWork() As String
                            strProxyAuth = arrParentArgument(8)
                            If strProxyAuth <> "" And strProxyAuth.IndexOf(":") <> -1 Then
                                '「ユーザー名：パスワード」が格納されているはず
                                strWork = Split(arrParentArgument(8), ":")

                                If strWork(0) <> "" And strWork(1) <> "" Then
                                    putConf.strProxyUserName = strWork(0)
                                    putConf.strProxyPassword = strWork(1)
                                End If
                            End If
                        End If
                        ' Main returns here without End, leaving SaveLinkWin open.
                        SaveLinkWin.Show()
                        pbolRunMethodFlg = False
                        Exit Sub
                    Else
                        bolSAVELINK = False
                    End If
                Else
                    bolSAVELINK = False
                End If
                ' Outside save-link, element 8 is a flag: any value other than "0" turns bolREGGET
                ' on, and a missing element leaves it off.
                If arrParentArgument.Length > 8 Then
                    If arrParentArgument(8) = "0" Then
                        bolREGGET = False
                    Else
                        bolREGGET = True
                    End If
                Else
                    bolREGGET = False
                End If

                ' In GUI mode the timer is enabled after the download call. Without GUI mode the
                ' process ends once pending window messages are processed.
                If bolGUIMode Then
                    pclsINET.GetHTTPFile(pstrURL, putParentArg, pstrFileName, strUAString, strSDWork, bolSAVELINK, bolREGGET)
                    MainWin.Timer1.Interval = 100
                    MainWin.Timer1.Enabled = True
                Else
                    pclsINET.GetHTTPFile(pstrURL, putParentArg, pstrFileName, strUAString, strSDWork, bolSAVELINK, bolREGGET)
                    Call System.Windows.Forms.Application.DoEvents()
                    pbolRunMethodFlg = False
                    End
                End If

                'カレントドライブ/フォルダの移動
                ChDrive(Microsoft.VisualBasic.Left(My.Application.Info.DirectoryPath, 1))
                ChDir(My.Application.Info.DirectoryPath)
                Call System.Windows.Forms.Application.DoEvents()

                ' With the debug flag set, the process ends even in GUI mode.
                If pbolDebugFlg Then
                    End
                End If

            Case "/posthttp"
                'http or https
                pstrURL = ConvMacro(arrParentArgument(1), CACHE_DF, ",")
                If Mid(pstrURL, 1, 1) = """" Then
                    pstrURL = Mid(pstrURL, 2)
                End If
                If Right(pstrURL, 1) = """" Then
                    pstrURL = Left(pstrURL, Len(pstrURL) - 1)
                End If
                pstrFileName = ConvMacro(arrParentArgument(2), CACHE_DF, ",")
                strUAString = arrParentArgument(3)
                putParentArg = ConvMacro(arrParentArgument(4), CACHE_DF, ",")
                If Mid(putParentArg, 1, 1) = """" Then
                    putParentArg = Mid(putParentArg, 2)
                End If
                If Right(putParentArg, 1) = """" Then
                    putParentArg = Mid(putParentArg, 1, Len(putParentArg) - 1)
                End If
                strSDWork = arrParentArgument(5)
                ' For example, temp folder "C:\T" and key "k1" give "C:\T\k1.sdf".
                putCurrentDir = pstrHMR_TempDir & "\" & strSDWork & ".sdf"

                fseCode = pclsFS.CheckFileCode(putCurrentDir)
                ' If the body file's encoding cannot be detected, code page 932 (Shift_JIS) is
                ' used to read it.
                If fseCode Is Nothing Then fseCode = System.Text.Encoding.GetEncoding(932)
                putCaches = pclsFS.TextFileReadAll(putCurrentDir, fseCode.CodePage)
                ' Strips trailing Chr(0) characters one at a time, so "a=1" followed by two Chr(0)
                ' becomes "a=1". An empty body exits at once because Right returns "".
                Do
                    If Right(putCaches, 1) <> Chr(0) Then
                        Exit Do
                    Else
                        putCaches = Mid(putCaches, 1, Len(putCaches) - 1)
                    End If
                Loop
                'Post or Get
                If UBound(arrParentArgument) > 5 Then
                    ' Only "post" (any case) sends the body with PostHTTPFile. An empty value,
                    ' "get", any other value, or no element 6 appends the body to the URL as a
                    ' query string.
                    Select Case LCase(arrParentArgument(6))
                        Case "", "get" 'ES003 --- GETでデータを再送する
                            If 0 <> InStr(1, pstrURL, "?", vbTextCompare) Then
                                pstrURL = pstrURL & "&" & putCaches
                            Else
                                pstrURL = pstrURL & "?" & putCaches
                            End If
                            If bolGUIMode Then
                                pclsINET.GetHTTPFile(pstrURL, putParentArg, pstrFileName, strUAString, strSDWork, bolSAVELINK, bolREGGET)
                                MainWin.Timer1.Interval = 100
                                MainWin.Timer1.Enabled = True
                            Else
                                pclsINET.GetHTTPFile(pstrURL, putParentArg, pstrFileName, strUAString, strSDWork, bolSAVELINK, bolREGGET)
                                Call System.Windows.Forms.Application.DoEvents()
                                pbolRunMethodFlg = False
                                End

                            End If
                        Case "post"
                            If bolGUIMode Then
                                pclsINET.PostHTTPFile(pstrURL, putParentArg, putCaches, pstrFileName, strUAString, strSDWork)
                                MainWin.Timer1.Interval = 100
                                MainWin.Timer1.Enabled = True
                            Else
                                pclsINET.PostHTTPFile(pstrURL, putParentArg, putCaches, pstrFileName, strUAString, strSDWork)
                                Call System.Windows.Forms.Application.DoEvents()
                                pbolRunMethodFlg = False
                                End
                            End If
                        Case Else
                            If 0 <> InStr(1, pstrURL, "?", vbTextCompare) Then
                                pstrURL = pstrURL & "&" & putCaches
                            Else
                                pstrURL = pstrURL & "?" & putCaches
                            End If
                            If bolGUIMode Then
                                pclsINET.GetHTTPFile(pstrURL, putParentArg, pstrFileName, strUAString, strSDWork, bolSAVELINK, bolREGGET)
                                MainWin.Timer1.Interval = 100
                                MainWin.Timer1.Enabled = True
                            Else
                                pclsINET.GetHTTPFile(pstrURL, putParentArg, pstrFileName, strUAString, strSDWork, bolSAVELINK, bolREGGET)
                                Call System.Windows.Forms.Application.DoEvents()
                                pbolRunMethodFlg = False
                                End
                            End If
                    End Select
                Else
                    If 0 <> InStr(1, pstrURL, "?", vbTextCompare) Then
                        pstrURL = pstrURL & "&" & putCaches
                    Else
                        pstrURL = pstrURL & "?" & putCaches
                    End If
                    If bolGUIMode Then
                        pclsINET.GetHTTPFile(pstrURL, putParentArg, pstrFileName, strUAString, strSDWork, bolSAVELINK, bolREGGET)
                        MainWin.Timer1.Interval = 100
                        MainWin.Timer1.Enabled = True
                    Else
                        pclsINET.GetHTTPFile(pstrURL, putParentArg, pstrFileName, strUAString, strSDWork, bolSAVELINK, bolREGGET)
                        Call System.Windows.Forms.Application.DoEvents()
                        pbolRunMethodFlg = False
                        End
                    End If
                End If

                'カレントドライブ/フォルダの移動
                ChDrive(Microsoft.VisualBasic.Left(My.Application.Info.DirectoryPath, 1))
                ChDir(My.Application.Info.DirectoryPath)
                Call System.Windows.Forms.Application.DoEvents()

                If pbolDebugFlg Then
                    End
                End If

            Case "/showimage"
                ' The run ends unless the URL is non-empty and starts with "http" in any case, and
                ' the target file name is non-empty and already exists.
                If "" = arrParentArgument(1) Then
                    pbolRunMethodFlg = False
                    End
                End If

                'http or https
                pstrURL = ConvMacro(arrParentArgument(1), CACHE_DF, ",")
                If Left(pstrURL, 1) = """" Then
                    pstrURL = Mid(pstrURL, 2)
                End If
                If Right(pstrURL, 1) = """" Then
                    pstrURL = Mid(pstrURL, 1, Len(pstrURL) - 1)
                End If
                If "http" <> LCase(Mid(pstrURL, 1, 4)) Then
                    pbolRunMethodFlg = False
                    End
                End If
                '保存先ファイル名
                If arrParentArgument(2) = "" Then
                    pbolRunMethodFlg = False
                    End
                End If

                pstrFileName = ConvMacro(arrParentArgument(2), CACHE_DF, ",")
                If pclsFS.CheckFile(pstrFileName) = False Then
                    pbolRunMethodFlg = False
                    End
                End If

                ' Element 7 is expected to hold the calling window's handle here.
                pintHMHwnd = CInt(arrParentArgument(7))
                ' A nonzero result from IsOpenWindow for pstrMyName reuses the existing preview
                ' panel; otherwise ImageViewWin is shown.
                If 0 <> pclsSYS.IsOpenWindow("", pstrMyName, "") Then
                    If Not (pctlImagePanel Is Nothing) Then
                        ' The old image is disposed before its file is deleted, because
                        ' Image.FromFile keeps the file locked until the image is disposed.
                        Dim imgPrev As Image = pctlImagePanel.Image
                        pctlImagePanel.Image = Nothing
                        If Not (imgPrev Is Nothing) Then imgPrev.Dispose()
                        If pclsFS.CheckFile(pstrPrevImageFilename) Then
                            ' Attributes are reset to normal first so the delete is not blocked by
                            ' a read-only attribute.
                            Call SetAttr(pstrPrevImageFilename, vbNormal)
                            Call pclsFS.DeleteFile(pstrPrevImageFilename, clsFileSystem.FILEDELETEMODE.NoMessage)
                        End If
                        pctlImagePanel.Image = Nothing
                        pctlImagePanel.Image = Image.FromFile(pstrFileName)
                        pstrPrevImageFilename = pstrFileName
                    End If
                Else
                    Call ImageViewWin.Show()
                    ImageViewWin.Visible = False
                    ImageViewWin.Visible = True
                End If

                Call ImageViewWin.Activate()
                If ImageViewWin.WindowState = FormWindowState.Minimized Then
                    ImageViewWin.WindowState = FormWindowState.Normal
                End If
                If bolGUIMode Then
                    MainWin.Timer1.Interval = 100
                End If
                'カレントドライブ/フォルダの移動

                ChDrive(Microsoft.VisualBasic.Left(My.Application.Info.DirectoryPath, 1))
                ChDir(My.Application.Info.DirectoryPath)
                pbolRunMethodFlg = False
                ' The timer is enabled here whether or not GUI mode is on, and Main returns
                ' without End.
                MainWin.Timer1.Interval = 100
                MainWin.Timer1.Enabled = True
                Exit Sub
            Case "/sdsharelinks"
                Dim strError As String
                Dim ShareObj As Object
                Dim strResult As String
                strError = ""
                If arrParentArgument.Length > 1 Then
                    ' Element 1 is the handle passed to the share-link dialog. When it is absent
                    ' or 0, MainWin's own handle is used instead.
                    pintHMMHandle = CInt(arrParentArgument(1))
                End If
                If 0 = pintHMMHandle Then
                    pintHMMHandle = MainWin.Handle
                End If
                If 0 <> pintHMMHandle Then
                    ' The object is late-bound, so Capability and ShowSDLinkDlg are resolved only
                    ' at run time.
                    ShareObj = CreateObject("dalrelio.maincls", "")
                    If Not (ShareObj Is Nothing) Then
                        ' The dialog is shown only when the 4 bit of Capability is set; otherwise
                        ' an error message is shown.
                        If (ShareObj.Capability And 4) Then
                            strResult = ShareObj.ShowSDLinkDlg(pintHMMHandle)
                        Else
                            strError &= pstrMyName & "のバージョンが古いため、ご利用できません。" & vbNewLine
                            strError &= pstrMyName & "のVer3.00以上のバージョンが必要です。"
                            MsgBox(strError, MsgBoxStyle.Critical, pstrMyName)
                        End If
                    Else
                        strError &= pstrMyName & "が正常に動作しませんでした。" & vbNewLine
                        strError &= pstrMyName & "の再インストールをお試しください。"
                        MsgBox(strError, MsgBoxStyle.Critical, pstrMyName)
                    End If
                Else
                    strError = pstrMyName & "では対応されていない呼び出しです。"
                    MsgBox(strError, MsgBoxStyle.Critical, pstrMyName)
                End If
                End
            Case Else
                End
        End Select

        pbolRunMethodFlg = False

    End Sub

    ''' <summary>
    ''' Loads the proxy user name and stored password from the Config key into putConf. Main calls
    ''' this before parsing arguments, so a save-link request's element 8 can still override both
    ''' values.
    ''' </summary>
    Public Sub GetConf()

        Dim errString As String = ""
        On Error Resume Next
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = REGSUBKEY_CONF
        pclsREG.GetValue("ProxyUserName", "", putConf.strProxyUserName)
        pclsREG.GetValue("ProxyHostKey", "", putConf.strProxyPassword)
        ' The registry holds the password in encoded form, and pclsSYS.ConvPassword2 decodes it.
        putConf.strProxyPassword = pclsSYS.ConvPassword2(putConf.strProxyPassword, clsSystem.CPCM.DECODE)

    End Sub
    ''' <summary>
    ''' Swaps the case of ASCII letters and base64-encodes the code page 932 bytes for ENCODE.
    ''' DECODE base64-decodes the input and swaps the letter case back. Because a case swap is its
    ''' own inverse, both directions share the same loop, and an empty input returns "" in either
    ''' mode.
    ''' </summary>
    Public Function ConvPassword(ByVal Password As String, ByVal ConvMode As CPCM) As String
        '
        ' ConvMode の値に応じて、パスワード暗号化・逆変換する
        ' （ENCODE の時だけ暗号化を行う）
        '

        Dim utfArray() As Byte                  'データコンバート用
        Dim passTmp As String = ""              '暗号化処理ルーチン用のパスワード値
        Dim worksLen As Integer = 0             'パスワードの全文字数
        Dim seekNo As Integer = 0               'パスワードの取り出し位置カウンタ
        Dim worksChar As String = ""            'パスワードワーク１文字（大文字小文字変換用ワークエリア）
        Dim workConvert As String = ""          '出力ワークエリア

        passTmp = Password
        If "" = passTmp Then
            Return ""
        End If

        Select Case ConvMode

            Case CPCM.ENCODE

                worksLen = Len(Password)
                For seekNo = 1 To worksLen
                    'これは 秀丸マクロ の呪文『#code2 = (#code1 ^ 0x20);』
                    worksChar = Mid(passTmp, seekNo, 1)
                    ' Only A-Z and a-z change case. For example, "Ab1" becomes "aB1" before its
                    ' bytes are base64-encoded, and digits and other characters pass through
                    ' unchanged.
                    Select Case Asc(worksChar)
                        '65～90 (A～Z) --> 97～122(a～z)
                        'ES047 --- 大小変換再び復活
                        Case 65 To 90
                            workConvert = workConvert & LCase(worksChar)
                        Case 97 To 122
                            workConvert = workConvert & UCase(worksChar)
                        Case Else
                            workConvert = workConvert & worksChar
                    End Select
                Next
                utfArray = System.Text.Encoding.GetEncoding(932).GetBytes(workConvert)
                workConvert = pclsSYS.Base64Encode(utfArray)

            Case CPCM.DECODE
                ' Reverses ENCODE: the base64 text is turned back into bytes, read as code page
                ' 932, and then case-swapped.
                utfArray = pclsSYS.Base64Decode(Password)
                passTmp = System.Text.Encoding.GetEncoding(932).GetString(utfArray)
                worksLen = Len(passTmp)
                For seekNo = 1 To worksLen
                    'これは 秀丸マクロ の呪文『#code2 = (#code1 ^ 0x20);』
                    worksChar = Mid(passTmp, seekNo, 1)
                    Select Case Asc(worksChar)
                        '65～90 (A～Z) --> 97～122(a～z)
                        'ES047 --- 大小変換再び復活
                        Case 65 To 90
                            workConvert = workConvert & LCase(worksChar)
                        Case 97 To 122
                            workConvert = workConvert & UCase(worksChar)
                        Case Else
                            workConvert = workConvert & worksChar
                    End Select
                Next
        End Select

        Return workConvert

    End Function

    ''' <summary>
    ''' Fills pEnvValue from the Config registry key, using the second argument of each GetValue
    ''' call as the default. Errors are skipped, so a value that cannot be read keeps its previous
    ''' contents.
    ''' </summary>
    Public Function LoadEnv()
        '
        '   class部分より、外出しされたため、ここへ設定
        '   2011/06/13 ES128
        '
        '
        '   環境変数を設定
        '
        On Error Resume Next
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = REGSUBKEY_CONF
        pclsREG.GetValue("MailAddress", "", pEnvValue.MailAddress)
        ' The defaults are: cache clearing on, partial cache clearing off, SeaURLOpt 1, ImgShowOpt
        ' 0 and a 15-second HTTP timeout.
        pclsREG.GetValue("CasheOpt", True, pEnvValue.CACHE_Flg)
        pclsREG.GetValue("COpt", False, pEnvValue.CACHEKill_Flg)

        ''   2009/09/24
        ''   値をBASE64式へ

        pclsREG.GetValue("ProxyUserName", "", pEnvValue.ProxyUserName)
        pclsREG.GetValue("ProxyHostKey", "", pEnvValue.ProxyPassword)
        ' Like GetConf, the stored password is decoded with pclsSYS.ConvPassword2 before use.
        pEnvValue.ProxyPassword = pclsSYS.ConvPassword2(pEnvValue.ProxyPassword, clsSystem.CPCM.DECODE)
        pclsREG.GetValue("SeaURLOpt", 1, pEnvValue.SeaURLOpt)

        pclsREG.GetValue("ImgShowOpt", 0, pEnvValue.ImgShowOpt)

        'ES132:HTTP接続時にタイムアウトするタイムアウト秒数を調整
        pclsREG.GetValue("HttpTimeOutTime", 15, pEnvValue.HttpTimeOutTime)

        'ES141:デバッグ・エラーログファイル出力設定
        pclsREG.GetValue("LogOpt", 0, pEnvValue.LogOpt)
        pclsREG.GetValue("ErrorLogOpt", 0, pEnvValue.ErrorLogOpt)

        ' The log folder defaults to pstrDataFolder, and Main builds pstrErrorLogFileName from it
        ' as LogDir & "\DALRELIO.ERR".
        pclsREG.GetValue("LogDir", pstrDataFolder, pEnvValue.LogDir)

    End Function

    ''' <summary>
    ''' Replaces every occurrence of OldString in BaseString with NewString. Main uses it to turn
    ''' CACHE_DF back into commas.
    ''' </summary>
    Public Function ConvMacro(ByVal BaseString As String, ByVal OldString As String, ByVal NewString As String) As String

        ConvMacro = Replace(BaseString, OldString, NewString)

        Exit Function

    End Function

    ''' <summary>
    ''' For a save-link command (/gethttp or /regethttp with "1" in element 6) that has element 8,
    ''' element 8 is replaced by "*". For example, "/gethttp,u,f,a,r,k,1,123,me:pw" is logged as
    ''' "/gethttp,u,f,a,r,k,1,123,*".
    ''' </summary>
    Private Function MaskProxyAuthArg(ByVal strArg As String) As String
        Dim arrWork() As String = Split(strArg, ",")
        If arrWork.Length > 8 AndAlso (arrWork(0) = "/gethttp" Or arrWork(0) = "/regethttp") AndAlso arrWork(6) = "1" Then
            arrWork(8) = "*"
        End If
        Return Join(arrWork, ",")
    End Function

    ''' <summary>
    ''' Appends a timestamped line in UTF-8 to pstrErrorLogFileName. When a write fails, the line is
    ''' kept in memory and written first on the next successful call, so messages are delayed rather
    ''' than dropped.
    ''' </summary>
    Public Sub InfoErrorLog(ByVal Message As String)

        ' Static, so lines that failed to write persist between calls until a later call flushes
        ' them.
        Static gInfoErrorLogCache As String
        Dim putLogString As String
        Dim putWork As String

        On Error GoTo er0

        putLogString = pstrErrorLogFileName
        putWork = ""
        ' Once the file exceeds this size it is deleted and restarted with a "DELETE LOG" line,
        ' before any cached or new lines are written.
        If 1048756 < CInt(pclsFS.GetFileInfo(putLogString, clsFileSystem.GFIII.Length)) Then
            Call pclsFS.DeleteFile(putLogString, clsFileSystem.FILEDELETEMODE.NoMessage)
            putWork = Format(Now, "yyyy/MM/dd HH:mm:ss") & " DELETE LOG" & vbNewLine
            Call pclsFS.TextFileWrite(putLogString, putWork, True, clsFileSystem.FILEENCODETYPE.UTF8)
        End If
        If "" <> gInfoErrorLogCache Then
            Call pclsFS.TextFileWrite(putLogString, gInfoErrorLogCache, True, clsFileSystem.FILEENCODETYPE.UTF8)
            gInfoErrorLogCache = ""
        End If
        putWork = Format(Now, "yyyy/MM/dd HH:mm:ss") & " " & Message & vbNewLine
        Call pclsFS.TextFileWrite(putLogString, putWork, True, clsFileSystem.FILEENCODETYPE.UTF8)
        Exit Sub
' Any failure above lands here, and the message is added to the cache with its original timestamp.
er0:
        gInfoErrorLogCache = gInfoErrorLogCache & Format(Now, "yyyy/MM/dd HH:mm:ss") & " " & Message & vbNewLine
        Exit Sub

    End Sub

End Module
