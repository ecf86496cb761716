''' <summary>
''' Shows a dialog that asks for a user name and password, either for a URL protected by Basic
''' authentication or for a proxy, depending on pbolBWRunFlg. The outcome goes back to the caller
''' through the shared pstrBWResult. Load scales and lays out the controls, pre-fills any known
''' credentials and disables the main window through pclsHM. OK validates the fields, stores or
''' removes saved credentials according to the BasicOpt checkbox, and writes the result. Closing
''' re-enables the main window only when Load reported modal mode, and FormClosed then clears
''' pfrmBasicWin.
''' </summary>
Public Class BasicWin

#Region "ローカル変数"
    ''' <summary>
    ''' Holds the cursor that was in effect when the form loaded; Load saves it before switching to
    ''' the default arrow.
    ''' </summary>
    Dim mcurPrevMousePointer As System.Windows.Forms.Cursor = Nothing

    Dim mbolLoadFlg As Boolean = False
    ''' <summary>
    ''' Set from the return value of SetDialogShowMode in Load. FormClosing uses it to decide
    ''' whether the main window must be released.
    ''' </summary>
    Dim mintHMWindowMode As Integer = 0         '//0.非モーダルダイアログ/1.モーダルダイアログ
#End Region

    ''' <summary>
    ''' Clears the shared form reference once this instance has closed.
    ''' </summary>
    Private Sub BasicWin_FormClosed(ByVal sender As Object,
                                    ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        '//モードレスダイアログの場合
        pfrmBasicWin = Nothing

    End Sub

    Private Sub BasicWin_FormClosing(ByVal sender As Object,
                                     ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Runs while this form's handle is still valid, so SetDialogShowMode gets the same handle
        ' that Load passed it.
        If mintHMWindowMode = 1 Then
            pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle, False)
        End If

    End Sub

    Private Sub BasicWin_Load(sender As Object, e As EventArgs) Handles Me.Load

        Dim strInfoMsg As String = ""
        Dim strWRS() As String = Nothing
        Dim strOpt As String = ""
        Dim intOpt As Integer = 0

        '//メニュー部分のサイズ調整
        If ScaleLabel.Width <> 60 Then
            ' ScaleLabel is expected to be 60 wide, so its measured width gives the layout scale
            ' factor; for example, a width of 90 makes SIZEPARAM 1.5.
            pclsCONTROL.SIZEPARAM = ScaleLabel.Width / 60
        End If


        mbolLoadFlg = True
        mcurPrevMousePointer = System.Windows.Forms.Cursor.Current
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        '//一番上か調べる
        If pclsOF.IsTopMost(HM_HWnd) = True Then
            Me.TopMost = True
        End If

        '//メインウィンドウを使用不能にする
        mintHMWindowMode = -1
        ' Because of the -1 set just before, a call that never returns leaves the mode at -1, and
        ' FormClosing then skips the release.
        mintHMWindowMode = pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle, True)

        pintTopWindowHwnd = Me.Handle

        OkKey.Height = pclsCONTROL.BUTTONHEIGHT
        CancelKey.Height = pclsCONTROL.BUTTONHEIGHT

        '//コントロールの移動/サイズ変更
        If pbolBWRunFlg = False Then
            '//通常モード
            Me.Text = "Basic認証"
            strInfoMsg = "　リクエストされたURLは、Basic認証が設定されており、アクセスするには"
            strInfoMsg = strInfoMsg & "ユーザ名とパスワードの入力が必要です。"
            InfoLabel.Text = strInfoMsg

            With pclsCONTROL
                Call .Move(InfoLabel, .FORMMARGIN, .FORMMARGIN, Me.ClientRectangle.Width - .FORMMARGIN_W)
                ' Offsets the label by half the height difference to centre it on its text box;
                ' with a 20-high box and a 14-high label, it sits 3 lower.
                Call .Move(Label2, InfoLabel.Left, InfoLabel.Top + InfoLabel.Height + .FORMMARGIN_H + (BasicID.Height - Label2.Height) / 2)
                ' Label3's width serves as the shared label column, so both text boxes start at
                ' the same left edge and end FORMMARGIN from the right.
                Call .Move(BasicID, Label2.Left + Label3.Width, InfoLabel.Top + InfoLabel.Height + .FORMMARGIN_H,
                           Me.ClientRectangle.Width - (Label2.Left + Label3.Width + .FORMMARGIN_H + .FORMMARGIN))
                Call .Move(Label3, Label2.Left, BasicID.Top + BasicID.Height + .FORMMARGIN_H + (BasicPass.Height - Label3.Height) / 2)
                Call .Move(BasicPass, BasicID.Left, BasicID.Top + BasicID.Height + .FORMMARGIN_H, BasicID.Width)
                Call .Move(BasicOpt, BasicPass.Left, BasicPass.Top + BasicPass.Height + .FORMMARGIN_H)

                CancelKey.Height = .BUTTONHEIGHT
                OkKey.Height = .BUTTONHEIGHT
                CancelKey.Width = .BUTTONWIDTH
                OkKey.Width = .BUTTONWIDTH

                ' Cancel sits at the right margin, and OK sits to its left with a FORMMARGIN_H
                ' gap.
                Call .Move(CancelKey, Me.ClientRectangle.Width - (.FORMMARGIN + CancelKey.Width), BasicOpt.Top + BasicOpt.Height + .FORMMARGIN_H)
                Call .Move(OkKey, CancelKey.Left - (OkKey.Width + .FORMMARGIN_H), CancelKey.Top)

                ' Converts the bottom of the client content into an outer form height by adding
                ' the title bar and the top and bottom borders.
                Me.Height = OkKey.Top + OkKey.Height + .FORMMARGIN + pclsSYS.GetFormTitleHeight + pclsSYS.GetFormBorderSize(clsSystem.GFBSM.HEIGHT) * 2
            End With

            For Each obj As Control In pclsCONTROL.GetAllControls(Me)
                If TypeOf obj Is Label Then
                    DirectCast(obj, Label).TextAlign = ContentAlignment.MiddleLeft
                End If
            Next

            strOpt = ""
            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            pclsREG.SubKey = "Software\Evdeza\DalreLio\Authorization"
            ' Saved credentials are stored under a value named by the URL itself; the "" default
            ' leaves strOpt empty, so nothing is pre-filled.
            pclsREG.GetValue(pstrBWURL, "", strOpt)
            pclsREG.GetValue("BasicOpt", 0, intOpt)
            If intOpt = 1 Then
                BasicOpt.CheckState = CheckState.Checked
            End If

            If strOpt <> "" Then
                ' Reverses the ConvPassword encoding that OkKey_Click applies when saving.
                strOpt = ConvPassword(strOpt, CPCM.DECODE)
                ' The decoded value is expected as "user:password". It is split at the first colon
                ' only, so the password may hold colons.
                strWRS = Split(strOpt, ":", 2)
                BasicID.Text = strWRS(0)
                BasicPass.Text = strWRS(1)
                strOpt = ""
            End If

        Else
            '//プロキシーモード
            Me.Text = "Proxy認証"
            strInfoMsg = "　Proxyから認証を求められています。" & vbCrLf
            strInfoMsg = strInfoMsg & "　ユーザ名とパスワードの入力が必要です。"
            InfoLabel.Text = strInfoMsg

            With pclsCONTROL

                Call .Move(InfoLabel, .FORMMARGIN, .FORMMARGIN, Me.ClientRectangle.Width - .FORMMARGIN_W)
                Call .Move(Label2, InfoLabel.Left, InfoLabel.Top + InfoLabel.Height + .FORMMARGIN_H + (BasicID.Height - Label2.Height) / 2)
                Call .Move(BasicID, Label2.Left + Label3.Width, InfoLabel.Top + InfoLabel.Height + .FORMMARGIN_H,
                           Me.ClientRectangle.Width - (Label2.Left + Label3.Width + .FORMMARGIN_H + .FORMMARGIN))
                Call .Move(Label3, Label2.Left, BasicID.Top + BasicID.Height + .FORMMARGIN_H + (BasicPass.Height - Label3.Height) / 2)
                Call .Move(BasicPass, BasicID.Left, BasicID.Top + BasicID.Height + .FORMMARGIN_H, BasicID.Width)
                Call .Move(BasicOpt, BasicPass.Left, BasicPass.Top + BasicPass.Height + .FORMMARGIN_H)

                CancelKey.Height = .BUTTONHEIGHT
                OkKey.Height = .BUTTONHEIGHT
                CancelKey.Width = .BUTTONWIDTH
                OkKey.Width = .BUTTONWIDTH

                Call .Move(CancelKey, Me.ClientRectangle.Width - (.FORMMARGIN + CancelKey.Width), BasicOpt.Top + BasicOpt.Height + .FORMMARGIN_H)
                Call .Move(OkKey, CancelKey.Left - (OkKey.Width + .FORMMARGIN_H), CancelKey.Top)

                Me.Height = OkKey.Top + OkKey.Height + .FORMMARGIN + pclsSYS.GetFormTitleHeight + pclsSYS.GetFormBorderSize(clsSystem.GFBSM.HEIGHT) * 2

            End With

            ' In proxy mode the fields are pre-filled from the current environment values instead
            ' of the registry.
            BasicID.Text = EnvValue.ProxyUserName
            BasicPass.Text = EnvValue.ProxyPassword
        End If

        pclsHM.ShowCenter(Me)

        Call IconMove(3002)

    End Sub

    Private Sub BasicID_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BasicID.GotFocus

        ' Selecting all on focus lets new typing replace the old entry.
        BasicID.SelectAll()

    End Sub

    Private Sub BasicPass_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BasicPass.GotFocus

        BasicPass.SelectAll()

    End Sub

    Private Sub CancelKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelKey.Click

        ' "0" tells the caller that the user cancelled.
        pstrBWResult = "0"
        Me.Close()

    End Sub

    Private Sub OkKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkKey.Click

        Dim strOpt As String = ""

        ' The user name is checked before the password; on an empty field the dialog stays open
        ' and focus returns to that field.
        If BasicID.Text = "" Then
            MsgBox("　ユーザ名が入力されていません。", MsgBoxStyle.Critical, pstrMyName)
            BasicID.Focus()
            Exit Sub
        End If

        If BasicPass.Text = "" Then
            MsgBox("　パスワードが入力されていません。", MsgBoxStyle.Critical, pstrMyName)
            BasicPass.Focus()
            Exit Sub
        End If

        ' Uses the same "user:password" layout that Load splits after decoding.
        strOpt = BasicID.Text & ":" & BasicPass.Text
        strOpt = ConvPassword(strOpt, CPCM.ENCODE)

        If pbolBWRunFlg = False Then
            ' Checked saves the encoded pair under this URL; unchecked removes that URL's entry.
            ' Either way BasicOpt records the choice for the next load.
            If BasicOpt.CheckState = CheckState.Checked Then
                pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                pclsREG.SubKey = "Software\Evdeza\DalreLio\Authorization"
                pclsREG.SetValue(pstrBWURL, strOpt)
                pclsREG.SetValue("BasicOpt", 1)
            Else
                pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                pclsREG.SubKey = "Software\Evdeza\DalreLio\Authorization"
                pclsREG.DeleteKey(pstrBWURL)
                pclsREG.SetValue("BasicOpt", 0)
            End If

            ' The result is "1", then a Chr(1) separator, then the encoded pair.
            pstrBWResult = "1" & Chr(1) & strOpt
        Else

            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            pclsREG.SubKey = "Software\Evdeza\DalreLio\Config"
            ' Checked saves the proxy credentials, with the password encoded by ConvPassword2.
            ' Unchecked deletes them and keeps the entered values only in EnvValue.
            If BasicOpt.CheckState = CheckState.Checked Then
                pclsREG.SetValue("ProxyUserName", BasicID.Text)
                pclsREG.SetValue("ProxyHostKey", pclsSYS.ConvPassword2(BasicPass.Text, clsSystem.CPCM.ENCODE))
            Else
                pclsREG.DeleteKey("ProxyUserName")
                pclsREG.DeleteKey("ProxyHostKey")
                EnvValue.ProxyUserName2 = BasicID.Text
                EnvValue.ProxyPassword2 = BasicPass.Text
            End If

            ' Unlike URL mode, the proxy result carries the pair unencoded.
            pstrBWResult = "1" & Chr(1) & BasicID.Text & ":" & BasicPass.Text
        End If

        Me.Close()

    End Sub


End Class
