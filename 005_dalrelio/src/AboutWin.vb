Public Class AboutWin
    ''' <summary>
    ''' Holds the result of SetDialogShowMode from Load; -1 means that call did not give a value,
    ''' and only a value of 1 makes FormClosing reverse the dialog mode.
    ''' </summary>
    Private mlngHMWindowMode As Integer = -1
    ''' <summary>
    ''' Set by RegKey_Click so that the next close request is cancelled once; FormClosing clears it
    ''' again.
    ''' </summary>
    Private mintFLg As Boolean = False
    Private Sub AboutWin_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) _
                                                                    Handles Me.FormClosed
        ' Releases the shared reference to this window once it has closed.
        pfrmAboutWin = Nothing
    End Sub

    Private Sub AboutWin_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) _
                                                                        Handles Me.FormClosing


        'フラグが立っていたらここで終了
        If mintFLg = True Then
            e.Cancel = True
            mintFLg = False
            Exit Sub
        End If

        ' Undoes the dialog mode only when Load's call returned 1, so a failed or different result
        ' leaves the host window untouched.
        If (mlngHMWindowMode = 1) Then
            pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle.ToInt32, False)
        End If
        pintTopWindowHwnd = 0

    End Sub

    Private Sub AboutWin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                                            Handles MyBase.Load

        ' ScaleLabel's width is compared with a base of 60 to get a scale ratio. For example, a
        ' width of 90 gives SIZEPARAM 1.5. When the width is exactly 60, SIZEPARAM keeps whatever
        ' value it had before.
        If (Me.ScaleLabel.Width <> 60) Then
            pclsCONTROL.SIZEPARAM = (Me.ScaleLabel.Width / 60)
        End If

        Dim strSpecial As String = ""

        ' From here on, a failing statement is skipped and Load carries on, so the window still
        ' opens even if a host call fails.
        On Error Resume Next
        If (pclsOF.IsTopMost(HM_HWnd) = True) Then
            Me.TopMost = True
        End If
        ' Reset to -1 before the call so that, if the call raises an error and is skipped,
        ' FormClosing sees -1 and does not try to undo the mode.
        mlngHMWindowMode = -1
        mlngHMWindowMode = pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle.ToInt32, True)

        ' Recorded as the current top window while the dialog is open; FormClosing sets it back to
        ' 0.
        pintTopWindowHwnd = Me.Handle
        Me.Text = pstrMyName & "について"
        AppTitle.Text = pstrMyName

        strSpecial = pstrAboutString
        ' The second and third version parts are joined with no separator. For example, 1, 2, 3
        ' gives "Version 1.23" followed by the special string.
        AppVer.Text = "Version " & pintVer & "." & pintVer2 & pintVer3 & strSpecial

        AppCopyright.Text = "copyright (c) 2010 - 2026 (有)サンプル商会"
        imgcopy.Text = "TKFP.DLL (c) Kaito.  http://tkfp.example/"


        Label1.Text = "秀シリーズのサポートは："
        Label2.Text = "秀シリーズの最新版は："
        BBSURL.Text = "http://www.vendor.example/support/"
        SiteURL.Text = "http://download.vendor.example/"
        OkKey.Text = "ＯＫ"

        With pclsCONTROL
            ' Each control is placed relative to the one placed just before it, so the order of
            ' these calls matters. Moving a control earlier in the chain shifts everything after
            ' it.
            .Move(Me.AppIcon, .FORMMARGIN, .FORMMARGIN, -1, -1)
            .Move(Me.AppTitle, Me.AppIcon.Left + Me.AppIcon.Width + .FORMMARGIN_H, Me.AppIcon.Top, -1, -1)
            .Move(Me.AppVer, Me.AppTitle.Left, Me.AppTitle.Top + Me.AppTitle.Height + .FORMMARGIN_H, -1, -1)
            .Move(Me.AppCopyright, Me.AppVer.Left, Me.AppVer.Top + Me.AppVer.Height + .FORMMARGIN_H, -1, -1)
            .Move(Me.MailAddress, Me.AppCopyright.Left, Me.AppCopyright.Top + Me.AppCopyright.Height + .FORMMARGIN_H, -1, -1)

            .Move(Me.imgcopy, Me.MailAddress.Left, Me.MailAddress.Top + Me.MailAddress.Height + _
                                                                            .FORMMARGIN_H, -1, -1)

            ' This width uses the form width before it is recalculated further down, which is why
            ' Line and LINE2 are resized again once Me.Width is set.
            .Move(Me.Line, .FORMMARGIN, Me.imgcopy.Top + Me.imgcopy.Height + .FORMMARGIN_H, Me.Width - .FORMMARGIN_W, -1)

            .Move(Me.Label1, .FORMMARGIN, Me.Line.Top + Me.Line.Height + .FORMMARGIN_H, -1, -1)
            .Move(Me.BBSURL, Me.Label1.Left + Me.Label1.Width + .FORMMARGIN_H, Me.Label1.Top, -1, -1)
            .Move(Me.Label2, .FORMMARGIN, Me.Label1.Top + Me.Label1.Height + .FORMMARGIN_H, -1, -1)
            .Move(Me.SiteURL, Me.BBSURL.Left, Me.Label2.Top, -1, -1)
            .Move(Me.VCKey, Me.SiteURL.Left, Me.SiteURL.Top + Me.SiteURL.Height + .FORMMARGIN_H, -1, -1)

            .Move(Me.LINE2, .FORMMARGIN, Me.VCKey.Top + Me.VCKey.Height + .FORMMARGIN_H, _
                                                                            Me.Width - .FORMMARGIN_W, -1)

            ' DLabel is given the button text so its width can be measured. With a label width of
            ' 80, a margin of 10 and BUTTONWIDTH 75, OkKey becomes 90 wide; otherwise it stays at
            ' BUTTONWIDTH.
            DLabel.Text = OkKey.Text
            If ((Me.DLabel.Width + .FORMMARGIN) > .BUTTONWIDTH) Then
                OkKey.Width = Me.DLabel.Width + .FORMMARGIN
            Else
                OkKey.Width = .BUTTONWIDTH
            End If
            .Move(Me.OkKey, Me.BBSURL.Left + Me.BBSURL.Width + .FORMMARGIN_H, AppTitle.Top, _
                                                                        -1, .BUTTONHEIGHT)

            ' The form width is taken from the right edge of OkKey plus a margin and the frame
            ' border on both sides.
            Me.Width = OkKey.Left + OkKey.Width + .FORMMARGIN + (pclsSYS.GetFormBorderSize(clsSystem.GFBSM.WIDTH) * 2)

            Line.Width = Me.ClientRectangle.Width - .FORMMARGIN_W

            LINE2.Width = Me.ClientRectangle.Width - .FORMMARGIN_W

            ' RegKey is right-aligned inside the client area, one margin in from the edge.
            .Move(Me.RegKey, _
                    Me.ClientRectangle.Width - (Me.RegKey.Width + .FORMMARGIN), _
                    Me.LINE2.Top + Me.LINE2.Height + .FORMMARGIN_H, -1, -1)

            '上位2つ
            .Move(Me.Label3, .FORMMARGIN, (Me.RegKey.Height - Me.Label3.Height) / 2 + Me.RegKey.Top, -1, -1)
            .Move(Me.RegOpt1, Me.Label3.Left + Me.Label3.Width + .FORMMARGIN_H, _
                                        (Me.RegKey.Height - Me.RegOpt1.Height) / 2 + Me.RegKey.Top, -1, -1)
            .Move(Me.RegOpt2, Me.RegOpt1.Left + Me.RegOpt1.Width + .FORMMARGIN_H, Me.RegOpt1.Top, -1, -1)

            ' The form height adds the title bar and both border thicknesses to the bottom of
            ' RegKey.
            Me.Height = Me.RegKey.Top + Me.RegKey.Height + .FORMMARGIN + pclsSYS.GetFormTitleHeight() + _
                                                             (pclsSYS.GetFormBorderSize(clsSystem.GFBSM.HEIGHT) * 2)

            '動的に可視非可視を設定
            If (IsSwRegister() = True) Then
                RegOpt1.Enabled = True
                RegOpt1.Checked = True
                RegOpt2.Enabled = False
                RegKey.Visible = False
            Else
                RegOpt2.Enabled = True
                RegOpt2.Checked = True
                RegOpt1.Enabled = False
                RegKey.Visible = True
            End If

        End With

    End Sub

    Private Sub OkKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                                                    Handles OkKey.Click

        Me.Close()

    End Sub

    Private Sub MailAddress_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                                                    Handles MailAddress.Click

        Dim strTmp As String = ""

        On Error Resume Next

        strTmp = "mailto:" & Me.MailAddress.Text
        ' The mail address label is opened through the shell with a mailto prefix, and the window
        ' closes whether or not that succeeds.
        pclsSYS.ShellEx(strTmp, "", clsSystem.SHEX.shexWSNormal, False, 0)
        Me.Close()

    End Sub

    Private Sub BBSURL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                                            Handles BBSURL.Click

        Dim strTmp As String = ""

        On Error Resume Next

        strTmp = Me.BBSURL.Text
        pclsSYS.ShellEx(strTmp, "", clsSystem.SHEX.shexWSNormal, False, 0)
        Me.Close()

    End Sub

    Private Sub SiteURL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                                            Handles SiteURL.Click

        Dim strTmp As String = ""

        On Error Resume Next

        strTmp = Me.SiteURL.Text
        pclsSYS.ShellEx(strTmp, "", clsSystem.SHEX.shexWSNormal, False, 0)
        Me.Close()

    End Sub

    Private Sub RegKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                                            Handles RegKey.Click
        'フラグを立てる
        mintFLg = True

        'TKFP登録処理
        pfrmSWInfoWin = Nothing
        ' A new SWInfoWin is created on each click and shown modally, so the registration check
        ' below runs only after that dialog has closed.
        pfrmSWInfoWin = New SWInfoWin

        pfrmSWInfoWin.ShowDialog()

        ' Refreshes the registration options so they reflect what the dialog may have changed.
        If (IsSwRegister() = True) Then
            RegOpt1.Enabled = True
            RegOpt1.Checked = True
            RegOpt2.Enabled = False
            RegKey.Visible = False
        Else
            RegOpt2.Enabled = True
            RegOpt2.Checked = True
            RegOpt1.Enabled = False
            RegKey.Visible = True
        End If

    End Sub

    Private Sub VCKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                                            Handles VCKey.Click

        'バージョンチェック処理の実行
        Dim vc As New clsVersion
        With vc
            .VersionCheckScriptPath = pstrMyPath & "\hmexnet_hmvc.vbs"
            .SoftwareTitle = pstrMyName
            ' Built from the major, minor and build parts of this program's file version.
            .SoftwareNowVersion = pclsSYS.GetMyFileInfo(clsSystem.GMFI.gmfiVerMajor) + _
                                    pclsSYS.GetMyFileInfo(clsSystem.GMFI.gmfiVerMinor) + _
                                    pclsSYS.GetMyFileInfo(clsSystem.GMFI.gmfiVerBuild)
            .SoftwareDownloadURL = "http://download.vendor.example/software/dalrelionet.html#download"
            .SoftwareHelpFilePath = pstrHTMLHelpPath
            .SoftwareHelpTopic = "html/HELPC_VC.html"
            .SoftwareBetaFlg = pbolBetaFlg

            ' A result of 1 closes this window; results 0 and 2 leave it open.
            Select Case .CheckNewVersion()
                Case 1
                    Me.Close()
                Case 0
                Case 2
            End Select
        End With
        vc = Nothing

    End Sub

End Class
