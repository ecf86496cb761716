' Shows one image file in a scrollable window with a menu, a toolbar and a status line, and can
' save the image in another format or copy it to the clipboard. Load reads the file named by the
' shared pstrFileName into ImagePanel, restores the window rectangle and the always-on-top flag
' from the current user's registry, builds the toolbar and then lays out BasePanel and the two
' scroll bars. Keys, drags and code all move the image the same way: they change a bar's Value,
' and the image's Left or Top becomes the margin minus that value. Closing writes the rectangle
' and the on-top flag back to the registry, disposes the image, and deletes the file recorded in
' pstrPrevImageFilename if it exists.
Option Explicit On

Public Class ImageViewWin
    '--------------------------------------------------------------------------------
    ' 変数宣言
    '--------------------------------------------------------------------------------
    Public mintShowTop As Integer = 0

    '--------------------------------------------------------------------------------
    ' 定数定義
    '--------------------------------------------------------------------------------
    Private Const IMGKEY_CLOSE As String = "IMG101"      '終了 
    ''' <summary>
    ''' Together with IMGKEY_CLOSE above, these keys pick each button's icon out of ImageList1 when
    ''' Load assigns them as ImageKey.
    ''' </summary>
    Private Const IMGKEY_SAVEAS As String = "IMG102"     '名前を付けて保存
    Private Const IMGKEY_SHOWTOP As String = "IMG103"    '常に手前に表示

    ''' <summary>
    ''' Button names; ToolBar_ItemClicked dispatches on them, and Load and mvShowTop_Click look up
    ''' the on-top button with ToolBar.Items(TBKEY_SHOWTOP).
    ''' </summary>
    Private Const TBKEY_CLOSE As String = "TB_Close"      '終了 
    Private Const TBKEY_SAVEAS As String = "TB_SaveAs"     '名前をつけて保存
    Private Const TBKEY_SHOWTOP As String = "TB_ShowTop"    '常に手前に表示

    ''' <summary>
    ''' Runs after FormClosing has saved the settings and released the image, and passes focus to
    ''' the window whose handle is in HM_HWnd. Only the missing-DLL and missing-entry-point errors
    ''' of the native call are caught; any other exception passes on.
    ''' </summary>
    Private Sub ImageViewWin_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        '--------------------------------------------------------------------------------
        ' イベント名    : ImageViewWin_FormClosed
        ' 処理概要      : フォーム破棄イベント
        ' 戻り値        : 
        ' 注意事項      : 
        '--------------------------------------------------------------------------------
        InfoErrorLog("HNS:ImageViewWin:ImageViewWin_FormClosed")

        '「秀丸エディタ」にフォーカスを移す
        Try
            SetForegroundWindow(HM_HWnd)
        Catch ex As Exception When TypeOf ex Is DllNotFoundException Or TypeOf ex Is EntryPointNotFoundException
            ' No user32: the editor's window cannot be raised from here.
        End Try

    End Sub

    ''' <summary>
    ''' The order matters: settings are stored first, then the image is taken off ImagePanel and
    ''' disposed, and only then is the file deleted, because an image from Image.FromFile keeps its
    ''' file locked until it is disposed.
    ''' </summary>
    Private Sub ImageViewWin_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        '--------------------------------------------------------------------------------
        ' イベント名    : ImageViewWin_FormClosing
        ' 処理概要      : フォームクローズイベント
        ' 戻り値        : 
        ' 注意事項      : 
        '--------------------------------------------------------------------------------

        '表示位置を記録
        pclsCONTROL.SaveFormRect("Software\Evdeza\DalreLio\WinSize", Me, clsControl.SFRMODE.ALLPOINT)
        'レジストリにオプション設定を保存
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        ' The on-top flag is stored as 1 or 0 under ImgShowTop, and it is read from the menu item,
        ' which the toolbar and menu handlers keep in step with the button. Load treats only a
        ' stored 1 as on.
        pclsREG.SubKey = "Software\Evdeza\DalreLio\Config"

        '常に手前に表示
        If mvShowTop.CheckState = CheckState.Checked Then
            pclsREG.SetValue("ImgShowTop", 1)
        Else
            pclsREG.SetValue("ImgShowTop", 0)
        End If

        'イメージパネルの参照を破棄しておく
        pctlImagePanel = Nothing

        '表示中のイメージを破棄してファイルを解放する
        Dim imgTemp As Image = Me.ImagePanel.Image
        ' The panel is cleared before the dispose so that it never paints an image that has
        ' already been disposed.
        Me.ImagePanel.Image = Nothing
        If imgTemp IsNot Nothing Then imgTemp.Dispose()

        '前回保存されているファイルが存在したら消しておく
        If pclsFS.CheckFile(pstrPrevImageFilename) = True Then
            ' The file's attributes are reset to normal first, which clears a read-only flag that
            ' would block the delete. The delete then runs in the mode that shows no message.
            SetAttr(pstrPrevImageFilename, vbNormal)
            pclsFS.DeleteFile(pstrPrevImageFilename, clsFileSystem.FILEDELETEMODE.NoMessage)
        End If
    End Sub

    ''' <summary>
    ''' Scrolls from the keyboard by changing only VBar or HBar Value; the ValueChanged handlers
    ''' then move ImagePanel. The highest reachable value is Maximum - LargeChange + 1, the same end
    ''' a drag reaches, so each key clamps to that. Example: Maximum 600 and LargeChange 100 give an
    ''' end of 501; at Value 480 with SmallChange 50, Down computes 530 and clamps it to 501.
    ''' </summary>
    Private Sub ImageViewWin_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        '--------------------------------------------------------------------------------
        ' イベント名    : ImageViewWin_KeyDown
        ' 処理概要      : キー押下イベント
        ' 戻り値        : 
        ' 注意事項      : 
        '--------------------------------------------------------------------------------
        Dim lngTempVal As Integer = 0

        System.Windows.Forms.Application.DoEvents()

        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.C

                ' Only a plain Ctrl+C copies. With Shift or Alt also held, nothing happens.
                If e.Control = True And e.Shift = False And e.Alt = False Then
                    My.Computer.Clipboard.SetImage(Me.ImagePanel.Image)
                End If

            Case System.Windows.Forms.Keys.Up
                If Me.VBar.Visible = True Then
                    If Me.VBar.Value <> (VBar.Minimum) Then
                        lngTempVal = Me.VBar.Value - Me.VBar.SmallChange
                        If lngTempVal < Me.VBar.Minimum Then
                            lngTempVal = Me.VBar.Minimum
                        End If
                        VBar.Value = lngTempVal
                    End If
                Else
                    ' A hidden bar means the image fits on that axis, so there is nothing to
                    ' scroll and the key is ignored.
                    Exit Sub
                End If

            Case System.Windows.Forms.Keys.Down
                If Me.VBar.Visible = True Then
                    If Me.VBar.Value <> ((Me.VBar.Maximum - Me.VBar.LargeChange) + 1) Then
                        lngTempVal = Me.VBar.Value + Me.VBar.SmallChange
                        If lngTempVal > ((Me.VBar.Maximum - Me.VBar.LargeChange) + 1) Then
                            lngTempVal = ((Me.VBar.Maximum - Me.VBar.LargeChange) + 1)
                        End If
                        VBar.Value = lngTempVal
                    End If
                Else
                    Exit Sub
                End If

            ' Unlike Up and Down, Left and Right do not first test for the end. The clamp gives
            ' the same value again, and setting an unchanged Value moves nothing.
            Case System.Windows.Forms.Keys.Right
                If Me.HBar.Visible = True Then
                    lngTempVal = Me.HBar.Value + Me.HBar.SmallChange
                    If lngTempVal > ((Me.HBar.Maximum - Me.HBar.LargeChange) + 1) Then
                        lngTempVal = (Me.HBar.Maximum - Me.HBar.LargeChange) + 1
                    End If
                    HBar.Value = lngTempVal
                Else
                    Exit Sub
                End If

            Case System.Windows.Forms.Keys.Left
                If Me.HBar.Visible = True Then
                    lngTempVal = Me.HBar.Value - Me.HBar.SmallChange
                    If lngTempVal < HBar.Minimum Then
                        lngTempVal = HBar.Minimum
                    End If
                    HBar.Value = lngTempVal
                Else
                    Exit Sub
                End If

            Case System.Windows.Forms.Keys.PageUp
                If Me.VBar.Visible = True Then
                    If Me.VBar.Value <> Me.VBar.Minimum Then
                        lngTempVal = Me.VBar.Value - Me.VBar.LargeChange
                        If lngTempVal < Me.VBar.Minimum Then
                            lngTempVal = Me.VBar.Minimum
                        End If
                        VBar.Value = lngTempVal
                    End If
                Else
                    Exit Sub
                End If

            ' Keys.Next is the Page Down key. It moves by LargeChange and clamps to the same end
            ' as Down.
            Case System.Windows.Forms.Keys.Next
                If Me.VBar.Visible = True Then
                    If Me.VBar.Value <> ((Me.VBar.Maximum - Me.VBar.LargeChange) + 1) Then
                        lngTempVal = Me.VBar.Value + Me.VBar.LargeChange
                        If lngTempVal > ((VBar.Maximum - VBar.LargeChange) + 1) Then
                            lngTempVal = ((VBar.Maximum - VBar.LargeChange) + 1)
                        End If
                        VBar.Value = lngTempVal
                    End If
                Else
                    Exit Sub
                End If

            ' Home and End jump only the vertical bar, to its first and last reachable values; the
            ' horizontal position is kept.
            Case System.Windows.Forms.Keys.Home
                If Me.VBar.Visible = True Then
                    VBar.Value = Me.VBar.Minimum
                Else
                    Exit Sub
                End If

            Case System.Windows.Forms.Keys.End
                If Me.VBar.Visible = True Then
                    VBar.Value = (VBar.Maximum - VBar.LargeChange) + 1
                Else
                    Exit Sub
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Character code 27 is Esc. Marking the key handled and calling Close starts FormClosing, so
    ''' Esc saves the settings just as the Close command does.
    ''' </summary>
    Private Sub ImageViewWin_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        '--------------------------------------------------------------------------------
        ' イベント名    : ImageViewWin_KeyPress
        ' 処理概要      : キー入力イベント
        ' 戻り値        : 
        ' 注意事項      : 
        '               : KeyPressでないとがEscが効かないので要注意
        '--------------------------------------------------------------------------------
        Dim KeyChar As Integer

        KeyChar = Asc(e.KeyChar)

        Select Case KeyChar
            Case 27 'Esc
                e.Handled = True
                Me.Close()
        End Select

    End Sub

    ''' <summary>
    ''' Relies on pstrFileName, pstrURL and pstrMyName being set before the form is shown. The
    ''' shared pctlImagePanel is pointed at this form's ImagePanel here and cleared again in
    ''' FormClosing.
    ''' </summary>
    Private Sub ImageViewWin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '--------------------------------------------------------------------------------
        ' イベント名    : ImageViewWin_Load
        ' 処理概要      : フォームロードイベント
        ' 戻り値        : 
        ' 注意事項      : 
        '--------------------------------------------------------------------------------
        InfoErrorLog("HNS:ImageViewWin:ImageViewWin_Load")
        ' The CHECK1 to CHECK6 log lines record whether the file at pstrFileName still exists at
        ' each stage of loading.
        InfoErrorLog("HND:ImageViewWin:ImageViewWin_Load(CHECK1(" & pclsFS.CheckFile(pstrFileName) & "))")

        'パラメータの初期化 
        pctlImagePanel = Nothing
        pctlImagePanel = Me.ImagePanel

        Me.Text = pstrMyName
        '表示位置を設定
        pclsCONTROL.SetFormRect("Software\Evdeza\DalreLio\WinSize", Me, clsControl.SFRMODE.ALLPOINT)

        ImagePanel.BorderStyle = BorderStyle.None

        '-----------------------------------------------------------------------------
        '   オブジェクト配置
        '-----------------------------------------------------------------------------
        Dim mbutTemp As ToolStripButton = Nothing
        Dim mSep As ToolStripSeparator = Nothing
        InfoErrorLog("HND:ImageViewWin:ImageViewWin_Load(CHECK2(" & pclsFS.CheckFile(pstrFileName) & "))")

        ' Items are added in the order separator, Close, Save As, On top. ToolBar_ItemClicked
        ' picks the action by each button's Name, not by its position.
        With ToolBar
            .ImageList = ImageList1

            '-----------------------------------------------------------------------------
            '   終了 
            '-----------------------------------------------------------------------------

            'セパレータ
            mSep = New ToolStripSeparator
            mSep.Name = "Sep1"
            .Items.Add(mSep)

            '終了 
            mbutTemp = New ToolStripButton
            mbutTemp.ImageKey = IMGKEY_CLOSE
            mbutTemp.Name = TBKEY_CLOSE
            .Items.Add(mbutTemp)
            mbutTemp.ToolTipText = "終了"
            mbutTemp = Nothing

            '名前をつけて保存
            mbutTemp = New ToolStripButton
            mbutTemp.ImageKey = IMGKEY_SAVEAS
            mbutTemp.Name = TBKEY_SAVEAS
            .Items.Add(mbutTemp)
            mbutTemp.ToolTipText = "名前を付けて保存"
            mbutTemp = Nothing

            '常に手前に表示
            mbutTemp = New ToolStripButton
            ' CheckOnClick lets the button flip its own check on each click. ToolBar_ItemClicked
            ' therefore sets only the menu item and TopMost, and it takes the state it reads as
            ' the state from before the click.
            mbutTemp.CheckOnClick = True
            mbutTemp.ImageKey = IMGKEY_SHOWTOP
            mbutTemp.Name = TBKEY_SHOWTOP
            .Items.Add(mbutTemp)
            mbutTemp.ToolTipText = "常に手前に表示"

        End With
        InfoErrorLog("HND:ImageViewWin:ImageViewWin_Load(CHECK3(" & pclsFS.CheckFile(pstrFileName) & "))")

        '常に手前に表示 取得
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = "Software\Evdeza\DalreLio\Config"
        ' Fills mintShowTop from ImgShowTop, with 0 passed as the fallback. Only a value of
        ' exactly 1 takes the on-top branch below; any other value turns it off.
        pclsREG.GetValue("ImgShowTop", 0, mintShowTop)

        InfoErrorLog("HND:ImageViewWin:ImageViewWin_Load(CHECK4(" & pclsFS.CheckFile(pstrFileName) & "))")
        ' The button, the menu item, TopMost and mintShowTop are all set together, so the later
        ' toggles start from a consistent state.
        If mintShowTop = 1 Then
            mbutTemp = CType(ToolBar.Items(TBKEY_SHOWTOP), ToolStripButton)
            mbutTemp.CheckState = CheckState.Checked
            CType(ToolBar.Items(TBKEY_SHOWTOP), ToolStripButton).Checked = True
            mvShowTop.CheckState = CheckState.Checked
            Me.TopMost = True
        Else
            mbutTemp = CType(ToolBar.Items(TBKEY_SHOWTOP), ToolStripButton)
            mbutTemp.CheckState = CheckState.Unchecked
            mvShowTop.CheckState = CheckState.Unchecked
            Me.TopMost = False
        End If
        InfoErrorLog("HND:ImageViewWin:ImageViewWin_Load(CHECK5(" & pclsFS.CheckFile(pstrFileName) & "))")

        Me.mvNView.Visible = False
        Me.mvSView.Visible = False

        ' Image.FromFile keeps this file open for as long as the image lives. The path is recorded
        ' so that FormClosing can delete it once the image is disposed.
        Me.ImagePanel.Image = Image.FromFile(pstrFileName)
        pstrPrevImageFilename = pstrFileName

        ' The two layout handlers are called directly so that BasePanel is sized before the scroll
        ' ranges are worked out. BasePanel_Resize reads BasePanel's size, so the order cannot be
        ' swapped.
        ImageViewWin_Resize(Me, New System.EventArgs())
        BasePanel_Resize(Me, New System.EventArgs())
        InfoErrorLog("HND:ImageViewWin:ImageViewWin_Load(CHECK6(" & pclsFS.CheckFile(pstrFileName) & "))")
        ' The status line shows pstrURL, and Save As also takes its suggested file name from that
        ' value.
        Me.StatusBar.Items(0).Text = pstrURL
    End Sub

    ''' <summary>
    ''' Puts HBar along the bottom, VBar down the right and CPanel in the corner between them. Then,
    ''' for each axis, it decides whether the image overflows BasePanel. If it does, the bar is
    ''' shown and its range covers the overflow; if not, the image is centred and the bar is hidden.
    ''' Both bars end at Value 0.
    ''' </summary>
    Private Sub BasePanel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles BasePanel.Resize
        '--------------------------------------------------------------------------------
        ' イベント名    : BasePanel_Resize
        ' 処理概要      : 
        ' 戻り値        : 
        ' 注意事項      : 
        '--------------------------------------------------------------------------------
        Dim LngTempVal As Integer = 0
        InfoErrorLog("HNS:ImageViewWin:BasePanel_Resize(CHECK1)")

        With Me
            .HBar.SetBounds(0, (Me.BasePanel.ClientRectangle.Height - Me.HBar.Height), (Me.BasePanel.ClientRectangle.Width - Me.VBar.Width), Me.HBar.Height)
            .VBar.SetBounds((Me.BasePanel.ClientRectangle.Width - Me.VBar.Width), 0, (Me.VBar.Width), (Me.BasePanel.ClientRectangle.Height - Me.HBar.Height))
            .CPanel.SetBounds(HBar.Left + HBar.Width, VBar.Top + VBar.Height, VBar.Width, HBar.Height)

            '// ビットマップピクチャーの表示位置とスクロールバーの設定をする
            '// 横スクロールバーのスクロール量を決めたり表示・非表示の設定
            If BasePanel.Width < (ImagePanel.Width + pclsCONTROL.FORMMARGIN_W) Then
                ImagePanel.Left = pclsCONTROL.FORMMARGIN
                HBar.Visible = True
                HBar.Minimum = 0

                ' Range is the overflow plus FORMMARGIN_W plus the other bar's thickness. Example:
                ' image 1200, BasePanel 800, FORMMARGIN_W 20, VBar 17 gives 437, SmallChange
                ' CInt(43.7) = 44, LargeChange CInt(87.4) = 87, then Maximum 524.
                HBar.Maximum = (ImagePanel.Width - BasePanel.Width) + pclsCONTROL.FORMMARGIN_W + Me.VBar.Width
                HBar.SmallChange = CInt(HBar.Maximum / 10)
                HBar.LargeChange = CInt(HBar.Maximum / 5)
                ' Adding LargeChange makes the top reachable value, Maximum - LargeChange + 1,
                ' equal to the computed range plus one; in the example above that is 524 - 87 + 1
                ' = 438.
                HBar.Maximum = HBar.Maximum + HBar.LargeChange
            Else
                HBar.Value = 0
                ' Centred placement: BasePanel 800, FORMMARGIN_W 20 and an image 500 wide give
                ' Left = CInt(280 / 2) = 140.
                ImagePanel.Left = CInt((BasePanel.Width - pclsCONTROL.FORMMARGIN_W - ImagePanel.Width) / 2)
                HBar.Visible = False
            End If

            '// 縦スクロールバーのスクロール量を決めたり表示・非表示の設定
            If BasePanel.Height < (ImagePanel.Height + pclsCONTROL.FORMMARGIN_W) Then
                ImagePanel.Top = pclsCONTROL.FORMMARGIN
                VBar.Visible = True
                VBar.Minimum = 0
                VBar.Maximum = ImagePanel.Height - BasePanel.Height + pclsCONTROL.FORMMARGIN_W + HBar.Height
                VBar.SmallChange = CInt(VBar.Maximum / 10)
                VBar.LargeChange = CInt(VBar.Maximum / 5)
                VBar.Maximum = VBar.Maximum + VBar.LargeChange
            Else
                ' Value is reset before the image is centred. If it changes, VBar_ValueChanged
                ' first moves the image to the margin, and the next line then replaces that with
                ' the centred position.
                VBar.Value = 0
                ImagePanel.Top = CInt((BasePanel.Height - pclsCONTROL.FORMMARGIN_W - ImagePanel.Height) / 2)
                VBar.Visible = False
            End If

            '// コーナーパネルの表示・非表示の設定
            If (VBar.Visible = True) And (HBar.Visible = True) Then
                CPanel.Visible = True
            Else
                CPanel.Visible = False
            End If

            ' A hidden bar leaves its strip empty, so the other bar is stretched over it.
            ' SetBounds at the start of this method restores both sizes, so repeated resizes do
            ' not add up.
            If Me.VBar.Visible = False Then
                Me.HBar.Width += Me.VBar.Width
            End If
            If Me.HBar.Visible = False Then
                Me.VBar.Height += Me.HBar.Height
            End If
            ' Every layout returns both bars to 0. When a value actually changes, the ValueChanged
            ' handlers put the image back at the margin, so any resize scrolls back to the
            ' top-left.
            VBar.Value = 0
            HBar.Value = 0
        End With
    End Sub

    ''' <summary>
    ''' Fills the client area between the toolbar and the status bar with BasePanel. Its change in
    ''' size raises BasePanel.Resize, which redoes the scroll layout.
    ''' </summary>
    Private Sub ImageViewWin_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        '--------------------------------------------------------------------------------
        ' 処理概要      : 
        ' 戻り値        : 
        ' 注意事項      : 
        '--------------------------------------------------------------------------------
        On Error Resume Next
        With BasePanel
            .Left = 0
            .Top = ToolBar.Top + ToolBar.Height
            .Width = Me.ClientRectangle.Width
            .Height = Me.ClientRectangle.Height - (ToolBar.Top + ToolBar.Height + StatusBar.Height)
        End With
    End Sub

    ''' <summary>
    ''' Toggles from the menu item's current Checked state and sets the toolbar button to match, so
    ''' the menu item, the button, mintShowTop and TopMost stay in step. FormClosing saves the menu
    ''' item's state.
    ''' </summary>
    Private Sub mvShowTop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mvShowTop.Click
        '--------------------------------------------------------------------------------
        ' イベント名    : mvShowTop_Click
        ' 処理概要      : メニュー>表示>常に手前に表示
        ' 戻り値        : 
        ' 注意事項      : 
        '--------------------------------------------------------------------------------
        '--------------------------------------------------------------------------------
        ' 変数定義
        '--------------------------------------------------------------------------------
        Dim mbutTemp As ToolStripButton = Nothing

        On Error Resume Next
        If mvShowTop.Checked = True Then
            mintShowTop = 0
            mvShowTop.CheckState = CheckState.Unchecked
            mbutTemp = CType(ToolBar.Items(TBKEY_SHOWTOP), ToolStripButton)
            mbutTemp.CheckState = CheckState.Unchecked
            Me.TopMost = False
        Else
            mintShowTop = 1
            mvShowTop.CheckState = CheckState.Checked
            mbutTemp = CType(ToolBar.Items(TBKEY_SHOWTOP), ToolStripButton)
            mbutTemp.CheckState = CheckState.Checked
            Me.TopMost = True
        End If
    End Sub

    ''' <summary>
    ''' Scroll reports the new value before Value changes. Top becomes the margin minus that value:
    ''' a margin of 10 and a value of 300 give -290. VBar_ValueChanged then sets the same position
    ''' again.
    ''' </summary>
    Private Sub VBar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles VBar.Scroll
        '--------------------------------------------------------------------------------
        ' イベント名    : VBar_Scroll
        ' 処理概要      : スクロールバーがドラックされた時
        ' 戻り値        : 
        ' 注意事項      : 
        '--------------------------------------------------------------------------------
        ImagePanel.Top = 0 - e.NewValue + pclsCONTROL.FORMMARGIN
    End Sub

    ''' <summary>
    ''' Same rule as VBar_Scroll for the horizontal axis: Left is the margin minus the new value.
    ''' </summary>
    Private Sub HBar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles HBar.Scroll
        '--------------------------------------------------------------------------------
        ' イベント名    : HBar_Scroll
        ' 処理概要      : スクロールバーがドラックされた時
        ' 戻り値        : 
        ' 注意事項      : 
        '--------------------------------------------------------------------------------
        ImagePanel.Left = 0 - e.NewValue + pclsCONTROL.FORMMARGIN
    End Sub

    ''' <summary>
    ''' Close and Save As reuse the menu handlers. For the on-top button, the state read here is
    ''' taken as the state from before the click, so Unchecked means switch on. The menu item and
    ''' TopMost are set to match, while the button's own check is left to CheckOnClick.
    ''' </summary>
    Private Sub ToolBar_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ToolBar.ItemClicked
        '--------------------------------------------------------------------------------
        ' イベント名    : Toolbar_ItemCliked
        ' 処理概要      : ツールバーボタン押下時
        ' 戻り値        : 
        ' 注意事項      : 
        '--------------------------------------------------------------------------------
        '--------------------------------------------------------------------------------
        ' 変数定義
        '--------------------------------------------------------------------------------
        Dim mbutTemp As ToolStripButton = Nothing

        ' The separator is an item too, but no button.
        mbutTemp = TryCast(e.ClickedItem, ToolStripButton)
        If mbutTemp Is Nothing Then Exit Sub
        Select Case mbutTemp.Name
            Case TBKEY_CLOSE
                Call mfClose_Click(mfClose, New System.EventArgs())

            Case TBKEY_SAVEAS
                Call mfSaveAs_Click(mfSaveAs, New System.EventArgs())

            Case TBKEY_SHOWTOP
                Select Case mbutTemp.CheckState
                    Case CheckState.Unchecked
                        mintShowTop = 1
                        mvShowTop.CheckState = CheckState.Checked
                        Me.TopMost = True
                    Case CheckState.Checked
                        mintShowTop = 0
                        mvShowTop.CheckState = CheckState.Unchecked
                        Me.TopMost = False
                End Select
                InfoErrorLog("HNS:frmImageViewWin:Toolbar_ItemCliked(" & mbutTemp.CheckState & ")")
        End Select
    End Sub

    Private Sub mfClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mfClose.Click
        '--------------------------------------------------------------------------------
        ' イベント名    : mfClose_Click
        ' 処理概要      : メニュー>ファイル>終了
        ' 戻り値        : 
        ' 注意事項      : 
        '--------------------------------------------------------------------------------
        Me.Close()
    End Sub

    ''' <summary>
    ''' Suggests a file name from pstrURL and preselects the filter that matches the extension of
    ''' the loaded file. It then saves the image in the format given by the extension of the chosen
    ''' name and records the folder for next time.
    ''' </summary>
    Private Sub mfSaveAs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mfSaveAs.Click
        '--------------------------------------------------------------------------------
        ' イベント名    : mfSaveAs_Click
        ' 処理概要      : メニュー>ファイル>名前を付けて保存
        ' 戻り値        : 
        ' 注意事項      : 
        '--------------------------------------------------------------------------------
        Dim strFile As String = ""
        Dim strTitle As String = ""
        Dim intTemp As Integer = 0
        Dim strSavePath As String = ""

        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = "Software\Evdeza\DalreLio\Config"
        ' Starts in the folder last saved to, with the application folder passed as the fallback.
        pclsREG.GetValue("SaveFolder", My.Application.Info.DirectoryPath, strFile)

        'URLから保存するファイル名を取得する
        '/で区切った一番最後をファイル名にする
        intTemp = InStrRev(pstrURL, "/", , CompareMethod.Binary)
        ' When pstrURL has no '/', InStrRev gives 0 and Mid from 1 keeps the whole URL. Example:
        ' ".../pics/cat.png" gives cat.png here and cat after the extension is cut.
        strTitle = Mid(pstrURL, intTemp + 1)

        '拡張子を切り取る
        intTemp = InStrRev(strTitle, ".", , CompareMethod.Binary)
        ' A name with no dot keeps its full text.
        If intTemp > 0 Then
            strTitle = Mid(strTitle, 1, intTemp - 1)
        End If

        With SFD
            ' AddExtension is off, so the typed name must carry its own extension; the save below
            ' chooses the format from that extension alone.
            .AddExtension = False
            .FileName = strTitle
            ' The filter order BMP, JPEG, PNG, GIF fixes the FilterIndex values below: 1 bmp, 2
            ' jpg, 3 png, 4 gif. Only the last four characters of pstrFileName are compared, so an
            ' ending such as .jpeg selects index 1.
            .Filter = "BMP (*.bmp)|*.bmp|JPEG (*.jpg)|*.jpg|PNG (*.png)|*.png|GIF (*.gif)|*.gif"

            '今の拡張子を見て、デフォルトの指定を変える
            Select Case LCase(Strings.Right(pstrFileName, 4))
                Case ".bmp"
                    .FilterIndex = 1
                Case ".png"
                    .FilterIndex = 3
                Case ".jpg"
                    .FilterIndex = 2
                Case ".gif"
                    .FilterIndex = 4
                Case Else
                    .FilterIndex = 1
            End Select

            .InitialDirectory = strFile
            .RestoreDirectory = True
            .Title = "名前を付けて保存"

            If .ShowDialog <> DialogResult.Cancel Then

                intTemp = InStrRev(.FileName, ".", , CompareMethod.Binary)

                ' Math.Max keeps Mid's start at 1 when the name has no dot, so the whole name is
                ' compared. A name with no dot, or with an extension other than the four listed,
                ' matches no case and nothing is saved, but the folder is still recorded below.
                Select Case LCase(Mid(.FileName, Math.Max(intTemp, 1)))
                    Case ".bmp"
                        Me.ImagePanel.Image.Save(.FileName, System.Drawing.Imaging.ImageFormat.Bmp)
                    Case ".jpg"
                        Me.ImagePanel.Image.Save(.FileName, System.Drawing.Imaging.ImageFormat.Jpeg)
                    Case ".gif"
                        Me.ImagePanel.Image.Save(.FileName, System.Drawing.Imaging.ImageFormat.Gif)
                    Case ".png"
                        Me.ImagePanel.Image.Save(.FileName, System.Drawing.Imaging.ImageFormat.Png)
                End Select

                'パスを記録する
                intTemp = InStrRev(.FileName, IO.Path.DirectorySeparatorChar, , CompareMethod.Binary)
                ' Everything before the last directory separator becomes the stored folder; for
                ' example, dir\sub\cat.png stores dir\sub.
                strSavePath = Mid(.FileName, 1, intTemp - 1)
                pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                pclsREG.SubKey = "Software\Evdeza\DalreLio\Config"
                pclsREG.SetValue("SaveFolder", strSavePath)
            End If
        End With

    End Sub

    ''' <summary>
    ''' Puts the image on the clipboard in Bitmap format. Ctrl+C in ImageViewWin_KeyDown does the
    ''' same through Clipboard.SetImage.
    ''' </summary>
    Private Sub meCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles meCopy.Click
        '--------------------------------------------------------------------------------
        ' イベント名    : meCopy_Click
        ' 処理概要      : メニュー>編集>コピー
        ' 戻り値        : 
        ' 注意事項      : 
        '--------------------------------------------------------------------------------
        Clipboard.SetData(System.Windows.Forms.DataFormats.Bitmap, Me.ImagePanel.Image)

    End Sub

    ''' <summary>
    ''' Runs on every change of Value, whether from keys, from a drag or from BasePanel_Resize
    ''' resetting it to 0, and keeps ImagePanel.Top equal to the margin minus the value.
    ''' </summary>
    Private Sub VBar_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VBar.ValueChanged
        '--------------------------------------------------------------------------------
        ' イベント名    : VBar_ValueChanged
        ' 処理概要      : 
        ' 戻り値        : 
        ' 注意事項      : 
        '--------------------------------------------------------------------------------
        ImagePanel.Top = 0 - VBar.Value + pclsCONTROL.FORMMARGIN
    End Sub

    ''' <summary>
    ''' Same rule for the horizontal axis. Left follows HBar.Value for keyboard and code changes as
    ''' well as drags.
    ''' </summary>
    Private Sub HBar_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HBar.ValueChanged
        '--------------------------------------------------------------------------------
        ' イベント名    : HBar_ValueChanged
        ' 処理概要      : 
        ' 戻り値        : 
        ' 注意事項      : 
        '--------------------------------------------------------------------------------
        ImagePanel.Left = 0 - HBar.Value + pclsCONTROL.FORMMARGIN
    End Sub
End Class
