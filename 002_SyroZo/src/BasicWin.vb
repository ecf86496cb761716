' Shows a proxy sign-in dialog asking for a user name and password, and passes the outcome back
' through the shared pstrBWResult string. On load it stacks the controls top to bottom, each
' placed from the one above, then sizes the form to fit and fills both fields from putConf. OK
' rejects an empty field. Otherwise it either stores the user name and converted password in the
' registry or deletes them, depending on the checkbox, then writes a "1" result and closes. Cancel
' writes "0" and closes.
Option Strict On
Option Explicit On

Imports System.Windows.Forms

Public Class BasicWin

    ''' <summary>
    ''' Cursor in effect when the form loaded, saved before switching to the default pointer.
    ''' </summary>
    Dim mcurPrevMousePointer As Cursor = Nothing

    '-----------------------------------------------------------------------
    '　機能： ＯＫボタン処理
    '　引数： sender : 呼び出し元のコントロール
    '         e      : イベント情報
    '　戻値： なし
    '-----------------------------------------------------------------------
    Private Sub OkKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkKey.Click
        Dim stMessage As String = ""
        Dim resultStr As String = ""

        ' The user name is checked before the password, so only the first empty field is reported
        ' and focused.
        If BasicID.Text = "" Then
            stMessage = ""
            stMessage = "　ユーザ名が入力されていません。"
            MsgBox(stMessage, MsgBoxStyle.Critical, pstrMyName)
            BasicID.Focus()
            Exit Sub
        End If

        If BasicPass.Text = "" Then
            stMessage = ""
            stMessage = "　パスワードが入力されていません。"
            MsgBox(stMessage, MsgBoxStyle.Critical, pstrMyName)
            BasicPass.Focus()
            Exit Sub
        End If

        resultStr = CStr(BasicID.Text + ":" + BasicPass.Text)

        ' The hive and subkey are set before the branch because both SetValue and DeleteKey act on
        ' this location.
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = "Software\Evdeza\DalreLio\Config"
        If BasicOpt.CheckState = CheckState.Checked Then
            pclsREG.SetValue("ProxyUserName", BasicID.Text)
            'レジストリへ書くときはパスワードは暗号化する
            pclsREG.SetValue("ProxyHostKey", pclsSYS.ConvPassword2(BasicPass.Text, clsSystem.CPCM.ENCODE))
        Else
            ' Unchecking the option removes both stored values, so a previously remembered login
            ' is not offered again.
            pclsREG.DeleteKey("ProxyUserName")
            pclsREG.DeleteKey("ProxyHostKey")
        End If

        ' Chr(1) separates the "1" flag from the credentials; user "abc" with password "xy" gives
        ' "1", Chr(1), "abc:xy".
        pstrBWResult = CStr("1" + Chr(1) + BasicID.Text + ":" + BasicPass.Text)
        Close()
    End Sub

    '-----------------------------------------------------------------------
    '　機能： フォームクローズ処理
    '　引数： sender : 呼び出し元のコントロール
    '         e      : イベント情報
    '　戻値： なし
    '-----------------------------------------------------------------------
    Private Sub BasicWin_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed

    End Sub
    Private Sub BasicWin_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Any error while clearing TopMost is ignored so closing goes ahead.
        On Error Resume Next
        TopMost = False
    End Sub
    '-----------------------------------------------------------------------
    '　機能： フォームロード処理
    '　引数： sender : 呼び出し元のコントロール
    '         e      : イベント情報
    '　戻値： なし
    '-----------------------------------------------------------------------
    Private Sub BasicWin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The label's width against 60 gives the display scale; a width of 90 sets SIZEPARAM to
        ' 1.5, while exactly 60 leaves SIZEPARAM unchanged.
        If ScaleLabel.Width <> 60 Then
            pclsCONTROL.SIZEPARAM = ScaleLabel.Width / 60
        End If

        '現在のマウスポインタを保存
        mcurPrevMousePointer = Cursor.Current

        'マウスポインタを表示
        Cursor.Current = Cursors.Default

        Dim stMessage As String = ""
        Me.Text = "Proxy認証"
        stMessage = "　Proxyから認証を求められています。" & vbCrLf
        stMessage = stMessage + "　ユーザ名とパスワードの入力が必要です。"
        InfoLabel.Text = stMessage
        '設定用のコントロールをウィンドウに配置
        With pclsCONTROL
            ' Each following Move reads Top and Height of the control above, so these calls must
            ' keep this order.
            .Move(InfoLabel, .FORMMARGIN, .FORMMARGIN, Me.ClientRectangle.Width - .FORMMARGIN_W, -1)
            '説明ラベル下の、ユーザ名用テキスト、ラベルの行の配置
            .Move(Label2, InfoLabel.Left, CInt(InfoLabel.Top + InfoLabel.Height + .FORMMARGIN_H + (BasicID.Height - Label2.Height) / 2), -1, -1)
            ' Both text boxes start at Label2.Left plus Label3's width, so they share one column.
            .Move(BasicID, Label2.Left + Label3.Width, CInt(InfoLabel.Top + InfoLabel.Height + .FORMMARGIN_H), Me.ClientRectangle.Width - (Label2.Left + Label3.Width + .FORMMARGIN_H + .FORMMARGIN), -1)
            'ユーザ名テキスト下の、パスワード用テキスト、ラベルの行の配置
            .Move(Label3, Label2.Left, CInt(BasicID.Top + BasicID.Height + .FORMMARGIN_H + (BasicPass.Height - Label3.Height) / 2), -1, -1)
            .Move(BasicPass, BasicID.Left, CInt(BasicID.Top + BasicID.Height + .FORMMARGIN_H), BasicID.Width, -1)
            'パスワード記憶用チェックボックス
            .Move(BasicOpt, BasicPass.Left, CInt(BasicPass.Top + BasicPass.Height + .FORMMARGIN_H), -1, -1)
            'ボタンの高さを設定
            CancelKey.Height = .BUTTONHEIGHT
            OkKey.Height = .BUTTONHEIGHT
            'ボタンの幅を設定
            CancelKey.Width = .BUTTONWIDTH
            OkKey.Width = .BUTTONWIDTH
            'キャンセルボタンの位置を設定
            .Move(CancelKey, Me.ClientRectangle.Width - (.FORMMARGIN + CancelKey.Width), CInt(BasicOpt.Top + BasicOpt.Height + .FORMMARGIN_H), -1, -1)
            'ＯＫボタンの位置を設定
            .Move(OkKey, CancelKey.Left - (OkKey.Width + .FORMMARGIN_H), CancelKey.Top, -1, -1)
            'フォームの高さ
            Me.Height = CInt(OkKey.Top + OkKey.Height + .FORMMARGIN + pclsSYS.GetFormTitleHeight() + pclsSYS.GetFormBorderSize(clsSystem.GFBSM.HEIGHT) * 2)
        End With
        '設定用初期値配置
        BasicID.Text = putConf.strProxyUserName
        ' Fields are filled after layout; the GotFocus handlers select all, so typing replaces the
        ' prefilled text.
        BasicPass.Text = putConf.strProxyPassword

    End Sub

    Private Sub BasicID_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles BasicID.GotFocus
        Me.BasicID.SelectAll()
    End Sub

    Private Sub BasicPass_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles BasicPass.GotFocus
        Me.BasicPass.SelectAll()
    End Sub

    Private Sub CancelKey_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CancelKey.Click
        ' "0" marks cancellation, and the registry is left untouched.
        pstrBWResult = "0"
        Me.Close()
    End Sub

End Class
