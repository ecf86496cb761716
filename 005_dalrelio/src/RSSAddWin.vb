''' <summary>
''' A dialog for adding an RSS feed. Load lays out the controls, puts the parent window into dialog
''' mode, and pre-fills the title and URL from two temporary files when the first line of one of
''' them matches the toolbar's address bar. OK checks both fields, then builds an HTML
''' "&lt;DT&gt;&lt;A …&gt;" line. It inserts a new record into the shared parrstrRSS array just
''' before the entry whose ID is "_E", then calls WriteRSSFile. Closing restores the parent's mode
''' only if Load set it.
''' </summary>
Public Class RSSAddWin
    ''' <summary>
    ''' Holds the value returned by SetDialogShowMode in Load; FormClosing reverts the parent only
    ''' when this is 1.
    ''' </summary>
    Private mintHMWindowMode As Integer = 0

    Private Sub RSSAddWin_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

        ' Clears the shared reference to this form once it has closed.
        pfrmRSSAddWin = Nothing

    End Sub

    Private Sub RSSAddWin_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' Any other value returned by Load's call leaves the parent window's mode as it is.
        If mintHMWindowMode = 1 Then
            pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle, False)
        End If

    End Sub


    Private Sub RSSAddWin_Load(sender As Object, e As EventArgs) Handles Me.Load

        With pclsCONTROL
            ' SIZEPARAM becomes the ratio of ScaleLabel's width to 60, e.g. 90 gives 1.5; at
            ' exactly 60 the previous value is kept.
            If ScaleLabel.Width <> 60 Then
                .SIZEPARAM = ScaleLabel.Width / 60 '100%
            End If

            If pclsOF.IsTopMost(HM_HWnd) = True Then

                Me.TopMost = True
            End If

            mintHMWindowMode = -1

            '親ｳｨﾝﾄﾞｳのﾓｰﾄﾞ変更
            mintHMWindowMode = pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle, True)

            ' Records this form's handle as the current top window.
            pintTopWindowHwnd = Me.Handle

        End With

        With pclsCONTROL
            'フォームを設定する

            Me.Text = "RSSフィードの追加"
            Label1.Text = "　追加するRSSフィード情報を入力してください。"
            .Move(Label1, .FORMMARGIN, .FORMMARGIN)
            .Move(Label2, Label1.Left, Label1.Top + Label1.Height + .FORMMARGIN_H + ((RSSTitle.Height - Label2.Height) / 2), -1, -1)

            ' The inputs start right of the wider of Label2 and Label3, so both boxes share a left
            ' edge; on a tie Label2 is used. The width fills the client area minus three margins,
            ' that label and the button column.
            If Label2.Width > Label3.Width Then
                .Move(RSSTitle, Label2.Left + Label2.Width + .FORMMARGIN_H, Label1.Top + Label1.Height + .FORMMARGIN_H, Me.ClientRectangle.Width - (.FORMMARGIN * 3 + Label2.Width + .BUTTONWIDTH))
                .Move(Label3, Label2.Left, RSSTitle.Top + RSSTitle.Height + .FORMMARGIN_H + ((RSSURL.Height - Label3.Height) / 2))
                .Move(RSSURL, RSSTitle.Left, RSSTitle.Top + RSSTitle.Height + .FORMMARGIN_H, RSSTitle.Width)
            ElseIf Label2.Width < Label3.Width Then
                .Move(RSSTitle, Label3.Left + Label3.Width + .FORMMARGIN_H, Label1.Top + Label1.Height + .FORMMARGIN_H, Me.ClientRectangle.Width - (.FORMMARGIN * 3 + Label3.Width + .BUTTONWIDTH))
                .Move(Label3, Label2.Left, RSSTitle.Top + RSSTitle.Height + .FORMMARGIN_H + ((RSSURL.Height - Label3.Height) / 2))
                .Move(RSSURL, RSSTitle.Left, RSSTitle.Top + RSSTitle.Height + .FORMMARGIN_H, RSSTitle.Width)
            Else
                .Move(RSSTitle, Label2.Left + Label2.Width + .FORMMARGIN_H, Label1.Top + Label1.Height + .FORMMARGIN_H, Me.ClientRectangle.Width - (.FORMMARGIN * 3 + Label2.Width + .BUTTONWIDTH))
                .Move(Label3, Label2.Left, RSSTitle.Top + RSSTitle.Height + .FORMMARGIN_H + ((RSSURL.Height - Label3.Height) / 2))
                .Move(RSSURL, RSSTitle.Left, RSSTitle.Top + RSSTitle.Height + .FORMMARGIN_H, RSSTitle.Width)
            End If
            ' The three buttons stack in a column to the right of the title box, starting at the
            ' top margin.
            .Move(OkKey, RSSTitle.Left + RSSTitle.Width + .FORMMARGIN_H, .FORMMARGIN, .BUTTONWIDTH, .BUTTONHEIGHT)
            .Move(CancelKey, OkKey.Left, OkKey.Top + OkKey.Height + .FORMMARGIN_H, .BUTTONWIDTH, .BUTTONHEIGHT)
            .Move(HelpKey, CancelKey.Left, CancelKey.Top + CancelKey.Height + .FORMMARGIN_H, .BUTTONWIDTH, .BUTTONHEIGHT)

            AcceptButton = OkKey
            CancelButton = CancelKey
            ' The form height is the bottom of HelpKey plus a margin, the title bar and two border
            ' thicknesses.
            Me.Height = HelpKey.Top + HelpKey.Height + .FORMMARGIN + pclsSYS.GetFormTitleHeight + pclsSYS.GetFormBorderSize(clsSystem.GFBSM.HEIGHT) * 2
        End With
        '全てのラベルのテキストを左寄せ・上下中央にする

        For Each itm As System.Windows.Forms.Control In pclsCONTROL.GetAllControls(Me)
            If TypeOf itm Is System.Windows.Forms.Label Then
                Dim Label As System.Windows.Forms.Label

                Label = CType(itm, System.Windows.Forms.Label)

                Label.TextAlign = ContentAlignment.MiddleLeft
            End If
        Next

        Dim strHETFilename As String = "", strHEUFilename As String = ""
        Dim strTitle As String = "", strURL As String = "", strText As String = ""
        Dim i As Integer = 0

        ' With no temp-file handle set yet, the parent handle is used to name the temp files.
        If HM_HWnd_Tempfile = 0 Then
            HM_HWnd_Tempfile = HM_HWnd
            InfoErrorLog("RSSAddWin_Load HM_HWnd_Tempfile=" & HM_HWnd_Tempfile)
        End If

        'ﾃﾝﾎﾟﾗﾘﾌｧｲﾙ名作成()
        strHETFilename = pstrTempDir & "\HET" & HM_HWnd_Tempfile & ".tmp"
        ' The HEU file's first line is compared with the address bar; the HET file supplies the
        ' title and URL through GetRSSInfo.
        strHEUFilename = pstrTempDir & "\HEU" & HM_HWnd_Tempfile & ".tmp"

        InfoErrorLog("RSSAddWin_Load strHETFilename=" & strHETFilename)

        Dim objEncode As System.Text.Encoding

        '読込用ﾃﾝﾎﾟﾗﾘﾌｧｲﾙのエンコードを取得する
        objEncode = pclsFS.CheckFileCode(strHEUFilename)
        ' When no encoding is detected, code page 932 is used.
        If objEncode Is Nothing Then objEncode = System.Text.Encoding.GetEncoding(932)

        '読込用ﾃﾝﾎﾟﾗﾘﾌｧｲﾙから1行読み込む
        strText = pclsFS.TextFileReadAll(strHEUFilename, objEncode.CodePage)

        If strText = "" Then

        Else
            ' InStr gives the 1-based position of the first CRLF, or 0. For "abc" & vbCrLf & "x"
            ' it returns 4 and Mid keeps "abc"; without a CRLF the whole text stays.
            i = InStr(1, strText, vbCrLf, CompareMethod.Text)

            If i Then
                strText = Mid(strText, 1, i - 1)
            End If

            ' The fields are only pre-filled when the temp file's first line equals the address
            ' bar text.
            If strText = pfrmToolbarWin.AddressBar.Text Then

                Call GetRSSInfo(strHETFilename, strTitle, strURL)

                If LCase(Mid(strURL, 1, 5)) = "http:" Or _
                    LCase(Mid(strURL, 1, 6)) = "https:" Then

                ElseIf strURL <> "" Then

                    On Error Resume Next
                    Dim objURL As System.Uri
                    Dim objNewURL As System.Uri
                    Dim strNewURL As String

                    objURL = New System.Uri(strText)
                    objNewURL = New System.Uri(objURL, strURL)
                    strNewURL = objNewURL.AbsoluteUri
                    If strNewURL <> "" Then
                        strURL = strNewURL
                    End If

                End If

                RSSTitle.Text = strTitle
                RSSURL.Text = strURL

            End If
        End If

        'HMｾﾝﾀｰに移動する
        pclsHM.ShowCenter(Me)

        With HLPCtl

            strText = "RSSフィード名を入力します。"
            .SetHelpString(RSSTitle, strText)

            strText = "RSSフィードのURLを入力します。"
            .SetHelpString(RSSURL, strText)

            strText = "OKボタンです。"
            .SetHelpString(OkKey, strText)

            strText = "キャンセルボタンです。"
            .SetHelpString(CancelKey, strText)

            strText = "ヘルプを表示します。"
            .SetHelpString(HelpKey, strText)

            Dim itm As System.Windows.Forms.Control = Nothing

            ' Each control gets its built-in help turned off, and its F1 request routed to
            ' Control_HelpRequested.
            For Each itm In pclsCONTROL.GetAllControls(Me)
                Call .SetShowHelp(itm, False)
                AddHandler itm.HelpRequested, AddressOf Control_HelpRequested
            Next

        End With
    End Sub


    Private Sub Control_HelpRequested(sender As Object, hlpevent As System.Windows.Forms.HelpEventArgs)
        pclsCONTROL.ShowPopupHelp(HLPCtl, sender)
        ' Marking the event handled stops WinForms from passing the request on to parent controls.
        hlpevent.Handled = True
    End Sub

    Private Sub CancelKey_Click(sender As Object, e As EventArgs) Handles CancelKey.Click

        Me.Close()

    End Sub

    Private Sub HelpKey_Click(sender As Object, e As EventArgs) Handles HelpKey.Click
        Help.ShowHelp(New Control, pstrHTMLHelpPath, HelpNavigator.Topic, "/html/RSSADDWIN.html")
    End Sub

    Private Sub OkKey_Click(sender As Object, e As EventArgs) Handles OkKey.Click
        Dim lngIndex As Integer = 0
        Dim strHTML As String = ""
        Dim UE As String = ""
        Dim i As Integer = 0

        If RSSTitle.Text = "" Then
            MsgBox("名前が入力されていません。", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, pstrMyName)
            RSSTitle.Focus()
            Exit Sub
        End If

        If RSSURL.Text = "" Then
            MsgBox("URLが入力されていません。", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, pstrMyName)
            RSSURL.Focus()
            Exit Sub
        End If

        ' i ends as the index of the first "_E" entry, which is the insertion point.
        For i = 0 To UBound(parrstrRSS)

            If parrstrRSS(i).ID = "_E" Then
                Exit For
            End If

        Next

        ' Counts the characters before the first "<" in that entry, i.e. its indent. For "
        ' </DL>", InStr gives 5, so lngIndex is 4 and the new line is indented 8 spaces.
        lngIndex = InStr(1, parrstrRSS(i).SRC, "<")

        lngIndex = lngIndex - 1

        ' The same time value becomes both ADD_DATE and the new record's ID ("I" & UE).
        UE = pclsOF.UnixTime(Now, clsOldFunction.UTM.DECODE)

        ' Quotes in the URL become %22. In the title, "&" is escaped first so the entities added
        ' after it are not escaped twice.
        strHTML = Space(lngIndex + 4) & "<DT><A HREF=""" & RSSURL.Text.Replace("""", "%22") & """ ADD_DATE=""" & UE & """>" & RSSTitle.Text.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;") & "</A>"

        'ﾚｲﾔｰ情報を再構築する
        Dim strNewArea(10000) As RSSINFO
        ' strParent is never assigned, so the new record's Parent is empty.
        Dim strParent As String = ""

        Dim j As Integer = 0
        Dim Index As Integer = 0

        'EOFに関しては終了のみ

        For j = 0 To UBound(parrstrRSS)
            ' Copying stops at the EOF entry, and only its ID is carried over.
            If parrstrRSS(j).ID = "EOF" Then
                strNewArea(Index).ID = "EOF"
                Exit For
            End If

            ' At index i the new record is written first, then the "_E" entry, which shifts every
            ' later entry down by one.
            If i = j Then
                strNewArea(Index).ID = "I" & UE
                strNewArea(Index).Parent = strParent
                strNewArea(Index).SRC = strHTML
                strNewArea(Index).Title = RSSTitle.Text
                strNewArea(Index).URL = RSSURL.Text
                Index = Index + 1

                strNewArea(Index) = parrstrRSS(j)
                Index = Index + 1
            Else
                strNewArea(Index) = parrstrRSS(j)
                Index = Index + 1
            End If

            ' Each source entry is blanked after it is copied.
            parrstrRSS(j).ID = ""
            parrstrRSS(j).Parent = ""
            parrstrRSS(j).SRC = ""
            parrstrRSS(j).Title = ""
            parrstrRSS(j).URL = ""
        Next

        ' All 10001 slots are copied back, so parrstrRSS must hold at least that many.
        For j = 0 To UBound(strNewArea)
            parrstrRSS(j) = strNewArea(j)
        Next

        WriteRSSFile()

        ' The new URL and the edit flag are left in shared variables after the array is written.
        pstrNewRSSItemURL = RSSURL.Text
        pbolEditFavFlg = True

        Me.Close()

    End Sub

    Private Sub RSSTitle_GotFocus(sender As Object, e As EventArgs) Handles RSSTitle.GotFocus
        ' Selecting all on focus lets typing replace the whole value.
        RSSTitle.SelectAll()
    End Sub

    Private Sub RSSURL_GotFocus(sender As Object, e As EventArgs) Handles RSSURL.GotFocus
        RSSURL.SelectAll()
    End Sub
End Class
