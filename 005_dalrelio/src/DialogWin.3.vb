Partial Public Class DialogWin
    Inherits System.Windows.Forms.Form

    '【変　数】
    Private Const IDM_SETSERVER As Integer = 1000
    Private Const IDM_CONNECT As Integer = IDM_SETSERVER + 1
    Private Const IDM_DISCONNECT As Integer = IDM_CONNECT + 1
    Private Const IDM_SETUP As Integer = IDM_DISCONNECT + 1
    Private Const IDM_HELP As Integer = IDM_SETUP + 1
    Private Const IDM_ABOUT As Integer = IDM_HELP + 1
    Private Const IDM_ADDFORDER As Integer = IDM_ABOUT + 1
    Private Const IDM_DELETE As Integer = IDM_ADDFORDER + 1
    Private Const IDM_RELOAD As Integer = IDM_DELETE + 1
    Private Const IDM_ICONVIEW As Integer = IDM_RELOAD + 1
    Private Const IDM_REPORTVIEW As Integer = IDM_ICONVIEW + 1
    Private Const IDM_RENAME As Integer = IDM_REPORTVIEW + 1
    Private Const IDM_PERMISSION As Integer = IDM_RENAME + 1
    ''' <summary>
    ''' The step of 3 leaves two ids unused after IDM_PERMISSION. From IDM_SETSERVER = 1000,
    ''' IDM_PERMISSION is 1012, IDM_VERSIONCHECK is 1015, IDM_REVISIONS is 1016 and IDM_SHARELINK is
    ''' 1017. The ids must stay distinct from each other.
    ''' </summary>
    Private Const IDM_VERSIONCHECK As Integer = IDM_PERMISSION + 3
    Private Const IDM_REVISIONS As Integer = IDM_VERSIONCHECK + 1
    Private Const IDM_SHARELINK As Integer = IDM_REVISIONS + 1

    Private Sub SetSystemMenu()
        Dim hMenu As Integer

        mintOriginalHandle = Handle.ToInt32()
        hMenu = GetSystemMenu(mintOriginalHandle, 0)

        ' Items are appended after the window's existing system-menu entries. The text after vbTab
        ' is only displayed. AppendMenu registers no accelerator; the keys are handled in
        ' DialogWin_KeyDown.
        AppendMenu(hMenu, MF_SEPARATOR, 0, Nothing)
        AppendMenu(hMenu, MF_STRING, IDM_SETSERVER, "サーバーの設定(&T)..." & vbTab & "Ctrl+F")
        AppendMenu(hMenu, MF_STRING, IDM_CONNECT, "接続(&F)" & vbTab & "Ctrl+A")
        AppendMenu(hMenu, MF_STRING, IDM_DISCONNECT, "切断(&D)" & vbTab & "Ctrl+K")
        AppendMenu(hMenu, MF_SEPARATOR, 0, Nothing)
        AppendMenu(hMenu, MF_STRING, IDM_ADDFORDER, "新しいフォルダの作成(&N)..." & vbTab & "Ctrl+M")
        AppendMenu(hMenu, MF_STRING, IDM_RENAME, "名前の変更(&W)..." & vbTab & "F2")
        AppendMenu(hMenu, MF_STRING, IDM_DELETE, "削除(&E)" & vbTab & "Delete")
        AppendMenu(hMenu, MF_STRING, IDM_RELOAD, "再読み込み(&R)" & vbTab & "F5 Or Ctrl+R")
        AppendMenu(hMenu, MF_SEPARATOR, 0, Nothing)
        AppendMenu(hMenu, MF_STRING, IDM_PERMISSION, "パーミッションの変更(&P)..." & vbTab & "Ctrl+P")
        AppendMenu(hMenu, MF_STRING, IDM_REVISIONS, "以前のバージョン(&I)..." & vbTab & "Ctrl+I")
        AppendMenu(hMenu, MF_STRING, IDM_SHARELINK, "共有リンクの取得(&U)..." & vbTab & "Ctrl+U")
        AppendMenu(hMenu, MF_SEPARATOR, 0, Nothing)
        ' Both view items show Ctrl+V because that shortcut toggles FileView between the two
        ' views.
        AppendMenu(hMenu, MF_STRING, IDM_ICONVIEW, "一覧表示(&K)" & vbTab & "Ctrl+V")
        AppendMenu(hMenu, MF_STRING, IDM_REPORTVIEW, "詳細表示(&L)" & vbTab & "Ctrl+V")
        AppendMenu(hMenu, MF_SEPARATOR, 0, Nothing)
        AppendMenu(hMenu, MF_STRING, IDM_SETUP, pstrMyName & "の設定(&O)..." & vbTab & "Ctrl+S")
        AppendMenu(hMenu, MF_SEPARATOR, 0, Nothing)
        AppendMenu(hMenu, MF_STRING, IDM_VERSIONCHECK, "最新バージョンの確認(&V)...")
        AppendMenu(hMenu, MF_SEPARATOR, 0, Nothing)
        AppendMenu(hMenu, MF_STRING, IDM_HELP, "ヘルプ(&H)" & vbTab & "F1")
        AppendMenu(hMenu, MF_SEPARATOR, 0, Nothing)
        AppendMenu(hMenu, MF_STRING, IDM_ABOUT, pstrMyName & "について(&A)...")
    End Sub

    Private Sub FPM_GetShareLink_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FPM_GetShareLink.Click
        Dim lngIdx As Integer
        Dim itmx As ListViewItem
        If FileView.Items.Count = 0 Then Exit Sub
        ' Share links are not offered when LoginOpt is 1.
        If pclsTKFP.LoginOpt = 1 Then Exit Sub

        lngIdx = pclsCONTROL.GetListViewSelectIndex(FileView)
        ' A negative index means nothing is selected in FileView.
        If lngIdx < 0 Then Exit Sub
        itmx = FileView.Items(lngIdx)
        If itmx Is Nothing Then Exit Sub
        pfrmSDLinkWin = Nothing
        pfrmSDLinkWin = New SDLinkWin
        ' The item's Name is passed, not its displayed Text.
        pfrmSDLinkWin.TargetFileName = itmx.Name
        Call pfrmSDLinkWin.ShowDialog()
    End Sub

    Private Sub ConnectKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectKey.Click
        Dim strMessage As String
        ' The button caption is the connection state. "接続(&C)" means disconnected and "切断(&D)"
        ' means connected. DialogWin_KeyDown compares the same literals, so every caption must
        ' match exactly.
        If ConnectKey.Text = "接続(&C)" Then
            If SList.Text = "" Then
                MsgBox("接続先サーバーが選択されていません。", MsgBoxStyle.Critical, pstrMyName)
                Exit Sub
            End If
            ' Connection, account and cached state from any earlier server are cleared before the
            ' new server's values are set.
            pclsTKFP.Clear()
            pclsDB.Clear()
            pclsSD.ClearAccountInfo(False)
            'このため、サーバー変更かフォルダ変更かなどの判定に使われる。
            If pstrOpenURL = "" Then
                pclsTKFP.RemoteDir = ""
            End If
            Call SetFTPValue(SList.Text, pstrOpenURL, LogLine)

            ' The connection runs while InfoWin is shown modally. A True pbolIFWCancelFlg
            ' afterwards means it failed. The flag is reset first so an old value cannot report a
            ' failure, and reset again after it is read.
            pfrmInfoWin = Nothing
            pfrmInfoWin = New InfoWin
            pstrIFWMessage = SList.Text + " に接続中..."
            pbolIFWCancelFlg = False
            Call pfrmInfoWin.ShowDialog()
            If pbolIFWCancelFlg = True Then
                pbolIFWCancelFlg = False
                strMessage = SList.Text & "に接続できませんでした。"
                If pclsTKFP.mstrErrorMessage <> "" Then
                    strMessage = strMessage & vbCrLf & pclsTKFP.mstrErrorMessage
                End If
                MsgBox(strMessage, MsgBoxStyle.Critical, pstrMyName)
                Exit Sub
            Else
                ' Mode 0 is the open dialog and 1 is save-as. Any other value leaves the caption
                ' as it was.
                Select Case pintFTPDWMode
                    Case 0
                        mstrBaseCaption = "FTPで開く [接続中]"
                    Case 1
                        mstrBaseCaption = "FTPで名前を付けて保存 [接続中]"
                End Select
                Me.Text = mstrBaseCaption

                ConnectKey.Text = "切断(&D)"
                ' Server selection and its property button stay disabled while connected, so
                ' SList.Text keeps naming the connected server. The registry keys below are built
                ' from it.
                Label1.Enabled = False
                SList.Enabled = False

                ShowProKey.Enabled = False

                FileName.Focus()
            End If
        Else
            ' LastDir is saved before DLabel.Text is cleared further down. Otherwise an empty
            ' folder would be stored for this server.
            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            pclsREG.SubKey = "Software\Evdeza\DalreLio\FTP\" & SList.Text
            pclsREG.SetValue("LastDir", DLabel.Text)
            pclsTKFP.Close()
            pclsTKFP.Clear()

            Select Case pintFTPDWMode
                Case 0
                    mstrBaseCaption = "FTPで開く [未接続]"
                Case 1
                    mstrBaseCaption = "FTPで名前を付けて保存 [未接続]"
            End Select
            Me.Text = mstrBaseCaption

            ' The directory and file caches for this server are removed only when the cache-kill
            ' option is set.
            If EnvValue.CACHEKill_Flg = True Then
                pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                pclsREG.SubKey = "Software\Evdeza\DalreLio\FTP\" & SList.Text
                pclsREG.DeleteSubKey("DirCache")
                pclsREG.DeleteSubKey("FileCache")
            End If

            DirTree.Nodes.Clear()
            DirView.Items.Clear()
            FileView.Items.Clear()
            SImage.Visible = False
            SLabel.Text = ""
            SLabel.Visible = False
            DImage.Visible = False
            DLabel.Text = ""
            DLabel.Visible = False
            ConnectKey.Text = "接続(&C)"

            FileName.Text = ""

            Label1.Enabled = True
            SList.Enabled = True

            ShowProKey.Enabled = True

            StatusBar.Items(0).Text = ""

            Cursor.Current = Cursors.Default
        End If
    End Sub

    Private Sub FPM_ShowRevisions_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FPM_ShowRevisions.Click
        If FileView.Items.Count = 0 Then Exit Sub
        ' Revisions are not offered when LoginOpt is 1.
        If pclsTKFP.LoginOpt = 1 Then Exit Sub
        pfrmDBRevWin = Nothing
        pfrmDBRevWin = New DropboxRevisionsWin
        Call pfrmDBRevWin.ShowDialog()
        If pfrmDBRevWin.CancelFlg = True Then
            pfrmDBRevWin = Nothing
            Exit Sub
        End If
        ' The file list is reloaded only when the dialog was not cancelled and reports a
        ' successful restore.
        If pfrmDBRevWin.Result = False Then
            pfrmDBRevWin = Nothing
            Exit Sub
        End If
        pfrmDBRevWin = Nothing
        Call FPM_Reload_Click(sender, e)
        MsgBox("復元処理を行いました。", MsgBoxStyle.Information, pstrMyName)
    End Sub

    Private Sub DialogWin_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' This drops the global reference so a later open creates a new dialog.
        pfrmDialogWin = Nothing
    End Sub

    Private Sub DialogWin_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim i As Integer

        ' An open connection is closed first. SList.Text still names its server, so the cache keys
        ' removed below belong to it.
        If pclsTKFP.IsConnected() = True Then
            pclsTKFP.Close()
            pclsTKFP.Clear()
            If EnvValue.CACHEKill_Flg = True Then
                pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                pclsREG.SubKey = "Software\Evdeza\DalreLio\FTP\" & SList.Text
                pclsREG.DeleteSubKey("DirCache")
                pclsREG.DeleteSubKey("FileCache")
            End If
        End If

        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\DalreLio\WinSize\DialogWin"

            i = 0
            .SetValue("Height", Me.Height)
            .SetValue("Width", Me.Width)
            .SetValue("Left", Me.Left)
            .SetValue("Top", Me.Top)
            .SetValue("SplitterDistance", SCPanel.SplitterDistance)
            ' One value is stored per column index, e.g. FTP_CH0, FTP_CH1. Changing the column
            ' count shifts which stored widths apply.
            For i = 0 To FileView.Columns.Count - 1
                .SetValue("FTP_CH" & i, FileView.Columns(i).Width)
            Next
            For i = 0 To DirView.Columns.Count - 1
                .SetValue("FTP_DIR_CH" & i, DirView.Columns(i).Width)
            Next

            .SubKey = "Software\Evdeza\DalreLio\Config"
            ' The View enum is stored as its integer value.
            .SetValue("FVType", Convert.ToInt32(FileView.View))
            .SetValue("FTPLastDomain", SList.Text)
        End With

        ' Window mode 1 is undone here before focus goes back to the editor window.
        If mintHMWindowMode = 1 Then
            Call pclsHM.SetDialogShowMode(HM_HWnd, Handle.ToInt32(), False)
        End If
        Call ApiSetFocus(HM_HWnd)
    End Sub

    Private Sub DialogWin_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim intKey As Integer
        Dim intMask As Integer
        Dim strFunc As String

        intKey = e.KeyCode
        intMask = pclsSYS.ConvertMaskKey(e)

        ' F1 shows help but does not exit, so the key is still checked against the shortcuts
        ' below.
        If intKey = Keys.F1 Then
            Call HelpKey_Click(Me, New System.EventArgs)
        End If


        ' Plain Back/Delete and mask 2 with V in the file-name box exit here. They are not matched
        ' against the shortcuts, so they reach the box's own editing.
        If Me.ActiveControl.Name = "FileName" Then
            If intMask = 0 Then
                Select Case intKey
                    Case Keys.Back, Keys.Delete
                        Exit Sub
                End Select
            ElseIf intMask = 2 Then
                Select Case intKey
                    Case Keys.V
                        Exit Sub
                End Select
            End If
        End If
        Select Case intKey
            Case Keys.Back 'BackSpace
                If Me.ActiveControl.Name = "SCPanel" Then
                    Select Case SCPanel.ActiveControl.Name
                        Case "DirView", "DirTree", "FileView"
                    End Select
                End If
            Case Keys.Apps
                If Me.ActiveControl.Name = "SCPanel" Then
                    Select Case SCPanel.ActiveControl.Name
                        Case "DirView", "DirTree", "FileView"
                    End Select
                End If
            Case Keys.F10
                If intMask = 1 Then
                    If Me.ActiveControl.Name = "SCPanel" Then
                        Select Case SCPanel.ActiveControl.Name
                            Case "DirView", "DirTree", "FileView"
                        End Select
                    End If
                End If
            ' F5 reloads both folders and files, then still continues to the shortcut checks.
            Case Keys.F5
                '再表示
                Call DPM_Reload_Click(Me, New System.EventArgs)
                Call FPM_Reload_Click(Me, New System.EventArgs)
                e.Handled = True
        End Select


        ' The pressed key becomes a "KeyCode:mask" string and is matched against the configured
        ' shortcut strings. For example, F2 (key code 113) with a mask of 0 gives "113:0".
        strFunc = intKey.ToString & ":" & intMask.ToString
        If strFunc = pstrKey_HostProp Then 'プロパティ
            If ShowProKey.Enabled = True Then
                Call ShowProKey_Click(Me, New System.EventArgs)
                e.Handled = True
                Exit Sub
            End If
        ElseIf strFunc = pstrKey_Connect Then 'Connect
            If ConnectKey.Enabled = True Then
                ' Connect acts only when disconnected and Disconnect only when connected. The
                ' shared handler is therefore never toggled the wrong way.
                If ConnectKey.Text = "接続(&C)" Then
                    Call ConnectKey_Click(Me, New System.EventArgs)
                    e.Handled = True
                    Exit Sub
                End If
            End If
        ElseIf strFunc = pstrKey_DisConnect Then 'Disconnect
            If ConnectKey.Enabled = True Then
                If ConnectKey.Text = "切断(&D)" Then
                    Call ConnectKey_Click(Me, New System.EventArgs)
                    e.Handled = True
                    Exit Sub
                End If
            End If
        ElseIf strFunc = pstrKey_AddFolder Then 'MakeFolder
            Call DPM_MakeNewFolder_Click(Me, New System.EventArgs)
            e.Handled = True
            Exit Sub
        ElseIf strFunc = pstrKey_Delete Then 'Delete
            ' Delete, rename and permission shortcuts work only when focus is inside the split
            ' panel. The focused list chooses between the folder and file handlers.
            If Me.ActiveControl.Name = "SCPanel" Then
                Select Case SCPanel.ActiveControl.Name
                    Case "DirView", "DirTree"
                        Call DPM_DeleteFolder_Click(Me, New System.EventArgs)
                        e.Handled = True
                        Exit Sub
                    Case "FileView"
                        Call FPM_Delete_Click(Me, New System.EventArgs)
                        e.Handled = True
                        Exit Sub
                End Select
            End If
        ElseIf strFunc = pstrKey_Reload Then 'Reload 
            Call DPM_Reload_Click(Me, New System.EventArgs)
            Call FPM_Reload_Click(Me, New System.EventArgs)
            e.Handled = True
            Exit Sub
        ElseIf strFunc = pstrKey_Setup Then 'UserSetup
            pfrmSetupEnvWin = Nothing
            pfrmSetupEnvWin = New SetupEnvWin
            Call pfrmSetupEnvWin.ShowDialog()
            e.Handled = True
            Exit Sub
        ElseIf strFunc = pstrKey_View Then 'View 
            If FileView.View = View.Details Then
                FileView.View = View.List
            Else
                FileView.View = View.Details
            End If
            e.Handled = True
            Exit Sub
        ElseIf strFunc = pstrKey_Rename Then 'Rename
            If Me.ActiveControl.Name = "SCPanel" Then
                Select Case SCPanel.ActiveControl.Name
                    Case "DirView", "DirTree"
                        Call DPM_RenameFolder_Click(Me, New System.EventArgs)
                        e.Handled = True
                        Exit Sub
                    Case "FileView"
                        Call FPM_Rename_Click(Me, New System.EventArgs)
                        e.Handled = True
                        Exit Sub
                End Select
            End If
        ElseIf strFunc = pstrKey_Permission Then 'Permissions
            If Me.ActiveControl.Name = "SCPanel" Then
                Select Case SCPanel.ActiveControl.Name
                    Case "DirView", "DirTree"
                        Call DPM_ChangePermission_Click(Me, New System.EventArgs)
                        e.Handled = True
                        Exit Sub
                    Case "FileView"
                        Call FPM_ChangePermission_Click(Me, New System.EventArgs)
                        e.Handled = True
                        Exit Sub
                End Select
            End If
        ElseIf strFunc = pstrKey_Revlist Then 'PastVersion
            Call FPM_ShowRevisions_Click(Me, New System.EventArgs)
            e.Handled = True
            Exit Sub
        End If
    End Sub

    Private Sub Control_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs)
        Call pclsCONTROL.ShowPopupHelp(HelpCtl, sender)
        ' Marking the request handled stops it from also being passed to the parent control.
        hlpevent.Handled = True
    End Sub

    Private Sub SCPanel_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles SCPanel.SplitterMoved
        ' Moving the splitter changes both panel widths, so the whole layout is recomputed.
        Call DialogWin_Resize(Me, New System.EventArgs)
    End Sub

    Private Sub DialogWin_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Any error in a Move is skipped, and the layout continues with the remaining controls.
        On Error Resume Next

        ' This enforces a minimum of 500 × 350. Setting the size here raises Resize again, which
        ' then passes these checks.
        If Me.Height < 350 Then Me.Height = 350
        If Me.Width < 500 Then Me.Width = 500

        With pclsCONTROL

            ' Each Move reads positions set by the previous ones, so the order matters. This
            ' branch stacks controls upward from the status bar: option boxes, log line, file
            ' name, then the buttons beside them.
            If OpenTypeOpt1.Visible = True Then
                .Move(OpenTypeOpt2, Label2.Width + .FORMMARGIN + .FORMMARGIN_H, _
                      Me.ClientRectangle.Height - (StatusBar.Height + .FORMMARGIN + OpenTypeOpt2.Height))
                .Move(OpenTypeOpt1, OpenTypeOpt2.Left, OpenTypeOpt2.Top - (OpenTypeOpt1.Height + .FORMMARGIN_H))

                .Move(LogLine, OpenTypeOpt1.Left, OpenTypeOpt1.Top - (LogLine.Height + .FORMMARGIN_H), _
                      Me.ClientRectangle.Width - (Label2.Width + OKKey.Width + .FORMMARGIN * 3))
                .Move(Label3, .FORMMARGIN, ((LogLine.Height - Label3.Height) / 2) + LogLine.Top)

                .Move(FileName, LogLine.Left, LogLine.Top - (FileName.Height + .FORMMARGIN_H), _
                      LogLine.Width)
                .Move(Label2, .FORMMARGIN, ((FileName.Height - Label2.Height) / 2) + FileName.Top)
                .Move(OKKey, FileName.Left + FileName.Width + .FORMMARGIN_H, FileName.Top)

                .Move(CancelKey, OKKey.Left, OKKey.Top + OKKey.Height + .FORMMARGIN_H)
                .Move(HelpKey, CancelKey.Left, CancelKey.Top + CancelKey.Height + .FORMMARGIN_H)

            Else

                ' Without the option boxes, the buttons are anchored bottom-right. The file name
                ' sits level with OKKey, and the log line goes below it.
                .Move(HelpKey, Me.ClientRectangle.Width - (HelpKey.Width + .FORMMARGIN), _
                      Me.ClientRectangle.Height - (StatusBar.Height + .FORMMARGIN + HelpKey.Height))
                .Move(CancelKey, HelpKey.Left, HelpKey.Top - (CancelKey.Height + .FORMMARGIN_H))
                .Move(OKKey, CancelKey.Left, CancelKey.Top - (OKKey.Height + .FORMMARGIN_H))

                .Move(Label2, .FORMMARGIN, ((FileName.Height - Label2.Height) / 2) + OKKey.Top)
                .Move(FileName, Label2.Left + Label2.Width + .FORMMARGIN_H, OKKey.Top, OKKey.Left - (Label2.Left + Label2.Width + .FORMMARGIN))

                .Move(Label3, .FORMMARGIN, ((LogLine.Height - Label3.Height) / 2) + FileName.Top + FileName.Height + .FORMMARGIN_H)
                .Move(LogLine, FileName.Left, FileName.Top + FileName.Height + .FORMMARGIN_H, FileName.Width)

            End If

            ' CPanel's height comes from FileName.Top, so it must be placed after the bottom
            ' controls.
            .Move(CPanel, .FORMMARGIN, .FORMMARGIN, Me.ClientRectangle.Width - .FORMMARGIN_W, FileName.Top - (.FORMMARGIN_H * 3))
            .Move(Label1, 0, (ShowProKey.Height - Label1.Height) / 2)
            .Move(ShowProKey, CPanel.ClientRectangle.Width - ShowProKey.Width, 0)
            .Move(ConnectKey, ShowProKey.Left - (ConnectKey.Width + .FORMMARGIN_H), ShowProKey.Top)
            .Move(SList, Label1.Width + .FORMMARGIN_H, (ConnectKey.Height - SList.Height) / 2, _
                                ConnectKey.Left - (Label1.Width + .FORMMARGIN))

            ' SCPanel fills CPanel below the server row.
            .Move(SCPanel, 0, ConnectKey.Top + ConnectKey.Height + .FORMMARGIN_H, CPanel.ClientRectangle.Width, CPanel.ClientRectangle.Height - (ConnectKey.Top + ConnectKey.Height + .FORMMARGIN_H))

            ' SPanel and DPanel are fixed 20-pixel header strips. Their labels are centred
            ' vertically within that height.
            .Move(SPanel, 0, 0, SCPanel.Panel1.ClientRectangle.Width, 20)
            .Move(DPanel, 0, 0, SCPanel.Panel2.ClientRectangle.Width, 20)

            .Move(SImage, 2, 0)
            .Move(DImage, 2, 0)
            .Move(SLabel, SImage.Left + SImage.Width + 3, (SPanel.Height - SLabel.Height) / 2)
            .Move(DLabel, DImage.Left + DImage.Width + 3, (DPanel.Height - DLabel.Height) / 2)

            ' DirTree and DirView are given the same rectangle below the header.
            .Move(DirTree, 0, SPanel.Height + .FORMMARGIN_H, SCPanel.Panel1.ClientRectangle.Width, SCPanel.Panel1.ClientRectangle.Height - (SPanel.Height + .FORMMARGIN_H))
            .Move(DirView, 0, SPanel.Height + .FORMMARGIN_H, SCPanel.Panel1.ClientRectangle.Width, SCPanel.Panel1.ClientRectangle.Height - (SPanel.Height + .FORMMARGIN_H))

            .Move(FileView, 0, DPanel.Height + .FORMMARGIN_H, SCPanel.Panel2.ClientRectangle.Width, SCPanel.Panel2.ClientRectangle.Height - (DPanel.Height + .FORMMARGIN_H))
        End With

    End Sub

    Private Sub CancelKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelKey.Click
        On Error Resume Next

        ' This marks the dialog as cancelled.
        mbolDCancelFlg = True

        Cursor.Current = Cursors.Default
        ' A key code of -1 is set before closing.
        pintFTPDWKeyCode = -1
        ' Closing raises DialogWin_FormClosing, which disconnects and saves the layout.
        Me.Close()
        Exit Sub
    End Sub

End Class
