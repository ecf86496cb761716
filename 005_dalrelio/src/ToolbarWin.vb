''' <summary>
''' Defines the borderless toolbar window that hosts the toolbar strip, the address bar and the
''' search box, and routes their clicks and keys to the shared MainCode routines and to the client
''' window identified by HMT_HWnd. Load builds the toolbar, sets minimum sizes and reads the saved
''' histories. Closing writes the position and toolbar state back and closes the side window. The
''' class works with globals such as pbolTBWFocusFlg, pintActiveControlHwnd and pintFavViewMode, and
''' with two timers. One timer sets the first focus once; the other keeps putting focus back on the
''' last active control.
''' </summary>
Public Class ToolbarWin

    Public LoadFlg As Boolean
    Private mintKD_lParam As Integer = 0
    Private mintKD_wParam As Integer = 0

    ''' <summary>
    ''' Replaces the base ExStyle and Style outright instead of OR-ing flags into them, and creates
    ''' the window with zero size; the real width and height are set later by Resize and
    ''' SetToolbarPanel.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim param As CreateParams = MyBase.CreateParams
            param.ExStyle = &H80
            param.Style = &H10000000 Or &H80000000 Or &H80000 Or &H10000
            param.Height = 0
            param.Width = 0
            Return param
        End Get
    End Property

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        ' The base handler runs first, so for message &HF the form has finished its own processing
        ' before RefreshControl(0) is called.
        MyBase.WndProc(m)

        If m.Msg = &HF Then
            MainCode.RefreshControl(0)
        End If
    End Sub

    Private Sub ToolbarWin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim strAnswer As String = ""

        On Error GoTo TWLoadERR
        ' ScaleLabel acts as a size probe, with 60 as the unscaled width: a width of 90 gives
        ' SIZEPARAM 1.5. At exactly 60 the existing SIZEPARAM value is kept.
        If ScaleLabel.Width <> 60 Then
            pclsCONTROL.SIZEPARAM = (ScaleLabel.Width / 60)
        End If

        InfoErrorLog("TW:Load")

        ' The HM_HWnd global is filled only when still zero, taken from the parent of the client
        ' window.
        If HM_HWnd = 0 Then
            HM_HWnd = GetParent(HMT_HWnd)
        End If

        pbolDestroyFlg = False
        ' LoadFlg stays True while the toolbar and the history lists are built; it is cleared only
        ' after both history loads succeed.
        LoadFlg = True

        'ツールバーの配置をする
        SetToolbarImage(TBImage)
        RefreshToolbar(TB, TBImage)

        '最小幅設定
        Dim wsz As New Size()
        ' Minimum width is one slot more than the item count, times the width of the first item,
        ' plus 200. For example, 5 items that are each 23 wide give (5+1)*23+200 = 338. The Resize
        ' handler clamps the form to this width.
        wsz.Width = (TB.Items.Count() + 1) * TB.Items(0).Width() + 200
        wsz.Height = TB.Height
        TB.MinimumSize = wsz

        'コントロール位置の再設定
        TBPanel.Height = TB.Height
        ' pintPanelHeight is kept in step with the panel height here and in SetToolbarPanel.
        pintPanelHeight = TBPanel.Height

        LoadToolbarHistory()

        LoadSeaHistory()

        LoadFlg = False

        Return

' Error numbers 0 and 453 are logged and execution resumes after the failing statement. Any other
' error shows a message and ends Load, skipping the remaining steps and leaving LoadFlg True.
TWLoadERR:
        InfoErrorLog("ToolbarWin:Form_Load() ErrNo=" & Err().Number & " ErrMes=" & Err().Description)
        Select Case Err().Number
            Case 0, 453
                '正常作動
                Err().Clear()
                Resume Next
        End Select

        strAnswer = "ERROR:" & Err().Number & ":" & Err().Description
        MsgBox("予期しないエラーが発生しました。" & vbCrLf & vbCrLf & strAnswer, MsgBoxStyle.Critical, pstrMyName)
    End Sub

    Private Sub FBox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles FBox.GotFocus
        InfoErrorLog("TW:FBox_GotFocus")
    End Sub

    Private Sub FBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FBox.KeyDown
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Escape
                ' Escape in FBox cancels the current HTTP load, the same call most toolbar buttons
                ' make before their command.
                Call BreakHttpLoadFile()
                e.Handled = True
        End Select
        Return
    End Sub

    Private Sub ToolbarWin_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        On Error Resume Next

        ' Clearing the global form reference means later code that goes through pfrmToolbarWin,
        ' such as RRTimer_Tick, no longer reaches this form.
        pfrmToolbarWin = Nothing

    End Sub


    Private Sub ToolbarWin_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next

        Dim FavWinFrm As Form

        InfoErrorLog("C TW:TWFCG")

        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = "Software\Evdeza\DalreLio\WinSize"
        ' Stores the toolbar position as a single "left,top" string, for example "12,0".
        pclsREG.SetValue("TB", CStr(TB.Left) & "," & CStr(TB.Top))


        'ツールバー状態記憶(20070823)
        SaveToolbarBuf(TB)

        LoadFlg = False

        'FromLoadメッセージ待ちフラグ
        pbolDestroyFlg = True

        ' When no side window exists the method returns early, so the closing log line is written
        ' only after the side window has been closed.
        FavWinFrm = GetFormObject(0, "FavWin")
        If FavWinFrm Is Nothing Then
            Return
        End If
        FavWinFrm.Hide()
        FavWinFrm.Close()
        FavWinFrm = Nothing

        InfoErrorLog("S TW:TWFCG(OK)")

    End Sub

    ''' <summary>
    ''' Attaches handlers to items found by name; a missing item simply gets no handler. Each call
    ''' adds handlers again, so calling it twice on the same items makes each click run its action
    ''' twice.
    ''' </summary>
    Public Sub SetToolbarEvent()

        ' Dragging the strip can change the panel height, so the form height is resynced after
        ' each drag.
        AddHandler TB.EndDrag, Sub()
                                   SetToolbarPanel()
                               End Sub

        ' ヘルプボタン
        Dim tsHELP As New ToolStripSplitButton
        Dim tsm As New ToolStripMenuItem
        tsHELP = New ToolStripSplitButton
        tsHELP = TB.Items("TB_PUBLIC_HELP")
        If Not tsHELP Is Nothing Then
            ' The split button's main part opens help directly, while its arrow opens the
            ' drop-down, whose items are wired below.
            AddHandler tsHELP.ButtonClick, Sub()
                                               TB_HELP_ButtonClick()
                                           End Sub
            AddHandler tsHELP.DropDownOpened, AddressOf TB_HELP_DropDownOpened

            tsm = New ToolStripMenuItem
            tsm = tsHELP.DropDownItems("TB_MENU_HELP")
            If Not tsm Is Nothing Then
                AddHandler tsm.Click, Sub()
                                          HelpMenuClick()
                                      End Sub
            End If

            tsm = New ToolStripMenuItem
            tsm = tsHELP.DropDownItems("TB_MENU_ABOUT")
            If Not tsm Is Nothing Then
                AddHandler tsm.Click, Sub()
                                          AboutMenuClick()
                                      End Sub
            End If

            tsm = New ToolStripMenuItem
            tsm = tsHELP.DropDownItems("TB_MENU_VERSIONCHECK")
            If Not tsm Is Nothing Then
                AddHandler tsm.Click, Sub()
                                          VersionCheckMenuClick()
                                      End Sub
            End If

            tsm = New ToolStripMenuItem
            tsm = tsHELP.DropDownItems("TB_MENU_SWDLG")
            If Not tsm Is Nothing Then
                AddHandler tsm.Click, Sub()
                                          SwDlgMenuClick()
                                      End Sub
            End If
        End If

    End Sub

    Private Sub VersionCheckMenuClick()

        Dim pclsVersion As New dalrelio.clsVersion
        Dim reVal As Integer

        pclsVersion.VersionCheckScriptPath = pstrMyPath & "\hmexnet_hmvc.vbs"
        pclsVersion.SoftwareTitle = pstrMyName
        ' The three version parts are joined with no separator: major 1, minor 2, build 3 become
        ' "123".
        pclsVersion.SoftwareNowVersion = _
            pclsSYS.GetMyFileInfo(clsSystem.GMFI.gmfiVerMajor) & _
            pclsSYS.GetMyFileInfo(clsSystem.GMFI.gmfiVerMinor) & _
            pclsSYS.GetMyFileInfo(clsSystem.GMFI.gmfiVerBuild)
        pclsVersion.SoftwareDownloadURL = "http://software.example/software/dalrelionet.html#download"
        pclsVersion.SoftwareHelpFilePath = pstrHTMLHelpPath
        pclsVersion.SoftwareHelpTopic = "html/HELPC_VC.html"
        pclsVersion.SoftwareBetaFlg = pbolBetaFlg
        reVal = pclsVersion.CheckNewVersion

        Select Case reVal
            Case clsVersion.VERSIONRESULT.ResultLatest      ' 最新
            Case clsVersion.VERSIONRESULT.ResultNodata
            Case clsVersion.VERSIONRESULT.ResultOlder       ' 古い
        End Select

    End Sub

    ''' <summary>
    ''' Makes the form exactly as tall as the toolbar panel and records that height in
    ''' pintPanelHeight.
    ''' </summary>
    Private Sub SetToolbarPanel()

        Me.Height = TBPanel.Height

        If pintPanelHeight <> TBPanel.Height Then
            pintPanelHeight = TBPanel.Height
        End If

    End Sub

    Private Sub AboutMenuClick()
        ' バージョン表示

        pfrmAboutWin = Nothing
        ' A new About form is created and shown modally on every click.
        pfrmAboutWin = New AboutWin()
        pfrmAboutWin.ShowDialog()

    End Sub

    Private Sub TB_HELP_ButtonClick()

        'ヘルプ開く
        System.Windows.Forms.Help.ShowHelp(New Control, pstrHTMLHelpPath, HelpNavigator.Topic, "/html/HELPC_00000.html")

    End Sub

    ''' <summary>
    ''' Runs every time the drop-down opens, so registering takes effect the next time the menu is
    ''' shown. The registration item and its separator line are always shown or hidden together.
    ''' </summary>
    Private Sub TB_HELP_DropDownOpened(ByVal sender As Object, ByVal e As System.EventArgs)
        ' SW未登録ならSW登録メニューを表示

        Dim tsHELP As New ToolStripSplitButton
        Dim tsm As New ToolStripMenuItem
        Dim tss As New ToolStripSeparator

        ' メニュー用移し
        tsHELP = TB.Items("TB_PUBLIC_HELP")

        tsm = tsHELP.DropDownItems("TB_MENU_SWDLG")
        tss = tsHELP.DropDownItems("TB_MENU_SWDLG_LINE")

        ' 登録済なら、メニュー不表示を返し終了
        If IsSwRegister() = True Then
            tsm.Visible = False
            tss.Visible = False
            Exit Sub
        End If

        tsm.Visible = True
        tss.Visible = True

    End Sub

    Private Sub HelpMenuClick()
        ' ヘルプ画面起動
        System.Windows.Forms.Help.ShowHelp(New Control, pstrHTMLHelpPath, HelpNavigator.Topic, "/html/HELPC_00000.html")
    End Sub

    Private Sub SwDlgMenuClick()
        ' SW登録メニュー

        Using frmSWInfo As New SWInfoWin()
            ' The global refers to the dialog while it is open; Using disposes the form once
            ' ShowDialog returns.
            pfrmSWInfoWin = frmSWInfo
            frmSWInfo.ShowDialog()
        End Using

    End Sub

    Private Sub ToolbarWin_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        ' 大きさ制限
        If Me.Width < TB.MinimumSize.Width Then
            Me.Width = TB.MinimumSize.Width
        End If

        SetToolbarPanel()

    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        On Error Resume Next

        ' One-shot timer: it disables itself, clears the remembered control (-1 means none) and
        ' starts the focus-restoring SFTimer.
        Timer1.Enabled = False

        'ActiveControlを直前のコントロールに設定(20080113)
        pintActiveControlHwnd = -1

        SFTimer.Interval = 100
        SFTimer.Enabled = True
        Select Case EnvValue.FirstFocusOpt
            Case 0
                pclsHM.SetClientFocus(HMT_HWnd)
            Case 1
                If AddressBar.Text = "http://" Then
                    AddressBar.Focus()
                Else
                    pclsHM.SetClientFocus(HMT_HWnd)
                End If
            Case Else
                If AddressBar.Text = "http://" Then
                    AddressBar.Focus()
                Else
                    pclsHM.SetClientFocus(HMT_HWnd)
                End If
        End Select

    End Sub

    Private Sub SFTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SFTimer.Tick
        ' The static values cache the parent of HMT_HWnd across ticks. They are recomputed only
        ' when nothing is cached yet or when HMT_HWnd has changed.
        Static intParentFrmHwnd, intParentHwnd As Integer

        On Error Resume Next

        SFTimer.Enabled = False
        If intParentFrmHwnd = 0 Or intParentHwnd <> HMT_HWnd Then
            intParentFrmHwnd = GetParent(HMT_HWnd)
            intParentHwnd = HMT_HWnd
        End If

        ' Focus is moved back to the remembered control only when one is set and the parent window
        ' is in the foreground. The timer is then re-armed at 100 ms, so this check repeats until
        ' something stops it.
        If pintActiveControlHwnd <> -1 Then
            If intParentFrmHwnd = GetForegroundWindow() Then
                ApiSetFocus(pintActiveControlHwnd)
            End If
        End If
        SFTimer.Interval = 100
        SFTimer.Enabled = True
    End Sub

    Private Sub RRTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles RRTimer.Tick

        RRTimer.Enabled = False
        ' One-shot: feeds key code &HD with no modifiers to MainKeyEvent as if typed in the
        ' address bar, reaching the form through the global reference.
        Call MainKeyEvent(pfrmToolbarWin.AddressBar, &HD, 0)

    End Sub

    Private Sub TBM_Reset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TBM_Reset.Click

        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = "Software\Evdeza\DalreLio\WinSize"
        ' Removes the stored toolbar layout value, then rebuilds the toolbar with that value gone.
        pclsREG.DeleteKey("TBO2")

        'ツールバーの設定再適用
        Call RefreshToolbar(TB, TBImage)

    End Sub

    Private Sub TBM_Setup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TBM_Setup.Click
        'ツールバー編集画面の起動

        pfrmSetupToolbarWin = Nothing
        pfrmSetupToolbarWin = New SetupToolbarWin()
        pfrmSetupToolbarWin.StartPosition = FormStartPosition.CenterParent
        pfrmSetupToolbarWin.ShowDialog()

        ' The toolbar is rebuilt after the modal editor closes, but only if this form is still
        ' registered.
        If GetFormObject(0, "ToolbarWin") Is Nothing = False Then
            'ツールバーに変更が加わった事を通報し、イベント定義を再初期化
            Call RefreshToolbar(TB, TBImage)
        End If

    End Sub

    Private Sub TB_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles TB.ItemClicked

        Select Case e.ClickedItem.Name
            Case "TB_HTTP_PREV"
                '前のドキュメント
                BreakHttpLoadFile()
                ' Each navigation button first cancels any running HTTP load, then sends its
                ' command ID to the client window.
                Call pclsHM.SendCommand(HMT_HWnd, 4100, 0)

            Case "TB_HTTP_NEXT"
                '次のドキュメント
                BreakHttpLoadFile()
                Call pclsHM.SendCommand(HMT_HWnd, 4101, 0)

            Case "TB_HTTP_STOP"
                BreakHttpLoadFile()

            Case "TB_HTTP_RELOAD"
                'サイトの再読み込み
                BreakHttpLoadFile()
                'ReloadメッセージのID化
                pbolWantReload = True
                Call pclsHM.SendCommand(HMT_HWnd, 13, 0)
            Case "TB_HTTP_SRC"
                'ソースの取得
                BreakHttpLoadFile()
                Call pclsHM.SendCommand(HMT_HWnd, 4116, 0)

            Case "TB_HTTP_FAV"
                Dim favwfrm As Form
                favwfrm = GetFormObject(0, "FavWin")
                ' The same pattern serves the favorites, history and RSS buttons. When the button
                ' reads as checked, the view mode becomes -1 and the side window is hidden with 0.
                ' Otherwise the matching view mode is shown with 1. SetFavWinViewMode then updates
                ' the side window to the new mode.
                If DirectCast(e.ClickedItem, System.Windows.Forms.ToolStripButton).Checked = True Then
                    pintFavViewMode = -1
                    ShowSideWindow(pintFavViewMode, 0)
                Else
                    pintFavViewMode = FVM.FAV
                    ShowSideWindow(pintFavViewMode, 1)
                End If
                SetFavWinViewMode()

            Case "TB_HTTP_HIST"
                Dim favwfrm As Form
                favwfrm = GetFormObject(0, "FavWin")
                If DirectCast(e.ClickedItem, System.Windows.Forms.ToolStripButton).Checked = True Then
                    pintFavViewMode = -1
                    ShowSideWindow(pintFavViewMode, 0)
                Else
                    pintFavViewMode = FVM.HIS
                    ShowSideWindow(pintFavViewMode, 1)
                End If
                SetFavWinViewMode()

            Case "TB_HTTP_RSS"
                ' RSSウィンドウの表示切替
                Dim favwfrm As Form
                favwfrm = GetFormObject(0, "FavWin")
                If DirectCast(e.ClickedItem, System.Windows.Forms.ToolStripButton).Checked = True Then
                    pintFavViewMode = -1
                    ShowSideWindow(pintFavViewMode, 0)
                Else
                    pintFavViewMode = FVM.RSS
                    ShowSideWindow(pintFavViewMode, 1)
                End If
                SetFavWinViewMode()
            Case "TB_HTTP_SAVE"
                BreakHttpLoadFile()
                Call pclsHM.SendCommand(HMT_HWnd, 4112, 0)
            Case "TB_HTTP_FORM"
                'フォーム操作の起動
                BreakHttpLoadFile()
            Case "TB_PUBLIC_SETUP"
                '設定ツールの起動
                BreakHttpLoadFile()
                Call pclsHM.SendCommand(HMT_HWnd, 4108, 0)
            ' Nothing happens here; the help button's actions come from the handlers added in
            ' SetToolbarEvent.
            Case "TB_PUBLIC_HELP"
        End Select

    End Sub

    Private Sub TB_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB.Resize
        MainCode.SetToolbar2()
    End Sub

    Private Sub AddressBar_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles AddressBar.KeyDown
        pbolTBWFocusFlg = False
        ' When MainKeyEvent reports the key as consumed, it is suppressed so the text box never
        ' receives it. The Shift+Tab focus flag is also cleared on any keydown.
        If MainCode.MainKeyEvent(AddressBar, e.KeyCode, pclsSYS.ConvertMaskKey(e)) = True Then
            e.SuppressKeyPress = True
            e.Handled = True
        End If
    End Sub

    Private Sub SearchBox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchBox.GotFocus
        pbolTBWFocusFlg = False
    End Sub

    Private Sub SearchBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SearchBox.KeyDown
        If MainCode.MainKeyEvent(SearchBox, e.KeyCode, pclsSYS.ConvertMaskKey(e)) = True Then
            e.SuppressKeyPress = True
            e.Handled = True
        End If
    End Sub

    Private Sub SearchBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles SearchBox.KeyPress
        Select Case Asc(e.KeyChar)
            Case Keys.Tab
                ' Plain Tab, with all three modifier states reading 1 or less, jumps to the client
                ' window. Shift alone moves focus back to the address bar and raises
                ' pbolTBWFocusFlg. AddressBar_KeyUp then uses the flag to swallow the Tab key-up
                ' that lands there.
                If MainCode.GetKeyState(Keys.ShiftKey) <= 1 And MainCode.GetKeyState(Keys.Menu) <= 1 And MainCode.GetKeyState(Keys.ControlKey) <= 1 Then
                    MainCode.pclsHM.SetClientFocus(MainCode.HMT_HWnd)   ' Nextにする
                    e.Handled = True
                ElseIf MainCode.GetKeyState(Keys.ShiftKey) > 1 And MainCode.GetKeyState(Keys.Menu) <= 1 And _
                    MainCode.GetKeyState(Keys.ControlKey) <= 1 Then
                    ' FBOXからのフォーカス移動
                    pbolTBWFocusFlg = True
                    AddressBar.Focus()
                    e.Handled = True
                End If
            Case Keys.Enter
                ' Enter is marked handled so it is not inserted into the search text.
                e.Handled = True
        End Select
    End Sub

    Private Sub AddressBar_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles AddressBar.KeyUp
        Select Case e.KeyCode
            Case Keys.Tab
                ' A Tab key-up that arrives just after a Shift+Tab jump from the search box is
                ' swallowed once, so focus does not bounce straight back to the search box.
                If pbolTBWFocusFlg Then
                    e.Handled = True
                    pbolTBWFocusFlg = False
                    Exit Sub
                End If
                If e.Alt = False And e.Control = False And e.Shift = False Then
                    SearchBox.Focus()
                    e.Handled = True
                ElseIf e.Alt = False And e.Control = False And e.Shift = True Then
                    ' Shift+Tab goes to the favorites tree when the side window exists, and
                    ' otherwise to the client window.
                    If GetFormObject(0, "FavWin") Is Nothing Then
                        pclsHM.SetClientFocus(HMT_HWnd)
                    Else
                        pfrmFavWin.FavTree.Focus()
                    End If
                    e.Handled = True
                End If
        End Select

    End Sub

    Private Sub AddressBar_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddressBar.TextChanged
        ' Mirrors every edit into the global so other code can read the address without touching
        ' the control.
        pstrAddressBarValue = AddressBar.Text
    End Sub

End Class
