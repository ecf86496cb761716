''' <summary>
''' A modal dialog that gets a shared link for the file in TargetFileName, which the caller must set
''' before OK is pressed. The user chooses read-only or read-write, OK requests the link from
''' pclsSD, and on success the link is copied to the clipboard. Both buttons close the form.
''' </summary>
Public Class SDLinkWin
    Public TargetFileName As String = ""

    Private Sub frmSDLinkWin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Me.ScaleLabel.Width <> 60 Then
            pclsCONTROL.SIZEPARAM = ScaleLabel.Width / 60
        End If

        ' The base width of 250 is scaled by the factor from ScaleLabel, for example 312.5 at a
        ' factor of 1.25.
        Me.Width = 250 * pclsCONTROL.SIZEPARAM

        With pclsCONTROL
            OkKey.Height = .BUTTONHEIGHT
            OkKey.Width = .BUTTONWIDTH
            CancelKey.Height = .BUTTONHEIGHT
            CancelKey.Width = .BUTTONWIDTH

            .Move(MakeOpt0, .FORMMARGIN, .FORMMARGIN, -1, -1)
            .Move(MakeOpt1, MakeOpt0.Left, MakeOpt0.Top + MakeOpt0.Height + .FORMMARGIN_H, -1, -1)

            ' Cancel sits at the right edge, and OK sits to its left on the same row.
            .Move(CancelKey, Me.ClientRectangle.Width - (CancelKey.Width + .FORMMARGIN), MakeOpt1.Top + MakeOpt1.Height + .FORMMARGIN_H, -1, -1)
            .Move(OkKey, CancelKey.Left - (OkKey.Width + .FORMMARGIN_H), CancelKey.Top, -1, -1)

            Me.Height = OkKey.Top + OkKey.Height + .FORMMARGIN + pclsSYS.GetFormTitleHeight + pclsSYS.GetFormBorderSize(clsSystem.GFBSM.HEIGHT) * 2

            ' InfoPanel covers the whole client area so that it can hide the controls while a
            ' request runs. It stays hidden until OK is pressed.
            .Move(InfoPanel, 0, 0, Me.ClientRectangle.Width, Me.ClientRectangle.Height)
        End With

        InfoPanel.Visible = False

    End Sub


    Private Sub CancelKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelKey.Click
        Me.Close()
    End Sub

    Private Sub OkKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkKey.Click

        Dim strMode As String
        Dim strURLBuf As String
        Dim strMSGBuf As String
        Dim i As Integer

        '操作不可に設定
        Me.Enabled = False

        InfoPanel.TextAlign = ContentAlignment.MiddleCenter
        InfoPanel.Text = "共有リンクの取得処理中・・・"
        InfoPanel.Visible = True
        '解除処理中のコントロール
        Me.ControlBox = False
        Me.Refresh()

        ' Mode 0 requests a read-only link and mode 1 a read-write link.
        If MakeOpt0.Checked = True Then
            'READONLY
            i = 0
        Else
            'READWRITE
            i = 1
        End If
        strURLBuf = pclsSD.GetLinkURL(TargetFileName, i)

        strMSGBuf = ""
        InfoPanel.Visible = False
        '操作不能を解除
        Me.ControlBox = True
        Me.Enabled = True
        Me.Refresh()

        ' An empty string from GetLinkURL is treated as failure.
        If strURLBuf = "" Then
            strMSGBuf = strMSGBuf & "共有リンクが取得できませんでした。"
            MsgBox(strMSGBuf, MsgBoxStyle.Critical, pstrMyName)
        Else

            'クリップボードにコピー
            Clipboard.SetDataObject(strURLBuf, True)

            strMSGBuf = strMSGBuf & "共有リンクを取得してクリップボードにコピーしました。"
            MsgBox(strMSGBuf, MsgBoxStyle.Information, pstrMyName)
        End If

        Me.Close()
    End Sub

End Class
