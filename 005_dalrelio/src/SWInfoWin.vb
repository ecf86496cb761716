''' <summary>
''' Shows a shareware registration dialog. On load it scales and lays out its controls from the
''' bottom up, fills the message label, and may keep the close button disabled for a countdown
''' driven by Timer1. A code typed into PassWordBox is checked by its length and by CheckSWPass,
''' then saved and read back with GetSwPass, and only a matching read-back counts as success. While
''' the form is open, it records its handle in pintTopWindowHwnd and asks pclsHM to switch the
''' dialog show mode; closing undoes both and clears pfrmSWInfoWin.
''' </summary>
Public Class SWInfoWin

    Public Message As String = "" '表示するメッセージ
    ''' <summary>
    ''' Only values of 10 or more start the countdown, and anything above 20 is cut to 20; values
    ''' below 10, not just 0, leave the close button usable at once.
    ''' </summary>
    Public CloseTime As Integer = 0   '閉じることをできるようになるのに必要な時間（秒）０なら何もしない。
    Public ShowMode As Boolean = False '表示の仕方
    ''' <summary>
    ''' Holds the value SetDialogShowMode returns in Load; FormClosing switches the mode back only
    ''' when this is 1.
    ''' </summary>
    Private mintHMWindowMode As Integer = 0

    Private Sub SWInfoWin_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        pfrmSWInfoWin = Nothing
    End Sub

    Private Sub SWInfoWin_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        '選択中のDialog表示に
        If mintHMWindowMode = 1 Then
            pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle.ToInt32, False)
        End If
        '選択中のwindow表示に
        pintTopWindowHwnd = 0
    End Sub


    Private Sub frmSWInfoWin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strMsg As String

        Dim WinFmt As clsControl
        '表示サイズの調整
        If (ScaleLabel.Width <> 60) Then
            ' Stores the ratio of the label's actual width to its design width of 60, so 90 pixels
            ' gives 1.5; a width of exactly 60 leaves SIZEPARAM untouched.
            pclsCONTROL.SIZEPARAM = (ScaleLabel.Width / 60)
        End If
        'HOMING WINDOW最前面チェック
        If pclsOF.IsTopMost(HM_HWnd) Then Me.TopMost = True
        '選択中のDialog表示に
        mintHMWindowMode = -1
        mintHMWindowMode = pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle.ToInt32, True)
        '選択中のwindow表示に
        pintTopWindowHwnd = Me.Handle.ToInt32
        WinFmt = pclsCONTROL
        RegKey.Height = WinFmt.BUTTONHEIGHT
        DLabel.Text = ""
        DLabel.Text = "登録(&R)"
        LinkLabel1.Text = "送金方法について"
        '閉じるボタンのゼロリセット
        CloseKey.Height = WinFmt.BUTTONHEIGHT
        CloseKey.Width = WinFmt.BUTTONWIDTH
        ' Layout runs bottom-up: each later Move uses the Top of the control placed before it, so
        ' reordering these calls shifts every position above. The close button is centred
        ' horizontally.
        WinFmt.Move(CloseKey, (Me.ClientRectangle.Width - CloseKey.Width) / 2, Me.ClientRectangle.Height - (WinFmt.FORMMARGIN + pclsSYS.GetFormTitleHeight), -1, -1)
        '区切線の移動と長さ調整（BOTTOM）
        WinFmt.Move(Line2, WinFmt.FORMMARGIN, CloseKey.Top - (Line2.Height + WinFmt.FORMMARGIN_H), Me.ClientRectangle.Width - WinFmt.FORMMARGIN_W, -1)
        '登録ボタンの移動
        WinFmt.Move(RegKey, Me.ClientRectangle.Width - (WinFmt.FORMMARGIN + RegKey.Width), Line2.Top - (WinFmt.FORMMARGIN_H + RegKey.Height), -1, -1)
        WinFmt.Move(Label2, WinFmt.FORMMARGIN, (RegKey.Height - Label2.Height) / 2 + RegKey.Top, -1, -1)
        ' PassWordBox starts just right of Label2 and stretches toward RegKey's left edge; Label2
        ' and PassWordBox are both centred vertically on RegKey.
        WinFmt.Move(PassWordBox, Label2.Left + Label2.Width + WinFmt.FORMMARGIN_H, (RegKey.Height - PassWordBox.Height) / 2 + RegKey.Top, RegKey.Left - (Label2.Left + Label2.Width + WinFmt.FORMMARGIN), -1)
        '区切線の移動と長さ調整（TOP）
        WinFmt.Move(Line, WinFmt.FORMMARGIN, Label2.Top - (Line.Height + WinFmt.FORMMARGIN_H), Me.ClientRectangle.Width - WinFmt.FORMMARGIN_W, -1)
        WinFmt.Move(LinkLabel1, (Me.ClientRectangle.Width - LinkLabel1.Width) / 2, Line.Top - (LinkLabel1.Height + WinFmt.FORMMARGIN_H), -1, -1)
        'メッセージ表示ラベル自動調整
        WinFmt.Move(Label1, WinFmt.FORMMARGIN, WinFmt.FORMMARGIN, Me.ClientRectangle.Width - WinFmt.FORMMARGIN_W, LinkLabel1.Top - WinFmt.FORMMARGIN_H * 3)
        WinFmt = Nothing

        strMsg = ""
        strMsg = "　" & pstrMyName & "は、シェアウェアです。"
        strMsg = strMsg & "継続してご利用になる場合は作者に送金していただく必要があります。" & vbCrLf & vbCrLf & "　送金方法につきましては、ヘルプにてご確認くださいますようお願いします。"
        strMsg = strMsg & "下にある「送金方法について」をクリックするとヘルプが表示されます。" & vbCrLf
        strMsg = strMsg & "　送金の手続きはとても簡単なものです。シェアウェアに対するご理解よろしくお願いします。" & vbCrLf & vbCrLf & "　既に暗証番号をお持ちの場合は暗証番号を入力して「登録」ボタンを押してください。"
        ' Message is overwritten here, so any text a caller set before showing the form is
        ' replaced.
        Message = strMsg
        Label1.Text = strMsg
        '指定秒数（最大２０秒）経たないと閉じることができないようにする
        Me.CancelButton = CloseKey
        ' With CloseTime 25, the value is cut to 20 and the button shows the countdown text; it
        ' becomes enabled after 20 ticks of 1000 ms.
        If CloseTime >= 10 Then
            If CloseTime > 20 Then CloseTime = 20
            CloseKey.Enabled = False
            CloseKey.Text = "後" & CloseTime & "秒"
            Timer1.Interval = 1000
            Timer1.Enabled = True
        Else
            CloseKey.Enabled = True
            CloseKey.Text = "閉じる"
        End If

    End Sub

    Private Sub CloseKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseKey.Click
        Me.Close()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The timer is stopped while the tick is handled and restarted only if time remains, so
        ' each tick lowers CloseTime once and the timer stays off after the button is enabled.
        Timer1.Enabled = False
        CloseTime -= 1
        If CloseTime <= 0 Then
            CloseKey.Text = "閉じる"
            CloseKey.Enabled = True
        Else
            If CloseKey.Text <> "閉じる" Then
                CloseKey.Text = "後" & CloseTime & "秒"
            End If
            Timer1.Enabled = True
        End If

    End Sub

    Private Sub LinkLabel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkLabel1.Click
        ' Opens the registration topic inside the HTML help file at pstrHTMLHelpPath, with a new
        ' Control as the parent.
        Help.ShowHelp(New Control(), pstrHTMLHelpPath, HelpNavigator.Topic, "/html/swreg.html")
    End Sub

    Private Sub RegKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RegKey.Click
        Dim strKey As String = ""
        Dim strDecode As String = ""
        Dim strResult As String = ""
        Dim intLen As Integer = 0

        strKey = PassWordBox.Text
        If strKey = "" Then
            MsgBox("暗証番号を入力してください。", vbCritical + vbOKOnly, pstrMyName)
            PassWordBox.Focus()
            PassWordBox.SelectAll()
            Exit Sub
        End If
        intLen = strKey.Length
        ' Only codes of exactly 19 or 27 characters reach CheckSWPass; any other length gets the
        ' same warning as a failed check.
        If intLen <> 19 And intLen <> 27 Then
            MsgBox("入力した暗証番号が間違っていないか確認してください。", vbExclamation + vbOKOnly, pstrMyName)
            PassWordBox.Focus()
            PassWordBox.SelectAll()
            Exit Sub
        End If
        If CheckSWPass(strKey) = False Then
            MsgBox("入力した暗証番号が間違っていないか確認してください。", vbExclamation + vbOKOnly, pstrMyName)
            PassWordBox.Focus()
            PassWordBox.SelectAll()
            Exit Sub
        End If
        ' The save is verified by reading the stored code back, and only an exact match with the
        ' typed code counts as registered.
        Call SaveSwPass(strKey)
        strDecode = GetSwPass()
        If strKey = strDecode Then
            '登録完了
            PassWordBox.TextAlign = HorizontalAlignment.Center
            PassWordBox.Text = "送金済み"
            PassWordBox.Enabled = False
            RegKey.Enabled = False
            strResult = ""
            strResult = strResult & "送金登録が完了しました。" & vbCrLf & vbCrLf & "ライセンスのご購入ありがとうございます。" & "今後とも" & pstrMyName & "をよろしくお願いします。"
            MsgBox(strResult, vbInformation + vbOKOnly, pstrMyName)
            Me.Close()
            Exit Sub
        Else
            '再登録しても復号出来ない。
            strResult = ""
            ' On a mismatch the form stays open with its inputs still enabled, so the user can try
            ' again.
            strResult = strResult & "暗証の保存処理でエラーが発生しました。" & vbCrLf & "一旦、Windowsを再起動したのちに、登録処理を行ってみてください。" & vbCrLf & "どうしてもうまく登録できない場合は、お問い合わせくださいますようお願いします。"
            MsgBox(strResult, vbCritical + vbOKOnly, pstrMyName)
        End If
    End Sub

End Class
