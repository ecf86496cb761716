Option Strict Off
Option Explicit On
Public Class AddHTMLDllWin
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Result of SetDialogShowMode at load. FormClosing restores the mode only when this is 1, so
    ''' -1 or any other value leaves the host window alone.
    ''' </summary>
    Dim mintHMWindowMode As Integer = 0
    ''' <summary>
    ''' Set only after DLLPath_TextChanged has run the registration tool and the COM object could
    ''' then be created. OkKey_Click uses it to skip or repeat the registration prompt.
    ''' </summary>
    Dim mbolRegistFlg As Boolean = False
    ''' <summary>
    ''' Path registered by DLLPath_TextChanged. OkKey_Click compares it case-insensitively with the
    ''' final path to decide whether registration must run again.
    ''' </summary>
    Dim mstrRegistFile As String = ""

    ''' <summary>
    ''' Clears the shared form reference so that it no longer points at this closed dialog.
    ''' </summary>
    Private Sub AddHTMLDllWin_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        pfrmAddHTMLDllWin = Nothing
    End Sub

	''' <summary>
	''' Sizes and places the controls, chooses add or edit mode, and attaches popup help. Every
	''' control's position is computed from the positions of those placed before it, so the Move
	''' calls must keep their order.
	''' </summary>
	Private Sub AddHTMLDllWin_Load(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim itmX As System.Windows.Forms.ListViewItem = Nothing
        Dim lngIDX As Integer = 0

		' A ScaleLabel width other than 60 gives the scale ratio: a width of 75, for example, sets
		' SIZEPARAM to 75 / 60 = 1.25.
		If ScaleLabel.Width <> 60 Then
			pclsCONTROL.SIZEPARAM = CDbl(ScaleLabel.Width) / 60.0#
		End If

		If pclsOF.IsTopMost(HM_HWnd) = True Then
			Me.TopMost = True
		End If

		' The -1 default is kept if the call below fails, and FormClosing then does not restore
		' the mode.
		mintHMWindowMode = -1
		mintHMWindowMode = pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle.ToInt32, True)

        ' コントロール類の表示位置を決定する
		With pclsCONTROL
            OkKey.Width = .BUTTONWIDTH
            CancelKey.Width = .BUTTONWIDTH
            HelpKey.Width = .BUTTONWIDTH
            OkKey.Height = .BUTTONHEIGHT
            CancelKey.Height = .BUTTONHEIGHT
            HelpKey.Height = .BUTTONHEIGHT

            .Move(Label1, .FORMMARGIN, .FORMMARGIN + ((DLLPath.Height - Label1.Height) / 2), -1, -1)
            ' SKey is anchored to the right margin first, because DLLPath stretches from Label1 up
            ' to SKey's left edge. The URL row reuses DLLPath's left edge and width, and the three
            ' buttons are chained leftward from HelpKey on the row below.
            .Move(SKey, Me.ClientRectangle.Width - (.FORMMARGIN + SKey.Width), .FORMMARGIN, -1, -1)
            .Move(DLLPath, Label1.Left + Label1.Width + .FORMMARGIN_H, .FORMMARGIN, SKey.Left - (Label1.Left + Label1.Width + .FORMMARGIN), -1)
            .Move(URLText, DLLPath.Left, DLLPath.Top + DLLPath.Height + .FORMMARGIN_H, DLLPath.Width, -1)
            .Move(Label2, .FORMMARGIN, URLText.Top + ((URLText.Height - Label2.Height) / 2), -1, -1)
            .Move(HelpKey, Me.ClientRectangle.Width - (.FORMMARGIN + HelpKey.Width), URLText.Top + URLText.Height + .FORMMARGIN_H, -1, -1)
            .Move(CancelKey, HelpKey.Left - (.FORMMARGIN_H + CancelKey.Width), HelpKey.Top, -1, -1)
            .Move(OkKey, CancelKey.Left - (.FORMMARGIN_H + OkKey.Width), CancelKey.Top, -1, -1)

            Me.AcceptButton = OkKey
            Me.CancelButton = CancelKey
            ' The form height is set so the client area ends one margin below the buttons, adding
            ' the title bar and twice the border height.
            Me.Height = HelpKey.Top + HelpKey.Height + .FORMMARGIN + pclsSYS.GetFormTitleHeight() + (pclsSYS.GetFormBorderSize(clsSystem.GFBSM.HEIGHT) * 2)

        End With

        Dim clsCtrl As System.Windows.Forms.Control() = pclsCONTROL.GetAllControls(Me)
        ' Labels are left-aligned and vertically centred, so each caption lines up with the field
        ' beside it.
        For Each clsCtrl1 As System.Windows.Forms.Control In clsCtrl
            If TypeOf clsCtrl1 Is System.Windows.Forms.Label Then
                CType(clsCtrl1, System.Windows.Forms.Label).TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            End If
        Next

        ' テキストセット
        If pbolAHDWAddWinFlg = True Then
            ' In add mode the URL field stays disabled until a valid module file is chosen, and
            ' DLLPath_TextChanged then enables it.
            Me.Text = "WEB整形モジュールの追加"
            Label2.Enabled = False
            URLText.Enabled = False
        Else
            Me.Text = "WEB整形モジュールの編集"

            ' URLText is filled before DLLPath on purpose. Setting DLLPath.Text raises
            ' DLLPath_TextChanged, which selects the module's first URL only when URLText is
            ' empty, so the stored URL survives. The path comes from HTMLDLLPathList at the same
            ' index as the selected HTMLDLLList row.
            lngIDX = pclsCONTROL.GetListViewSelectIndex(pfrmSetupEnvWin.HTMLDLLList)
            itmX = pfrmSetupEnvWin.HTMLDLLList.Items(lngIDX)
            URLText.Text = itmX.Text
            DLLPath.Text = pfrmSetupEnvWin.HTMLDLLPathList.Items(itmX.Index).Text
            Label2.Enabled = True
            URLText.Enabled = True

        End If

        Dim strMsg As String = ""
        With Me.HelpCtl
            strMsg = "使用するWEB整形モジュールをフルパスで指定します。" & ChrW(&H3000) & "横のボタンを押すと、選択用のダイアログが表示されます。"
            Call .SetHelpString(Label1, strMsg)
            Call .SetHelpString(DLLPath, strMsg)

            strMsg = "使用するWEB整形モジュールを選択するためのダイアログが表示されます。"
            Call .SetHelpString(SKey, strMsg)

            strMsg = "整形対象とするURLを入力します。 " & vbNewLine
            strMsg = strMsg & "選択したWEB整形モジュールの方に、整形対象となるURLの指定が有る場合は、コンボボックスに設定されますので、その中から選択して使用することで設定する事が出来ますが、ユーザの方で自由に設定する事も出来ます。 "
            Call .SetHelpString(Label2, strMsg)
            Call .SetHelpString(URLText, strMsg)

            strMsg = "設定を確定します。"
            Call .SetHelpString(OkKey, strMsg)

            strMsg = "キャンセルします。"
            Call .SetHelpString(CancelKey, strMsg)

            strMsg = "ヘルプが表示されます。"
            Call .SetHelpString(HelpKey, strMsg)

            ' Only the form's direct child controls get the handler, and the built-in help display
            ' is switched off for each of them so that only the popup appears.
            Dim cltControl As System.Windows.Forms.Control = Nothing
            For Each cltControl In Controls
                .SetShowHelp(cltControl, False)
                AddHandler cltControl.HelpRequested, AddressOf Me.Control_HelpRequested
            Next
        End With
    End Sub

    ''' <summary>
    ''' Shows the help text registered for the sender in Load. Marking the event handled stops it
    ''' from going on to the parent.
    ''' </summary>
    Private Sub Control_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs)

        Call pclsCONTROL.ShowPopupHelp(HelpCtl, sender)
        hlpevent.Handled = True
    End Sub

    ''' <summary>
    ''' Undoes the show mode only when the Load call reported 1.
    ''' </summary>
    Private Sub AddHTMLDllWin_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

		If mintHMWindowMode = 1 Then
			pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle.ToInt32, False)
		End If
	End Sub

	''' <summary>
	''' Closes without touching the setup window's lists. A module registered while the dialog was
	''' open stays registered.
	''' </summary>
	Private Sub CancelKey_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles CancelKey.Click
		Me.Close()
	End Sub

	Private Sub HelpKey_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles HelpKey.Click

        Call System.Windows.Forms.Help.ShowHelp(New System.Windows.Forms.Control, pstrHTMLHelpPath, System.Windows.Forms.HelpNavigator.Topic, "/html/HELPC_ELROZO.html")

    End Sub

    ''' <summary>
    ''' Checks the chosen module file, makes sure its COM class can be created (offering the
    ''' registration tool if not), and refills the URL drop-down from the module. Clearing
    ''' DLLPath.Text on any refusal raises this handler again, which then returns at the empty
    ''' check.
    ''' </summary>
    Private Sub DLLPath_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DLLPath.TextChanged
        Dim strDllFile As String = ""
        Dim strDllPid As String = ""
        Dim strBuf As String = ""
        Dim lngIDX As Integer = 0
        Dim objNt As Object = Nothing
        Dim strMsg As String = ""


        ' An empty path returns without changing the enabled state, so clearing the field after a
        ' failure leaves the URL controls as they were.
        If DLLPath.Text = "" Then
            Exit Sub
        End If

        ' Paths of 8 characters or fewer, and paths to files that do not exist, disable the URL
        ' input.
        If Len(DLLPath.Text) <= 8 Then
            Label2.Enabled = False
            URLText.Enabled = False
            Exit Sub
        End If

        If pclsFS.CheckFile(DLLPath.Text) = False Then
            Label2.Enabled = False
            URLText.Enabled = False
            Exit Sub
        End If

        ' The ProgID is the file name minus its last extension. For example, "C:\m\foo.bar.elrozo"
        ' gives "foo.bar", which is then asked for as "foo.bar.extend".
        strBuf = DLLPath.Text
        lngIDX = InStrRev(Replace(strBuf, "/", "\"), "\")
        strDllFile = Mid(strBuf, lngIDX + 1)
        lngIDX = InStrRev(strDllFile, ".")
        strDllPid = Mid(strDllFile, 1, lngIDX - 1)

        Label2.Enabled = True
        URLText.Enabled = True

        ' From here on errors are ignored: a failed CreateObject leaves objNt as Nothing, and that
        ' is what the checks below test.
        On Error Resume Next

        objNt = Nothing
        strMsg = ""

        objNt = CreateObject(strDllPid & ".extend")
        If objNt Is Nothing Then

            strMsg = DLLPath.Text & vbNewLine
            strMsg = strMsg & vbNewLine
            strMsg = strMsg & "指定されたWEB整形モジュールファイルは、システムのレジストリに登録されていません。" & vbNewLine
            strMsg = strMsg & "WEB整形モジュール登録用ツールを起動してレジストリへの登録を行いますか？"
            ' Yes runs the registration tool with the module path and then retries creation. No,
            ' or a missing tool, clears the path.
            Select Case MsgBox(strMsg, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, pstrMyName)
                Case MsgBoxResult.Yes
                    If pclsFS.CheckFile(pstrRegistToolPath) = False Then
                        strMsg = "WEB整形モジュール登録用ツールが見つかりませんでした。"
                        MsgBox(strMsg, MsgBoxStyle.Critical, pstrMyName)
                        DLLPath.Text = ""
                        Exit Sub
                    End If

                    Call pclsSYS.ShellEx(pstrRegistToolPath, DLLPath.Text, clsSystem.SHEX.shexWSHidden, True, 0)

                    objNt = CreateObject(strDllPid & ".extend")
                    If objNt Is Nothing Then
                        strMsg = "レジストリに登録されていないWEB整形モジュールは使用することが出来ません。"
                        MsgBox(strMsg, MsgBoxStyle.Information, pstrMyName)
                        DLLPath.Text = ""
                        Exit Sub
                    End If

                    ' 登録に成功した時に、登録したWEB整形モジュールのファイルパスを記録しておく。
                    ' でないと、再登録してダイアログが動かした後にキャンセルされると、登録された
                    ' ファイルが有効にならないとかいう悲しい事になるかもしれない
                    Me.mstrRegistFile = DLLPath.Text
                    Me.mbolRegistFlg = True


                Case MsgBoxResult.No


                    strMsg = "レジストリに登録されていないWEB整形モジュールは使用することが出来ません。"
                    MsgBox(strMsg, MsgBoxStyle.Information, pstrMyName)
                    DLLPath.Text = ""
                    Exit Sub

            End Select

        End If

        ' A URL that came from the previous module's list is cleared so the new module's first URL
        ' can be picked below. Text the user typed that is not in the list is kept.
        If URLText.Items.Contains(URLText.Text) Then
            URLText.Text = ""
        End If
        URLText.Items.Clear()

        strBuf = ""
        lngIDX = 0
        ' Reads URLList(0), URLList(1) and so on until an empty string comes back. lngIDX goes
        ' past 10 right after index 10 is added, so at most 11 entries are listed.
        Do


            strBuf = objNt.URLList(lngIDX)

            If strBuf = "" Then
                Exit Do
            End If

            URLText.Items.Add(strBuf)

            lngIDX = lngIDX + 1
            If lngIDX > 10 Then
                Exit Do
            End If

        Loop

        ' The first offered URL is filled in only when the field is empty, which keeps a URL
        ' loaded in edit mode or typed by the user.
        If URLText.Text = "" Then
            If URLText.Items.Count <> 0 Then
                URLText.SelectedIndex = 0
            End If
        End If

        objNt = Nothing

    End Sub

    ''' <summary>
    ''' Selecting all text on focus lets a new value replace the old one in one go.
    ''' </summary>
    Private Sub DLLPath_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles DLLPath.GotFocus
        DLLPath.SelectAll()
    End Sub

    Private Sub URLText_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles URLText.GotFocus
        URLText.SelectAll()
    End Sub

    Private Sub URLText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles URLText.TextChanged

        Dim lngSelPoint As Integer = 0
        Dim strBuf As String = ""
        Dim lngIDX As Integer = 0

        lngSelPoint = URLText.SelectionStart

        ' Texts longer than 7 characters can hold a full scheme. Shorter ones are handled below as
        ' a prefix still being typed.
        If Len(URLText.Text) > 7 Then


            strBuf = LCase(Mid(URLText.Text, 1, 8))

            If "http://" = Mid(strBuf, 1, 7) Then

                URLText.Text = Trim(CheckProtcol((URLText.Text)))

                If Len(URLText.Text) > lngSelPoint Then
                    URLText.SelectionStart = lngSelPoint
                Else
                    URLText.SelectionStart = Len(URLText.Text)
                End If

                Exit Sub

            ElseIf "https://" = strBuf Then

                URLText.Text = Trim(CheckProtcol(URLText.Text))

                If Len(URLText.Text) > lngSelPoint Then
                    URLText.SelectionStart = lngSelPoint
                Else
                    URLText.SelectionStart = Len(URLText.Text)
                End If

                Exit Sub

            End If

            '中間に混じった場合
            lngIDX = InStr(1, URLText.Text, "://")

            If lngIDX = 0 Then

                URLText.Text = "http://" & Trim(URLText.Text)

                If Len(URLText.Text) > lngSelPoint Then
                    URLText.SelectionStart = lngSelPoint + Len("http://")
                Else
                    URLText.SelectionStart = Len(URLText.Text)
                End If

                Exit Sub

            End If

            If Mid(URLText.Text, lngIDX - 1, 1) = "s" Then
                URLText.Text = "https://" & Trim(Mid(URLText.Text, lngIDX + 3))

                If Len(URLText.Text) > lngSelPoint Then
                    URLText.SelectionStart = lngSelPoint + Len("https://")
                Else
                    URLText.SelectionStart = Len(URLText.Text)
                End If

                Exit Sub

            Else

                URLText.Text = "http://" & Trim(Mid(URLText.Text, lngIDX + 3))

                If Len(URLText.Text) > lngSelPoint Then
                    URLText.SelectionStart = lngSelPoint + Len("http://")
                Else
                    URLText.SelectionStart = Len(URLText.Text)
                End If

                Exit Sub

            End If

            '後ろまで指定されていない場合は、補う
        Else

            Select Case Len(URLText.Text)
                Case 1
                    If URLText.Text <> "h" Then
                        URLText.Text = "http://" & Trim(URLText.Text)

                        If Len(URLText.Text) > lngSelPoint Then
                            URLText.SelectionStart = lngSelPoint + Len("http://")
                        Else
                            URLText.SelectionStart = Len(URLText.Text)
                        End If

                        Exit Sub

                    End If

                Case 2
                    If URLText.Text <> "ht" Then
                        URLText.Text = "http://" & Trim(URLText.Text)

                        If Len(URLText.Text) > lngSelPoint Then
                            URLText.SelectionStart = lngSelPoint + Len("http://")
                        Else
                            URLText.SelectionStart = Len(URLText.Text)
                        End If

                        Exit Sub

                    End If

                Case 3
                    If URLText.Text <> "htt" Then
                        URLText.Text = "http://" & Trim(URLText.Text)

                        If Len(URLText.Text) > lngSelPoint Then
                            URLText.SelectionStart = lngSelPoint + Len("http://")
                        Else
                            URLText.SelectionStart = Len(URLText.Text)
                        End If

                        Exit Sub

                    End If

                Case 4
                    If URLText.Text <> "http" Then
                        URLText.Text = "http://" & Trim(URLText.Text)

                        If Len(URLText.Text) > lngSelPoint Then
                            URLText.SelectionStart = lngSelPoint + Len("http://")
                        Else
                            URLText.SelectionStart = Len(URLText.Text)
                        End If

                        Exit Sub

                    End If

                Case 5
                    If URLText.Text <> "http:" Then
                        If URLText.Text <> "https" Then

                            URLText.Text = "http://" & Trim(URLText.Text)

                            If Len(URLText.Text) > lngSelPoint Then
                                URLText.SelectionStart = lngSelPoint + Len("http://")
                            Else
                                URLText.SelectionStart = Len(URLText.Text)
                            End If

                            Exit Sub

                        End If
                    End If

                Case 6
                    If URLText.Text <> "http:/" Then
                        If URLText.Text <> "https:" Then

                            If Mid(URLText.Text, 5, 1) = ":" Then
                                URLText.Text = "http://" & Trim(URLText.Text)

                                If Len(URLText.Text) > lngSelPoint Then
                                    URLText.SelectionStart = lngSelPoint + Len("http://")
                                Else
                                    URLText.SelectionStart = Len(URLText.Text)
                                End If

                                Exit Sub

                            ElseIf Mid(URLText.Text, 5, 1) = "s" Then

                                URLText.Text = "https://" & Trim(URLText.Text)

                                If Len(URLText.Text) > lngSelPoint Then
                                    URLText.SelectionStart = lngSelPoint + Len("https://")
                                Else
                                    URLText.SelectionStart = Len(URLText.Text)
                                End If

                                Exit Sub

                            End If

                        End If

                    End If

                Case 7
                    If URLText.Text <> "http://" Then
                        If URLText.Text <> "https:/" Then

                            If Mid(URLText.Text, 5, 1) = ":" Then
                                URLText.Text = "http://" & Trim(URLText.Text)

                                If Len(URLText.Text) > lngSelPoint Then
                                    URLText.SelectionStart = lngSelPoint + Len("http://")
                                Else
                                    URLText.SelectionStart = Len(URLText.Text)
                                End If

                                Exit Sub

                            ElseIf Mid(URLText.Text, 5, 1) = "s" Then

                                URLText.Text = "https://" & Trim(URLText.Text)

                                If Len(URLText.Text) > lngSelPoint Then
                                    URLText.SelectionStart = lngSelPoint + Len("https://")
                                Else
                                    URLText.SelectionStart = Len(URLText.Text)
                                End If

                                Exit Sub

                            End If

                        End If

                    End If

            End Select

        End If

    End Sub

    ''' <summary>
    ''' Validates the inputs, then appends a row (add mode) or overwrites the selected row (edit
    ''' mode) in both setup window lists at matching indexes, then offers registration steps before
    ''' closing. Every validation failure returns with the dialog still open.
    ''' </summary>
    Private Sub OkKey_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles OkKey.Click
        Dim strDllPath As String = ""
        Dim strDllFile As String = ""
        Dim lngIDX As Integer = 0
        Dim itmX As System.Windows.Forms.ListViewItem = Nothing
        Dim lngLast As Integer = 0
        Dim lngSelIDX As Integer = 0
        Dim strELROZOFilePath As String = "" '旧WEB整形モジュール
        Dim bolElrozoChg As Boolean = False '旧新WEB整形モジュール判定フラグ
        Dim strBuf As String = ""

        If DLLPath.Text = "" Then
            MsgBox("使用するDLLを指定してください。", MsgBoxStyle.Critical, pstrMyName)
            SKey.Focus()
            Exit Sub
        End If

        If URLText.Text = "" Then
            MsgBox("対象となるURLを指定してください。", MsgBoxStyle.Critical, pstrMyName)
            URLText.Focus()
            Exit Sub
        End If

        If pclsFS.CheckFile(DLLPath.Text) = False Then
            MsgBox("指定されたDLLを確認できません。", MsgBoxStyle.Critical, pstrMyName)
            Exit Sub
        End If

        ' The text is split at the last backslash or slash. The list column shows only the file name, and
        ' the full path goes to HTMLDLLPathList.
        lngIDX = InStrRev(Replace(DLLPath.Text, "/", "\"), "\")
        strDllPath = Mid(DLLPath.Text, 1, lngIDX - 1)
        strDllFile = Mid(DLLPath.Text, lngIDX + 1)

        If pbolAHDWAddWinFlg = True Then

            '追加処理

            For lngIDX = 0 To pfrmSetupEnvWin.HTMLDLLList.Items.Count - 1
                If URLText.Text = pfrmSetupEnvWin.HTMLDLLList.Items(lngIDX).Text Then
                    If MsgBoxResult.Yes <> MsgBox(URLText.Text & " は、既に登録されていますが、かまわず登録しますか？", MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, pstrMyName) Then
                        URLText.Focus()
                        Exit Sub
                    Else
                        Exit For
                    End If
                End If
            Next

            ' The URL goes in the first column and the file name in the sub-item. The full path is
            ' appended to HTMLDLLPathList so that both lists keep the same indexes.
            itmX = pfrmSetupEnvWin.HTMLDLLList.Items.Add(URLText.Text)
            itmX.SubItems.Add(strDllFile)
            pfrmSetupEnvWin.HTMLDLLPathList.Items.Add(Me.DLLPath.Text)
            itmX.Selected = True
            itmX.Focused = True

        Else

            '編集処理

            lngSelIDX = pclsCONTROL.GetListViewSelectIndex(pfrmSetupEnvWin.HTMLDLLList)

            ' The row being edited is skipped, so keeping its own URL is not reported as a
            ' duplicate.
            For lngIDX = 0 To pfrmSetupEnvWin.HTMLDLLList.Items.Count - 1
                If lngIDX <> lngSelIDX Then
                    If URLText.Text = pfrmSetupEnvWin.HTMLDLLList.Items(lngIDX).Text Then
                        If MsgBoxResult.Yes <> MsgBox(URLText.Text & " は、既に登録されていますが、かまわず登録しますか？", MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, pstrMyName) Then
                            URLText.Focus()
                            Exit Sub
                        Else
                            Exit For
                        End If
                    End If
                End If
            Next


            pfrmSetupEnvWin.HTMLDLLList.Items(lngSelIDX).Text = URLText.Text
            pfrmSetupEnvWin.HTMLDLLList.Items(lngSelIDX).SubItems(1).Text = strDllFile
            ' Paths are compared case-insensitively. Only a real change keeps the old path so that
            ' it can be offered for unregistering.
            If LCase(pfrmSetupEnvWin.HTMLDLLPathList.Items(lngSelIDX).Text) <> LCase(Me.DLLPath.Text) Then
                'WEB整形モジュールが別の物に変更された場合の処理。
                strELROZOFilePath = pfrmSetupEnvWin.HTMLDLLPathList.Items(lngSelIDX).Text
                bolElrozoChg = True 'WEB整形モジュールに変更あり。旧WEB整形モジュールの登録解除処理を促す。
            End If
            pfrmSetupEnvWin.HTMLDLLPathList.Items(lngSelIDX).Text = Me.DLLPath.Text
            pfrmSetupEnvWin.HTMLDLLList.Items(lngSelIDX).Selected = True
            pfrmSetupEnvWin.HTMLDLLList.Items(lngSelIDX).Focused = True
        End If


        ' レジストリ登録解除、登録処理のダイアログを表示する
        strBuf = ""
        ' All registration prompts are skipped when the registration tool file cannot be found.
        ' The list changes above are kept either way.
        If pclsFS.CheckFile(pstrRegistToolPath) = True Then

            If bolElrozoChg = True Then
                strBuf = "WEB整形モジュールが変更されています。" & vbNewLine
                strBuf = strBuf & "元のWEB整形モジュールをレジストリから登録解除しますか？"
                If MsgBoxResult.Yes = MsgBox(strBuf, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, pstrMyName) Then
                    ' The old module is passed to the tool with "/uninstall" and its path in
                    ' quotes.
                    Call pclsSYS.ShellEx(pstrRegistToolPath, "/uninstall """ & strELROZOFilePath & """", clsSystem.SHEX.shexWSHidden, True, 0)
                End If
            End If

            ' If this dialog already registered the same path, no prompt is shown. A different
            ' path means the final file was not the one registered, so registration is offered
            ' again.
            If Me.mbolRegistFlg = True Then
                ' 既に登録している時に、登録したファイルパスと違えば再登録処理
                If LCase(Me.mstrRegistFile) <> LCase(Me.DLLPath.Text) Then
                    strBuf = "WEB整形モジュールの動作を確実にする為に、レジストリへの登録処理を再度実行します。" & vbNewLine
                    strBuf = strBuf & "改めて登録する必要がなければ「いいえ」を選択して処理をキャンセルして下さい。"
                    If MsgBoxResult.Yes = MsgBox(strBuf, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, pstrMyName) Then
                        Call pclsSYS.ShellEx(pstrRegistToolPath, Me.DLLPath.Text, clsSystem.SHEX.shexWSHidden, True, 0)
                    End If
                End If
            Else
                ' 登録処理されてない時に、登録処理
                strBuf = "WEB整形モジュールのレジストリへの登録処理を実行します。" & vbNewLine
                strBuf = strBuf & "改めて登録する必要がなければ「いいえ」を選択して処理をキャンセルして下さい。"
                If MsgBoxResult.Yes = MsgBox(strBuf, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, pstrMyName) Then
                    Call pclsSYS.ShellEx(pstrRegistToolPath, Me.DLLPath.Text, clsSystem.SHEX.shexWSHidden, True, 0)
                End If
            End If

        End If

        Me.Close()

    End Sub

    ''' <summary>
    ''' Opens a file dialog for .elrozo modules. The start folder is read from the HTMLExpDllFolder
    ''' registry value, with pstrMyPath passed into the read, and a path already typed in DLLPath
    ''' takes priority.
    ''' </summary>
    Private Sub SKey_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles SKey.Click
        Dim strInitDir As String = ""

        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\DalreLio\Config"

            .GetValue("HTMLExpDllFolder", pstrMyPath, strInitDir)
        End With

        If Me.DLLPath.Text <> "" Then
            strInitDir = DLLPath.Text
        End If

        With Me.OFDialog
            .InitialDirectory = strInitDir
            .CheckFileExists = True
            .CheckPathExists = True
            .FileName = "*.elrozo"
            .Filter = "ELROZO (*.elrozo)|*.elrozo"
            .FilterIndex = 0
            .Title = "WEB整形モジュールの選択"

            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ' Assigning the chosen file raises DLLPath_TextChanged, which checks registration
                ' and loads the URL list.
                Me.DLLPath.Text = .FileName
            End If

        End With

    End Sub

    Private Function CheckProtcol(ByVal URL As String) As String
        Dim strProtcol As String = ""
        Dim strBuf As String = ""
        Dim lngIDX As Integer = 0

        strBuf = URL

        ' Only the first five characters pick the scheme. Any other text gets no prefix, and just
        ' its leading schemes are removed.
        Select Case LCase(Mid(strBuf, 1, 5))
            Case "https"
                strProtcol = "https://"

            Case "http:"
                strProtcol = "http://"

        End Select

        Do

            lngIDX = InStr(1, strBuf, "://")
            ' A "://" first found beyond position 6 belongs to the rest of the URL, not a scheme,
            ' so stripping stops there.
            If 0 = lngIDX Then
                Exit Do
            ElseIf lngIDX > 6 Then
                Exit Do
            End If

            strBuf = Mid(strBuf, lngIDX + 3)

        Loop

        Return strProtcol & strBuf

    End Function
End Class
