''' <summary>
''' Runs a modal-style login dialog that exchanges its values through shared variables. Load sizes
''' and lays out the controls, fills the fields from pstrLIWUserName and pstrLIWPassword, and sets
''' pintLIWKeycode to -1. OK writes the entered text back and sets pintLIWKeycode to 0 before
''' closing, while Cancel closes without touching them. Load registers the dialog with pclsHM, and
''' FormClosed reverts that only when the registration returned 1. Both F1 and the Help button open
''' the same help topic.
''' </summary>
Public Class LoginWin
    '
    ' HMからの画面表示モード
    '   0:    そのまま表示するタイプ(フォームは閉じるまで表示がブロックされない)
    '   -1以外:  HMモードに切り替える必要があるタイプ
    Private mintHMWindowMode As Integer = 0
    '
    Private Sub UserName_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UserName.GotFocus
        '
        UserName.SelectAll()
        '
    End Sub

    Private Sub Password_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Password.GotFocus
        '
        Password.SelectAll()
        '
    End Sub

    Private Sub OkKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkKey.Click
        '
        pstrLIWUserName = UserName.Text
        pstrLIWPassword = Password.Text
        ' Zero tells the caller OK was pressed, because Load set -1 and every other way of closing
        ' leaves it there.
        pintLIWKeycode = 0
        '
        Me.Close()
        '
    End Sub

    Private Sub CancelKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelKey.Click
        ' Leaves pintLIWKeycode at -1 and the shared user name and password unchanged.
        Me.Close()
    End Sub

    Private Sub HelpKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpKey.Click
        System.Windows.Forms.Help.ShowHelp(New Control, pstrHTMLHelpPath, HelpNavigator.Topic, "/html/HELPC_LOGINWIN.html")
    End Sub

    Private Sub LoginWin_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        '
        'フォームが閉じる時に、HMモードの変更が必要なら、元に戻す
        If (mintHMWindowMode = 1) Then
            ' Only mode 1 is reverted, so a result of 0 or the -1 default skips the restore.
            pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle, False)
        End If
        '
    End Sub

    Private Sub LoginWin_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        '
        'キーボードで操作
        Select Case e.KeyCode
            Case Keys.F1
                System.Windows.Forms.Help.ShowHelp(New Control, pstrHTMLHelpPath, HelpNavigator.Topic, "/html/HELPC_LOGINWIN.html")
                ' This reaches the form first only because Load sets KeyPreview to True.
                e.Handled = True
            Case Else
        End Select
        '
    End Sub

    Private Sub LoginWin_Load(sender As Object, e As EventArgs) Handles Me.Load
        '
        'フォームのスケール設定
        If (ScaleLabel.Width <> 60) Then
            ' ScaleLabel is 60 wide at base scale, so a measured width of 90 gives SIZEPARAM 90 /
            ' 60 = 1.5.
            pclsCONTROL.SIZEPARAM = ScaleLabel.Width / 60
        End If

        'Topmost状態の取得
        If (pclsOF.IsTopMost(HM_HWnd) = True) Then '一応HM
            '
            'フォームをトップにする
            Me.TopMost = True
        End If
        '
        'HMへ表示モードの変更が必要かを通知
        mintHMWindowMode = -1 'デフォルトの値としてHMへ返す値を入れておく
        ' Replaces the -1 default with the value HM returns, which FormClosed checks.
        mintHMWindowMode = pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle, True)
        pintTopWindowHwnd = Me.Handle
        '
        'コマンドボタン類の初期設定
        With pclsCONTROL
            OkKey.Height = .BUTTONHEIGHT
            CancelKey.Height = .BUTTONHEIGHT
            HelpKey.Height = .BUTTONHEIGHT
            OkKey.Width = .BUTTONWIDTH
            CancelKey.Width = .BUTTONWIDTH
            HelpKey.Width = .BUTTONWIDTH

            '各項目を配置し直す
            .Move(Label1, .FORMMARGIN, .FORMMARGIN, -1, -1)
            ' Text boxes start to the right of the Label3 column and stretch to the client width
            ' minus the margins.
            .Move(UserName, Label3.Width + .FORMMARGIN_H * 3, Label1.Top + Label1.Height + .FORMMARGIN_H, Me.ClientRectangle.Width - (Label3.Width + .FORMMARGIN_H * 5), -1)
            ' Centres the label on its text box, so a box 24 high and a label 16 high put the
            ' label 4 below the box top.
            .Move(Label2, Label1.Left, CInt((UserName.Height - Label2.Height) / 2 + UserName.Top), -1, -1)
            .Move(Password, UserName.Left, UserName.Top + UserName.Height + .FORMMARGIN_H, UserName.Width, -1)
            .Move(Label3, Label2.Left, CInt((Password.Height - Label3.Height) / 2 + Password.Top), -1, -1)
            ' Buttons are placed right to left, each anchored to the left edge of the previous
            ' one.
            .Move(HelpKey, Me.ClientRectangle.Width - (HelpKey.Width + .FORMMARGIN), Password.Top + Password.Height + .FORMMARGIN_H, -1, -1)
            .Move(CancelKey, HelpKey.Left - (CancelKey.Width + .FORMMARGIN_H), HelpKey.Top, -1, -1)
            .Move(OkKey, CancelKey.Left - (OkKey.Width + .FORMMARGIN_H), CancelKey.Top, -1, -1)
            '
            'フォーム高さを設定
            Me.Height = OkKey.Top + OkKey.Height + .FORMMARGIN + pclsSYS.GetFormTitleHeight + pclsSYS.GetFormBorderSize(clsSystem.GFBSM.HEIGHT) * 2
            '
        End With
        '
        'すべてのラベルを左寄せ(テキストボックスに対してのラベル)
        Dim clsCTRL() As Control = pclsCONTROL.GetAllControls(Me)
        For Each clsIDX As Control In clsCTRL
            If (TypeOf clsIDX Is System.Windows.Forms.Label) Then
                ' Applies to every Label returned by GetAllControls, not only the two field
                ' captions.
                DirectCast(clsIDX, Label).TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            End If
        Next
        '
        pintLIWKeycode = -1
        '
        'F1キーをフォームで受け取る
        Me.KeyPreview = True
        ' Pre-fills the fields so a retry shows the values from the previous attempt.
        UserName.Text = pstrLIWUserName
        Password.Text = pstrLIWPassword
        '
        'フォームタイトル設定
        Me.Text = pstrLIWHostTitle & "へのログイン処理"
        Label1.Text = "ユーザ名とパスワードを入力してください。"
        '
    End Sub
End Class
