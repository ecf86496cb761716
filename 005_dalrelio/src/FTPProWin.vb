' Edits one registered server entry (pintFPWShowMode 0, named by the setup window's selected list
' item) or creates a new one (mode 1), for a plain FTP server, a Dropbox account or a OneDrive
' account. Load lays out three stacked panels that the STree nodes switch between, fills the
' fields from the entry's registry key, and relies on ServerType_SelectedIndexChanged to enable or
' hide the controls that fit the chosen type. OkKey_Click validates the fields in a fixed order,
' may run a connection or authorization test through pclsTKFP, pclsDB or pclsSD, and writes every
' setting under the entry's key. In edit mode it also moves caches and access keys to the new name
' when the title changed. Results reach the caller through shared globals such as pstrFPWTitle,
' pstrFPWHostName, pstrFPWPassword and pintFPWKeyCode, which is 0 after a save and -1 after Cancel
' or a dialog closed in new mode.
Imports pelnevex

Public Class FTPProWin
    ''' <summary>
    ''' Holds what pclsHM.SetDialogShowMode returned in Load; FormClosing undoes that mode only when
    ''' this is 1, so the -1 start value means nothing is undone.
    ''' </summary>
    Private mintHMWindowMode As Integer = 0

    ''' <summary>
    ''' Set only in new mode, where Load swaps the wait cursor for the default one; FormClosing puts
    ''' it back.
    ''' </summary>
    Private mcurOldMousePointer As Cursor

    ''' <summary>
    ''' Validates, optionally tests, saves and then closes the dialog. Every failed check exits
    ''' before anything is written to the registry, so a rejected OK leaves the stored entry as it
    ''' was. After the checks pass, the saving branches, the shared-address prompt and the per-mode
    ''' follow-up run in that order, and Me.Close comes last.
    ''' </summary>
    Private Sub OkKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkKey.Click
        ' l becomes True when there is no setup window or the title differs, ignoring case, from
        ' the list's current text. It decides both whether the duplicate-name loop runs in edit
        ' mode and whether the rename migration near the end runs.
        Dim l As Boolean = False
        Dim strWork As String = ""
        Dim strWork2 As String = ""
        Dim strOriginalMessage As String = ""
        Dim i As Integer
        Dim j As Integer
        Dim strArray() As String

        Dim lgIdx As Integer

        Dim blnIsDropbox As Boolean = False
        Dim blnIsSkydrive As Boolean = False

        ' Index 0 is an FTP account, 1 Dropbox and 2 OneDrive, matching the order Load adds the
        ' items; any other index leaves both flags False and is handled like FTP.
        Select Case ServerType.SelectedIndex
            Case 1
                blnIsDropbox = True
            Case 2
                blnIsSkydrive = True
            Case Else
        End Select

        ' Each failed check follows one pattern: show the message, select the STree node whose
        ' panel holds the field (node 0 for basic settings, node 1 for the advanced panel), focus
        ' that field and exit. Selecting the node fires STree_AfterSelect, which makes the right
        ' panel visible before Focus is called.
        If Len(Title.Text) = 0 Then
            MsgBox("登録名が入力されていません。", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, pstrMyName)
            If STree.SelectedNode.Index <> 0 Then
                STree.SelectedNode = STree.Nodes(0)
            End If
            Title.Focus()
            Exit Sub
        End If

        ' Example: editing "Work" and typing "WORK" gives l = False, because LCase makes both
        ' "work"; the save then writes to the same registry key and no rename runs. Typing
        ' "Office" gives l = True.
        If pfrmFTPSetupWin Is Nothing OrElse LCase(Title.Text) <> LCase(pfrmFTPSetupWin.FTPList.Text) Then
            l = True
        End If

        i = 0
        ' Edit mode skips the entry's own row and only checks when the name changed. Example: list
        ' "Home","Work" with "Work" selected; typing "home" matches row 0 and is rejected, while
        ' typing "Work2" matches no row and passes.
        Select Case pintFPWShowMode
            Case 0
                If l = True Then
                    For i = 0 To pfrmFTPSetupWin.FTPList.Items.Count - 1
                        If pfrmFTPSetupWin.FTPList.SelectedIndex <> i Then
                            If LCase(Title.Text) = LCase(pfrmFTPSetupWin.FTPList.Items(i)) Then
                                MsgBox("登録名「" & Title.Text & "」は既に登録されています。",
                                    MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly,
                                    pstrMyName)
                                If STree.SelectedNode.Index <> 0 Then
                                    STree.SelectedNode = STree.Nodes(0)
                                End If
                                Title.Focus()
                                Exit Sub
                            End If
                        End If
                    Next i
                End If
            Case 1
                ' Opened without the setup window (from SaveFile, DeleteFile and the dialogs) there is no list.
                For i = 0 To If(pfrmFTPSetupWin Is Nothing, -1, pfrmFTPSetupWin.FTPList.Items.Count - 1)
                    If LCase(Title.Text) = LCase(pfrmFTPSetupWin.FTPList.Items(i)) Then
                        MsgBox("登録名「" & Title.Text & "」は既に登録されています。",
                                MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly,
                                pstrMyName)
                        If STree.SelectedNode.Index <> 0 Then
                            STree.SelectedNode = STree.Nodes(0)
                        End If
                        Title.Focus()
                        Exit Sub
                    End If
                Next i
        End Select

        ' With ConvAddressOpt checked, the title may not contain any of / \ : < >; each InStr
        ' returns 0 when the character is absent, so one nonzero result rejects the title.
        If ConvAddressOpt.CheckState = CheckState.Checked Then
            If InStr(1, Title.Text, "/", CompareMethod.Text) <> 0 Or
                InStr(1, Title.Text, "\", CompareMethod.Text) <> 0 Or
                InStr(1, Title.Text, ":", CompareMethod.Text) <> 0 Or
                InStr(1, Title.Text, "<", CompareMethod.Text) <> 0 Or
                InStr(1, Title.Text, ">", CompareMethod.Text) <> 0 Then
                strWork = "　サーバーアドレスの別名運用を許可する場合は、登録名に「/\:<>」は使えません。"
                MsgBox(strWork, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly,
                       pstrMyName)
                Title.Focus()
                Exit Sub
            End If
        End If

        ' Host address and port are checked only for FTP; the cloud types write fixed values for
        ' both when saving.
        If blnIsDropbox = False And blnIsSkydrive = False And Len(HostName.Text) = 0 Then
            MsgBox("アドレスが入力されていません。", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, pstrMyName)
            If STree.SelectedNode.Index <> 0 Then
                STree.SelectedNode = STree.Nodes(0)
            End If
            HostName.Focus()
            Exit Sub
        End If
        ' The port number is converted with CInt for the connection test and for saving.
        If blnIsDropbox = False And blnIsSkydrive = False And Not IsNumeric(PortNo.Text) Then
            MsgBox("ポート番号が正しくありません。", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, pstrMyName)
            If STree.SelectedNode.Index <> 0 Then
                STree.SelectedNode = STree.Nodes(0)
            End If
            PortNo.Focus()
            Exit Sub
        End If

        ' With LoginOpt unchecked (not anonymous), the cloud types need the mail address in
        ' UserName, and FTP requires a user name and, when SaveOpt is checked, a password too.
        Select Case LoginOpt.CheckState
            Case CheckState.Unchecked
                ' When UserName is empty the nested Len test is also true, so focus lands on
                ' UserName.
                If blnIsDropbox Then
                    If Len(UserName.Text) = 0 Then
                        '設定する時の妥協と言うか…。
                        MsgBox("メールアドレスを省略することは出来ません。", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, pstrMyName)
                        If STree.SelectedNode.Index <> 0 Then
                            STree.SelectedNode = STree.Nodes(0)
                        End If
                        If Len(UserName.Text) = 0 Then
                            UserName.Focus()
                            Exit Sub
                        Else
                            Password.Focus()
                            Exit Sub
                        End If
                    Else
                        ' Answering Yes deletes OAKey, OAKey2 and OAToken2 at once, under the
                        ' subkey named by the new title in new mode, or by the list's current
                        ' text in lower case in edit mode. Registry names
                        ' ignore case, so this is the same key that is later written with Title as
                        ' typed.
                        If SaveOpt.CheckState = CheckState.Unchecked Then
                            strWork = ""
                            strWork = "　アクセスキーを保存するオプションがチェックされていません。" & vbCrLf
                            strWork = strWork & "　オプションがチェックされていない場合は、接続時に毎回Dropboxへの"
                            strWork = strWork & "アプリケーションの登録作業が発生します。" & vbCrLf & vbCrLf
                            strWork = strWork & "　アクセスキーを保存しない設定でよろしいですか？"
                            ' DefaultButton2 makes No the default, so pressing Enter keeps the
                            ' dialog open with SaveOpt focused.
                            If MsgBoxResult.Yes = MsgBox(strWork, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, pstrMyName) Then
                                With pclsREG
                                    .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                                    .SubKey = "Software\Evdeza\DalreLio\FTP\" & If(pintFPWShowMode = 1, Title.Text, LCase(pfrmFTPSetupWin.FTPList.Text))
                                    .DeleteKey("OAKey")
                                    .DeleteKey("OAKey2")
                                    .DeleteKey("OAToken2")
                                End With
                            Else
                                SaveOpt.Focus()
                                Exit Sub
                            End If
                        End If
                    End If
                ElseIf blnIsSkydrive Then
                    If Len(UserName.Text) = 0 Then
                        '設定する時の妥協と言うか…。
                        MsgBox("メールアドレスを省略することは出来ません。", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, pstrMyName)
                        If STree.SelectedNode.Index <> 0 Then
                            STree.SelectedNode = STree.Nodes(0)
                        End If
                        If Len(UserName.Text) = 0 Then
                            UserName.Focus()
                            Exit Sub
                        Else
                            Password.Focus()
                            Exit Sub
                        End If
                    Else
                        If SaveOpt.CheckState = CheckState.Unchecked Then
                            strWork = ""
                            strWork = "　アクセスキーを保存するオプションがチェックされていません。" & vbCrLf
                            strWork = strWork & "　オプションがチェックされていない場合は、接続時に毎回OneDriveへの"
                            strWork = strWork & "アプリケーションの登録作業が発生します。" & vbCrLf & vbCrLf
                            strWork = strWork & "　アクセスキーを保存しない設定でよろしいですか？"
                            ' Answering Yes clears the OneDrive account data held by pclsSD for
                            ' this mail address before anything else is saved.
                            If MsgBoxResult.Yes = MsgBox(strWork, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, pstrMyName) Then
                                With pclsSD
                                    .MailAddress = UserName.Text
                                    .ClientID = "YOUR_CLIENT_ID"
                                    .ClearAccountInfo(True)
                                End With
                            Else
                                SaveOpt.Focus()
                                Exit Sub
                            End If
                        End If
                    End If
                Else
                    ' FTP rules: unchecked SaveOpt needs a user name and offers to turn saving on
                    ' when a password was typed; checked SaveOpt needs both fields.
                    Select Case SaveOpt.CheckState
                        Case CheckState.Unchecked
                            If Len(UserName.Text) = 0 Then
                                MsgBox("匿名でアクセスしない場合でもユーザ名は指定する必要があります。", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, pstrMyName)
                                If STree.SelectedNode.Index <> 0 Then
                                    STree.SelectedNode = STree.Nodes(0)
                                End If
                                UserName.Focus()
                                Exit Sub
                            Else
                                If Password.Text <> "" Then
                                    strWork = ""
                                    strWork = "　パスワードを保存するオプションがチェックされていません。" & vbCrLf
                                    strWork = strWork & "　パスワードを保存するオプションをチェックしてもよろしいですか？"
                                    ' Yes only ticks SaveOpt; the FTP saving branch later sees it
                                    ' checked and stores the encoded password in HostKey.
                                    If MsgBoxResult.Yes = MsgBox(strWork, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, pstrMyName) Then
                                        SaveOpt.CheckState = CheckState.Checked
                                    End If
                                End If
                            End If
                        Case CheckState.Checked
                            If Len(UserName.Text) = 0 Or Len(Password.Text) = 0 Then
                                MsgBox("匿名でアクセスしない場合はユーザ名とパスワードを指定する必要があります。", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, pstrMyName)
                                If STree.SelectedNode.Index <> 0 Then
                                    STree.SelectedNode = STree.Nodes(0)
                                End If
                                If Len(UserName.Text) = 0 Then
                                    UserName.Focus()
                                    Exit Sub
                                Else
                                    Password.Focus()
                                    Exit Sub
                                End If
                            End If
                    End Select
                End If

            ' Anonymous FTP with EMailOpt checked needs a password; EMailOpt_CheckedChanged fills
            ' it from EnvValue.MailAddress, so this case is hit when no mail address is
            ' configured.
            Case CheckState.Checked
                If blnIsDropbox = False And blnIsSkydrive = False Then
                    If EMailOpt.CheckState = CheckState.Checked And Password.Text = "" Then
                        strWork = "匿名でアクセスでメールアドレスオプションにチェックした場合は"
                        strWork = strWork & "パスワードの部分にメールアドレスを入力してください。"
                        MsgBox(strWork, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, pstrMyName)
                        If STree.SelectedNode.Index <> 0 Then
                            STree.SelectedNode = STree.Nodes(0)
                        End If
                        Password.Focus()
                        Exit Sub
                    End If
                End If
        End Select

        ' The sync folder checks run for every server type. They require a remote root, a local
        ' folder, a colon somewhere in the local path, and a folder that exists or can be created.
        If SyncOpt.CheckState = CheckState.Checked Then
            If RDir.Text = "" Then
                MsgBox("「サーバーのルートフォルダ」が指定されていません。", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, pstrMyName)
                If STree.SelectedNode.Index <> 1 Then
                    STree.SelectedNode = STree.Nodes(1)
                End If
                RDir.Focus()
                Exit Sub
            End If
            If SDir.Text = "" Then
                strWork = "「" & SyncOpt.Text & "」のオプションが指定されているにもかかわらず" & vbCrLf
                strWork = strWork & "「保存先フォルダ」が指定されていません。"
                MsgBox(strWork, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, pstrMyName)
                If STree.SelectedNode.Index <> 1 Then
                    STree.SelectedNode = STree.Nodes(1)
                End If
                SDir.Focus()
                Exit Sub
            End If
            ' Only the presence of ":" is tested. Example: "C:\Sync" passes, "Sync\Data" fails;
            ' the colon's position is not checked.
            If InStr(1, SDir.Text, ":") = 0 Then
                MsgBox("「保存先フォルダ」の指定は絶対パスで指定する必要があります。", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, pstrMyName)
                If STree.SelectedNode.Index <> 1 Then
                    STree.SelectedNode = STree.Nodes(1)
                End If
                SDir.Focus()
                Exit Sub
            End If
            ' Creation is checked again through CheckFolder, so a silent failure of CreateFolder
            ' still ends with a message and no save.
            If Not pclsFS.CheckFolder(SDir.Text) Then
                strWork = "「保存先フォルダ」に指定されたフォルダが存在しません。" & vbCrLf
                strWork = strWork & "新規に作成しますか？"
                If MsgBoxResult.No = MsgBox(strWork, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, pstrMyName) Then
                    If STree.SelectedNode.Index <> 1 Then
                        STree.SelectedNode = STree.Nodes(1)
                    End If
                    SDir.Focus()
                    Exit Sub
                Else
                    pclsFS.CreateFolder(SDir.Text)
                    If Not pclsFS.CheckFolder(SDir.Text) Then
                        MsgBox("フォルダが作成できませんでした。", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, pstrMyName)
                        If STree.SelectedNode.Index <> 1 Then
                            STree.SelectedNode = STree.Nodes(1)
                        End If
                        SDir.Focus()
                        Exit Sub
                    End If
                End If
            End If
        End If

        strWork = ""
        ' For OneDrive with SaveOpt checked, pclsSD.SaveNowToken is called for the mail address
        ' before the optional connection test.
        If blnIsSkydrive Then
            If SaveOpt.CheckState = CheckState.Checked Then
                pclsSD.SaveNowToken("YOUR_CLIENT_ID", UserName.Text)
            End If
        End If

        ' Runs only when the setup window's ConnectTestOpt is checked. Each branch puts a progress
        ' caption in the title bar. DoEvents lets the caption repaint before the form is disabled
        ' for the blocking call. Every exit path restores both the caption and Enabled.
        ' Without the setup window its option is read where that window keeps it.
        Dim intTestOpt As Integer = CheckState.Unchecked
        ' In a one-line If, every colon-separated statement after Else belongs to the Else, so the
        ' HKEY and SubKey changes and the GetValue run only when pfrmFTPSetupWin is Nothing; if
        ' the value is absent intTestOpt stays Unchecked.
        If pfrmFTPSetupWin IsNot Nothing Then intTestOpt = pfrmFTPSetupWin.ConnectTestOpt.CheckState Else pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER : pclsREG.SubKey = "Software\Evdeza\DalreLio\Config" : pclsREG.GetValue("ConnectTestOpt", CheckState.Unchecked, intTestOpt)
        If intTestOpt = CheckState.Checked Then
            ' The Dropbox test gives pclsDB the mail address, the registry path for its tokens
            ' under the entry's title and the SaveOpt flag, then calls IsAccess.
            If blnIsDropbox Then
                strWork = Me.Text
                Me.Text = Me.Title.Text & " に接続テスト中..."
                System.Windows.Forms.Application.DoEvents()
                Me.Enabled = False
                With pclsDB
                    .UserAddress = UserName.Text
                    .SaveTokenKey = "Software\Evdeza\DalreLio\FTP\" & Title.Text
                    .OAKeySave = CBool(SaveOpt.CheckState)
                    .AppTitle = pstrMyName
                    .HelpFilePath = pstrHTMLHelpPath
                    .HelpContent = "html/dropbox.html"
                    .ProxyOpt = EnvValue.DBProxyOpt
                    ' On failure the saved caption is restored, pclsDB's own message is preferred
                    ' over the generic one, and the method exits before anything is written.
                    If Not .IsAccess() Then
                        Me.Text = strWork
                        If .mstrErrorMessage <> "" Then
                            strWork2 = .mstrErrorMessage
                        Else
                            strWork2 = "Dropboxの認証に失敗したか、または接続できませんでした。"
                        End If
                        MsgBox(strWork2, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, pstrMyName)
                        Me.Enabled = True
                        Exit Sub
                    End If
                    Me.Text = strWork
                    Me.Enabled = True
                End With
            ElseIf blnIsSkydrive Then
                strWork = Me.Text
                Me.Text = Me.Title.Text & " に接続テスト中..."
                System.Windows.Forms.Application.DoEvents()
                Me.Enabled = False
                ' The OneDrive test sets up pclsSD in the same way as AuthNowButton_Click and the
                ' new-entry authorization below, so settings changed here should be changed in all
                ' three places.
                With pclsSD
                    .ClientID = "YOUR_CLIENT_ID"
                    .ClientSecret = "YOUR_CLIENT_SECRET"
                    .RedirectURL = "https://www.hostname.example/_azureredirect/azureredirect.asp"
                    .MailAddress = UserName.Text
                    .Scope = "offline_access%20Files.ReadWrite"
                    .SaveTokenFlg = CBool(SaveOpt.CheckState)
                    .HelpFilePath = pstrHTMLHelpPath
                    .OAuthHelpContent = "html/skydrive.html"
                    .AppTitle = pstrMyName
                    .ProxyOpt = EnvValue.SDProxyOpt
                    strWork2 = "　サーバーの設定で、「アクセスキーを保存する」のオプションをチェック"
                    strWork2 = strWork2 & "しなかった場合は、接続時に毎回このメッセージが表示されます。" & vbCrLf & vbCrLf
                    .OriginalMessage = strWork2
                    .ParentHWnd = HMT_HWnd
                    If Not .IsAccess(True) Then
                        Me.Text = strWork
                        strWork2 = ""
                        strWork2 = strWork2 & "　接続できませんでした。" & vbCrLf & vbCrLf
                        strWork2 = strWork2 & "　ユーザ名の設定や、OneDriveへの認証処理が正常に完了しなかった可能性があります。"
                        MsgBox(strWork2, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, pstrMyName)
                        Me.Enabled = True
                        Exit Sub
                    End If
                    Me.Text = strWork
                    Me.Enabled = True
                End With
            Else
                strWork = Me.Text
                Me.Text = Me.Title.Text & " に接続テスト中..."
                System.Windows.Forms.Application.DoEvents()
                Me.Enabled = False
                With pclsTKFP
                    .UserName = UserName.Text
                    .Password = Password.Text
                    .Domain = HostName.Text
                    ' PortNo holds a number (checked above), e.g. "21" gives 21. The same conversion
                    ' runs again when saving.
                    .PortNo = CInt(PortNo.Text)
                    ' A successful FTP connect is closed and cleared straight away; it only proves
                    ' the host, port and credentials work.
                    If Not .Connect() Then
                        Me.Text = strWork
                        MsgBox("指定された条件では、" & HostName.Text & "に接続できませんでした。", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, pstrMyName)
                        If STree.SelectedNode.Index <> 0 Then
                            STree.SelectedNode = STree.Nodes(0)
                        End If
                        HostName.Focus()
                        Me.Enabled = True
                        Exit Sub
                    Else
                        .Close()
                        .Clear()
                    End If
                    Me.Text = strWork
                    Me.Enabled = True
                End With
            End If
        End If

        ' Each saving branch fills the shared results and writes the entry's key. Dropbox and
        ' OneDrive store a fixed host, port 443, LoginOpt 0 and Passive 0 whatever the hidden
        ' controls hold.
        If blnIsDropbox Then
            pstrFPWTitle = Title.Text
            pstrFPWHostName = "www.dropbox.com"
            ' pintFPWKeyCode = 0 marks a completed save for the caller; CancelKey_Click and
            ' new-mode Load set it to -1.
            pintFPWKeyCode = 0
            With pclsREG
                .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                .SubKey = "Software\Evdeza\DalreLio\FTP\" & Title.Text
                .SetValue("ServerType", 1)
                .SetValue("HostAddress", "www.dropbox.com")
                .SetValue("UserName", UserName.Text)
                .SetValue("SaveOpt", CInt(SaveOpt.CheckState))
                ' Without saved access keys, Dropbox's HostKey and its OAuth values are removed so
                ' no stale key stays behind.
                If SaveOpt.CheckState = CheckState.Unchecked Then
                    .DeleteKey("HostKey")
                    .DeleteKey("OAKey")
                    .DeleteKey("OAKey2")
                    .DeleteKey("OAToken2")
                End If
                .SetValue("LoginOpt", 0)
                .SetValue("PortNo", 443)
                .SetValue("Passive", 0)
                .SetValue("InitDir", InitDir.Text)
            End With
        ElseIf blnIsSkydrive Then
            pstrFPWTitle = Title.Text
            pstrFPWHostName = "skydrive.live.com"
            pintFPWKeyCode = 0
            With pclsREG
                .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                .SubKey = "Software\Evdeza\DalreLio\FTP\" & Title.Text
                .SetValue("ServerType", 2)
                .SetValue("HostAddress", "skydrive.live.com")
                .SetValue("UserName", UserName.Text)
                .SetValue("SaveOpt", CInt(SaveOpt.CheckState))
                If SaveOpt.CheckState = CheckState.Unchecked Then
                    pclsSD.ClearAccountInfo(True)
                End If
                .SetValue("LoginOpt", 0)
                .SetValue("PortNo", 443)
                .SetValue("Passive", 0)
                .SetValue("InitDir", InitDir.Text)
            End With
        Else
            pstrFPWTitle = Title.Text
            pstrFPWHostName = HostName.Text
            pintFPWKeyCode = 0
            With pclsREG
                .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                .SubKey = "Software\Evdeza\DalreLio\FTP\" & Title.Text
                ' ServerType 0 here and 1 and 2 above are what Load reads back to choose its
                ' branch and the combo index.
                .SetValue("ServerType", 0)
                .SetValue("HostAddress", HostName.Text)
                .SetValue("UserName", UserName.Text)
                .SetValue("SaveOpt", CInt(SaveOpt.CheckState))
                .SetValue("EMailOpt", CInt(EMailOpt.CheckState))
                ' HostKey gets the ConvPassword2-encoded password when EMailOpt is checked (the
                ' password box then holds a mail address) or when SaveOpt is checked. Otherwise
                ' the password is passed to the caller only through pstrFPWPassword and the stored
                ' HostKey is deleted.
                If EMailOpt.CheckState = CheckState.Checked Then
                    .SetValue("HostKey", pclsSYS.ConvPassword2(Password.Text, clsSystem.CPCM.ENCODE))
                ElseIf SaveOpt.CheckState = CheckState.Checked Then
                    .SetValue("HostKey", pclsSYS.ConvPassword2(Password.Text, clsSystem.CPCM.ENCODE))
                Else
                    pstrFPWPassword = Password.Text
                    .DeleteKey("HostKey")
                End If
                .SetValue("LoginOpt", CInt(LoginOpt.CheckState))
                .SetValue("PortNo", CInt(PortNo.Text))
                .SetValue("Passive", CInt(PassiveOpt.CheckState))
                .SetValue("InitDir", InitDir.Text)
            End With
        End If

        ' This block writes under pclsREG's current SubKey, which is still the entry key set by
        ' the saving branch above, so no other registry call may run between them.
        With pclsREG
            If blnIsDropbox Or blnIsSkydrive Then
                ' Cloud types clear TFDOpt so that TFDOpt is saved as 0 below.
                TFDOpt.CheckState = CheckState.Unchecked
            End If
            If SyncOpt.CheckState = CheckState.Checked Then
                .SetValue("SyncOpt", 1)
                ' SDir.Enabled follows SyncOpt through SyncOpt_CheckedChanged, so normally both
                ' folders are saved; otherwise the folder values are removed.
                If SDir.Enabled = True Then
                    .SetValue("SyncDir", SDir.Text)
                    .SetValue("SyncSDir", RDir.Text)
                Else
                    .DeleteKey("SyncDir")
                    .DeleteKey("SyncSDir")
                End If
            Else
                .SetValue("SyncOpt", 0)
                .DeleteKey("SyncDir")
                .DeleteKey("SyncSDir")
            End If
            ' An unchecked LFOpt is deleted rather than stored as 0; Load reads it with a default
            ' of 0, so both come back unchecked.
            If LFOpt.CheckState = CheckState.Checked Then
                .SetValue("LFOpt", CInt(LFOpt.CheckState))
            Else
                .DeleteKey("LFOpt")
            End If
            ' Combo indexes are stored as plain numbers; cloud entries that Load filled with
            ' SelectedIndex -1 store -1 here.
            .SetValue("CCode", CCode.SelectedIndex)
            .SetValue("ListCOpt", ListCOpt.SelectedIndex)
            .SetValue("TFDOpt", CInt(TFDOpt.CheckState))
            .SetValue("ListType", ListType.SelectedIndex)
            If blnIsDropbox Or blnIsSkydrive Then
                ' Clearing SSLOpt fires SSLOpt_CheckedChanged, which disables the SSL
                ' sub-controls, and the branch below then deletes all four SSL values.
                SSLOpt.CheckState = CheckState.Unchecked
            End If
            If SSLOpt.CheckState = CheckState.Checked Then
                .SetValue("SSLOpt", CInt(SSLOpt.CheckState))
                .SetValue("SSLType", SSLType.SelectedIndex)
                .SetValue("ListTransferSSLOpt", CInt(ListTransferSSLOpt.CheckState))
                .SetValue("FileTransferSSLOpt", CInt(FileTransferSSLOpt.CheckState))
            Else
                .DeleteKey("SSLOpt")
                .DeleteKey("SSLType")
                .DeleteKey("ListTransferSSLOpt")
                .DeleteKey("FileTransferSSLOpt")
            End If
            .SetValue("ConvAddressOpt", CInt(ConvAddressOpt.CheckState))

            ' Looks for every registered entry whose HostAddress equals the entry's address
            ' (HostName2.Text for Dropbox and OneDrive, HostName.Text for FTP), ignoring
            ' case. For example, with three entries on one address and one of them already using
            ' ConvAddressOpt, IsHitServerCount returns 3. CheckUCACount then returns 2, and
            ' strArray keeps those two names.
            strArray = Nothing
            strWork = If(blnIsDropbox Or blnIsSkydrive, HostName2.Text, HostName.Text)
            ' The entry just written is among the hits, so a count above 1 means at least one
            ' other registered entry shares the address.
            If IsHitServerCount(strWork, strArray) > 1 Then
                ' CheckUCACount narrows strArray to the entries whose ConvAddressOpt is 0, and the
                ' dialog lists them by name.
                If CheckUCACount(strArray) > 0 Then
                    strWork2 = ""
                    strWork2 &= "　登録されているサーバー内に、" & strWork & " をドメイン登録"
                    strWork2 &= "している登録サーバーが複数あり、「登録名に変換して運用する」オプション"
                    strWork2 &= "を使用する様に設定されていない登録サーバーが存在します。" & vbCrLf & vbCrLf
                    strWork2 &= "　全ての登録サーバーで、「登録名に変換して運用する」オプションを設定した方が、"
                    strWork2 &= "確実な動作が望めます。" & vbCrLf
                    strWork2 &= "　全ての登録サーバーで使用する設定に変更してもよろしいですか？" & vbCrLf & vbCrLf
                    strWork2 &= "対象となる登録サーバー" & vbCrLf & vbCrLf
                    For j = 0 To strArray.Length - 1
                        strWork2 &= strArray(j) & vbCrLf
                    Next
                    ' The box offers only Yes and No; Yes sets ConvAddressOpt to 1 on each listed
                    ' entry, No leaves them as they are.
                    Select Case MsgBox(strWork2, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, pstrMyName)
                        Case MsgBoxResult.Cancel
                            Exit Select
                        Case MsgBoxResult.Yes
                            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                            For j = 0 To strArray.Length - 1
                                ' strArray holds only names here, so the Nothing test is just an
                                ' early stop.
                                If strArray(j) Is Nothing Then
                                    Exit For
                                End If
                                .SubKey = "Software\Evdeza\DalreLio\FTP\" & strArray(j)
                                .SetValue("ConvAddressOpt", 1)
                            Next
                            MsgBox("変更しました。", MsgBoxStyle.Information, pstrMyName)
                        Case MsgBoxResult.No
                            Exit Select
                    End Select
                End If
            End If
        End With

        strWork = ""
        strArray = Nothing
        ' Mode 0 moves data to the new name when the title changed; mode 1 registers the new entry
        ' with the setup window and offers follow-up steps.
        Select Case pintFPWShowMode
            Case 0
                If l = True Then
                    With pclsREG
                        ' strWork2 keeps the old entry name from the list so values can be read
                        ' from the old key before that key is removed.
                        strWork2 = pfrmFTPSetupWin.FTPList.Text
                        strArray = Nothing

                        .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                        ' DirCache values are copied by name from the old key to the same names
                        ' under the new title; the loop stops at the first Nothing or empty name.
                        .SubKey = "Software\Evdeza\DalreLio\FTP\" & strWork2 & "\DirCache"
                        strArray = .GetValueNames()
                        If (strArray IsNot Nothing) Then
                            lgIdx = strArray.Length
                            For i = 0 To lgIdx
                                If strArray(i) Is Nothing Then
                                    Exit For
                                ElseIf strArray(i) = "" Then
                                    Exit For
                                Else
                                    .SubKey = "Software\Evdeza\DalreLio\FTP\" & strWork2 & "\DirCache"
                                    .GetValue(strArray(i), "", strWork)
                                    .SubKey = "Software\Evdeza\DalreLio\FTP\" & Title.Text & "\DirCache"
                                    .SetValue(strArray(i), strWork)
                                End If
                            Next
                        End If

                        strArray = Nothing

                        .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                        ' FileCache values are copied the same way, reading from the old key and
                        ' writing under the new title.
                        .SubKey = "Software\Evdeza\DalreLio\FTP\" & strWork2 & "\FileCache"
                        strArray = .GetValueNames()
                        If (strArray IsNot Nothing) Then
                            lgIdx = strArray.Length
                            For i = 0 To lgIdx
                                If strArray(i) Is Nothing Then
                                    Exit For
                                ElseIf strArray(i) = "" Then
                                    Exit For
                                Else
                                    .SubKey = "Software\Evdeza\DalreLio\FTP\" & strWork2 & "\FileCache"
                                    .GetValue(strArray(i), "", strWork)
                                    .SubKey = "Software\Evdeza\DalreLio\FTP\" & Title.Text & "\FileCache"
                                    .SetValue(strArray(i), strWork)
                                End If
                            Next
                        End If

                        strArray = Nothing

                        .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                        ' History values are copied the same way as the two caches above.
                        .SubKey = "Software\Evdeza\DalreLio\FTP\" & strWork2 & "\History"
                        strArray = .GetValueNames()
                        If (strArray IsNot Nothing) Then
                            lgIdx = strArray.Length
                            For i = 0 To lgIdx
                                If strArray(i) Is Nothing Then
                                    Exit For
                                ElseIf strArray(i) = "" Then
                                    Exit For
                                Else
                                    .SubKey = "Software\Evdeza\DalreLio\FTP\" & strWork2 & "\History"
                                    .GetValue(strArray(i), "", strWork)
                                    .SubKey = "Software\Evdeza\DalreLio\FTP\" & Title.Text & "\History"
                                    .SetValue(strArray(i), strWork)
                                End If
                            Next
                        End If

                        ' GetValue falls back to "" when a value is absent, so the new key always
                        ' receives OAKey, OAKey2 and OAToken2, as empty strings when the old key
                        ' had none.
                        .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                        .SubKey = "Software\Evdeza\DalreLio\FTP\" & strWork2
                        .GetValue("OAKey", "", strWork)
                        .SubKey = "Software\Evdeza\DalreLio\FTP\" & Title.Text
                        .SetValue("OAKey", strWork)

                        .SubKey = "Software\Evdeza\DalreLio\FTP\" & strWork2
                        .GetValue("OAKey2", "", strWork)
                        .SubKey = "Software\Evdeza\DalreLio\FTP\" & Title.Text
                        .SetValue("OAKey2", strWork)

                        .SubKey = "Software\Evdeza\DalreLio\FTP\" & strWork2
                        .GetValue("OAToken2", "", strWork)
                        .SubKey = "Software\Evdeza\DalreLio\FTP\" & Title.Text
                        .SetValue("OAToken2", strWork)

                        ' Deletion runs only after every copy; the old entry's child keys are
                        ' removed first, then the old entry key itself from the FTP key.
                        .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                        .SubKey = "Software\Evdeza\DalreLio\FTP\" & strWork2
                        .DeleteSubKey("DirCache")
                        .DeleteSubKey("FileCache")
                        .DeleteSubKey("History")
                        .SubKey = "Software\Evdeza\DalreLio\FTP"
                        .DeleteSubKey(strWork2)

                        ' The renamed entry replaces the old text at the same list position, and
                        ' reselecting it keeps FTPList.Text equal to the new title.
                        j = pfrmFTPSetupWin.FTPList.SelectedIndex
                        pfrmFTPSetupWin.FTPList.Items.Item(j) = Title.Text
                        pfrmFTPSetupWin.FTPList.SelectedIndex = j
                    End With
                End If
            Case 1
                ' Items.Add returns the new item's index, which is selected right away; without a
                ' setup window nothing is added.
                If pfrmFTPSetupWin IsNot Nothing Then j = pfrmFTPSetupWin.FTPList.Items.Add(Title.Text) : pfrmFTPSetupWin.FTPList.SelectedIndex = j
                With pclsREG
                    .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                    .SubKey = "Software\Evdeza\DalreLio\FTPA"
                    ' Removes the value named by the host address under the FTPA key.
                    .DeleteKey(HostName.Text)
                End With

                ' After a new FTP entry a tip about the advanced list options is shown; the cloud
                ' types get the authorization offer instead.
                If blnIsDropbox = False And blnIsSkydrive = False Then
                    strWork2 = ""
                    strWork2 &= "　サーバー接続時に、ファイルやフォルダが存在するはずなのに表示されなかったり、"
                    strWork2 &= "文字化けして表示されたりと言った現象が発生しましたら、"
                    strWork2 &= "プロパティの「高度な設定」内にある、「ファイルリストの文字コード」"
                    strWork2 &= "「ファイルリスト取得コマンド」「ファイルリストタイプ」等のオプション"
                    strWork2 &= "の設定を変更してみてください。"
                    MsgBox(strWork2, MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, pstrMyName)
                Else
                    If SaveOpt.CheckState = CheckState.Checked Then
                        ' The offer appears only when access keys are to be saved and no
                        ' connection test ran above, since that test already authorized the
                        ' account.
                        If intTestOpt = CheckState.Unchecked Then
                            If blnIsDropbox Then
                                pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                                pclsREG.SubKey = "Software\Evdeza\DalreLio\FTP\" & Title.Text
                                ' An empty OAKey2 under the new entry means Dropbox has not issued
                                ' a key yet, so only then is the user asked.
                                pclsREG.GetValue("OAKey2", "", strWork2)
                                If strWork2 = "" Then
                                    strWork2 = ""
                                    strWork2 &= "　" & Title.Text & " は、Dropboxアカウントです。" & vbCrLf
                                    strWork2 &= "　Dropboxアカウントへのアクセスを行うには、"
                                    strWork2 &= pstrMyName & " をDropboxのアカウントに登録し、アクセスキーを取得する必要があります。" & vbCrLf
                                    strWork2 &= "　アカウントへの登録を今すぐ行いますか？" & vbCrLf
                                    If MsgBoxResult.Yes = MsgBox(strWork2, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, pstrMyName) Then
                                        '実際にオーソライズを行う。
                                        strWork = Me.Text
                                        Me.Text = Me.Title.Text & " に接続テスト中..."
                                        System.Windows.Forms.Application.DoEvents()
                                        Me.Enabled = False
                                        With pclsDB
                                            .UserAddress = UserName.Text
                                            pclsDB.SaveTokenKey = "Software\Evdeza\DalreLio\FTP\" & Title.Text
                                            pclsDB.OAKeySave = CBool(SaveOpt.CheckState)
                                            pclsDB.AppTitle = pstrMyName
                                            pclsDB.HelpFilePath = pstrHTMLHelpPath
                                            pclsDB.HelpContent = "html/dropbox.html"
                                            pclsDB.ProxyOpt = EnvValue.DBProxyOpt
                                            pclsTKFP.ServerType = 1
                                            ' Unlike the test above, a failure here only shows a
                                            ' message; the entry stays saved and the dialog still
                                            ' closes.
                                            If Not .IsAccess() Then
                                                Me.Text = strWork
                                                If .mstrErrorMessage <> "" Then
                                                    strWork2 = .mstrErrorMessage
                                                Else
                                                    strWork2 = "Dropboxの認証に失敗したか、または接続できませんでした。"
                                                End If
                                                MsgBox(strWork2, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, pstrMyName)
                                                Me.Enabled = True
                                            Else
                                                Me.Text = strWork
                                                strWork2 = ""
                                                strWork2 &= "　アカウントへの登録と、アクセスキーの取得は正常に完了しました。"
                                                MsgBox(strWork2, MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, pstrMyName)
                                                Me.Enabled = True
                                            End If
                                        End With
                                    End If
                                End If
                            ElseIf blnIsSkydrive Then
                                strWork2 = ""
                                strWork2 &= "　" & Title.Text & " は、Microsoft OneDriveアカウントです。" & vbCrLf
                                strWork2 &= "　Microsoft OneDriveアカウントへのアクセスを行うには、"
                                strWork2 &= pstrMyName & " をOneDriveのアカウントに登録し、アクセスキーを取得する必要があります。" & vbCrLf
                                strWork2 &= "　アカウントへの登録を今すぐ行いますか？" & vbCrLf
                                If MsgBoxResult.Yes = MsgBox(strWork2, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, pstrMyName) Then
                                    '実際にオーソライズを行う。
                                    With pclsSD
                                        ' ClearAccountInfo(False) runs before pclsSD is set up, so
                                        ' the login starts without earlier account data.
                                        .ClearAccountInfo(False)
                                        .ClientID = "YOUR_CLIENT_ID"
                                        .ClientSecret = "YOUR_CLIENT_SECRET"
                                        .RedirectURL = "https://www.hostname.example/_azureredirect/azureredirect.asp"
                                        .Scope = "offline_access%20Files.ReadWrite"
                                        .SaveTokenFlg = CBool(SaveOpt.CheckState)
                                        .MailAddress = UserName.Text
                                        .HelpFilePath = pstrHTMLHelpPath
                                        .OAuthHelpContent = "html/skydrive.html"
                                        .AppTitle = pstrMyName
                                        .ProxyOpt = EnvValue.SDProxyOpt
                                        strOriginalMessage = "　サーバーの設定で、「アクセスキーを保存する」のオプションをチェック"
                                        strOriginalMessage &= "しなかった場合は、接続時に毎回このメッセージが表示されます。" & vbCrLf & vbCrLf
                                        .OriginalMessage = strOriginalMessage
                                        .ParentHWnd = HMT_HWnd
                                        ' A failed OneDrive registration is reported as a warning;
                                        ' the message tells the user the dialog will appear again
                                        ' on the next connection.
                                        If Not .IsAccess(True) Then
                                            Me.Text = strWork
                                            strWork2 = ""
                                            strWork2 &= "　アカウントへの登録に失敗しました。" & vbCrLf & vbCrLf
                                            strWork2 &= "　ユーザ名の設定やOneDriveへの認証処理が正常に完了しなかった可能性があります。" & vbCrLf
                                            strWork2 &= "　次回接続時に、再度アカウントへの登録ダイアログが表示されます。"
                                            MsgBox(strWork2, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, pstrMyName)
                                            Me.Enabled = True
                                        Else
                                            Me.Text = strWork
                                            strWork2 = ""
                                            strWork2 &= "　アカウントへの登録と、アクセスキーの取得は正常に完了しました。"
                                            MsgBox(strWork2, MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, pstrMyName)
                                            Me.Enabled = True
                                        End If
                                    End With
                                End If
                            End If
                        End If
                    End If
                End If

            Case Else
        End Select

        ' Reached after a successful save in every mode; validation or test failures return
        ' earlier and keep the dialog open.
        Me.Close()

    End Sub

    ''' <summary>
    ''' Reconfigures the form for the chosen server type. Load sets ServerType.SelectedIndex, so
    ''' this runs during loading too, before the stored values are filled in.
    ''' </summary>
    Private Sub ServerType_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ServerType.SelectedIndexChanged
        Dim objTemp As System.Windows.Forms.Control = Nothing
        Dim objTemp2 As System.Windows.Forms.Control = Nothing
        Dim objWork As String
        Dim strWork As String = ""

        Select Case ServerType.SelectedIndex
            Case 0
                '接続先は固定FTPサーバー
                For Each objTemp In Me.Controls
                    If TypeOf objTemp Is System.Windows.Forms.Panel Then
                        For Each objTemp2 In objTemp.Controls
                            objTemp2.Enabled = True
                        Next
                    End If
                Next
                If LoginOpt.CheckState = CheckState.Checked Then
                    UserName.Enabled = False
                End If
                If SyncOpt.CheckState = CheckState.Unchecked Then
                    Label10.Enabled = False
                    RDir.Enabled = False
                    FKey.Enabled = False
                    Label11.Enabled = False
                    SDir.Enabled = False
                End If
                If SSLOpt.CheckState = CheckState.Unchecked Then
                    SSLType.Enabled = False
                    ListTransferSSLOpt.Enabled = False
                    FileTransferSSLOpt.Enabled = False
                End If
                ' HostName2 and Password2 sit exactly over HostName and Password (Load copies
                ' their bounds), so swapping Visible shows one of each pair in the same place.
                HostName.Visible = True
                HostName2.Visible = False
                ' Restores UserName to Password's width, which Load set to leave room for LoginOpt
                ' and EMailOpt beside it.
                UserName.Width = Password.Width
                Password.Visible = True
                Password2.Visible = False
                EMailOpt.Visible = True
                AuthNowButton.Visible = False
                Label4.Text = "ユーザ名(&U):"
                SaveOpt.Text = "パスワードを保存する(&S)"
                strWork = "パスワードの項目に入力したパスワードを保存する場合にチェックします。　このオプションにチェックしなかった場合はパスワードは保存されずサーバーに接続する際毎回パスワードの入力を求められます。"
                HelpCtl.SetHelpString(SaveOpt, strWork)
            Case 1
                ' Controls are matched by lower-cased Name, so renaming a control in the designer
                ' drops it from this list without any error.
                For Each objTemp In Me.Controls
                    If TypeOf objTemp Is System.Windows.Forms.Panel Then
                        For Each objTemp2 In objTemp.Controls
                            objWork = LCase(objTemp2.Name)
                            Select Case objWork
                                Case "label3", "hostname", "loginopt", "emailopt", "password"
                                    objTemp2.Enabled = False
                                Case "label7", "portno", "passiveopt", "label8", "ccode", "label9", "listcopt", "label12", "listtype", "tfdopt"
                                    objTemp2.Enabled = False
                                Case "sslopt", "ssltype", "listtransfersslopt", "filetransfersslopt"
                                    objTemp2.Enabled = False
                            End Select
                        Next
                    End If
                Next
                ' HostName2 shows the fixed host; OkKey_Click compares this text when it looks for
                ' other entries on the same address.
                HostName2.Text = "www.dropbox.com"
                HostName2.Visible = True
                HostName.Visible = False
                ' Cloud types widen UserName to HostName's width for the mail address.
                UserName.Width = HostName.Width
                Password2.Visible = True
                Password.Visible = False
                EMailOpt.Visible = False
                AuthNowButton.Visible = True
                Label4.Text = "メールアドレス(&U):"
                SaveOpt.Text = "アクセスキーを保存する(&S)"
                strWork = "Dropbox では、www.dropbox.comに固定となります。"
                HelpCtl.SetHelpString(HostName2, strWork)
                strWork = "Dropbox では、パスワードの入力は必要ありません。アカウントにアプリケーションの登録をする際に必要ですが、Hidemarnet Explorer with FTPS 内でパスワードを管理することはありません。詳しくはヘルプを参照してください。"
                HelpCtl.SetHelpString(Password2, strWork)
                strWork = "Dropbox では、接続時に Dropbox から発行されたアクセスキーが使われます。アクセスキーを保存しない場合は、毎回アクセスキーの取得を行うためアプリケーションの登録作業を行う必要があります。"
                HelpCtl.SetHelpString(SaveOpt, strWork)
            Case 2
                For Each objTemp In Me.Controls
                    If TypeOf objTemp Is System.Windows.Forms.Panel Then
                        For Each objTemp2 In objTemp.Controls
                            objWork = LCase(objTemp2.Name)
                            Select Case objWork
                                Case "label3", "hostname", "loginopt", "emailopt", "password"
                                    objTemp2.Enabled = False
                                Case "label7", "portno", "passiveopt", "label8", "ccode", "label9", "listcopt", "label12", "listtype", "tfdopt"
                                    objTemp2.Enabled = False
                                Case "sslopt", "ssltype", "listtransfersslopt", "filetransfersslopt"
                                    objTemp2.Enabled = False
                            End Select
                        Next
                    End If
                Next
                HostName2.Text = "skydrive.live.com"
                HostName2.Visible = True
                HostName.Visible = False
                UserName.Width = HostName.Width
                Password2.Visible = True
                Password.Visible = False
                EMailOpt.Visible = False
                AuthNowButton.Visible = True
                Label4.Text = "メールアドレス(&U):"
                SaveOpt.Text = "アクセスキーを保存する(&S)"
                strWork = "OneDrive では、skydrive.live.comに固定となります。"
                HelpCtl.SetHelpString(HostName2, strWork)
                strWork = "OneDrive では、パスワードの入力は必要ありません。アカウントにアプリケーションの登録をする際に必要ですが、Hidemarnet Explorer with FTPS 内でパスワードを管理することはありません。詳しくはヘルプを参照してください。"
                HelpCtl.SetHelpString(Password2, strWork)
                strWork = "OneDrive では、接続時に OneDrive から発行されたアクセスキーが使われます。アクセスキーを保存しない場合は、毎回アクセスキーの取得を行うためアプリケーションの登録作業を行う必要があります。"
                HelpCtl.SetHelpString(SaveOpt, strWork)
            Case Else
        End Select

    End Sub

    ''' <summary>
    ''' Load sets window mode and layout, fills the lists and defaults, then loads the entry in edit
    ''' mode, and finally attaches popup help to every control. Defaults are set before the mode
    ''' branch so registry values can overwrite them.
    ''' </summary>
    Private Sub FTPProWin_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Follows the main window's topmost state so the dialog is not hidden behind it.
        If pclsOF.IsTopMost(HM_HWnd) Then
            Me.TopMost = True
        End If

        mintHMWindowMode = -1
        mintHMWindowMode = pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle, True)

        ' Publishes this dialog's handle as the current top window; FormClosing resets it to 0.
        pintTopWindowHwnd = Me.Handle

        Dim strWork As String = ""
        Dim intValue As Integer = 0
        Dim objWork As System.Windows.Forms.Control = Nothing

        ' Sizes are built from pclsCONTROL's button sizes and margins, each control placed
        ' relative to one already placed, so the order of the Move calls matters.
        With pclsCONTROL
            OkKey.Height = .BUTTONHEIGHT
            CancelKey.Height = .BUTTONHEIGHT
            HelpKey.Height = .BUTTONHEIGHT
            OkKey.Width = .BUTTONWIDTH
            CancelKey.Width = .BUTTONWIDTH
            HelpKey.Width = .BUTTONWIDTH

            ' Panel width scales with SIZEPARAM; for example SIZEPARAM 1.5 gives CInt(465) = 465
            ' pixels.
            Panel1.Width = CInt(310 * pclsCONTROL.SIZEPARAM)
            Panel2.Width = CInt(310 * pclsCONTROL.SIZEPARAM)
            Panel3.Width = CInt(310 * pclsCONTROL.SIZEPARAM)

            'Panel1
            .Move(ServerTypeLabel, 0, CInt((ServerType.Height - ServerTypeLabel.Height) / 2))
            .Move(ServerType, ServerTypeLabel.Left + Label6.Width + .FORMMARGIN_H, 0, Panel1.ClientRectangle.Width - (ServerTypeLabel.Left + Label6.Width + .FORMMARGIN_H))
            .Move(Title, ServerType.Left, ServerType.Top + ServerType.Height + .FORMMARGIN_H, ServerType.Width)
            .Move(Label2, 0, CInt((Title.Height - Label2.Height) / 2 + Title.Top))
            .Move(HostName, Title.Left, Title.Top + Title.Height + .FORMMARGIN_H, Title.Width)
            .Move(Label3, 0, CInt((HostName.Height - Label3.Height) / 2 + HostName.Top))
            .Move(ConvAddressOpt, HostName.Left, HostName.Top + HostName.Height + .FORMMARGIN_H)
            .Move(UserName, ConvAddressOpt.Left, ConvAddressOpt.Top + ConvAddressOpt.Height + .FORMMARGIN_H, HostName.Width - (EMailOpt.Width + .FORMMARGIN_H))
            .Move(Label4, Label3.Left, CInt((UserName.Height - Label4.Height) / 2 + UserName.Top))
            .Move(LoginOpt, UserName.Left + UserName.Width + .FORMMARGIN_H, CInt((UserName.Height - LoginOpt.Height) / 2 + UserName.Top))
            .Move(Password, UserName.Left, UserName.Top + UserName.Height + .FORMMARGIN_H, UserName.Width)
            .Move(Label5, Label4.Left, CInt((Password.Height - Label5.Height) / 2 + Password.Top))
            .Move(EMailOpt, LoginOpt.Left, CInt((Password.Height - EMailOpt.Height) / 2 + Password.Top))
            .Move(SaveOpt, Password.Left, Password.Top + Password.Height + .FORMMARGIN_H)
            .Move(InitDir, Password.Left, SaveOpt.Top + SaveOpt.Height + .FORMMARGIN_H, HostName.Width)
            .Move(Label6, Label5.Left, CInt((InitDir.Height - Label6.Height) / 2 + InitDir.Top))
            .Move(LFOpt, InitDir.Left, InitDir.Top + InitDir.Height + .FORMMARGIN_H)
            Panel1.Height = LFOpt.Top + LFOpt.Height

            ' The overlay controls take the final bounds of HostName and Password, which is why
            ' this comes after Panel1's layout.
            HostName2.Bounds = HostName.Bounds
            Password2.Bounds = Password.Bounds
            Password2.Text = "(パスワード不要)"
            Password2.Visible = True
            ' AuthNowButton takes the width left beside Password and is 2 pixels taller, starting
            ' 1 pixel higher, to line up with the text box.
            .Move(AuthNowButton, EMailOpt.Left, Password.Top - 1, HostName.Width - Password.Width - .FORMMARGIN_H, Password.Height + 2)

            'Panel2
            .Move(Label7, 0, CInt((PortNo.Height - Label7.Height) / 2))
            .Move(PortNo, Label7.Left + Label7.Width + .FORMMARGIN_H, 0, 40)
            .Move(PassiveOpt, PortNo.Left + PortNo.Width + .FORMMARGIN_H, CInt((PortNo.Height - PassiveOpt.Height) / 2))
            .Move(CCode, Label8.Width + .FORMMARGIN_H, PortNo.Top + PortNo.Height + .FORMMARGIN_H, 100)
            .Move(Label8, Label7.Left, CInt((CCode.Height - Label8.Height) / 2 + CCode.Top))
            .Move(ListCOpt, CCode.Left, CCode.Top + CCode.Height + .FORMMARGIN_H, CCode.Width)
            .Move(Label9, Label8.Left, CInt((ListCOpt.Height - Label9.Height) / 2 + ListCOpt.Top))
            .Move(ListType, ListCOpt.Left, ListCOpt.Top + ListCOpt.Height + .FORMMARGIN_H, ListCOpt.Width)
            .Move(Label12, Label9.Left, CInt((ListType.Height - Label12.Height) / 2 + ListType.Top))
            .Move(TFDOpt, Label12.Left, ListType.Top + ListType.Height + .FORMMARGIN_H)
            .Move(SyncOpt, TFDOpt.Left, TFDOpt.Top + TFDOpt.Height + .FORMMARGIN_H)
            ' RDir and SDir are indented by three vertical margins past Label10's width and fill
            ' the rest of Panel2.
            .Move(RDir, Label10.Width + .FORMMARGIN_H * 3, SyncOpt.Top + SyncOpt.Height + .FORMMARGIN_H, Panel2.ClientRectangle.Width - (Label10.Width + .FORMMARGIN_H * 3))
            .Move(Label10, SyncOpt.Left + .FORMMARGIN, (CInt((RDir.Height - Label10.Height) / 2 + RDir.Top)))
            .Move(SDir, RDir.Left, RDir.Top + RDir.Height + .FORMMARGIN_H, RDir.Width - (FKey.Width + .FORMMARGIN_H))
            .Move(Label11, Label10.Left, CInt((SDir.Height - Label11.Height) / 2 + SDir.Top))
            .Move(FKey, SDir.Left + SDir.Width + .FORMMARGIN_H, SDir.Top)
            Panel2.Height = FKey.Top + FKey.Height

            'Panel3
            .Move(SSLOpt, 0, CInt((SSLType.Height - SSLOpt.Height) / 2))
            .Move(SSLType, SSLOpt.Left + SSLOpt.Width + .FORMMARGIN_H, 0, Panel3.ClientRectangle.Width - (SSLOpt.Left + SSLOpt.Width + .FORMMARGIN_H))
            .Move(ListTransferSSLOpt, SSLOpt.Left + .FORMMARGIN_W, SSLType.Top + SSLType.Height + .FORMMARGIN_H)
            .Move(FileTransferSSLOpt, ListTransferSSLOpt.Left, ListTransferSSLOpt.Top + ListTransferSSLOpt.Height + .FORMMARGIN_H)
            Panel3.Height = FileTransferSSLOpt.Top + FileTransferSSLOpt.Height

            intValue = 0

            ' intValue becomes the tallest of the three panels. Example: heights 300, 250 and 120
            ' give 300; a tie between Panel1 and Panel2 falls to the Else branch and compares
            ' Panel2 with Panel3.
            If Panel1.Height > Panel2.Height Then
                If Panel1.Height > Panel3.Height Then
                    intValue = Panel1.Height
                Else
                    intValue = Panel3.Height
                End If
            Else
                If Panel2.Height > Panel3.Height Then
                    intValue = Panel2.Height
                Else
                    intValue = Panel3.Height
                End If
            End If

            'Panel1.Location
            .Move(Label1, .FORMMARGIN, .FORMMARGIN)
            ' The tree is as tall as the tallest panel, and each panel is then given that same
            ' height, so switching pages does not resize the form.
            .Move(STree, Label1.Left, Label1.Top + Label1.Height + .FORMMARGIN_H, , intValue)
            .Move(Panel1, STree.Left + STree.Width + .FORMMARGIN_H, STree.Top, , STree.Height)
            ' Panel2 and Panel3 are stacked on Panel1's bounds; STree_AfterSelect shows one panel
            ' at a time.
            .Move(Panel2, Panel1.Left, Panel1.Top, Panel1.Width, Panel1.Height)
            .Move(Panel3, Panel1.Left, Panel1.Top, Panel1.Width, Panel1.Height)

            ' Buttons are right-aligned under the panels: Help at the right edge, then Cancel and
            ' OK to its left, each one margin apart.
            .Move(HelpKey, Panel1.Left + Panel1.Width - HelpKey.Width, STree.Top + STree.Height + .FORMMARGIN_H)
            .Move(CancelKey, HelpKey.Left - (.FORMMARGIN_H + CancelKey.Width), HelpKey.Top)
            .Move(OkKey, CancelKey.Left - (.FORMMARGIN_H + OkKey.Width), CancelKey.Top)
            ' Form size adds the outer margin, both borders and, for the height, the title bar to
            ' the client layout.
            Me.Width = Panel1.Left + Panel1.Width + .FORMMARGIN + (pclsSYS.GetFormBorderSize(clsSystem.GFBSM.WIDTH) * 2)
            Me.Height = OkKey.Top + OkKey.Height + .FORMMARGIN + pclsSYS.GetFormTitleHeight() + (pclsSYS.GetFormBorderSize(clsSystem.GFBSM.HEIGHT) * 2)
        End With

        Me.StartPosition = FormStartPosition.CenterParent

        For Each objWork In pclsCONTROL.GetAllControls(Me)
            If TypeOf objWork Is Label Then
                DirectCast(objWork, Label).TextAlign = ContentAlignment.MiddleLeft
            End If
        Next

        Me.AcceptButton = OkKey
        Me.CancelButton = CancelKey

        ' Node order must match the indexes used by STree_AfterSelect and by the panel selection
        ' in OkKey_Click: 0 basic, 1 advanced, 2 SSL.
        STree.Nodes.Add("基本設定")
        STree.Nodes.Add("高度な設定")
        STree.Nodes.Add("SSLの設定")

        STree.SelectedNode = STree.Nodes(0)

        ' Only the index of CCode, ListCOpt and ListType is saved, so the order of these items
        ' must not change.
        CCode.Items.Add("Shift-JIS")
        CCode.Items.Add("EUC")
        CCode.Items.Add("UTF-8")
        CCode.SelectedIndex = 0

        ListCOpt.Items.Add("NLST -laL")
        ListCOpt.Items.Add("LIST")
        ListCOpt.SelectedIndex = 1

        ListType.Items.Add("UNIX")
        ListType.Items.Add("MS-DOS")
        ListType.SelectedIndex = 0

        Label10.Enabled = False
        RDir.Enabled = False
        Label11.Enabled = False
        SDir.Enabled = False
        FKey.Enabled = False

        SSLOpt.CheckState = CheckState.Unchecked
        SSLType.Items.Add("Implicit")
        SSLType.Items.Add("Explicit SSL")
        SSLType.Items.Add("Explicit TLS")
        ' Index 2 is "Explicit TLS", the same default Load uses when SSLType is read.
        SSLType.SelectedIndex = 2
        SSLType.Enabled = False
        ListTransferSSLOpt.Enabled = False
        FileTransferSSLOpt.Enabled = False

        ServerType.Items.Add("FTPサーバーのアカウント")
        ServerType.Items.Add("Dropboxのアカウント")
        ServerType.Items.Add("Microsoft OneDriveのアカウント")
        ' Going from -1 to 0 fires ServerType_SelectedIndexChanged, which enables all panel
        ' controls and then disables the sync and SSL controls again because their options are
        ' unchecked.
        ServerType.SelectedIndex = 0

        PassiveOpt.CheckState = CheckState.Checked

        strWork = ""
        intValue = 0

        Select Case pintFPWShowMode
            Case 0
                'プロパティー
                With pclsREG
                    .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                    ' In edit mode the entry key is named by the setup window's selected list
                    ' text.
                    .SubKey = "Software\Evdeza\DalreLio\FTP\" & pfrmFTPSetupWin.FTPList.Text
                    .GetValue("ServerType", 0, intValue)
                    ' Setting the stored type fires the type handler when it is not 0; the combo
                    ' is then locked, so a saved entry cannot change type.
                    ServerType.SelectedIndex = intValue
                    ServerType.Enabled = False
                    Select Case intValue
                        Case 0
                            Title.Text = pfrmFTPSetupWin.FTPList.Text
                            .GetValue("HostAddress", "", strWork)
                            HostName.Text = strWork
                            .GetValue("ConvAddressOpt", 0, intValue)
                            If intValue = 0 Then
                                ConvAddressOpt.CheckState = CheckState.Unchecked
                            Else
                                ConvAddressOpt.CheckState = CheckState.Checked
                            End If
                            .GetValue("UserName", "", strWork)
                            UserName.Text = strWork
                            .GetValue("SaveOpt", 0, intValue)
                            ' Each stored integer is cast into a CheckState, so 0 is unchecked and
                            ' 1 checked.
                            SaveOpt.CheckState = intValue
                            ' "EmailOpt" and "LFopt" name the same registry values as the
                            ' "EMailOpt" and "LFOpt" written in OkKey_Click, because registry
                            ' value names ignore case. Setting EMailOpt fires
                            ' EMailOpt_CheckedChanged, which rewrites Password, so the stored
                            ' password must be loaded after this line.
                            .GetValue("EmailOpt", 0, intValue)
                            EMailOpt.CheckState = intValue
                            ' A value still kept as "Password" is decoded with ConvPassword,
                            ' re-encoded with ConvPassword2 into HostKey, and then deleted; after
                            ' that HostKey is decoded into the password box.
                            If SaveOpt.CheckState = CheckState.Checked Then
                                .GetValue("Password", "", strWork)
                                If strWork <> "" Then
                                    strWork = ConvPassword(strWork, CPCM.DECODE)
                                    strWork = pclsSYS.ConvPassword2(strWork, clsSystem.CPCM.ENCODE)
                                    .SetValue("HostKey", strWork)
                                    .DeleteKey("Password")
                                End If
                                .GetValue("HostKey", "", strWork)
                                strWork = pclsSYS.ConvPassword2(strWork, clsSystem.CPCM.DECODE)
                                Password.Text = strWork
                            End If
                            ' A checked LoginOpt fires LoginOpt_CheckedChanged, which replaces the
                            ' loaded user name with "anonymous" and locks the field.
                            .GetValue("LoginOpt", 0, intValue)
                            LoginOpt.CheckState = intValue
                            .GetValue("InitDir", "", strWork)
                            InitDir.Text = strWork
                            .GetValue("LFopt", 0, intValue)
                            LFOpt.CheckState = intValue
                            ' With no stored port, 21 is shown; Passive defaults to checked and
                            ' ListCOpt to index 1.
                            .GetValue("PortNo", 21, intValue)
                            PortNo.Text = CStr(intValue)
                            .GetValue("Passive", 1, intValue)
                            PassiveOpt.CheckState = intValue
                            .GetValue("CCode", 0, intValue)
                            CCode.SelectedIndex = intValue
                            .GetValue("ListCOpt", 1, intValue)
                            ListCOpt.SelectedIndex = intValue
                            .GetValue("ListType", 0, intValue)
                            ListType.SelectedIndex = intValue
                            .GetValue("TFDOpt", 0, intValue)
                            TFDOpt.CheckState = intValue
                            ' Checking SyncOpt enables the folder fields and puts "/" in an empty
                            ' RDir; the stored SyncSDir then replaces it.
                            .GetValue("SyncOpt", 0, intValue)
                            SyncOpt.CheckState = intValue
                            .GetValue("SyncDir", "", strWork)
                            SDir.Text = strWork
                            .GetValue("SyncSDir", "", strWork)
                            ' Assigning RDir fires RDir_TextChanged, which adds a leading "/"; a
                            ' stored empty value therefore shows as "/".
                            RDir.Text = strWork
                            .GetValue("SSLOpt", 0, intValue)
                            SSLOpt.CheckState = intValue
                            .GetValue("SSLType", 2, intValue)
                            SSLType.SelectedIndex = intValue
                            .GetValue("ListTransferSSLOpt", 0, intValue)
                            ListTransferSSLOpt.CheckState = intValue
                            .GetValue("FileTransferSSLOpt", 0, intValue)
                            FileTransferSSLOpt.CheckState = intValue
                        ' Cloud entries ignore the stored FTP-only settings: port shows 443, the
                        ' list combos are cleared with index -1, and SSL is off.
                        Case 1
                            Title.Text = pfrmFTPSetupWin.FTPList.Text
                            HostName2.Text = "www.dropbox.com"
                            .GetValue("ConvAddressOpt", 0, intValue)
                            If intValue = 0 Then
                                ConvAddressOpt.CheckState = CheckState.Unchecked
                            Else
                                ConvAddressOpt.CheckState = CheckState.Checked
                            End If
                            .GetValue("UserName", "", strWork)
                            UserName.Text = strWork
                            .GetValue("SaveOpt", 0, intValue)
                            SaveOpt.CheckState = intValue
                            EMailOpt.CheckState = CheckState.Unchecked
                            If SaveOpt.CheckState = CheckState.Checked Then
                                .GetValue("HostKey", "", strWork)
                                strWork = pclsSYS.ConvPassword2(strWork, clsSystem.CPCM.DECODE)
                                Password.Text = strWork
                            End If
                            LoginOpt.CheckState = 0
                            .GetValue("InitDir", "", strWork)
                            InitDir.Text = strWork
                            .GetValue("LFopt", 0, intValue)
                            LFOpt.CheckState = intValue
                            PortNo.Text = CStr(443)
                            PassiveOpt.CheckState = CheckState.Unchecked
                            CCode.SelectedIndex = -1
                            ListCOpt.SelectedIndex = -1
                            ListType.SelectedIndex = -1
                            TFDOpt.CheckState = CheckState.Unchecked
                            .GetValue("SyncOpt", 0, intValue)
                            SyncOpt.CheckState = intValue
                            .GetValue("SyncDir", "", strWork)
                            SDir.Text = strWork
                            .GetValue("SyncSDir", "", strWork)
                            RDir.Text = strWork
                            SSLOpt.CheckState = CheckState.Unchecked
                            SSLType.SelectedIndex = -1
                            ListTransferSSLOpt.CheckState = CheckState.Unchecked
                            FileTransferSSLOpt.CheckState = CheckState.Unchecked
                        Case 2
                            Title.Text = pfrmFTPSetupWin.FTPList.Text
                            HostName2.Text = "skydrive.live.com"
                            .GetValue("ConvAddressOpt", 0, intValue)
                            If intValue = 0 Then
                                ConvAddressOpt.CheckState = CheckState.Unchecked
                            Else
                                ConvAddressOpt.CheckState = CheckState.Checked
                            End If
                            .GetValue("UserName", "", strWork)
                            UserName.Text = strWork
                            .GetValue("SaveOpt", 0, intValue)
                            SaveOpt.CheckState = intValue
                            EMailOpt.CheckState = CheckState.Unchecked
                            If SaveOpt.CheckState = CheckState.Checked Then
                                .GetValue("HostKey", "", strWork)
                                strWork = pclsSYS.ConvPassword2(strWork, clsSystem.CPCM.DECODE)
                                Password.Text = strWork
                            End If
                            LoginOpt.CheckState = 0
                            .GetValue("InitDir", "", strWork)
                            InitDir.Text = strWork
                            .GetValue("LFopt", 0, intValue)
                            LFOpt.CheckState = intValue
                            PortNo.Text = CStr(443)
                            PassiveOpt.CheckState = CheckState.Unchecked
                            CCode.SelectedIndex = -1
                            ListCOpt.SelectedIndex = -1
                            ListType.SelectedIndex = -1
                            TFDOpt.CheckState = CheckState.Unchecked
                            .GetValue("SyncOpt", 0, intValue)
                            SyncOpt.CheckState = intValue
                            .GetValue("SyncDir", "", strWork)
                            SDir.Text = strWork
                            .GetValue("SyncSDir", "", strWork)
                            RDir.Text = strWork
                            SSLOpt.CheckState = CheckState.Unchecked
                            SSLType.SelectedIndex = -1
                            ListTransferSSLOpt.CheckState = CheckState.Unchecked
                            FileTransferSSLOpt.CheckState = CheckState.Unchecked
                    End Select
                End With
                Me.Text = Title.Text & "のプロパティ"
                HelpCtl.SetHelpString(CancelKey, "プロパティダイアログのヘルプを表示します。")
            ' In new mode the wait cursor is replaced with the default one and pintFPWKeyCode
            ' starts at -1, so closing without OK reports a cancel.
            Case 1
                mcurOldMousePointer = Cursor.Current
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                Me.Text = "新規"
                pintFPWKeyCode = -1
                HelpCtl.SetHelpString(CancelKey, "新規ダイアログのヘルプを表示します。")
                ' OpenMode 2 from the setup window starts a new OneDrive entry with access-key
                ' saving on and the type locked.
                If pfrmFTPSetupWin IsNot Nothing AndAlso pfrmFTPSetupWin.OpenMode = 2 Then
                    ServerType.SelectedIndex = 2
                    ServerType.Enabled = False
                    SaveOpt.CheckState = CheckState.Checked
                End If
            Case Else
        End Select

        ' Every control gets a help string, has F1 help turned off and is routed to
        ' Control_HelpRequested, so help always shows as pclsCONTROL's popup.
        With HelpCtl
            .SetHelpString(STree, "設定項目の一覧が表示されます。")
            .SetHelpString(ServerType, "サーバータイプを指定します。詳細はヘルプで確認してください。")
            .SetHelpString(Title, pstrMyName & " に登録する時の登録名を入力してください。")
            .SetHelpString(HostName, "サーバーのアドレスを入力します。「www.hostname.example」などのドメイン名か「127.0.0.1」などのIPアドレスです。")
            .SetHelpString(UserName, "サーバーにログインする時に使用するユーザ名を入力します。" & vbCrLf &
                           "DropboxやOneDriveの場合は、ユーザアカウントに設定したメールアドレスを入力します。")
            .SetHelpString(LoginOpt, "FTPサーバーが匿名アクセスを許可している場合はこのオプションにチェックを入れることでFTPサーバーに匿名でアクセスするようになります。")
            .SetHelpString(Password, "サーバーにログインする際のパスワードを入力してください。")
            .SetHelpString(EMailOpt, pstrMyName & "の設定でメールアドレスを登録してある場合このオプションをチェックするとパスワードに登録されているメールアドレスを使用します。　匿名アクセスを許可しているFTPサーバーではパスワードにメールアドレスを入力しないとアクセスできないサーバーもありますのでその場合はこちらのオプションをチェックするかパスワードの項目にメールアドレスを入力してください。")
            .SetHelpString(InitDir, "サーバーに接続した際に最初に表示するフォルダを入力してください。　空欄の場合はサーバーに接続時のカレントフォルダがそのまま表示されます。")
            .SetHelpString(LFOpt, "前回接続時の切断時に開いていたフォルダを開きます。")
            .SetHelpString(PortNo, "FTPサーバーに接続する際に使用するポート番号を入力してください。　一般的にFTPプロトコルはポート21番を使用しますのでデフォルトの設定は21番ポートになっていますが、サーバーによっては別のポート番号を使用している場合も有りますのでその場合はサーバー管理者指定のポート番号を入力してください。")
            .SetHelpString(PassiveOpt, "パッシブモードを使用する場合はこのオプションをチェックしてください。")
            .SetHelpString(CCode, "ファイルリストの文字コードを設定してください。　" & pstrMyName & " は「ShiftJIS」「EUC」「UTF-8」の３種類の文字コードに対応しています。")
            .SetHelpString(ListCOpt, "FTPサーバーからファイルリストを取得する際に「NLST」コマンドを利用するか「LIST」コマンドを利用するか選択できます。　通常は「NLST」コマンドで問題ないと思いますがサーバーが「NLST」に対応していなかったり「NLST」のオプションを受け入れなかったりした場合「LIST」コマンドを試してみてください。")
            .SetHelpString(ListType, "FTPサーバーのファイルリストのタイプを設定してください。　通常は「UNIX」で問題ありませんが、接続先のサーバーがMS-DOS形式のファイルリストを使用している場合は「MS-DOS」に設定してください。")
            .SetHelpString(TFDOpt, "接続先FTPサーバーが Tiny FTP Daemon のサーバーの場合このオプションをチェックしてください。　Tiny FTP Daemon のフォルダ移動の不具合を回避する動作を行うようになります。")
            .SetHelpString(SyncOpt, "チェックするとファイル保存時に指定フォルダにファイルの保存を同時に行います。")
            .SetHelpString(RDir, "サーバーのルートフォルダを指定します。　実際のルートフォルダでなくても問題有りませんが、指定フォルダ配下以外のファイルは、同時保存されません。")
            .SetHelpString(SDir, "保存先フォルダを指定します。")
            .SetHelpString(FKey, "保存先フォルダを選択するダイアログが表示されます。")
            .SetHelpString(SSLOpt, "FTPサーバーへの接続時に暗号化通信を行う場合にチェックしてください。")
            .SetHelpString(SSLType, "暗号化通信を行う場合の暗号化の種類を選択してください。")
            .SetHelpString(ListTransferSSLOpt, "暗号化通信を行う場合ファイルリストの取得も暗号化する場合はチェックしてください。（通常はチェックします）")
            .SetHelpString(FileTransferSSLOpt, "暗号化通信を行う場合ファイルの送受信も暗号化する場合はチェックしてください。（通常はチェックします）")
            .SetHelpString(OkKey, "OKボタン。押すと設定したサーバーへの接続チェックを行うかの問い合わせメッセージがでます。キャンセルすることもできます。")
            .SetHelpString(CancelKey, "入力したすべてを破棄してダイアログを閉じます。")
            .SetHelpString(ConvAddressOpt, "サーバーアドレスを登録名に変換して運用します。詳細はヘルプで確認してください。")
            Dim objControl As System.Windows.Forms.Control = Nothing
            For Each objControl In pclsCONTROL.GetAllControls(Me)
                .SetShowHelp(objControl, False)
                AddHandler objControl.HelpRequested,
                    AddressOf Control_HelpRequested
            Next
        End With
    End Sub

    ''' <summary>
    ''' Keeps from ServerList only the entries whose ConvAddressOpt is 0 or missing, writes that
    ''' shorter list back through ByRef, and returns its length. Example: A (0), B (1) and C
    ''' (missing) give a list of A and C and a result of 2.
    ''' </summary>
    Private Function CheckUCACount(ByRef ServerList As String()) As Integer
        Dim i As Integer = 0
        Dim lgUpperBound As Integer = 0
        Dim objReg As clsRegistory = pclsREG
        Dim intCount As Integer = 0
        Dim strValue() As String = Nothing
        Dim intIdx As Integer = 0

        ' A Nothing list, as IsHitServerCount leaves when nothing matched, returns 0 and stays
        ' Nothing.
        If ServerList Is Nothing Then
            Return 0
        End If

        With objReg
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            lgUpperBound = ServerList.Length - 1
            For i = 0 To lgUpperBound
                .SubKey = "Software\Evdeza\DalreLio\FTP\" & ServerList(i)
                .GetValue("ConvAddressOpt", 0, intIdx)
                If intIdx = 0 Then
                    ' The result array grows by one slot per match, so its length always equals
                    ' intCount.
                    ReDim Preserve strValue(intCount)
                    strValue(intCount) = ServerList(i)
                    intCount += 1
                End If
            Next
            ' With no match strValue is still Nothing, so the caller's array becomes Nothing and 0
            ' is returned.
            ServerList = strValue
            Return intCount
        End With
    End Function

    ''' <summary>
    ''' Lists the names of all entries under the FTP key whose HostAddress equals TargetDomain,
    ''' ignoring case, returns them through ServerList and returns their count. Example: entries
    ''' with "ftp.host.example" and "FTP.HOST.EXAMPLE" both match "ftp.host.example", giving 2.
    ''' </summary>
    Private Function IsHitServerCount(TargetDomain As String, ByRef ServerList As String()) As Integer
        ServerList = Nothing
        Dim i As Integer = 0
        Dim lgUpperBound As Integer = 0
        Dim objReg As clsRegistory = pclsREG
        Dim intCount As Integer = 0
        Dim strWork As String = ""
        objReg.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        objReg.SubKey = "Software\Evdeza\DalreLio\FTP"
        Dim strKeyNames As String() = objReg.GetKeyNames
        ' With no subkeys, ServerList stays Nothing and 0 is returned.
        If Not IsArray(strKeyNames) Then
            Return 0
        End If
        lgUpperBound = strKeyNames.Length - 1
        For i = 0 To lgUpperBound
            ' The scan stops at the first empty or Nothing name.
            If strKeyNames(i) = "" OrElse strKeyNames(i) Is Nothing Then
                Exit For
            End If
            objReg.SubKey = "Software\Evdeza\DalreLio\FTP\" & strKeyNames(i)
            objReg.GetValue("HostAddress", "", strWork)
            If LCase(strWork) = LCase(TargetDomain) Then
                ReDim Preserve ServerList(intCount)
                ServerList(intCount) = strKeyNames(i)
                intCount += 1
            End If
        Next
        Return intCount
    End Function

    ''' <summary>
    ''' Shows the control's help string as pclsCONTROL's popup and marks the event handled so no
    ''' other help is shown.
    ''' </summary>
    Private Sub Control_HelpRequested(sender As Object, ByVal hlpevent As HelpEventArgs)
        pclsCONTROL.ShowPopupHelp(HelpCtl, sender)
        hlpevent.Handled = True
    End Sub

    ''' <summary>
    ''' Clears the global reference to this form so the caller knows the dialog is gone.
    ''' </summary>
    Private Sub FTPProWin_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        pfrmFTPProWin = Nothing
    End Sub

    ''' <summary>
    ''' Releases the window state taken in Load: the top-window handle, the cursor, and the dialog
    ''' show mode if it was set.
    ''' </summary>
    Private Sub FTPProWin_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        pintTopWindowHwnd = 0
        Cursor.Current = mcurOldMousePointer
        If mintHMWindowMode = 1 Then
            pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle, False)
        End If
    End Sub

    ''' <summary>
    ''' Shows the panel matching the selected node; other indexes leave the panels as they are.
    ''' </summary>
    Private Sub STree_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles STree.AfterSelect
        Select Case e.Node.Index
            Case 0
                Panel1.Visible = True
                Panel2.Visible = False
                Panel3.Visible = False
            Case 1
                Panel1.Visible = False
                Panel2.Visible = True
                Panel3.Visible = False
            Case 2
                Panel1.Visible = False
                Panel2.Visible = False
                Panel3.Visible = True
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' pintFPWKeyCode = -1 tells the caller nothing was saved; it is set after Close, which runs
    ''' FormClosing first.
    ''' </summary>
    Private Sub CancelKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelKey.Click
        Me.Close()
        pintFPWKeyCode = -1
    End Sub

    ''' <summary>
    ''' Checked with a configured mail address, Password takes that address and is locked; checked
    ''' without one, it is cleared and left editable. Unchecking always clears it and masks it with
    ''' "*".
    ''' </summary>
    Private Sub EMailOpt_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EMailOpt.CheckedChanged
        If EMailOpt.CheckState = CheckState.Checked Then
            If EnvValue.MailAddress = "" Then
                Password.Text = ""
                Password.PasswordChar = ""
                Password.Enabled = True
            Else
                Password.Text = EnvValue.MailAddress
                Password.PasswordChar = ""
                Password.Enabled = False
            End If
        Else
            Password.Text = ""
            Password.PasswordChar = "*"
            Password.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' The folder browser starts at the current SDir or, when that is empty, at pstrMyPath; only OK
    ''' copies the choice back.
    ''' </summary>
    Private Sub FKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FKey.Click
        Dim intResult As Integer = 0
        With FBD
            .Description = "保存先フォルダを選択してください。"
            If SDir.Text = "" Then
                .SelectedPath = pstrMyPath
            Else
                .SelectedPath = SDir.Text
            End If
            intResult = .ShowDialog()

            If intResult = Windows.Forms.DialogResult.OK Then
                SDir.Text = .SelectedPath
            End If
        End With
    End Sub

    ''' <summary>
    ''' The sync folder fields are usable only while SyncOpt is checked, and an empty root is filled
    ''' with "/" when it is turned on.
    ''' </summary>
    Private Sub SyncOpt_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SyncOpt.CheckedChanged
        If SyncOpt.CheckState = CheckState.Checked Then
            Label10.Enabled = True
            SDir.Enabled = True
            fkey.Enabled = True
            Label11.Enabled = True
            RDir.Enabled = True
            If RDir.Text = "" Then
                RDir.Text = "/"
            End If
        Else
            Label10.Enabled = False
            SDir.Enabled = False
            FKey.Enabled = False
            Label11.Enabled = False
            RDir.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Opens the topic for this dialog in the HTML help file.
    ''' </summary>
    Private Sub HelpKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpKey.Click
        Help.ShowHelp(New Windows.Forms.Control(), pstrHTMLHelpPath, HelpNavigator.Topic, "/html/HELPC_FTPADDWIN.html")
    End Sub

    ''' <summary>
    ''' Selecting all text on focus lets typing replace the whole field.
    ''' </summary>
    Private Sub HostName_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles HostName.GotFocus
        HostName.SelectAll()
    End Sub

    Private Sub InitDir_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles InitDir.GotFocus
        InitDir.SelectAll()
    End Sub

    ''' <summary>
    ''' Checking anonymous login puts "anonymous" in UserName and locks it; unchecking clears
    ''' UserName, so a typed name is lost.
    ''' </summary>
    Private Sub LoginOpt_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoginOpt.CheckedChanged
        If LoginOpt.CheckState = CheckState.Checked Then
            UserName.Text = "anonymous"
            UserName.Enabled = False
        Else
            UserName.Text = ""
            UserName.Enabled = True
        End If

    End Sub
    Private Sub Password_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Password.GotFocus
        Password.SelectAll()
    End Sub

    Private Sub PortNo_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles PortNo.GotFocus
        PortNo.SelectAll()
    End Sub

    ''' <summary>
    ''' The root folder is passed to CheckFTPParam when focus leaves it.
    ''' </summary>
    Private Sub RDir_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles RDir.LostFocus
        CheckFTPParam(RDir)
    End Sub

    ''' <summary>
    ''' Keeps RDir starting with "/". Example: typing "a" in an empty box gives "a" with the caret
    ''' at 1, which becomes "/a" with the caret at 2. The assignment fires TextChanged again, but
    ''' the text then starts with "/", so it stops.
    ''' </summary>
    Private Sub RDir_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RDir.TextChanged
        Dim intCurPos As Integer = 0
        intCurPos = RDir.SelectionStart

        If "/" <> Mid(RDir.Text, 1, 1) Then
            RDir.Text = "/" & RDir.Text
            RDir.SelectionStart = intCurPos + 1
        End If
    End Sub

    Private Sub Title_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Title.GotFocus
        Title.SelectAll()
    End Sub

    Private Sub UserName_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles UserName.GotFocus
        UserName.SelectAll()
    End Sub

    ''' <summary>
    ''' Turning SSL on enables the type and both transfer options and checks the two options;
    ''' turning it off only disables them and keeps their check states.
    ''' </summary>
    Private Sub SSLOpt_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SSLOpt.CheckedChanged
        If SSLOpt.CheckState = CheckState.Checked Then
            SSLType.Enabled = True
            ListTransferSSLOpt.Enabled = True
            FileTransferSSLOpt.Enabled = True
            ListTransferSSLOpt.CheckState = CheckState.Checked
            FileTransferSSLOpt.CheckState = CheckState.Checked
        Else
            SSLType.Enabled = False
            ListTransferSSLOpt.Enabled = False
            FileTransferSSLOpt.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' SIZEPARAM is ScaleLabel's width relative to 60 pixels. Example: a width of 90 gives 1.5, so
    ''' the form becomes CInt(669) = 669 by CInt(457.5) = 458, since CInt rounds a half to the even
    ''' number.
    ''' </summary>
    Sub New()
        Me.InitializeComponent()
        If ScaleLabel.Width <> 60 Then
            pclsCONTROL.SIZEPARAM = ScaleLabel.Width / 60
        End If
        Me.Width = CInt(446 * pclsCONTROL.SIZEPARAM)
        Me.Height = CInt(305 * pclsCONTROL.SIZEPARAM)
        Me.StartPosition = FormStartPosition.CenterParent
    End Sub

    ''' <summary>
    ''' Title, HostName, UserName, Password, InitDir and SDir are each passed to CheckFTPParam when
    ''' they lose focus.
    ''' </summary>
    Private Sub Title_LostFocus(sender As System.Object, e As System.EventArgs) Handles Title.LostFocus
        CheckFTPParam(Title)
    End Sub

    Private Sub HostName_LostFocus(sender As System.Object, e As System.EventArgs) Handles HostName.LostFocus
        CheckFTPParam(HostName)
    End Sub

    Private Sub UserName_LostFocus(sender As System.Object, e As System.EventArgs) Handles UserName.LostFocus
        CheckFTPParam(UserName)
    End Sub

    Private Sub Password_LostFocus(sender As System.Object, e As System.EventArgs) Handles Password.LostFocus
        CheckFTPParam(Password)
    End Sub

    Private Sub InitDir_LostFocus(sender As System.Object, e As System.EventArgs) Handles InitDir.LostFocus
        CheckFTPParam(InitDir)
    End Sub

    Private Sub SDir_LostFocus(sender As System.Object, e As System.EventArgs) Handles SDir.LostFocus
        CheckFTPParam(SDir)
    End Sub

    ''' <summary>
    ''' Forces a fresh authorization for a cloud entry: stored tokens are removed, then a login runs
    ''' with the current fields. The form is disabled during the call and restored afterwards
    ''' whether it succeeded or not.
    ''' </summary>
    Private Sub AuthNowButton_Click(sender As System.Object, e As System.EventArgs) Handles AuthNowButton.Click
        Dim strMyTitle As String = Me.Text
        Dim strTemp As String = ""
        System.Windows.Forms.Application.DoEvents()
        Me.Enabled = False
        Me.Text = Me.Title.Text & " に接続テスト中..."
        Select Case ServerType.SelectedIndex
            Case 1
                With pclsREG
                    .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                    ' LCase names the same key as Title.Text, because registry key names ignore
                    ' case.
                    .SubKey = "Software\Evdeza\DalreLio\FTP\" & LCase(Title.Text)
                    .DeleteKey("OAKey")
                    .DeleteKey("OAKey2")
                    .DeleteKey("OAToken2")
                End With
                With pclsDB
                    ' pclsDB is cleared first so nothing from an earlier test is carried into this
                    ' login.
                    .Clear()
                    .UserAddress = UserName.Text
                    .SaveTokenKey = "Software\Evdeza\DalreLio\FTP\" & Title.Text
                    .OAKeySave = CBool(SaveOpt.CheckState)
                    .AppTitle = pstrMyName
                    .HelpFilePath = pstrHTMLHelpPath
                    .HelpContent = "html/dropbox.html"
                    .ProxyOpt = EnvValue.DBProxyOpt
                    If Not .IsAccess() Then
                        If .mstrErrorMessage <> "" Then
                            strTemp = .mstrErrorMessage
                        Else
                            strTemp = "Dropboxの認証に失敗したか、または接続できませんでした。"
                        End If
                        MsgBox(strTemp, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, pstrMyName)
                    Else
                        MsgBox("アクセスキーの取得に成功しました。", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, pstrMyName)
                    End If
                End With
            Case 2
                With pclsREG
                    .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                    ' For OneDrive, the subkey named by the mail address under the account key is
                    ' removed before pclsSD asks for a new login.
                    .SubKey = "Software\Evdeza\PelneVex\Account"
                    .DeleteSubKey(UserName.Text)
                End With
                With pclsSD
                    .ClientID = "YOUR_CLIENT_ID"
                    .ClientSecret = "YOUR_CLIENT_SECRET"
                    .RedirectURL = "https://www.hostname.example/_azureredirect/azureredirect.asp"
                    .MailAddress = UserName.Text
                    .Scope = "offline_access%20Files.ReadWrite"
                    .SaveTokenFlg = CBool(SaveOpt.CheckState)
                    .HelpFilePath = pstrHTMLHelpPath
                    .OAuthHelpContent = "html/skydrive.html"
                    .AppTitle = pstrMyName
                    .ProxyOpt = EnvValue.SDProxyOpt
                    strTemp = "　サーバーの設定で、「アクセスキーを保存する」のオプションをチェック"
                    strTemp &= "しなかった場合は、接続時に毎回このメッセージが表示されます。" & vbCrLf & vbCrLf
                    .OriginalMessage = strTemp
                    .ParentHWnd = HMT_HWnd
                    If Not .IsAccess(True) Then
                        strTemp = "接続できませんでした。" & vbCrLf &
                            "ユーザ名の設定やOneDriveへの認証処理が正常に完了しなかった可能性があります。"
                        MsgBox(strTemp, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, pstrMyName)
                    Else
                        MsgBox("アクセスキーの取得に成功しました。", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, pstrMyName)
                    End If
                End With
            Case Else
        End Select
        ' Caption and Enabled are restored after every branch, including failures and other server
        ' types.
        Me.Text = strMyTitle
        Me.Enabled = True
    End Sub

End Class
