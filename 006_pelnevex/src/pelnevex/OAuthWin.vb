' Runs the browser sign-in for either Dropbox or a Microsoft account, chosen by pbolDropboxAuth,
' and hands the resulting code to the shared LiveParam.OAuthToken. Load sets up the window and
' starts Timer1, whose first tick builds the authorize URL and navigates WB. WB_Navigated and
' WB_DocumentCompleted then inspect each loaded page. For Microsoft the code comes from the
' redirect URL's query via GetOAuthID, and for Dropbox from the page content; the form closes as
' soon as one is found. The mode set on the parent window in Load is undone in FormClosing.
Namespace pelnevex
Public Class OAuthWin
    Private mbolSignupPageFlg As Boolean = False
    Private mbolLogoutFlg As Boolean = False
    Private mbolLogoutEndFlg As Boolean = False
    Private mbolAddressCheckFlg As Boolean = False
    ''' <summary>
    ''' Holds the result of pclsHM.SetDialogShowMode from Load; FormClosing restores the parent
    ''' window's mode only when this is 1.
    ''' </summary>
    Private mintHMWindowMode As Integer = 0     '秀丸モードレス状態

    '本来のOAuth用URL
    Private ReadOnly OAUTH_AUTHORIZE_URL As String = OAUTH_URL & "authorize"
    Private Const DEFTITLE As String = "OneDriveアカウントへのアプリケーションの登録"

    Private Sub Timer1_Tick(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) Handles Timer1.Tick

        Dim NavigateURL As String = ""

        ' Disabling the timer first makes the tick a one-shot, so navigation starts once, after
        ' Load has returned and the 300 ms interval has passed.
        Me.Timer1.Enabled = False

        If pbolDropboxAuth = True Then
            NavigateURL = "https://www.dropbox.com/oauth2/authorize?" & _
 "response_type=code&" & _
 "client_id=YOUR_DROPBOX_APP_KEY"

        Else
            ' login_hint pre-fills the sign-in page with the stored mail address.
            NavigateURL = OAUTH_AUTHORIZE_URL & _
                  "?client_id=" & LiveParam.ClientID & _
                  "&scope=" & LiveParam.Scope & _
                  "&response_type=code" & _
                  "&redirect_uri=" & LiveParam.RedirectURL & _
                  "&login_hint=" & LiveParam.MailAddress
        End If

        Me.WB.Navigate(NavigateURL)
    End Sub

    Private Sub OAuthWin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '親ウィンドウがダイアログを出している場合でも、
        '子ウィンドウが親ウィンドウの
        'ダイアログの背面にまわるのを防ぎます。

        If pclsSYS.IsTopMost(LiveParam.ParentHWnd) Then
            Me.TopMost = True
        End If
        mintHMWindowMode = -1
        ' The returned value is kept so that FormClosing undoes the change only when this call
        ' reported 1.
        mintHMWindowMode = pclsHM.SetDialogShowMode(LiveParam.ParentHWnd, Me.Handle, True)

        'ヘルプキーの設定
        Me.HelpKey.Enabled = False
        ' The help button is enabled only when a help file path is set and that file exists.
        If pstrHelpFilePath <> "" AndAlso pclsFS.CheckFile(pstrHelpFilePath) = True Then
            Me.HelpKey.Enabled = True
        End If


        If pbolDropboxAuth = True Then
            Me.Text = "Dropboxアカウントの認証"
            Me.InfoLabel.Text = "Dropboxに接続中..."
        Else
            Me.Text = DEFTITLE
            Me.InfoLabel.Text = "Microsoft アカウントへのサインインページに接続中..."

        End If
        ' The label covers the browser area (see Resize) until the first page arrives.
        Me.InfoLabel.Visible = True
        Timer1.Interval = 300
        Timer1.Enabled = True

    End Sub

    Private Sub OAuthWin_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        With pclsCTL
            '各種オブジェクトの大きさを補正

            CloseKey.Height = .BUTTONHEIGHT
            CloseKey.Width = .BUTTONWIDTH
            HelpKey.Height = .BUTTONHEIGHT
            HelpKey.Width = .BUTTONWIDTH

            '各種オブジェクトの位置を補正
            .Move(CloseKey, _
                         CInt(Me.ClientRectangle.Width / 2 - (Me.CloseKey.Width + .FORMMARGIN_H / 2)), _
                         Me.ClientRectangle.Height - (Me.CloseKey.Height + .FORMMARGIN), -1, -1)

            ' Together with the CloseKey placement above, this centers the button pair. With a
            ' client width of 400, button width 80 and FORMMARGIN_H 10, CloseKey sits at 115 and
            ' HelpKey at 205, so the pair spans 115 to 285 around the midline 200.
            .Move(HelpKey, Me.CloseKey.Left + Me.CloseKey.Width + .FORMMARGIN_H, CloseKey.Top, -1, -1)

            Me.WB.Height = Me.CloseKey.Top - .FORMMARGIN_H
        End With

        ' The label is laid exactly over the browser so that it hides the blank control while
        ' loading.
        Me.InfoLabel.Left = WB.Left
        Me.InfoLabel.Top = WB.Top
        Me.InfoLabel.Width = WB.Width
        Me.InfoLabel.Height = WB.Height

    End Sub

    ''' <summary>
    ''' This runs for every way of closing, including the Close button, Escape, and a found code.
    ''' </summary>
    Private Sub OAuthWin_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        '秀丸に制御を戻す
        If mintHMWindowMode = 1 Then pclsHM.SetDialogShowMode(LiveParam.ParentHWnd, Me.Handle, False)

    End Sub

    Private Sub WB_Navigated(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatedEventArgs) Handles WB.Navigated
        Dim strCode As String = ""

        ' For Dropbox the token is read from page content in WB_DocumentCompleted, so this handler
        ' only reveals and focuses the page.
        If pbolDropboxAuth = True Then
            Me.InfoLabel.Visible = False
            WB.Document.Focus()
        Else
            'コードが帰ってきたOAuth認証URLの場合は、コードを返す
            If pbolDropboxAuth = False AndAlso e.Url.Query.Contains("code=") = True Then
                ' Both this handler and WB_DocumentCompleted check the query for a code, so
                ' whichever sees it first closes the form.
                LiveParam.OAuthToken = GetOAuthID(e.Url.Query)
                Me.Close()
            End If

        End If
    End Sub

    Private Sub WB_DocumentCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WB.DocumentCompleted
        Dim strHTML As String

        If pbolDropboxAuth = True Then

            strHTML = Me.WB.Document.Body.InnerHtml

            Dim elem As HtmlElement
            ' The first choice is the value of the element with id auth-code-input. A missing
            ' element or an empty value falls through to scanning the HTML.
            elem = Me.WB.Document.GetElementById("auth-code-input")
            If elem IsNot Nothing Then

                Dim DropboxOAuthID As String = elem.GetAttribute("value")
                If DropboxOAuthID <> "" Then
                    LiveParam.OAuthToken = DropboxOAuthID
                    Me.Close()
                    Exit Sub
                End If
            End If

            Dim strTmp As String = Nothing
            Dim intP1 As Integer = 0
            Dim intP2 As Integer = 0

            intP1 = InStr(1, strHTML, "data-token=", CompareMethod.Text)
            If intP1 > 0 Then
                ' InStr is 1-based, so adding 10 turns its result into the 0-based index just past
                ' the 11-character "data-token="; an opening quote is then skipped.
                intP1 += 11 - 1
                If strHTML(intP1) = """"c Then intP1 += 1
                '末尾検索

                While intP1 + intP2 < strHTML.Length And _
                       strHTML(intP1 + intP2) <> """"c And _
                       strHTML(intP1 + intP2) <> ">"c And strHTML(intP1 + intP2) > " "c
                    ' This counts token characters until it reaches a quote, '>', a space or
                    ' control character, or the end of the text. For <a data-token="XY">, intP1
                    ' becomes 15 after the quote, and intP2 stops at 2.
                    intP2 += 1
                End While

                ' Mid is 1-based, hence intP1 + 1; in the example this yields "XY".
                strTmp = Mid(strHTML, intP1 + 1, intP2)
                If strTmp <> "" Then

                    LiveParam.OAuthToken = strTmp
                    Me.Close()
                    Exit Sub
                End If
            End If
        Else

            Me.InfoLabel.Visible = False

            'コードが帰ってきたOAuth認証URLの場合は、コードを返す
            If e.Url.Query.Contains("code=") = True Then
                LiveParam.OAuthToken = GetOAuthID(e.Url.Query)
                Me.Close()
            End If

        End If


    End Sub

#Region "OAuth関連"
    ''' <summary>
    ''' OAuth認証IDを取得
    ''' </summary>
    ''' <param name="URL"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetOAuthID(ByVal URL As String) As String
        ' Returns the text after the first "code=" up to the next '&' or the end, and returns an
        ' empty string when the input is empty or has no "code=". For "?code=abc&state=1", the
        ' match is at 2, the rest from 7 is "abc&state=1", and the '&' at 4 leaves "abc".
        Dim strWork As String = ""
        Dim intP As Integer = 0

        strWork = URL
        If strWork = "" Then Return ""
        intP = InStr(1, strWork, "code=")
        If intP <= 0 Then Return ""
        strWork = Mid(strWork, intP + Len("code="))

        intP = InStr(1, strWork, "&")
        If intP <= 0 Then Return strWork
        Return Mid(strWork, 1, intP - 1)
    End Function

#End Region

    Private Sub CloseKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseKey.Click
        Me.Close()
    End Sub

    Private Sub HelpKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpKey.Click
        System.Windows.Forms.Help.ShowHelp(New Control, pstrHelpFilePath, HelpNavigator.Topic, pstrHelpContent_OAuth)
    End Sub

    Private Sub OAuthWin_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub WB_PreviewKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles WB.PreviewKeyDown
        ' Escape is also caught here because the browser control receives the keys while it has
        ' focus.
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub
End Class
End Namespace
