' Shows a message dialog that wraps its text, can open the Dropbox authorization page, show help
' or close. On Load it scales its width from ScaleLabel, copies the context window's topmost
' style, and calls pclsHM.SetDialogShowMode. It then lays out the label and three buttons and
' centres itself. On closing it restores the parent through the local SetDialogShowMode when the
' stored mode is 1. IsOpenDropBoxSite polls process window titles for the Dropbox authorization
' pages, and the Close button stops that wait through the shared close flag. OpenURL and
' GetDefaultBrowserPath start a URL with the browser registered for https.
Imports Microsoft.Win32
Imports System.Security

Public Class frmDropBoxWin

    Public Message As String = ""                               'メッセージ
    Public AuthorizeURL As String = ""                          '認可用 URL
    Public AppTitle As String = ""                              'アプリケーション名
    ''' <summary>
    ''' Owner window used by ShowCenter for positioning and by FormClosing to restore the parent; 0
    ''' means none.
    ''' </summary>
    Public ParentWindowHandle As Int32 = 0                      '自分の親にあたるウィンドウのハンドル
    Public HelpFilePath As String = ""
    Public HelpContent As String = ""
    Public DebugFlg As Boolean = False

    ''' <summary>
    ''' Set by the Close button and read on every pass of IsOpenDropBoxSite, so closing the dialog
    ''' ends that polling loop.
    ''' </summary>
    Private mbolCloseFlg As Boolean = False                     '終了フラグ
    ''' <summary>
    ''' Holds the result of the show-mode call made in Load; -1 until then, and only the value 1
    ''' makes FormClosing restore the parent.
    ''' </summary>
    Private mintParentWindowMode As Int32 = -1                  '親のウインドウモード（-1=不明）

    '追加処理
    Private Const GWL_EXSTYLE As Int32 = -20
    Private Const WS_EX_TOPMOST As Long = &H8
    Private Const GWL_HWNDPARENT As Short = -8
    Private mproX As System.Diagnostics.Process = Nothing

    '座標構造体（GetWindowRect 内で利用）
    Public Structure RECT
        Public Left As Int32
        Public Top As Int32
        Public Right As Int32
        Public Bottom As Int32
    End Structure

    ''' <summary>
    ''' ShellEx 時に使うウィンドウ状態
    ''' </summary>
    Private Enum SHEX As Int32
        shexWSNormal = 0                'ShellEx 時に使うウィンドウ状態：通常ウィンドウで実行
        shexWSHidden                    'ShellEx 時に使うウィンドウ状態：ウィンドウは非表示にする
        shexWSMinimized                 'ShellEx 時に使うウィンドウ状態：最小化ウィンドウで実行
        shexWSMaximized                 'ShellEx 時に使うウィンドウ状態：最大化ウィンドウで実行
    End Enum

    ''' <summary>
    ''' Used by the polling loop in IsOpenDropBoxSite to wait 100 ms between scans of the process
    ''' list.
    ''' </summary>
    Private Declare Sub Sleep Lib "kernel32" Alias "Sleep" (ByVal dwMilliseconds As Integer)
    Private Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As Int32, ByVal nIndex As Int32) As Int32
    Private Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Int32, ByVal nIndex As Int32, ByVal dwNewLong As Int32) As Int32
    Private Declare Function GetParent Lib "user32" Alias "GetParent" (ByVal hwnd As Int32) As Int32
    Private Declare Function IsWindowEnabled Lib "user32" Alias "IsWindowEnabled" (ByVal hwnd As Int32) As Int32
    Private Declare Function EnableWindow Lib "user32" Alias "EnableWindow" (ByVal hwnd As Int32, ByVal fEnable As Int32) As Int32
    Private Declare Function GetWindowRect Lib "user32" Alias "GetWindowRect" (ByVal hwnd As Int32, ByRef lpRect As RECT) As Int32


    Private Sub frmDropBoxWin_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Any value other than 1, including the reset value -1, leaves the parent window as it is
        ' on close.
        If mintParentWindowMode = 1 Then
            SetDialogShowMode(ParentWindowHandle, Me.Handle, False)
        End If
    End Sub

    Private Sub frmDropBoxWin_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim strWork As String = ""

        ' Derives the scale factor from a label designed 60 wide: a ScaleLabel 75 wide gives 1.25,
        ' so the form later becomes 500 wide.
        If ScaleLabel.Width <> 60 Then
            'サイズ変更パラメータをセットする
            pclsCONTROL.SIZEPARAM = ScaleLabel.Width / 60
        End If

        '最前面ウィンドウ設定を行う
        If IsTopMost(HM_HWnd) Then
            '自分の親が TopMost window style ならば，自分も TopMost にする
            Me.TopMost = True
        End If

        ' Reset before the call so that a failure inside it leaves the mode at -1 and FormClosing
        ' skips the restore.
        mintParentWindowMode = -1

        '＜＜大優先度変更処理＞＞
        '親子関係に基づく描画優先度設定処理を行う
        mintParentWindowMode = pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle, True)
        '＜＜大優先度変更処理終了＞＞

        'いつのサイズでも 400 で表示する
        Me.Width = 400 * pclsCONTROL.SIZEPARAM
        RegistKey.Text = "Dropbox の登録ページを開く(&O)"
        CloseKey.Text = "閉じる(&C)"
        HelpKey.Text = "ヘルプ(&H)"

        RegistKey.Height = 23
        CloseKey.Height = 23
        HelpKey.Height = 23

        'LabelControl を使って幅を求める
        DLabel.Text = RegistKey.Text
        ' DLabel serves as a text measurer: the register button gets the caption's width plus 12
        ' of padding, but never less than the 88 used by the other two buttons.
        If DLabel.Width > 88 Then
            RegistKey.Width = DLabel.Width + 12
        Else
            RegistKey.Width = 88
        End If
        CloseKey.Width = 88
        HelpKey.Width = 88

        ' The label spans the client width minus a 12 margin on each side, and that width is the
        ' wrap limit used below.
        InfoLabel.SetBounds(12, 12, Me.ClientRectangle.Width - 24, InfoLabel.Height)

        '文が長すぎる場合は折り返す
        If Message <> "" Then
            'リサイズ中にウィンドウサイズを越える文字列がある場合は改行する
            DLabel.Text = ""
            ' Grows a prefix one character at a time; when it becomes wider than InfoLabel, the
            ' prefix minus its last character plus a line break goes to strWork, and the rest of
            ' the text starts again. For example, if 30 characters fit, characters 1–30 form a
            ' line and checking restarts from character 31.
            Dim i As Int32 = 1
            Dim strLine As String = Message
            Dim Ln As Int32 = strLine.Length
            ' Ln stays the original length; because i is reset on each break, the loop can run
            ' past the end of the shortened strLine, where Mid returns the whole remainder.
            For i = 1 To Ln
                'リサイズチェック
                DLabel.Text = Mid(strLine, 1, i)
                If DLabel.Width > InfoLabel.Width Then
                    'リサイズ時に文字列がデフォルトのコントロールのサイズを越える場合，その部分で改行コードを挿入する
                    strWork = strWork & Mid(strLine, 1, i - 1) & vbNewLine
                    strLine = Mid(strLine, i)
                    i = 1
                End If
            Next i
            ' Appends the last unbroken piece; when Message is empty, strWork stays empty and the
            ' label is blank.
            strWork = strWork & strLine
        End If

        InfoLabel.Text = strWork
        DLabel.Text = InfoLabel.Text
        ' Measures the wrapped text with DLabel so InfoLabel becomes just tall enough for all its
        ' lines.
        InfoLabel.Height = DLabel.Height
        ' Help sits against the right edge with a 12 margin, Close 6 to its left, and Register at
        ' the left margin, all on one row 12 below the label.
        HelpKey.SetBounds(Me.ClientRectangle.Width - (HelpKey.Width + 12), InfoLabel.Top + InfoLabel.Height + 12, HelpKey.Width, HelpKey.Height)
        CloseKey.SetBounds(HelpKey.Left - (CloseKey.Width + 6), HelpKey.Top, CloseKey.Width, CloseKey.Height)
        RegistKey.SetBounds(12, CloseKey.Top, RegistKey.Width, RegistKey.Height)

        ' Shrinks or grows the client height so it ends 12 below the button row.
        Me.ClientSize = New Size(Me.ClientRectangle.Width, RegistKey.Top + RegistKey.Height + 12)

        '認可用 URL の設定がない場合は登録用ボタンを押下不能にする
        If AuthorizeURL = "" Then
            RegistKey.Enabled = False
        Else
            RegistKey.Enabled = True
        End If

        ' Help is disabled when no path is given or the file does not exist; otherwise the
        ' designer's enabled state is kept.
        If HelpFilePath = "" Then
            HelpKey.Enabled = False
        ElseIf My.Computer.FileSystem.FileExists(HelpFilePath) = False Then
            HelpKey.Enabled = False
        End If

        BTimer.Enabled = False

        'フォームを中央に表示する
        pclsHM.ShowCenter(Me)


    End Sub


    ''' <summary>
    ''' フォームを親ウィンドウの中央に表示します
    ''' GetWindowRect APIを使用して親ウィンドウの位置を求める
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ShowCenter() As Boolean
        ' Example: parent at Left 100, Top 50, Right 1100, Bottom 650 on a 1920×1080 screen gives
        ' w 1000 and h 600; a 400×150 form goes to x 400, y 200. The vertical offset uses a third,
        ' so the form sits above centre.
        Dim rect As RECT
        Dim x As Int32 = 0
        Dim y As Int32 = 0
        Dim w As Int32 = 0
        Dim h As Int32 = 0

        On Error Resume Next

        '親ウィンドウが存在しない場合は処理を終了して，呼び出し元でいつもの計算を行う
        If ParentWindowHandle = 0 Then
            Return False
        End If

        GetWindowRect(ParentWindowHandle, rect)

        x = rect.Left
        y = rect.Top
        w = rect.Right - rect.Left
        ' Width is capped at three quarters of the primary screen and raised to at least 400;
        ' height is capped the same way and raised to at least 266.
        If w > Screen.PrimaryScreen.Bounds.Width * 3 \ 4 Then
            w = (Screen.PrimaryScreen.Bounds.Width * 3 \ 4)
        End If
        If w < 400 Then
            w = 400
        End If

        h = rect.Bottom - rect.Top
        If h > Screen.PrimaryScreen.Bounds.Height * 3 \ 4 Then
            h = (Screen.PrimaryScreen.Bounds.Height * 3 \ 4)
        End If
        If h < (133 * 2) Then
            h = (133 * 2)
        End If
        Me.SetBounds(((w - Me.Width) \ 2) + x, ((h - Me.Height) \ 3) + y, Me.Width, Me.Height)

        Return True
    End Function

    '＜＜関数の概要説明＞＞
    '    関数名：SetDialogShowMode
    '    機能：親子関係に基づくダイアログ表示・優先度の設定処理
    '　　　　　一番親のウィンドウを見つけ出し，自分の親にセットする
    '             子供を表示する場合に親のウィンドウを表示不能にする
    '       　    子供を閉じる場合に，子供を表示する前に表示不能にした親を表示可能にする
    '    入力：第一がコンテキストウィンドウのハンドル（Accessの場合：hmhwndを使用）
    '    　　　第二が自分自身のウィンドウハンドル
    '    　　　第三が表示・非表示を設定する値（True＝表示（優先度を上げる）　False＝非表示（優先度を下げる））
    '　　　　　（注意）処理を実行する場合に，必ず Trueを，また処理が終了する場合に，必ず Falseで実行する
    '　　戻り値：子供を表示する場合は親画面のモードを（親画面が無効の場合は-1を），
    '　　　　　　それ以外の場合は0を返す
    '　　備考：（必ず実行する関数ではありません）

    Private Function SetDialogShowMode(ParentHandle As Int32, DialogHandle As Int32, SetMode As Boolean) As Int32
        Dim IsEnableFlg As Int32 = 0
        Dim MainFlg As Int32 = 0

        If DebugFlg = True Then
            Exit Function
        End If
        '親のウィンドウの状態を検索する
        Do
            '一番上の親のウィンドウのハンドルを検索する
            MainFlg = GetParent(CInt(ParentHandle))
            '一番上の親のウィンドウがあれば，そのハンドルを設定する
            If MainFlg Then
                ParentHandle = CInt(MainFlg)
            Else
                '親のウィンドウがなければ，そのウィンドウを操作対象にする
                Exit Do
            End If
        Loop

        '親ウィンドウの状態を取得する
        IsEnableFlg = IsWindowEnabled(CInt(ParentHandle))

        ' Showing makes the ancestor the dialog's owner through GWL_HWNDPARENT and disables it
        ' only if it was enabled. That call returns the enabled value; an already disabled
        ' ancestor yields -1 and stays disabled.
        If SetMode Then
            If IsEnableFlg Then
                '親ウィンドウが実行可能な状態である場合

                If DialogHandle Then
                    '自分の親ウィンドウを確実に関連づける
                    SetWindowLong(CInt(DialogHandle), GWL_HWNDPARENT, ParentHandle)
                End If

                '親ウィンドウの状態を Disable にする
                EnableWindow(CInt(ParentHandle), 0)
                SetDialogShowMode = IsEnableFlg
            Else
                '親ウィンドウが実行不能な状態である場合

                If DialogHandle Then
                    '自分の親ウィンドウを確実に関連づける
                    SetWindowLong(CInt(DialogHandle), GWL_HWNDPARENT, ParentHandle)
                End If

                '親ウィンドウの状態が無効なので，何もしない
                SetDialogShowMode = -1
            End If
        Else
            ' Hiding re-enables the ancestor only if it is currently disabled and returns 0.
            If IsEnableFlg = 0 Then
                '親ウィンドウの状態を Enable に戻す
                EnableWindow(CInt(ParentHandle), 1)
            End If
        End If
    End Function

    Private Function IsTopMost(ParentHwnd As Int32) As Boolean

        ' Masks the extended style with WS_EX_TOPMOST (&H8); any nonzero result means the window
        ' is topmost.
        If (GetWindowLong(ParentHwnd, GWL_EXSTYLE) And WS_EX_TOPMOST) <> 0 Then
            IsTopMost = True
        Else
            IsTopMost = False
        End If
    End Function

    Private Sub CloseKey_Click(sender As Object, e As EventArgs) Handles CloseKey.Click

        mbolCloseFlg = True

        Me.Close()
    End Sub

    Private Sub RegistKey_Click(sender As Object, e As EventArgs) Handles RegistKey.Click
        ' The button is enabled only when AuthorizeURL is non-empty, so an empty URL never reaches
        ' this call.
        pclsSYS.ShellEx(AuthorizeURL, "", clsSystem.SHEX.shexWSNormal, False, 0)

    End Sub

    ''' <summary>
    ''' すでにログイン済みになっているかどうか
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsOpenDropBoxSite(ByRef APro As System.Diagnostics.Process) As Boolean
        ' Res records the last page found: 1 for a login title, 2 for request authentication, 3
        ' for authentication complete. Only 3 makes the function return True and hands the
        ' matching process back through APro.
        Dim Res As Int32 = 0
        Dim Flg As Boolean = False
        ' Each pass sleeps 100 ms, so 1000 passes without a match is roughly 100 seconds. Login
        ' and request pages reset the counter, so the wait has no limit while the browser keeps
        ' showing them.
        Dim EndTime As Int32 = 1000
        Dim cnt As Int32 = 0
        Do
            For Each ClP As System.Diagnostics.Process In System.Diagnostics.Process.GetProcesses()
                If mbolCloseFlg Then
                    Flg = True
                    Exit For
                Else
                    If -1 <> ClP.MainWindowTitle.IndexOf("Dropbox") Then
                        'Dropbox のログインが終わっているかを確認する
                        If -1 <> ClP.MainWindowTitle.IndexOf("ログイン") Then
                            cnt = 0
                            Res = 1
                            Exit For
                        End If
                        If -1 <> ClP.MainWindowTitle.IndexOf("リクエスト認証") Then
                            cnt = 0
                            Res = 2
                            Exit For
                        End If
                        If -1 <> ClP.MainWindowTitle.IndexOf("リクエストの認証完了") Then
                            cnt = 0
                            APro = ClP
                            Res = 3
                            Flg = True
                            Exit For
                        End If
                    End If
                End If

            Next
            If Flg Then Exit Do
            cnt += 1
            If cnt = EndTime Then
                Exit Do
            End If
            ' DoEvents keeps the dialog responsive during the loop, which is what lets the Close
            ' button set mbolCloseFlg and end it.
            Application.DoEvents()
            Sleep(100)
        Loop

        If Res = 3 Then
            Return True
        Else
            Return False
        End If

    End Function

    Private Function OpenURL(URL As String) As Process

        Dim Pro As System.Diagnostics.Process = New System.Diagnostics.Process
        ' With no browser path found, the URL itself becomes the file name so the shell opens it
        ' with its associated handler.
        Dim PathName As String = GetDefaultBrowserPath()



        With Pro.StartInfo
            If PathName = "" Then
                .FileName = URL
                .Arguments = ""
            Else
                .FileName = PathName
                .Arguments = URL
            End If
            .CreateNoWindow = False                     'No でもウィンドウなしで起動される場合がある（その場合はウィンドウが表示されない）
            .ErrorDialog = True
            .WindowStyle = ProcessWindowStyle.Normal
        End With

        ' Any error in Process.Start jumps to the label and returns Nothing.
        On Error GoTo ERR_OpenURL
        Pro = Process.Start(Pro.StartInfo)

        If Pro Is Nothing Then
            Return Nothing
        End If

        ' A process that has already exited is not returned; execution falls through to the label
        ' and the function returns Nothing.
        If Pro.HasExited = False Then
            Return Pro
        End If

ERR_OpenURL:
        Return Nothing

    End Function

    ''' <summary>
    ''' Reads the default value of HKCR\https\shell\open\command and keeps everything up to the last
    ''' ".exe" plus one character. For example, "C:\b.exe" %1 becomes "C:\b.exe", and surrounding
    ''' quotes are added when missing.
    ''' </summary>
    Private Function GetDefaultBrowserPath() As String
        Dim rkey As RegistryKey = Registry.ClassesRoot _
                    .OpenSubKey("https\shell\open\command")

        If rkey Is Nothing Then
            ' 既定のブラウザが HTTPS と結び付けられていない場合
            Return ""
        Else
            ' レジストリ値 (実行ファイルの情報) を取得する
            Dim value As String = CStr(rkey.GetValue(""))
            rkey.Close()

            ' Alias "%~"~  を考慮する
            Dim idxExe As Int32 = InStrRev(LCase(value), ".exe")

            ' InStrRev returns 0 when the command has no ".exe", including an empty or missing
            ' value, and then no browser path is returned.
            If idxExe = 0 Then
                ' 実行ファイルのパスを取得できない場合 (INTERNAL COMMAND 等)
                Return ""
            Else
                ' Alias を含む場合、含まない場合共にパスを取得する
                ' ( Alias を含まない場合も空白を含む可能性があります )
                value = Mid(value, 1, idxExe + 4)
                ' 内部的にダブルクォーテーションを追加する
                ' Alias を含む場合、その前後にダブルクォーテーションは無いため
                ' 取り除いてから付与する
                If """" <> Mid(value, 1, 1) Then value = """" & value
                If """" <> Mid(value, Len(value), 1) Then value = value & """"
                Return value
            End If
        End If       ' rkey Is Nothing

    End Function

    ''' <summary>
    ''' A new Control is passed as the help owner. With no HelpContent the table of contents opens;
    ''' otherwise the named topic opens.
    ''' </summary>
    Private Sub HelpKey_Click(sender As Object, e As EventArgs) Handles HelpKey.Click

        If HelpContent = "" Then
            Call Help.ShowHelp(New Control, HelpFilePath, HelpNavigator.TableOfContents)
        Else
            Call Help.ShowHelp(New Control, HelpFilePath, HelpNavigator.Topic, HelpContent)
        End If

    End Sub
End Class
