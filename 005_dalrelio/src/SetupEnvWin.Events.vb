Option Strict Off
Option Explicit On

Partial Public Class SetupEnvWin
    Inherits System.Windows.Forms.Form

#Region "フォーム関連イベント"
    ''' <summary>
    ''' After this runs, the module-level reference no longer points at the closed form, so code
    ''' that shows this dialog again has to create a new instance instead of reusing this one.
    ''' </summary>
    Private Sub SetupEnvWin_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        '参照していた窓を削除します。
        pfrmSetupEnvWin = Nothing
    End Sub

    ''' <summary>
    ''' The module object is released here so it does not outlive the dialog. The editor is called
    ''' with False for this form's handle only when window mode is 1.
    ''' </summary>
    Private Sub SetupEnvWin_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'HTMLExpDllを解放します。
        pobjHTMLExpDll = Nothing
        ' FormClosing runs before FormClosed, so the stored top-window handle is zeroed and the
        ' module object dropped while the form still exists; Me.Handle is therefore still valid
        ' for the editor call below.
        pintTopWindowHwnd = 0
        If mintHMWindowMode = 1 Then
            Call pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle.ToInt32, False)
        End If
    End Sub

    ''' <summary>
    ''' It has no Handles clause, so it works only once attached with AddHandler, and DirectCast
    ''' throws unless the sender is a Control. Setting Handled keeps WinForms from passing the same
    ''' request on to the parent controls, so one F1 press gives one popup.
    ''' </summary>
    Private Sub Control_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs)
        'ヘルプが要求された場合は、ポップアップヘルプを表示します。
        pclsCONTROL.ShowPopupHelp(HelpCtl, DirectCast(sender, Control))
        'イベントが処理済みとする。
        hlpevent.Handled = True
    End Sub

    ''' <summary>
    ''' The string indexer of a TreeNodeCollection looks nodes up by their Name key. For example,
    ''' SetDefPage(4) finds the HTTP node and then selects its favourites child, while SetDefPage(0)
    ''' or SetDefPage(11) falls to Case Else and behaves like SetDefPage(1).
    ''' </summary>
    Private Sub SetDefPage(ByVal PageNo As Integer)

        Dim TN As TreeNode = Nothing

        ' Page numbers 1 to 10 select a tree node, and any other number shows the basic page.
        ' Setting SelectedNode raises AfterSelect, which shows the matching page. Child pages are
        ' looked up through their parent node, so the parent key must exist.
        Select Case PageNo
            Case 1      '基本動作
                EnvTree.SelectedNode = EnvTree.Nodes(TREENODEKEY_FTPCONFIG)
            Case 2      'キャッシュ動作
                ' The cache page is a child of the FTP node, not a top-level node, so it can only
                ' be reached through TN.
                TN = EnvTree.Nodes(TREENODEKEY_FTPCONFIG)
                EnvTree.SelectedNode = TN.Nodes(TREENODEKEY_CACHECONFIG)
            Case 3      'HTTP動作
                ' Only case 3 selects the HTTP node itself; cases 4, 5, 6, 9 and 10 select
                ' children of it.
                TN = EnvTree.Nodes(TREENODEKEY_HTTPCONFIG)
                EnvTree.SelectedNode = TN
            Case 4      'お気に入り
                TN = EnvTree.Nodes(TREENODEKEY_HTTPCONFIG)
                EnvTree.SelectedNode = TN.Nodes(TREENODEKEY_FAVOPT)
            Case 5      '検索
                TN = EnvTree.Nodes(TREENODEKEY_HTTPCONFIG)
                EnvTree.SelectedNode = TN.Nodes(TREENODEKEY_SEARCHBOX)
            Case 6      '整形
                TN = EnvTree.Nodes(TREENODEKEY_HTTPCONFIG)
                EnvTree.SelectedNode = TN.Nodes(TREENODEKEY_EXPHTMLDLL)
            Case 7       'プライバシー
                ' Privacy and the other-settings page are top-level nodes, looked up directly as
                ' page 1 is.
                EnvTree.SelectedNode = EnvTree.Nodes(TREENODEKEY_PRIVACY)
            Case 8      'その他
                EnvTree.SelectedNode = EnvTree.Nodes(TREENODEKEY_ETCCONFIG)
            Case 9      '表示スタイル
                TN = EnvTree.Nodes(TREENODEKEY_HTTPCONFIG)
                EnvTree.SelectedNode = TN.Nodes(TREENODEKEY_VIEWCONFIG)
            Case 10      'RSS
                TN = EnvTree.Nodes(TREENODEKEY_HTTPCONFIG)
                EnvTree.SelectedNode = TN.Nodes(TREENODEKEY_RSSOPT)
            Case Else
                EnvTree.SelectedNode = EnvTree.Nodes(TREENODEKEY_FTPCONFIG)
        End Select
    End Sub

    ''' <summary>
    ''' Each settings page is a GroupBox placed directly on the form, with the same Name as its tree
    ''' node. Only those top-level boxes are switched, so group boxes nested inside a page keep
    ''' their own visibility.
    ''' </summary>
    Private Sub EnvTree_AfterSelect(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles EnvTree.AfterSelect
        ' Because the loop reads Me.Controls, only direct children of the form are visited. A page
        ' is shown only if its GroupBox Name matches the node Name exactly. When a child node is
        ' chosen, the parent's GroupBox is hidden too, since its name differs.
        Dim ctlSCLC As Control = Nothing

        '選択されたOptionに対応するコントロールをVisible=Trueにします。
        For Each ctlSCLC In Me.Controls
            ' Controls that are not group boxes, such as the tree and the command buttons, are
            ' skipped and stay visible on every page.
            If TypeOf ctlSCLC Is GroupBox Then
                If ctlSCLC.Parent.Name = Me.Name Then
                    If eventArgs.Node.Name = ctlSCLC.Name Then
                        ctlSCLC.Visible = True
                    Else
                        ctlSCLC.Visible = False
                    End If
                End If
                ctlSCLC = Nothing
            End If
        Next

        ' The privacy buttons start disabled and are enabled only when there is something to
        ' clear. RemoveLog, RemoveWebHis and RemoveSeaHis call this method again after deleting to
        ' refresh these states.
        If eventArgs.Node.Name = TREENODEKEY_PRIVACY Then
            Dim PathFieldErr As String = ""
            Dim PathFieldLog As String = ""

            ' All three buttons are reset first, so an enabled state left from an earlier visit is
            ' cleared and each check below only has to turn its own button on.
            RemoveLogKey.Enabled = False
            RemoveWebHisKey.Enabled = False
            RemoveSeaHisKey.Enabled = False

            'ログファイルが存在するか？
            PathFieldErr = "DALRELIO.ERR"
            PathFieldLog = "SOCKFTP.LOG"
            ' The data folder and the saved EnvValue.LogDir are both checked, not the LogDir box.
            ' The first log found is enough to enable the button.
            If pclsFS.CheckFile(pstrDataFolder & "\" & PathFieldErr) Then
                RemoveLogKey.Enabled = True
            ElseIf pclsFS.CheckFile(pstrDataFolder & "\" & PathFieldLog) Then
                RemoveLogKey.Enabled = True
            ElseIf pclsFS.CheckFile(EnvValue.LogDir & "\" & PathFieldErr) Then
                RemoveLogKey.Enabled = True
            ElseIf pclsFS.CheckFile(EnvValue.LogDir & "\" & PathFieldLog) Then
                RemoveLogKey.Enabled = True
            End If

            'WEB履歴が存在するか？
            Dim strList As String() = New String() {}
            ' pclsREG is a shared object whose HKEY and SubKey persist between calls, so each
            ' method in this class sets both before reading or deleting.
            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            pclsREG.SubKey = "Software\Evdeza\DalreLio\HTTP\_History"
            strList = pclsREG.GetKeyNames
            ' Any subkey at all under the history key enables the web-history button; an empty
            ' name array keeps it disabled.
            If strList.Length <> 0 Then
                RemoveWebHisKey.Enabled = True
            End If

            '検索履歴が存在するか？
            Dim strSeaHis As String = ""
            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            pclsREG.SubKey = "Software\Evdeza\DalreLio\HTTP\_SeaHistory"
            ' Search history counts as present only when value "0" is non-empty.
            pclsREG.GetValue("0", "", strSeaHis)
            ' strSeaHis starts empty, so unless a non-empty string is read into it the button
            ' stays disabled.
            If strSeaHis <> "" Then
                RemoveSeaHisKey.Enabled = True
            End If
        End If

    End Sub
#End Region

#Region "汎用コマンドボタンイベント"
    ''' <summary>
    ''' Close runs FormClosing and then FormClosed above, releasing the module object and the form
    ''' reference; this handler itself stores no settings.
    ''' </summary>
    Private Sub CancelKey_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelKey.Click
        Me.Close()
    End Sub

    Private Sub FTControlBackColorChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' It has no Handles clause, and DirectCast throws InvalidCastException if it is attached
        ' to anything but a Button.
        Dim bt As Button = DirectCast(eventSender, Button)
        ' ARGB is compared as a signed Int32, so every opaque colour is negative. Opaque black is
        ' -16777216 and gets white text. Opaque white is -1 and gets black text. Red is the high
        ' byte, so it weighs most: pure blue (-16776961) gets white text, while pure red (-65536)
        ' gets black.
        If bt.BackColor.ToArgb < -10000000 Then
            bt.ForeColor = Color.White
        Else
            bt.ForeColor = Color.Black
        End If
    End Sub

    Private Sub FTControlClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' The dialog is seeded with the current colour. On Cancel its Color keeps that seed, so
        ' the button's colour stays the same.
        Dim bt As Button = DirectCast(eventSender, Button)
        Dim flv As Color
        ' Nothing for a Color structure is Color.Empty, and the value is replaced from the dialog
        ' before it is used.
        flv = Nothing
        CDialog.Color = bt.BackColor
        CDialog.ShowDialog()
        flv = CDialog.Color
        ' BackColorChanged is raised only when the colour actually differs. If
        ' FTControlBackColorChanged is attached to this button, the caption colour follows; for
        ' example, choosing opaque black turns the text white.
        bt.BackColor = flv
    End Sub

    Private Sub Cacheopt_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Cacheopt.CheckStateChanged
        '有効 : True, 無効 : False
        If Cacheopt.CheckState = System.Windows.Forms.CheckState.Checked Then
            ' Any state other than Checked, Indeterminate included, disables COpt.
            COpt.Enabled = True
        Else
            COpt.Enabled = False
        End If
    End Sub


#End Region

#Region "テキストボックス系 GotFocusイベント"
    '選択されたら、全選択にします。
    Private Sub ProxyUserName_GotFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ProxyUserName.GotFocus
        ' Selecting all text on focus lets the user replace the whole value by typing at once.
        ProxyUserName.SelectAll()
    End Sub
    Private Sub ProxyPassword_GotFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ProxyPassword.GotFocus
        ProxyPassword.SelectAll()
    End Sub

    Private Sub HttpTimeOutTime_GotFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles HttpTimeOutTime.GotFocus
        HttpTimeOutTime.Select(0, Len(HttpTimeOutTime.Value))
    End Sub

    Private Sub AgentName_GotFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AgentName.GotFocus
        AgentName.SelectAll()
    End Sub
#End Region

#Region "表示スタイル画面 イベント"
    ''' <summary>
    ''' The style page is reset to the system look: the font comes from the tree, the first pair
    ''' uses WindowText on Window, the selection pair uses HighlightText on Highlight, and the
    ''' second pair uses ControlText on Control. Only the controls change here, and nothing is
    ''' stored. Each BackColor assignment can trigger the caption-colour rule when that handler is
    ''' attached.
    ''' </summary>
    Private Sub FT_ClearKey_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles FT_ClearKey.Click
        'コントロール初期化
        FontName.Text = EnvTree.Font.Name
        FontSize.Value = EnvTree.Font.Size

        FT_FCKey.BackColor = System.Drawing.SystemColors.WindowText
        FT_BCKey.BackColor = System.Drawing.SystemColors.Window

        FT_SFCKey.BackColor = System.Drawing.SystemColors.HighlightText
        FT_SBCKey.BackColor = System.Drawing.SystemColors.Highlight

        FT_SFCKey2.BackColor = System.Drawing.SystemColors.ControlText
        FT_SBCKey2.BackColor = System.Drawing.SystemColors.Control
    End Sub
#End Region

#Region "ツールバー設定画面 イベント"
    '設定ボタン
    Private Sub ToolbarSetupKey_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ToolbarSetupKey.Click
        'ツールバー設定Winを作る
        pfrmSetupToolbarWin = Nothing
        ' A new toolbar-setup window is built on each click, so no form instance carries over from
        ' an earlier showing. CenterParent places it over this dialog because it is shown modally.
        pfrmSetupToolbarWin = New SetupToolbarWin
        pfrmSetupToolbarWin.StartPosition = FormStartPosition.CenterParent
        pfrmSetupToolbarWin.ShowDialog()

        'ToolbarWinが既に生成されていたらリフレッシュする
        If GetFormObject(0, "ToolbarWin") IsNot Nothing Then
            Call RefreshToolbar(pfrmToolbarWin.TB, pfrmToolbarWin.TBImage)
        End If
    End Sub
#End Region


#Region "お気に入り設定画面 イベント"
    Private Sub FavTypeOptCheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' DirectCast requires a RadioButton sender. Buttons are matched by Name below, so a button
        ' with any other name changes nothing.
        Dim rb As RadioButton = DirectCast(eventSender, RadioButton)

        ' CheckedChanged fires for the button losing its check as well as the one gaining it; only
        ' the newly checked one is handled. Switching type reloads the saved EnvValue.FavFilePath
        ' into that type's box, which replaces any text typed there.
        If rb.Checked Then
            ' Each case enables exactly one group (label, path box and browse key) and disables
            ' the other two, except that type 0 disables all three and loads no path. For example,
            ' checking FavTypeOpt2 enables only OPBMPath, OPBMSKey and Label10 and copies
            ' EnvValue.FavFilePath into OPBMPath.
            Select Case rb.Name
                Case "FavTypeOpt0"
                    FFBMPath.Enabled = False
                    FFBMSKey.Enabled = False
                    Label9.Enabled = False

                    OPBMPath.Enabled = False
                    OPBMSKey.Enabled = False
                    Label10.Enabled = False

                    Label11.Enabled = False
                    EtcFavType.Enabled = False
                    EtcFavPath.Enabled = False
                    EtcFavSKey.Enabled = False
                Case "FavTypeOpt1"
                    FFBMPath.Enabled = True
                    FFBMSKey.Enabled = True
                    Label9.Enabled = True

                    OPBMPath.Enabled = False
                    OPBMSKey.Enabled = False
                    Label10.Enabled = False

                    Label11.Enabled = False
                    EtcFavType.Enabled = False
                    EtcFavPath.Enabled = False
                    EtcFavSKey.Enabled = False
                    FFBMPath.Text = EnvValue.FavFilePath
                Case "FavTypeOpt2"
                    FFBMPath.Enabled = False
                    FFBMSKey.Enabled = False
                    Label9.Enabled = False

                    OPBMPath.Enabled = True
                    OPBMSKey.Enabled = True
                    Label10.Enabled = True

                    Label11.Enabled = False
                    EtcFavType.Enabled = False
                    EtcFavPath.Enabled = False
                    EtcFavSKey.Enabled = False
                    OPBMPath.Text = EnvValue.FavFilePath
                Case "FavTypeOpt3"
                    FFBMPath.Enabled = False
                    FFBMSKey.Enabled = False
                    Label9.Enabled = False

                    OPBMPath.Enabled = False
                    OPBMSKey.Enabled = False
                    Label10.Enabled = False

                    Label11.Enabled = True
                    EtcFavType.Enabled = True
                    EtcFavPath.Enabled = True
                    EtcFavSKey.Enabled = True
                    ' SelectedIndex must be -1 or a valid item index, or the ComboBox throws
                    ' ArgumentOutOfRangeException. It is set before the path so the stored
                    ' sub-type is shown alongside it.
                    EtcFavType.SelectedIndex = EnvValue.FavSubType
                    EtcFavPath.Text = EnvValue.FavFilePath
            End Select
        End If
    End Sub

    Private Sub FFBMPath_GotFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles FFBMPath.GotFocus
        FFBMPath.SelectAll()
    End Sub
    Private Sub FFBMSKey_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles FFBMSKey.Click
        Dim PathField As String = ""
        Dim strDList As String() = New String() {}

        'Firefoxのパスを取得
        Dim strRepoPath As String = pclsSYS.GetSpecialFolder(clsSystem.GSF.ApplicationData, True)
        ' A typed path wins. Otherwise the first profile folder found is used, then the profiles
        ' folder itself, and then the data folder when no application data folder is returned.
        If strRepoPath = "" Then
            PathField = pstrDataFolder
        Else
            PathField = strRepoPath & "\Mozilla\Firefox\Profiles"
            strDList = pclsFS.GetFolderList(PathField)
            If strDList.Length <> 0 Then
                ' Only element 0 is taken, so when there are several profile folders, the order
                ' GetFolderList returns decides which one is used.
                PathField = strDList(0)
            End If
        End If

        With OFDialog
            ' A non-empty box is used as the start directory exactly as typed, even when it holds
            ' a file name.
            If FFBMPath.Text = "" Then
                .InitialDirectory = PathField
            Else
                .InitialDirectory = FFBMPath.Text
            End If
            ' With both checks on, the dialog refuses names that do not exist, so only an existing
            ' file can reach FFBMPath. Cancel leaves the box as it was.
            .CheckFileExists = True
            .CheckPathExists = True
            .FileName = "bookmarks.html"
            ' The filter pattern is the literal file name, so only files with exactly that name
            ' are listed.
            .Filter = "bookmarks.html|bookmarks.html"
            .FilterIndex = 0
            .Title = "bookmarks.htmlの指定"

            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                FFBMPath.Text = .FileName
            End If
        End With
    End Sub

    Private Sub OPBMPath_GotFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OPBMPath.GotFocus
        OPBMPath.SelectAll()
    End Sub
    Private Sub OPBMSKey_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OPBMSKey.Click
        Dim PathField As String = ""
        Dim strDList As String() = New String() {}
        Dim nPos As Integer = 0

        'Operaのパスを取得
        Dim strRepoPath As String = pclsSYS.GetSpecialFolder(clsSystem.GSF.ApplicationData, True)
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        ' The shared pclsREG is pointed at a different subkey here, which replaces any HKEY and
        ' SubKey set by earlier code.
        pclsREG.SubKey = "Software\Opera Software"
        ' The start folder is the directory of the "Last CommandLine" value, with the file part
        ' dropped, plus "\profile". For example, "C:\Apps\Browser\browser.exe" gives
        ' "C:\Apps\Browser\profile". With no backslash, the data folder plus "\profile" is used.
        pclsREG.GetValue("Last CommandLine", "", strRepoPath)

        ' Empty and missing-backslash cases differ: an empty value starts at the data folder
        ' itself, while a value such as "browser.exe" with no backslash starts at the data folder
        ' plus "\profile".
        If strRepoPath = "" Then
            PathField = pstrDataFolder
        Else
            nPos = InStrRev(strRepoPath, "\")
            If nPos = 0 Then
                strRepoPath = pstrDataFolder
            Else
                strRepoPath = Mid(strRepoPath, 1, nPos - 1)
            End If
            PathField = strRepoPath & "\profile"
        End If


        With OFDialog
            If OPBMPath.Text = "" Then
                .InitialDirectory = PathField
            Else
                .InitialDirectory = OPBMPath.Text
            End If
            .CheckFileExists = True
            .CheckPathExists = True
            .FileName = "opera6.adr"
            ' As with the other bookmark browse, the filter is the literal file name, and only
            ' confirmed dialogs change OPBMPath.
            .Filter = "opera6.adr|opera6.adr"
            .FilterIndex = 0
            .Title = "opera6.adrの指定"

            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                OPBMPath.Text = .FileName
            End If
        End With
    End Sub

    Private Sub EtcFavPath_GotFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles EtcFavPath.GotFocus
        EtcFavPath.SelectAll()
    End Sub
    Private Sub EtcFavSKey_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles EtcFavSKey.Click
        Dim PathField As String = ""

        ' The typed path is only a start point; EtcFavPath is replaced only when a dialog below is
        ' confirmed.
        PathField = EtcFavPath.Text

        ' An empty box, or a path that is not an existing folder, falls back to the data folder.
        If PathField = "" Then
            PathField = pstrDataFolder
        Else
            If pclsFS.CheckFolder(PathField) = False Then
                PathField = pstrDataFolder
            End If
        End If

        ' Index 0 picks a folder and 1 or 2 picks a file; any other index does nothing.
        Select Case EtcFavType.SelectedIndex
            Case 0  'フォルダ
                With FBDialog
                    .Description = "お気に入りに使用するフォルダを選択してください。"
                    .RootFolder = System.Environment.SpecialFolder.Desktop
                    ' The folder picker opens with PathField preselected under the desktop root,
                    ' so a folder outside that root is not shown as selected.
                    .SelectedPath = PathField
                    .ShowNewFolderButton = True

                    If .ShowDialog = Windows.Forms.DialogResult.OK Then
                        ' On 64-bit systems a folder is accepted only if CheckFileIO passes.
                        ' Otherwise the box keeps its previous path.
                        If pclsSYS.IsX64() Then
                            If pclsFS.CheckFileIO(.SelectedPath) = True Then
                                EtcFavPath.Text = .SelectedPath
                            Else
                                Call MsgBox("指定されたフォルダは、ログインしているユーザ権限では" & _
                                            "ファイルの操作ができないフォルダです。", MsgBoxStyle.Critical, pstrMyName)
                            End If
                        Else
                            EtcFavPath.Text = .SelectedPath
                        End If
                    End If
                End With
            Case 1, 2 'ファイル
                With OFDialog
                    ' Types 1 and 2 share this file dialog. "*.*" lists every file, and
                    ' CheckFileExists keeps names that do not exist out of the box.
                    .InitialDirectory = PathField
                    .CheckFileExists = True
                    .CheckPathExists = True
                    .FileName = "*.*"
                    .Filter = "*.*|*.*"
                    .FilterIndex = 0
                    .Title = "お気に入りファイルの指定"

                    If .ShowDialog = Windows.Forms.DialogResult.OK Then
                        EtcFavPath.Text = .FileName
                    End If
                End With
            Case Else

        End Select
    End Sub
#End Region

#Region "検索設定画面 イベント"
    Private Sub SeaSiteOpt_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SeaSiteOpt.CheckStateChanged
        ' Unchecked uses the preset site list, and Checked uses a custom URL and charset.
        ' Indeterminate leaves the controls as they are.
        Select Case SeaSiteOpt.CheckState
            ' The two cases mirror each other: the preset-list controls are on and the custom
            ' controls off, or the other way round.
            Case CheckState.Unchecked     '事前登録
                Label12.Enabled = True
                SeaSiteList.Enabled = True

                SeaSiteURL.Enabled = False
                Label13.Enabled = False
                Label14.Enabled = False
                SeaSiteCharset.Enabled = False
            Case CheckState.Checked     'その他
                Label12.Enabled = False
                SeaSiteList.Enabled = False

                SeaSiteURL.Enabled = True
                Label13.Enabled = True
                Label14.Enabled = True
                SeaSiteCharset.Enabled = True
        End Select
    End Sub

    Private Sub SeaSiteURL_GotFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SeaSiteURL.GotFocus
        SeaSiteURL.SelectAll()
    End Sub
#End Region

#Region "RSS設定画面 イベント"
    Private Sub RSSGetItemCount_GotFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RSSGetItemCount.GotFocus
        RSSGetItemCount.Select(0, Len(RSSGetItemCount.Value))
    End Sub

#End Region

#Region "WEB整形画面 イベント"
    Private Sub AddHTMLDLLKey_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddHTMLDLLKey.Click

        ' True opens AddHTMLDllWin to add a module; EditHTMLDLLKey passes False for edit mode. The
        ' list can change inside that dialog, so the buttons are re-evaluated after it closes.
        pbolAHDWAddWinFlg = True
        ' A new window is created for each click, so no earlier instance is reused.
        ' pbolAHDWAddWinFlg is set before this point, so the value is already in place when the
        ' window is built.
        pfrmAddHTMLDllWin = Nothing
        pfrmAddHTMLDllWin = New AddHTMLDllWin
        pfrmAddHTMLDllWin.ShowDialog()

        'ボタンイネーブル
        If HTMLDLLList.Items.Count = 0 Then
            EraseHTMLDLLKey.Enabled = False
            SetupHTMLDLLKey.Enabled = False
            HelpHTMLDLLKey.Enabled = False
            UpKey.Enabled = False
            DownKey.Enabled = False
        Else
            EditHTMLDLLKey.Enabled = True
            EraseHTMLDLLKey.Enabled = True
            SetupHTMLDLLKey.Enabled = True
            HelpHTMLDLLKey.Enabled = True
            UpKey.Enabled = True
            DownKey.Enabled = True
        End If

        'フォーカス設定
        HTMLDLLList.Focus()
    End Sub

    Private Sub EditHTMLDLLKey_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles EditHTMLDLLKey.Click
        '//編集モードにする//
        If Not HTMLDLLList.SelectedItems Is Nothing Then
            ' False is stored before the window is created; no row index is passed to the window
            ' here.
            pbolAHDWAddWinFlg = False
            pfrmAddHTMLDllWin = Nothing
            pfrmAddHTMLDllWin = New AddHTMLDllWin
            pfrmAddHTMLDllWin.ShowDialog()

            'フォーカス設定
            HTMLDLLList.Focus()
        End If
    End Sub

    Private Sub EraseHTMLDLLKey_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles EraseHTMLDLLKey.Click
        Dim strMSG As String = ""
        Dim nPos As Integer = 0
        Dim ListA As System.Windows.Forms.ListViewItem = Nothing
        Dim strDLLPath As String = ""

        ' An empty list returns at once. The focused item, not the selection, decides which row is
        ' removed.
        If HTMLDLLList.Items.Count = 0 Then
            Exit Sub
        End If

        ListA = HTMLDLLList.FocusedItem
        ' When no item is focused, nothing happens at all, not even the focus call at the end.
        If Not ListA Is Nothing Then
            strMSG = strMSG & "対象となるURL：" & ListA.Text & vbCrLf
            strMSG = strMSG & "使用するDLL　：" & ListA.SubItems(1).Text & vbCrLf & vbCrLf

            strMSG = strMSG & "上記の設定を削除しても良いですか？"
            ' Only Yes continues; No and Cancel both leave the lists untouched.
            If MsgBoxResult.Yes = MsgBox(strMSG, MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel, pstrMyName) Then
                'DLLをレジストリから抹消するか？
                strDLLPath = HTMLDLLPathList.Items(ListA.Index).Text
                'DLLのパスが存在する場合
                If strDLLPath <> "" Then
                    ' Unregistering is offered only when the path list holds a non-empty path at
                    ' the same index and that file exists. The path is quoted so a path with
                    ' spaces reaches the tool after /uninstall as one argument.
                    If pclsFS.CheckFile(strDLLPath) Then
                        strMSG = ""
                        strMSG = ListA.SubItems(1).Text & "をレジストリから登録解除しますか？"
                        If MsgBoxResult.Yes = MsgBox(strMSG, MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel, pstrMyName) Then
                            ' If the tool is missing, an error is shown. Whether the user
                            ' declines, the tool is missing or unregistering runs, the row is
                            ' still removed below.
                            If pclsFS.CheckFile(pstrRegistToolPath) = False Then
                                strMSG = "WEB整形モジュール登録解除用ツールが見つかりませんでした。"
                                Call MsgBox(strMSG, MsgBoxStyle.Critical, pstrMyName)
                            Else
                                '登録解除を実施
                                pclsSYS.ShellEx(pstrRegistToolPath, "/uninstall """ & strDLLPath & """", clsSystem.SHEX.shexWSHidden, True, 0)
                            End If
                        End If
                    End If
                End If

                ' HTMLDLLList and HTMLDLLPathList are paired by index: row i of one belongs to row
                ' i of the other. Both are removed at the same index, because removing from only
                ' one would pair later URLs with the wrong module paths.
                nPos = ListA.Index
                HTMLDLLList.Items.RemoveAt(nPos)
                HTMLDLLPathList.Items.RemoveAt(nPos)

                ' Removing the last row disables all six buttons.
                If HTMLDLLList.Items.Count = 0 Then
                    EditHTMLDLLKey.Enabled = False
                    EraseHTMLDLLKey.Enabled = False
                    SetupHTMLDLLKey.Enabled = False
                    HelpHTMLDLLKey.Enabled = False
                    UpKey.Enabled = False
                    DownKey.Enabled = False
                Else
                    ' The row above the removed one is selected. For example, removing row 3
                    ' selects row 2, and removing row 0 selects the new row 0.
                    If nPos = 0 Then
                        HTMLDLLList.Items(0).Selected = True
                        HTMLDLLList.Items(0).Focused = True
                    Else
                        HTMLDLLList.Items(nPos - 1).Selected = True
                        HTMLDLLList.Items(nPos - 1).Focused = True
                    End If
                End If
            End If

            'フォーカス設定
            HTMLDLLList.Focus()
        End If
    End Sub

    Private Sub SetupHTMLDLLKey_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SetupHTMLDLLKey.Click
        ' Errors from CreateObject and from Setup do not stop execution; both are caught together
        ' by the Err check below. Focus is returned to the list only when no error occurred.
        On Error Resume Next

        Dim strDLLName As String = ""
        Dim strProgID As String = ""
        Dim nPos As Integer = 0

        ' Any earlier module object is dropped first. The new one stays in pobjHTMLExpDll until
        ' the next click or until FormClosing releases it.
        pobjHTMLExpDll = Nothing

        ' SubItems(1) of the selected row holds the module file name, the same column shown in the
        ' delete confirmation.
        nPos = pclsCONTROL.GetListViewSelectIndex(HTMLDLLList)
        strDLLName = HTMLDLLList.Items(nPos).SubItems(1).Text

        ' The last four characters of the module name are dropped and ".Extend" is added to form
        ' the COM ProgID. For example, "ExpSample.dll" becomes "ExpSample.Extend".
        strProgID = Mid(strDLLName, 1, (Len(strDLLName) - 4))
        ' CreateObject with a ProgID works only for a COM class registered under that name. The
        ' late-bound Setup call below compiles because Option Strict is Off.
        pobjHTMLExpDll = CreateObject(strProgID & ".Extend")

        ' Setup receives this form's window handle as a 32-bit integer, and only while the button
        ' is enabled.
        If SetupHTMLDLLKey.Enabled = True Then
            Call pobjHTMLExpDll.Setup(Me.Handle.ToInt32)
        End If

        ' Err holds whichever of CreateObject or Setup failed. On failure the message is shown and
        ' focus is not returned to the list.
        If Err.Number <> 0 Then
            Call MsgBox("WEB整形モジュールの Setup メソッドが実行できませんでした。", MsgBoxStyle.Critical, pstrMyName)
            Exit Sub
        End If

        'フォーカス設定
        HTMLDLLList.Focus()
    End Sub

    Private Sub UpKey_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UpKey.Click
        Dim nPos As Int16
        Dim strWord As String
        Dim strMean As String
        Dim strDllPath As String
        Dim ListA As System.Windows.Forms.ListViewItem

        ' CShort throws OverflowException for an index above 32767.
        nPos = CShort(pclsCONTROL.GetListViewSelectIndex(HTMLDLLList))

        ' Row 0 has nothing above it. Otherwise, for example with row 3 selected, row 3 is removed
        ' and reinserted at 2, and the old row 2 shifts to 3. The path list is moved the same way,
        ' so the pairs stay aligned.
        If nPos = 0 Then Exit Sub

        '１行、上にコピーする
        ListA = HTMLDLLList.Items(nPos)
        strWord = ListA.Text
        strMean = ListA.SubItems(1).Text
        strDllPath = HTMLDLLPathList.Items.Item(nPos).Text

        '下を削除
        HTMLDLLList.Items.RemoveAt(nPos)
        '下を挿入
        ListA = HTMLDLLList.Items.Insert(nPos - 1, strWord)
        ' Insert(index, text) creates an item whose only subitem is its own text, so normally the
        ' Else branch adds column 1.
        If ListA.SubItems.Count > 1 Then
            ListA.SubItems(1).Text = strMean
        Else
            ListA.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, strMean))
        End If

        '下を削除
        HTMLDLLPathList.Items.RemoveAt(nPos)
        '下を挿入
        HTMLDLLPathList.Items.Insert(nPos - 1, strDllPath)

        '最後に選択中の状態にする
        ListA.Selected = True
        ' The moved entry ends up selected and focused, and the focused item is the one
        ' EraseHTMLDLLKey acts on.
        ListA.Focused = True

        'フォーカス設定
        HTMLDLLList.Focus()
    End Sub

    Private Sub DownKey_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DownKey.Click
        Dim nPos As Int16
        Dim strWord As String
        Dim strMean As String
        Dim strDllPath As String
        Dim ListA As System.Windows.Forms.ListViewItem

        nPos = CShort(pclsCONTROL.GetListViewSelectIndex(HTMLDLLList))

        ' With 4 rows, index 3 exits. With an empty list, Count - 1 is -1, so any index exits.
        ' Otherwise, for example, row 1 is removed and reinserted at 2, and the old row 2 moves up
        ' to 1.
        If nPos >= HTMLDLLList.Items.Count - 1 Then Exit Sub

        '１行、下にコピーする
        ListA = HTMLDLLList.Items(nPos)
        strWord = ListA.Text
        strMean = ListA.SubItems(1).Text
        strDllPath = HTMLDLLPathList.Items.Item(nPos).Text

        '上を削除
        HTMLDLLList.Items.RemoveAt(nPos)
        '上を挿入
        ListA = HTMLDLLList.Items.Insert(nPos + 1, strWord)
        If ListA.SubItems.Count > 1 Then
            ListA.SubItems(1).Text = strMean
        Else
            ListA.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, strMean))
        End If

        '上を削除
        HTMLDLLPathList.Items.RemoveAt(nPos)
        '上を挿入
        HTMLDLLPathList.Items.Insert(nPos + 1, strDllPath)


        '最後に選択中の状態にする
        ListA.Selected = True
        ListA.Focused = True

        'フォーカス設定
        HTMLDLLList.Focus()

    End Sub
#End Region

#Region "プライバシー画面 イベント"
    ''' <summary>
    ''' These names carry their own leading backslash. The same four paths are deleted that
    ''' EnvTree_AfterSelect checks.
    ''' </summary>
    Private Sub RemoveLogKey_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RemoveLogKey.Click
        Dim PathFieldErr As String = ""
        Dim PathFieldLog As String = ""

        PathFieldErr = "\DALRELIO.ERR"
        PathFieldLog = "\SOCKFTP.LOG"

        ' Resume Next lets each delete run even if an earlier one fails or its file is absent.
        On Error Resume Next
        Call pclsFS.DeleteFile(pstrDataFolder & PathFieldErr, clsFileSystem.FILEDELETEMODE.NoMessage)
        Call pclsFS.DeleteFile(pstrDataFolder & PathFieldLog, clsFileSystem.FILEDELETEMODE.NoMessage)
        Call pclsFS.DeleteFile(EnvValue.LogDir & PathFieldErr, clsFileSystem.FILEDELETEMODE.NoMessage)
        ' Afterwards AfterSelect is called with the currently selected node. When that is the
        ' privacy node, the checks run again and RemoveLogKey is disabled once no log remains.
        Call pclsFS.DeleteFile(EnvValue.LogDir & PathFieldLog, clsFileSystem.FILEDELETEMODE.NoMessage)

        '実行ログ・エラーログであるか？
        Call EnvTree_AfterSelect(eventSender, New TreeViewEventArgs(EnvTree.SelectedNode, TreeViewAction.ByMouse))

    End Sub

    Private Sub RemoveWebHisKey_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RemoveWebHisKey.Click
        Dim nCnt As Integer = 0
        Dim strList As String() = New String() {}

        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = "Software\Evdeza\DalreLio\HTTP\_History"

        strList = pclsREG.GetKeyNames
        ' Each history subkey is deleted. The loop stops at the first empty name, and any entries
        ' after it are left.
        For nCnt = 0 To strList.Length - 1
            If strList(nCnt) = "" Then Exit For
            pclsREG.DeleteSubKey(strList(nCnt))
        Next

        ' Second pass over the HTTP subkeys: Fav and _SeaHistory are kept, and every other subkey,
        ' _History included, is deleted after its CACHE and CACHE2 children. For example, with
        ' Fav, _History and one host key, only Fav remains.
        pclsREG.SubKey = "Software\Evdeza\DalreLio\HTTP"
        Array.Clear(strList, 0, strList.Length)
        strList = pclsREG.GetKeyNames
        For nCnt = 0 To strList.Length - 1
            Select Case strList(nCnt)
                Case ""
                    Exit For
                Case "Fav", "_SeaHistory"
                Case Else
                    ' Deletion is by name relative to the current SubKey, so SubKey moves down to
                    ' the child to remove its cache keys, then back up to the parent to remove the
                    ' child itself.
                    pclsREG.SubKey = "Software\Evdeza\DalreLio\HTTP\" & strList(nCnt)
                    pclsREG.DeleteSubKey("CACHE")
                    pclsREG.DeleteSubKey("CACHE2")
                    pclsREG.SubKey = "Software\Evdeza\DalreLio\HTTP"
                    pclsREG.DeleteSubKey(strList(nCnt))
            End Select
        Next

        ' The favourites tree is cleared only when that window exists and is in history mode;
        ' other view modes are left untouched.
        If Not GetFormObject(0, "FavWin") Is Nothing Then
            '履歴表示中であれば、リストクリア
            If pintFavViewMode = FVM.HIS Then
                '閲覧済みのアイコン一覧をクリア
                pfrmFavWin.FavTree.Nodes.Clear()
            End If
        End If

        '再表示する
        Call EnvTree_AfterSelect(EnvTree, New TreeViewEventArgs(EnvTree.SelectedNode, TreeViewAction.ByMouse))

    End Sub

    Private Sub RemoveSeaHisKey_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RemoveSeaHisKey.Click
        Dim rtFrm As Form = Nothing

        On Error Resume Next
        ' The whole _SeaHistory key is removed. Resume Next keeps an absent key or a failed delete
        ' from stopping the toolbar refresh below.
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = "Software\Evdeza\DalreLio\HTTP"
        pclsREG.DeleteSubKey("_SeaHistory")

        rtFrm = Nothing
        ' The toolbar search box is emptied only if the toolbar window exists.
        rtFrm = GetFormObject(0, "ToolbarWin")
        ' Both the typed text and the drop-down items are cleared. Existence is tested through
        ' GetFormObject, while the clearing goes through pfrmToolbarWin.
        If Not rtFrm Is Nothing Then
            pfrmToolbarWin.SearchBox.Text = ""
            pfrmToolbarWin.SearchBox.Items.Clear()
        End If

        '再表示する
        Call EnvTree_AfterSelect(EnvTree, New TreeViewEventArgs(EnvTree.SelectedNode, TreeViewAction.ByMouse))
    End Sub

#End Region

    Private Sub LogDir_GotFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LogDir.GotFocus
        LogDir.SelectAll()
    End Sub
    Private Sub FKey_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles FKey.Click
        Dim PathField As String = ""
        ' An empty box starts the folder dialog at the data folder.
        If LogDir.Text = "" Then
            PathField = pstrDataFolder
        Else
            PathField = LogDir.Text
        End If
        With FBDialog
            .Description = "ログを保存するフォルダを選択してください。"
            .RootFolder = System.Environment.SpecialFolder.Desktop
            .SelectedPath = PathField

            .ShowNewFolderButton = True

            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                ' On 64-bit systems a folder is accepted only if CheckFileIO passes. Otherwise
                ' LogDir keeps its previous text.
                If pclsSYS.IsX64() Then
                    If pclsFS.CheckFileIO(.SelectedPath) = True Then
                        ' Only the LogDir box changes here. EnvValue.LogDir, which the privacy
                        ' checks and RemoveLogKey read, is not updated by this handler.
                        LogDir.Text = .SelectedPath
                    Else
                        Call MsgBox("指定されたフォルダは、ログインしているユーザ権限では" & _
                                    "ファイルの操作ができないフォルダです。", MsgBoxStyle.Critical, pstrMyName)
                    End If
                Else
                    LogDir.Text = .SelectedPath
                End If
            End If
        End With
    End Sub
End Class
