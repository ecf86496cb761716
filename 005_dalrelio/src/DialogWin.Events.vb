' Event handlers for a modal dialog that opens or saves a file on an FTP-style server.
' ConnectKey's caption doubles as the connection state: it connects through pclsTKFP or
' disconnects and clears the views. Folder and file operations all follow one pattern. They act on
' pclsTKFP, drop the affected folder's cache with basFTP.DeleteCache, then list again through a
' modal FTPRefWin in one REFMODE. Folders show either as DirView (a flat list whose item 0 is the
' up entry) or as DirTree, and SetTreeFolder keeps the engine's current folder on the selected
' node. OK and Cancel return their result through globals (pstrOpenURL, pintOpenTypeOpt,
' pintFTPDWKeyCode); closing saves window geometry and settings to the registry.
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
    Private Const IDM_VERSIONCHECK As Integer = IDM_PERMISSION + 3
    Private Const IDM_REVISIONS As Integer = IDM_VERSIONCHECK + 1
    Private Const IDM_SHARELINK As Integer = IDM_REVISIONS + 1

    ''' <summary>
    ''' Stores the window handle in mintOriginalHandle and appends the dialog's commands, in
    ''' separator-divided groups, to the window's system menu; the text after each tab is only
    ''' displayed as a right-hand shortcut label and binds no key.
    ''' </summary>
    Private Sub SetSystemMenu()
        Dim hMenu As Integer

        mintOriginalHandle = Handle.ToInt32()
        ' With 0 as the revert argument, GetSystemMenu returns the menu that is in use, so the
        ' appends below change this window's own menu.
        hMenu = GetSystemMenu(mintOriginalHandle, 0)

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
        AppendMenu(hMenu, MF_STRING, IDM_ICONVIEW, "一覧表示(&K)" & vbTab & "Ctrl+V")
        AppendMenu(hMenu, MF_STRING, IDM_REPORTVIEW, "詳細表示(&L)" & vbTab & "Ctrl+V")
        AppendMenu(hMenu, MF_SEPARATOR, 0, Nothing)
        ' The setup and about items take the application name from pstrMyName at the time the menu
        ' is built.
        AppendMenu(hMenu, MF_STRING, IDM_SETUP, pstrMyName & "の設定(&O)..." & vbTab & "Ctrl+S")
        AppendMenu(hMenu, MF_SEPARATOR, 0, Nothing)
        AppendMenu(hMenu, MF_STRING, IDM_VERSIONCHECK, "最新バージョンの確認(&V)...")
        AppendMenu(hMenu, MF_SEPARATOR, 0, Nothing)
        AppendMenu(hMenu, MF_STRING, IDM_HELP, "ヘルプ(&H)" & vbTab & "F1")
        AppendMenu(hMenu, MF_SEPARATOR, 0, Nothing)
        AppendMenu(hMenu, MF_STRING, IDM_ABOUT, pstrMyName & "について(&A)...")
    End Sub

    ''' <summary>
    ''' Opens SDLinkWin for the selected file, passing the item's Name (its key) rather than the
    ''' displayed Text; nothing happens on an empty list, when LoginOpt is 1, or when no item is
    ''' selected.
    ''' </summary>
    Private Sub FPM_GetShareLink_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FPM_GetShareLink.Click
        Dim lngIdx As Integer
        Dim itmx As ListViewItem
        If FileView.Items.Count = 0 Then Exit Sub
        If pclsTKFP.LoginOpt = 1 Then Exit Sub

        lngIdx = pclsCONTROL.GetListViewSelectIndex(FileView)
        If lngIdx < 0 Then Exit Sub
        itmx = FileView.Items(lngIdx)
        If itmx Is Nothing Then Exit Sub
        ' A fresh SDLinkWin replaces whatever the global held, so each request starts with empty
        ' window state.
        pfrmSDLinkWin = Nothing
        pfrmSDLinkWin = New SDLinkWin
        pfrmSDLinkWin.TargetFileName = itmx.Name
        Call pfrmSDLinkWin.ShowDialog()
    End Sub

    ''' <summary>
    ''' The button caption is the connect/disconnect state: the Connect caption connects, anything
    ''' else disconnects. DialogWin_KeyDown, ShowProKey_Click and AutoLoginTimer_Tick compare
    ''' against the same literal captions, so a caption change must be made in all of them.
    ''' </summary>
    Private Sub ConnectKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectKey.Click
        Dim strMessage As String
        If ConnectKey.Text = "接続(&C)" Then
            If SList.Text = "" Then
                MsgBox("接続先サーバーが選択されていません。", MsgBoxStyle.Critical, pstrMyName)
                Exit Sub
            End If
            ' Engine, DB and account state are cleared before SetFTPValue, so nothing from the
            ' previous server carries into the new connection.
            pclsTKFP.Clear()
            pclsDB.Clear()
            pclsSD.ClearAccountInfo(False)
            'このため、サーバー変更かフォルダ変更かなどの判定に使われる。
            If pstrOpenURL = "" Then
                ' With no URL to open, RemoteDir is emptied, so no folder from an earlier session
                ' is carried in.
                pclsTKFP.RemoteDir = ""
            End If
            ' Passes the chosen server name, the URL being opened (may be empty) and the LogLine
            ' control to SetFTPValue before connecting.
            Call SetFTPValue(SList.Text, pstrOpenURL, LogLine)

            ' The connection runs while InfoWin is shown modally. pstrIFWMessage supplies its
            ' text. pbolIFWCancelFlg is set False beforehand and read afterwards: True means the
            ' connection failed or was cancelled.
            pfrmInfoWin = Nothing
            pfrmInfoWin = New InfoWin
            pstrIFWMessage = SList.Text + " に接続中..."
            pbolIFWCancelFlg = False
            Call pfrmInfoWin.ShowDialog()
            If pbolIFWCancelFlg = True Then
                ' The flag is reset at once, so the next InfoWin use starts from False.
                pbolIFWCancelFlg = False
                strMessage = SList.Text & "に接続できませんでした。"
                ' The engine's own error text is added on a second line only when it is non-empty.
                If pclsTKFP.mstrErrorMessage <> "" Then
                    strMessage = strMessage & vbCrLf & pclsTKFP.mstrErrorMessage
                End If
                MsgBox(strMessage, MsgBoxStyle.Critical, pstrMyName)
                Exit Sub
            Else
                ' pintFTPDWMode 0 is the open caption and 1 is the save-as caption; any other
                ' value leaves mstrBaseCaption unchanged.
                Select Case pintFTPDWMode
                    Case 0
                        mstrBaseCaption = "FTPで開く [接続中]"
                    Case 1
                        mstrBaseCaption = "FTPで名前を付けて保存 [接続中]"
                End Select
                Me.Text = mstrBaseCaption

                ConnectKey.Text = "切断(&D)"
                ' While connected, the server label, server list and properties button are
                ' disabled, so the server cannot change under an open connection.
                Label1.Enabled = False
                SList.Enabled = False

                ShowProKey.Enabled = False

                FileName.Focus()
            End If
        Else
            ' Disconnect path: DLabel still shows the current folder here, so it is saved as
            ' LastDir under the server's registry key before the view is cleared a few lines
            ' below.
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

            ' With CACHEKill_Flg set, the server's DirCache and FileCache subkeys are deleted on
            ' every disconnect.
            If EnvValue.CACHEKill_Flg = True Then
                pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                pclsREG.SubKey = "Software\Evdeza\DalreLio\FTP\" & SList.Text
                pclsREG.DeleteSubKey("DirCache")
                pclsREG.DeleteSubKey("FileCache")
            End If

            ' Empties all three views and hides both path headers, then restores the controls
            ' disabled while connected.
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

    ''' <summary>
    ''' Shows the revisions window for the file list; the list is reloaded and a restore message
    ''' shown only when the window was neither cancelled nor returned Result False. Unlike the share
    ''' link, no selected item is checked here.
    ''' </summary>
    Private Sub FPM_ShowRevisions_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FPM_ShowRevisions.Click
        If FileView.Items.Count = 0 Then Exit Sub
        If pclsTKFP.LoginOpt = 1 Then Exit Sub
        pfrmDBRevWin = Nothing
        pfrmDBRevWin = New DropboxRevisionsWin
        Call pfrmDBRevWin.ShowDialog()
        If pfrmDBRevWin.CancelFlg = True Then
            pfrmDBRevWin = Nothing
            Exit Sub
        End If
        If pfrmDBRevWin.Result = False Then
            pfrmDBRevWin = Nothing
            Exit Sub
        End If
        pfrmDBRevWin = Nothing
        ' The reload runs before the message, so the restored file is already listed when the user
        ' reads it.
        Call FPM_Reload_Click(sender, e)
        MsgBox("復元処理を行いました。", MsgBoxStyle.Information, pstrMyName)
    End Sub

    Private Sub DialogWin_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Releases the global reference, so pfrmDialogWin is Nothing once the form has closed.
        pfrmDialogWin = Nothing
    End Sub

    ''' <summary>
    ''' Closing disconnects an open connection with the same cache purge as ConnectKey_Click, but
    ''' does not save LastDir. It then stores geometry, column widths, view mode and last server,
    ''' and hands control back to the HM_HWnd window.
    ''' </summary>
    Private Sub DialogWin_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim i As Integer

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
            ' One value per column, keyed by index: four file columns give FTP_CH0 through
            ' FTP_CH3.
            For i = 0 To FileView.Columns.Count - 1
                .SetValue("FTP_CH" & i, FileView.Columns(i).Width)
            Next
            For i = 0 To DirView.Columns.Count - 1
                .SetValue("FTP_DIR_CH" & i, DirView.Columns(i).Width)
            Next

            .SubKey = "Software\Evdeza\DalreLio\Config"
            ' The View enum is stored as its integer, for example 1 for Details and 3 for List.
            .SetValue("FVType", Convert.ToInt32(FileView.View))
            .SetValue("FTPLastDomain", SList.Text)
        End With

        ' Only when mintHMWindowMode is 1 is pclsHM.SetDialogShowMode told, with False, that this
        ' window's handle no longer shows a dialog for HM_HWnd.
        If mintHMWindowMode = 1 Then
            Call pclsHM.SetDialogShowMode(HM_HWnd, Handle.ToInt32(), False)
        End If
        ' user32 is missing off Windows; the focus goes back to the editor there as it will.
        Try
            Call ApiSetFocus(HM_HWnd)
        Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
        End Try
    End Sub

    ''' <summary>
    ''' Key routing for the whole dialog. F1 always opens help. Keys the file-name box needs for
    ''' editing leave early. F5 reloads. Every other shortcut is matched as "KeyCode:mask" against
    ''' the configurable pstrKey_ globals.
    ''' </summary>
    Private Sub DialogWin_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim intKey As Integer
        Dim intMask As Integer
        Dim strFunc As String

        intKey = e.KeyCode
        ' intMask is whatever pclsSYS.ConvertMaskKey derives from the event's modifiers; 0, 1 and
        ' 2 are the values tested below.
        intMask = pclsSYS.ConvertMaskKey(e)

        ' F1 does not leave the handler, so it is still checked against the shortcut strings after
        ' help opens.
        If intKey = Keys.F1 Then
            Call HelpKey_Click(Me, New System.EventArgs)
        End If


        ' While the file-name box has focus, Back and Delete with mask 0, and V with mask 2, leave
        ' before any shortcut match, so a shortcut bound to those keys cannot take them from text
        ' editing.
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
            ' F5 reloads folders and then files. It has no Exit Sub, so F5 is also compared with
            ' the shortcut strings below.
            Case Keys.F5
                '再表示
                Call DPM_Reload_Click(Me, New System.EventArgs)
                Call FPM_Reload_Click(Me, New System.EventArgs)
                e.Handled = True
        End Select


        ' Builds the lookup string from the numeric key code and mask, for example F2 (113) with
        ' mask 0 gives "113:0" and Delete (46) gives "46:0".
        strFunc = intKey.ToString & ":" & intMask.ToString
        ' Shortcuts are matched in this order, and only the first equal string acts.
        If strFunc = pstrKey_HostProp Then 'プロパティ
            If ShowProKey.Enabled = True Then
                Call ShowProKey_Click(Me, New System.EventArgs)
                e.Handled = True
                Exit Sub
            End If
        ElseIf strFunc = pstrKey_Connect Then 'Connect
            If ConnectKey.Enabled = True Then
                ' Connect and disconnect each check the caption, so one key cannot connect when
                ' already connected or disconnect when already disconnected.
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
            ' Delete, Rename and Permission are routed by the focused control inside SCPanel:
            ' DirView or DirTree acts on a folder and FileView acts on a file. With focus
            ' elsewhere nothing runs and the key stays unhandled.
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
            ' The setup window is replaced with a fresh instance on every press.
            pfrmSetupEnvWin = Nothing
            pfrmSetupEnvWin = New SetupEnvWin
            Call pfrmSetupEnvWin.ShowDialog()
            e.Handled = True
            Exit Sub
        ElseIf strFunc = pstrKey_View Then 'View 
            ' Toggles the file list between Details and List; any other view also becomes Details.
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

    ''' <summary>
    ''' Has no Handles clause, so it runs only for controls whose HelpRequested is attached to it.
    ''' Marking the event handled stops further help processing after the popup.
    ''' </summary>
    Private Sub Control_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs)
        Call pclsCONTROL.ShowPopupHelp(HelpCtl, sender)
        hlpevent.Handled = True
    End Sub

    Private Sub SCPanel_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles SCPanel.SplitterMoved
        ' A splitter move changes the widths of both panels, so the whole layout is recomputed.
        Call DialogWin_Resize(Me, New System.EventArgs)
    End Sub

    Private Sub DialogWin_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Any error raised by a Move is skipped and the remaining moves still run.
        On Error Resume Next

        ' Enforces a 500 x 350 minimum; assigning Height or Width raises Resize again, which lays
        ' out at the clamped size.
        If Me.Height < 350 Then Me.Height = 350
        If Me.Width < 500 Then Me.Width = 500

        With pclsCONTROL

            ' Two layouts, and each Move reads positions set by the moves before it, so their
            ' order matters. With the open-type options visible, the options stack above the
            ' status bar, then the log line and file name, with the buttons stacked from
            ' FileName's top. Otherwise the buttons stack upward from the bottom right, with the
            ' file name beside OK and the log line under it.
            If OpenTypeOpt1.Visible = True Then
                .Move(OpenTypeOpt2, Label2.Width + .FORMMARGIN + .FORMMARGIN_H, _
                      Me.ClientRectangle.Height - (StatusBar.Height + .FORMMARGIN + OpenTypeOpt2.Height))
                .Move(OpenTypeOpt1, OpenTypeOpt2.Left, OpenTypeOpt2.Top - (OpenTypeOpt1.Height + .FORMMARGIN_H))

                .Move(LogLine, OpenTypeOpt1.Left, OpenTypeOpt1.Top - (LogLine.Height + .FORMMARGIN_H), _
                      Me.ClientRectangle.Width - (Label2.Width + OKKey.Width + .FORMMARGIN * 3))
                ' Centers a label on its box vertically: a 24 px box and a 12 px label put the
                ' label 6 px below the box's top.
                .Move(Label3, .FORMMARGIN, ((LogLine.Height - Label3.Height) / 2) + LogLine.Top)

                .Move(FileName, LogLine.Left, LogLine.Top - (FileName.Height + .FORMMARGIN_H), _
                      LogLine.Width)
                .Move(Label2, .FORMMARGIN, ((FileName.Height - Label2.Height) / 2) + FileName.Top)
                .Move(OKKey, FileName.Left + FileName.Width + .FORMMARGIN_H, FileName.Top)

                .Move(CancelKey, OKKey.Left, OKKey.Top + OKKey.Height + .FORMMARGIN_H)
                .Move(HelpKey, CancelKey.Left, CancelKey.Top + CancelKey.Height + .FORMMARGIN_H)

            Else

                .Move(HelpKey, Me.ClientRectangle.Width - (HelpKey.Width + .FORMMARGIN), _
                      Me.ClientRectangle.Height - (StatusBar.Height + .FORMMARGIN + HelpKey.Height))
                .Move(CancelKey, HelpKey.Left, HelpKey.Top - (CancelKey.Height + .FORMMARGIN_H))
                .Move(OKKey, CancelKey.Left, CancelKey.Top - (OKKey.Height + .FORMMARGIN_H))

                .Move(Label2, .FORMMARGIN, ((FileName.Height - Label2.Height) / 2) + OKKey.Top)
                .Move(FileName, Label2.Left + Label2.Width + .FORMMARGIN_H, OKKey.Top, OKKey.Left - (Label2.Left + Label2.Width + .FORMMARGIN))

                .Move(Label3, .FORMMARGIN, ((LogLine.Height - Label3.Height) / 2) + FileName.Top + FileName.Height + .FORMMARGIN_H)
                .Move(LogLine, FileName.Left, FileName.Top + FileName.Height + .FORMMARGIN_H, FileName.Width)

            End If

            ' CPanel fills the top of the form down to three half-margins above FileName,
            ' whichever layout placed it.
            .Move(CPanel, .FORMMARGIN, .FORMMARGIN, Me.ClientRectangle.Width - .FORMMARGIN_W, FileName.Top - (.FORMMARGIN_H * 3))
            .Move(Label1, 0, (ShowProKey.Height - Label1.Height) / 2)
            ' The button row is built right to left: ShowProKey at the right edge, ConnectKey
            ' beside it, and SList stretched from Label1 to ConnectKey.
            .Move(ShowProKey, CPanel.ClientRectangle.Width - ShowProKey.Width, 0)
            .Move(ConnectKey, ShowProKey.Left - (ConnectKey.Width + .FORMMARGIN_H), ShowProKey.Top)
            .Move(SList, Label1.Width + .FORMMARGIN_H, (ConnectKey.Height - SList.Height) / 2, _
                                ConnectKey.Left - (Label1.Width + .FORMMARGIN))

            .Move(SCPanel, 0, ConnectKey.Top + ConnectKey.Height + .FORMMARGIN_H, CPanel.ClientRectangle.Width, CPanel.ClientRectangle.Height - (ConnectKey.Top + ConnectKey.Height + .FORMMARGIN_H))

            ' Path headers are fixed at 20 px; the views below them take the rest of each splitter
            ' panel.
            .Move(SPanel, 0, 0, SCPanel.Panel1.ClientRectangle.Width, 20)
            .Move(DPanel, 0, 0, SCPanel.Panel2.ClientRectangle.Width, 20)

            .Move(SImage, 2, 0)
            .Move(DImage, 2, 0)
            .Move(SLabel, SImage.Left + SImage.Width + 3, (SPanel.Height - SLabel.Height) / 2)
            .Move(DLabel, DImage.Left + DImage.Width + 3, (DPanel.Height - DLabel.Height) / 2)

            ' DirTree and DirView share the same bounds, since only the visible one is used
            ' (callers test DirView.Visible or DirTree.Visible).
            .Move(DirTree, 0, SPanel.Height + .FORMMARGIN_H, SCPanel.Panel1.ClientRectangle.Width, SCPanel.Panel1.ClientRectangle.Height - (SPanel.Height + .FORMMARGIN_H))
            .Move(DirView, 0, SPanel.Height + .FORMMARGIN_H, SCPanel.Panel1.ClientRectangle.Width, SCPanel.Panel1.ClientRectangle.Height - (SPanel.Height + .FORMMARGIN_H))

            .Move(FileView, 0, DPanel.Height + .FORMMARGIN_H, SCPanel.Panel2.ClientRectangle.Width, SCPanel.Panel2.ClientRectangle.Height - (DPanel.Height + .FORMMARGIN_H))
        End With

    End Sub

    ''' <summary>
    ''' Cancel sets pintFTPDWKeyCode to -1, where OK sets 0, so the caller can tell the two apart.
    ''' FormClosing still disconnects and saves settings.
    ''' </summary>
    Private Sub CancelKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelKey.Click
        On Error Resume Next

        mbolDCancelFlg = True

        Cursor.Current = Cursors.Default
        pintFTPDWKeyCode = -1
        Me.Close()
        Exit Sub
    End Sub

    ' Runs one FTPRefWin list mode (modal progress window) on the dialog's views.
    Private Sub ShowRefWin(ByVal Mode As FTPRefWin.REFMODE, Optional ByVal ANode As TreeNode = Nothing)
        ' The global points at the window while it is shown; Mode and ANode are set before
        ' ShowDialog, and Using disposes the window once it returns.
        Using frmRef As New FTPRefWin
            pfrmFTPRefWin = frmRef
            frmRef.Mode = Mode
            frmRef.ANode = ANode
            frmRef.ShowDialog()
        End Using
    End Sub

    ' In tree view the selected node is the folder whose files are shown; expanding another node
    ' moves the engine's folder, so it is set back before working on files.
    Private Sub SetTreeFolder()
        ' In list mode the engine's folder is already the listed one, so only a visible tree with
        ' a selection changes it.
        If DirTree.Visible AndAlso DirTree.SelectedNode IsNot Nothing Then
            pclsTKFP.CurrentFolder = DirTree.SelectedNode.Name
        End If
    End Sub

    ' The folder chosen for delete, rename and permission: the selected list item other than the
    ' up entry (index 0), or the selected tree node other than the root. Nothing when none.
    Private Function GetTargetFolder(ByRef FolderName As String, ByRef ParentFolder As String) As String
        ' Returns Nothing on every failure path and leaves the ByRef outputs untouched, so callers
        ' pre-set them to "".
        GetTargetFolder = Nothing
        If pclsTKFP.IsConnected = False Then Exit Function
        If DirView.Visible Then
            Dim intIdx As Integer = pclsCONTROL.GetListViewSelectIndex(DirView)
            ' An index of 0 or less rejects both "no selection" (-1) and the up entry at 0.
            If intIdx <= 0 Then Exit Function
            FolderName = DirView.Items(intIdx).Text
            ParentFolder = pclsTKFP.CurrentFolder
            GetTargetFolder = DirView.Items(intIdx).Name
        Else
            If DirTree.SelectedNode Is Nothing Then Exit Function
            ' The root node has no parent and cannot be the target.
            If DirTree.SelectedNode.Parent Is Nothing Then Exit Function
            FolderName = DirTree.SelectedNode.Text
            ' In tree mode the parent folder is the parent node's Name, which DirTree.Nodes.Find
            ' also uses as the node key.
            ParentFolder = DirTree.SelectedNode.Parent.Name
            GetTargetFolder = DirTree.SelectedNode.Name
        End If
    End Function

    ' Lists the folders again after a change in ParentFolder and selects the item or node Key.
    Private Sub ReloadFolders(ByVal ParentFolder As String, ByVal Key As String)
        ' The parent's cache is dropped first, so the listing below is fetched from the server.
        Call basFTP.DeleteCache(pclsTKFP.Title, ParentFolder)
        If DirView.Visible Then
            Call ShowRefWin(FTPRefWin.REFMODE.DVRF)
            ' A key that matches no item, including "", gives Nothing, and no item is selected.
            Dim itmX As ListViewItem = DirView.Items(Key)
            If itmX IsNot Nothing Then
                itmX.Selected = True
                DirView.FocusedItem = itmX
                DirView.EnsureVisible(itmX.Index)
            End If
        Else
            ' Searches every level for the parent node; when it is not in the tree, nothing is
            ' listed again.
            Dim arrNode() As TreeNode = DirTree.Nodes.Find(ParentFolder, True)
            If arrNode.Length = 0 Then Exit Sub
            Dim na As TreeNode = arrNode(0)
            ' The engine is placed on the parent folder and its folder list refreshed before
            ' FTPRefWin rebuilds the node's children.
            pclsTKFP.CurrentFolder = na.Name
            pclsTKFP.RefreshFolderList()
            Call ShowRefWin(FTPRefWin.REFMODE.DTBE, na)
            ' pbolNotClearNode makes DirTree_BeforeExpand return at once, so Expand does not list
            ' the folder a second time.
            pbolNotClearNode = True
            na.Expand()
            pbolNotClearNode = False
            Dim nb As TreeNode = na.Nodes(Key)
            ' Selects the child named Key, or the parent when there is none. The selection change
            ' starts ShowFileListTimer through DirTree_AfterSelect.
            DirTree.SelectedNode = If(nb, na)
        End If
    End Sub

    Private Sub HelpKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpKey.Click
        ' A new Control serves as the help window's parent; the topic is a path inside the help
        ' file at pstrHTMLHelpPath.
        Help.ShowHelp(New Control(), pstrHTMLHelpPath, HelpNavigator.Topic, "/html/HELPC_DIALOGWIN.html")
    End Sub

    ''' <summary>
    ''' List mode drops the current folder's cache and lists it again. Tree mode relists the
    ''' selected node's children with an empty key, which selects that node again.
    ''' </summary>
    Private Sub DPM_Reload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DPM_Reload.Click
        If pclsTKFP.IsConnected = False Then Exit Sub
        If DirView.Visible Then
            Call basFTP.DeleteCache(pclsTKFP.Title, pclsTKFP.CurrentFolder)
            Call ShowRefWin(FTPRefWin.REFMODE.DVRL)
        ElseIf DirTree.SelectedNode IsNot Nothing Then
            Call ReloadFolders(DirTree.SelectedNode.Name, "")
        End If
        Call RefreshInfoPanel()
    End Sub

    Private Sub FPM_Reload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FPM_Reload.Click
        If pclsTKFP.IsConnected = False Then Exit Sub
        ' SetTreeFolder runs first so the cache drop and listing aim at the selected node's
        ' folder, not at the last one expanded.
        Call SetTreeFolder()
        Call basFTP.DeleteCache(pclsTKFP.Title, pclsTKFP.CurrentFolder)
        Call ShowRefWin(FTPRefWin.REFMODE.FLRL)
        Call RefreshInfoPanel()
    End Sub

    ''' <summary>
    ''' Opens the server settings and rebuilds the server list as Load does. A server chosen there
    ''' with Connect is selected and connected.
    ''' </summary>
    Private Sub ShowProKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowProKey.Click
        ' The current selection and client mode are saved, because the setup window runs with
        ' pbolFTPClientMode forced True.
        Dim strBack As String = SList.Text
        Dim bolBackMode As Boolean = pbolFTPClientMode

        ' pstrFSWTitle is emptied so a non-empty value afterwards can only come from the setup
        ' window, naming a server to connect.
        pstrFSWTitle = ""
        pbolFTPClientMode = True
        pfrmFTPSetupWin = Nothing
        pfrmFTPSetupWin = New FTPSetupWin
        pfrmFTPSetupWin.OpenMode = 0
        pfrmFTPSetupWin.ShowDialog()
        pbolFTPClientMode = bolBackMode
        If pstrFSWTitle <> "" Then strBack = pstrFSWTitle

        SList.Items.Clear()
        Call LoadServerList()
        For ii As Integer = 0 To SList.Items.Count - 1
            ' Matching ignores case, and the last match wins: "Host" and "host" both match "HOST",
            ' and the later one is selected.
            If LCase(SList.Items(ii).ToString) = LCase(strBack) Then SList.SelectedIndex = ii
        Next
        ' When nothing matched, the first server is taken; an empty list leaves no selection and
        ' disables Connect.
        If SList.SelectedIndex = -1 AndAlso SList.Items.Count <> 0 Then SList.SelectedIndex = 0
        ConnectKey.Enabled = (SList.Items.Count <> 0)

        ' Connects automatically only when a server was named and no connection is open.
        If pstrFSWTitle <> "" AndAlso ConnectKey.Text = "接続(&C)" Then
            Call ConnectKey_Click(Me, New System.EventArgs)
        End If
    End Sub

    ' Shows InputWin in pintIWInputMode, which does the server work itself; False when it was
    ' cancelled, or when the server refused (its reason shown).
    Private Function RunInputWin() As Boolean
        ' pintIWKeyCode is reset, so a window closed without confirming leaves 0 and counts as
        ' cancelled.
        pintIWKeyCode = 0
        pfrmInputWin = Nothing
        pfrmInputWin = New InputWin
        pfrmInputWin.ShowDialog()
        If pintIWKeyCode = 0 Then Return False
        If pbolIWReturnCode = False Then
            MsgBox(pclsTKFP.ErrorMessage, MsgBoxStyle.Critical, pstrMyName)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' InputWin mode 2001 creates the folder in pstrIWCFolder and returns its name in
    ''' pstrIWInputString. The reload then looks it up with a trailing slash, so "docs" is searched
    ''' as "docs/".
    ''' </summary>
    Private Sub DPM_MakeNewFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DPM_MakeNewFolder.Click
        If pclsTKFP.IsConnected = False Then Exit Sub
        Call SetTreeFolder()
        pintIWInputMode = 2001
        pstrIWCFolder = pclsTKFP.CurrentFolder
        If RunInputWin() = False Then Exit Sub
        Call ReloadFolders(pstrIWCFolder, pstrIWInputString & "/")
        Call RefreshInfoPanel()
    End Sub

    Private Sub DPM_DeleteFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DPM_DeleteFolder.Click
        Dim strName As String = "", strParent As String = ""
        Dim strTarget As String = GetTargetFolder(strName, strParent)
        ' Nothing means no deletable folder; the message appears only when connected, so a
        ' disconnected dialog stays silent.
        If strTarget Is Nothing Then
            If pclsTKFP.IsConnected Then MsgBox("指定のフォルダは削除する事が出来ません。", MsgBoxStyle.Critical, pstrMyName)
            Exit Sub
        End If
        ' Two confirmations: the first stops only on No, and the second (Yes/No/Cancel) goes on
        ' only on Yes.
        If MsgBoxResult.No = MsgBox(strName & " を削除しますか？", MsgBoxStyle.Question + MsgBoxStyle.YesNo, pstrMyName) Then Exit Sub
        If MsgBoxResult.Yes <> MsgBox("フォルダに含まれるファイルとサブフォルダもすべて削除されますがよろしいですか？", MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel, pstrMyName) Then Exit Sub
        Cursor.Current = Cursors.WaitCursor
        If pclsTKFP.DeleteFolder(strTarget) = False Then
            Cursor.Current = Cursors.Default
            MsgBox(pclsTKFP.ErrorMessage, MsgBoxStyle.Critical, pstrMyName)
            Exit Sub
        End If
        ' The deleted folder's own cache is dropped, then the parent is listed again, which drops
        ' the parent's cache as well.
        Call basFTP.DeleteCache(pclsTKFP.Title, strTarget)
        Call ReloadFolders(strParent, "")
        Cursor.Current = Cursors.Default
        Call RefreshInfoPanel()
    End Sub

    Private Sub DPM_RenameFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DPM_RenameFolder.Click
        Dim strName As String = "", strParent As String = ""
        If GetTargetFolder(strName, strParent) Is Nothing Then Exit Sub
        ' Mode 2005 opens InputWin on the parent folder with the old name filled in; the new name
        ' comes back in pstrIWInputString.
        pintIWInputMode = 2005
        pstrIWCFolder = strParent
        pstrIWInputString = strName
        If RunInputWin() = False Then Exit Sub
        Call ReloadFolders(strParent, pstrIWInputString & "/")
        Call RefreshInfoPanel()
    End Sub

    Private Sub FPM_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FPM_Delete.Click
        If pclsTKFP.IsConnected = False Then Exit Sub
        ' The item's Name is the file handed to the engine; its Text is only used in the
        ' confirmation.
        Dim intIdx As Integer = pclsCONTROL.GetListViewSelectIndex(FileView)
        If intIdx < 0 Then Exit Sub
        Dim itmX As ListViewItem = FileView.Items(intIdx)
        If MsgBoxResult.No = MsgBox(itmX.Text & " を削除しますか？", MsgBoxStyle.Question + MsgBoxStyle.YesNo, pstrMyName) Then Exit Sub
        ' The tree folder is set after the confirmation, so the cache drop and relisting below use
        ' the folder that holds the file.
        Call SetTreeFolder()
        Cursor.Current = Cursors.WaitCursor
        If pclsTKFP.DeleteFile(itmX.Name) = False Then
            Cursor.Current = Cursors.Default
            MsgBox(pclsTKFP.ErrorMessage, MsgBoxStyle.Critical, pstrMyName)
            Exit Sub
        End If
        Call basFTP.DeleteCache(pclsTKFP.Title, pclsTKFP.CurrentFolder)
        Call ShowRefWin(FTPRefWin.REFMODE.FLDF)
        Cursor.Current = Cursors.Default
        Call RefreshInfoPanel()
    End Sub

    Private Sub FPM_Rename_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FPM_Rename.Click
        If pclsTKFP.IsConnected = False Then Exit Sub
        Dim intIdx As Integer = pclsCONTROL.GetListViewSelectIndex(FileView)
        If intIdx < 0 Then Exit Sub
        Call SetTreeFolder()
        ' Mode 2007 renames within the current folder. After relisting, the item whose key equals
        ' the new name is selected, and when none matches nothing is selected.
        pintIWInputMode = 2007
        pstrIWCFolder = pclsTKFP.CurrentFolder
        pstrIWInputString = FileView.Items(intIdx).Text
        If RunInputWin() = False Then Exit Sub
        Call basFTP.DeleteCache(pclsTKFP.Title, pclsTKFP.CurrentFolder)
        Call ShowRefWin(FTPRefWin.REFMODE.FLRF)
        Dim itmX As ListViewItem = FileView.Items(pstrIWInputString)
        If itmX IsNot Nothing Then
            itmX.Selected = True
            FileView.FocusedItem = itmX
            FileView.EnsureVisible(itmX.Index)
        End If
        Call RefreshInfoPanel()
    End Sub

    ' Opens FTPPermissionWin on Target (full path, shown as Name) and sends SITE CHMOD with the
    ' chosen code.
    Private Function ChangePermission(ByVal Target As String, ByVal Name As String, ByVal PermissionCode As String) As Boolean
        ' The result and the possibly edited code are copied before the global is released; a
        ' cancelled window returns False without contacting the server.
        ChangePermission = False
        pfrmFTPPermissionWin = Nothing
        pfrmFTPPermissionWin = New FTPPermissionWin
        pfrmFTPPermissionWin.TargetName = Name
        pfrmFTPPermissionWin.PermissionCode = PermissionCode
        pfrmFTPPermissionWin.ShowDialog()
        Dim bolResult As Boolean = pfrmFTPPermissionWin.Result
        Dim strCode As String = pfrmFTPPermissionWin.PermissionCode
        pfrmFTPPermissionWin = Nothing
        If bolResult = False Then Exit Function
        If pclsTKFP.ChangePermission(Target, strCode) = False Then
            MsgBox(pclsTKFP.ErrorMessage, MsgBoxStyle.Critical, pstrMyName)
            Exit Function
        End If
        ChangePermission = True
    End Function

    Private Sub DPM_ChangePermission_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DPM_ChangePermission.Click
        Dim strName As String = "", strParent As String = "", strCode As String = ""
        Dim strTarget As String = GetTargetFolder(strName, strParent)
        If strTarget Is Nothing Then Exit Sub
        ' Only ServerType 0 supports permissions, the same rule DirPopupMenu_Opening uses to
        ' enable the item.
        If pclsTKFP.ServerType <> 0 Then Exit Sub
        ' The current code is taken from the cached folder list by full path. When the list is not
        ' an array or has no match, "" is passed to the permission window.
        If IsArray(parrFolderList) Then
            For Each objItem As FTPFolderItem In parrFolderList
                If objItem.FullName = strTarget Then strCode = objItem.PermissionCode
            Next
        End If
        If ChangePermission(strTarget, strName, strCode) = False Then Exit Sub
        ' Relists the parent and selects the changed folder by its path.
        Call ReloadFolders(strParent, strTarget)
    End Sub

    Private Sub FPM_ChangePermission_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FPM_ChangePermission.Click
        If pclsTKFP.IsConnected = False Then Exit Sub
        If pclsTKFP.ServerType <> 0 Then Exit Sub
        Dim intIdx As Integer = pclsCONTROL.GetListViewSelectIndex(FileView)
        If intIdx < 0 Then Exit Sub
        Dim itmX As ListViewItem = FileView.Items(intIdx)
        Dim strCode As String = ""
        If IsArray(parrFileList) Then
            ' The last item whose FullName equals the item key supplies the code; with no match
            ' the window gets "".
            For Each objItem As FTPFileItem In parrFileList
                If objItem.FullName = itmX.Name Then strCode = objItem.PermissionCode
            Next
        End If
        If ChangePermission(itmX.Name, itmX.Text, strCode) = False Then Exit Sub
        Call FPM_Reload_Click(Me, New System.EventArgs)
    End Sub

    Private Sub AutoLoginTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AutoLoginTimer.Tick
        ' The timer is stopped first so it fires once; it connects only when Connect is enabled
        ' and no connection is open.
        AutoLoginTimer.Enabled = False
        If ConnectKey.Enabled = True AndAlso ConnectKey.Text = "接続(&C)" Then
            Call ConnectKey_Click(Me, New System.EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Builds pstrOpenURL from the current folder and the file name ("ftp://" with the host, or
    ''' "ftp://&lt;title&gt;" when the site converts its address) and closes with key code 0. Opening
    ''' needs the file to exist; saving over an existing one asks first. A name holding * or ?
    ''' filters the file list instead.
    ''' </summary>
    Private Sub OKKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKKey.Click
        ' Leading and trailing spaces are dropped before every check.
        Dim strName As String = Trim(FileName.Text)
        If pclsTKFP.IsConnected = False Then
            MsgBox("サーバーに接続されていません。", MsgBoxStyle.Critical, pstrMyName)
            Exit Sub
        End If
        If strName = "" Then
            MsgBox("ファイル名を入力してください。", MsgBoxStyle.Critical, pstrMyName)
            FileName.Focus()
            Exit Sub
        End If
        If InStr(strName, "*") > 0 Or InStr(strName, "?") > 0 Then
            Call FPM_Reload_Click(Me, New System.EventArgs)
            Exit Sub
        End If
        Call SetTreeFolder()
        Dim strPath As String = pclsTKFP.CurrentFolder
        ' Joins folder and name with one slash: "/pub" or "/pub/" with "a.txt" gives "/pub/a.txt".
        ' A name starting with "/" is used whole as the path.
        If Not strPath.EndsWith("/") Then strPath = strPath & "/"
        strPath = strPath & strName
        If strName.StartsWith("/") Then strPath = strName

        Cursor.Current = Cursors.WaitCursor
        ' One existence check serves both modes: opening (mode 0) needs the file, and saving (mode
        ' 1) asks before overwriting.
        Dim bolExists As Boolean = pclsTKFP.ExistsFile(strPath)
        Cursor.Current = Cursors.Default
        If pintFTPDWMode = 0 AndAlso bolExists = False Then
            MsgBox(strName & " が見つかりません。" & vbCrLf & "ファイル名を確認してください。", MsgBoxStyle.Critical, pstrMyName)
            FileName.Focus()
            Exit Sub
        End If
        If pintFTPDWMode = 1 AndAlso bolExists = True Then
            If MsgBoxResult.No = MsgBox(strName & " は既に存在します。" & vbCrLf & "上書きしますか？", MsgBoxStyle.Question + MsgBoxStyle.YesNo, pstrMyName) Then Exit Sub
        End If

        If pclsTKFP.ConvAddressOpt = True Then
            pstrOpenURL = "ftp://<" & pclsTKFP.Title & ">" & strPath
        Else
            pstrOpenURL = "ftp://" & pclsTKFP.Domain & strPath
        End If
        ' 1 read-only, 2 binary, as the two options show.
        pintOpenTypeOpt = 0
        ' Both options checked give 3, and neither gives 0.
        If OpenTypeOpt1.Checked Then pintOpenTypeOpt = pintOpenTypeOpt Or 1
        If OpenTypeOpt2.Checked Then pintOpenTypeOpt = pintOpenTypeOpt Or 2
        ' Key code 0 tells the caller OK was pressed. The connection is then closed in
        ' FormClosing, so the caller works from pstrOpenURL alone.
        mbolOkkeyClick = True
        pintFTPDWKeyCode = 0
        Me.Close()
    End Sub

    ''' <summary>
    ''' The folder menu is cancelled while disconnected; delete and rename need a target from
    ''' GetTargetFolder, and permissions also need ServerType 0.
    ''' </summary>
    Private Sub DirPopupMenu_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles DirPopupMenu.Opening
        If pclsTKFP.IsConnected = False Then
            e.Cancel = True
            Exit Sub
        End If
        Dim strName As String = "", strParent As String = ""
        Dim bolTarget As Boolean = GetTargetFolder(strName, strParent) IsNot Nothing
        DPM_DeleteFolder.Enabled = bolTarget
        DPM_RenameFolder.Enabled = bolTarget
        DPM_ChangePermission.Enabled = bolTarget AndAlso pclsTKFP.ServerType = 0
    End Sub

    ''' <summary>
    ''' The file menu's items depend on a selection and on ServerType: 0 allows permissions, 1
    ''' allows revisions, and 2 allows the share items. The check marks mirror the current view.
    ''' </summary>
    Private Sub FilePopupMenu_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles FilePopupMenu.Opening
        If pclsTKFP.IsConnected = False Then
            e.Cancel = True
            Exit Sub
        End If
        Dim bolSel As Boolean = pclsCONTROL.GetListViewSelectIndex(FileView) >= 0
        FPM_Delete.Enabled = bolSel
        FPM_Rename.Enabled = bolSel
        FPM_ChangePermission.Enabled = bolSel AndAlso pclsTKFP.ServerType = 0
        FPM_ShowRevisions.Enabled = bolSel AndAlso pclsTKFP.ServerType = 1
        FPM_GetShareLink.Enabled = bolSel AndAlso pclsTKFP.ServerType = 2
        FPM_DeleteShare.Enabled = bolSel AndAlso pclsTKFP.ServerType = 2
        FPM_ListView.Checked = (FileView.View = View.List)
        FPM_ReportView.Checked = (FileView.View = View.Details)
    End Sub

    Private Sub FPM_ListView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FPM_ListView.Click
        FileView.View = View.List
    End Sub

    Private Sub FPM_ReportView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FPM_ReportView.Click
        FileView.View = View.Details
    End Sub

    ' Makes an empty file of the entered name in the current folder.
    Private Sub FPM_MakeNewFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FPM_MakeNewFile.Click
        If pclsTKFP.IsConnected = False Then Exit Sub
        Call SetTreeFolder()
        ' Unlike RunInputWin, the window is kept in a local so FolderName.Text can be read after
        ' it closes; mode 2006 asks only for the name, and this method creates the file.
        Dim frmInput As New InputWin
        pintIWInputMode = 2006
        pintIWKeyCode = 0
        pfrmInputWin = frmInput
        frmInput.ShowDialog()
        If pintIWKeyCode = 0 Then Exit Sub
        Dim strPath As String = pclsTKFP.CurrentFolder
        If Not strPath.EndsWith("/") Then strPath = strPath & "/"
        strPath = strPath & frmInput.FolderName.Text
        ' An existing file of that name stops creation, so nothing is overwritten.
        If pclsTKFP.ExistsFile(strPath) = True Then
            MsgBox(frmInput.FolderName.Text & " は既に存在します。", MsgBoxStyle.Critical, pstrMyName)
            Exit Sub
        End If
        ' GetTempFileName creates a zero-byte local file; uploading it makes the empty remote
        ' file, and it is deleted whether or not the upload succeeded.
        Dim strLocal As String = System.IO.Path.GetTempFileName()
        Dim bolResult As Boolean = pclsTKFP.PutFile(strPath, strLocal)
        System.IO.File.Delete(strLocal)
        If bolResult = False Then
            MsgBox(pclsTKFP.ErrorMessage, MsgBoxStyle.Critical, pstrMyName)
            Exit Sub
        End If
        Call FPM_Reload_Click(Me, New System.EventArgs)
    End Sub

    Private Sub DirTree_AfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles DirTree.AfterCollapse
        ' The root node keeps its icon; any other node shows the closed-folder icon.
        If e.Node.Parent Is Nothing Then Exit Sub
        e.Node.ImageKey = mstrCloseIconKey
        e.Node.SelectedImageKey = mstrCloseIconKey
    End Sub

    ' The file list follows the selected node after a short pause (ShowFileListTimer), so moving
    ' through the tree does not list every folder passed.
    Private Sub DirTree_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles DirTree.AfterSelect
        ' Switching the timer off and on restarts its interval, so only the last of several quick
        ' selections is listed.
        ShowFileListTimer.Enabled = False
        ShowFileListTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' One-shot listing of the selected node. While an InfoWin or FTPRefWin is open, the timer is
    ''' re-armed to try later. A node equal to strPrevNodeKey is skipped, so re-selecting the same
    ''' folder does not list it twice.
    ''' </summary>
    Private Sub ShowFileListTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowFileListTimer.Tick
        ShowFileListTimer.Enabled = False
        If pclsTKFP.IsConnected = False Then Exit Sub
        If DirTree.SelectedNode Is Nothing Then Exit Sub
        If GetFormObject(0, "InfoWin") IsNot Nothing Or GetFormObject(0, "FTPRefWin") IsNot Nothing Then
            ShowFileListTimer.Enabled = True
            Exit Sub
        End If
        If DirTree.SelectedNode.Name = strPrevNodeKey Then Exit Sub
        strPrevNodeKey = DirTree.SelectedNode.Name
        pclsTKFP.CurrentFolder = strPrevNodeKey
        Call ShowRefWin(FTPRefWin.REFMODE.DTNC, DirTree.SelectedNode)
        Call RefreshInfoPanel()
    End Sub

    Private Sub DirTree_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles DirTree.BeforeExpand
        ' Set by ReloadFolders, which has already listed the node before expanding it.
        If pbolNotClearNode = True Then Exit Sub
        Dim na As TreeNode = e.Node
        Cursor.Current = Cursors.WaitCursor
        ' While InfoWin is open (connecting) the folder is listed inline.
        If GetFormObject(0, "InfoWin") Is Nothing Then
            Call ShowRefWin(FTPRefWin.REFMODE.DTBE, na)
        Else
            pclsTKFP.CurrentFolder = na.Name
            parrFolderList = GetFTPFolderList(EnvValue.CACHE_Flg)
            Call RefreshFolderView(parrFolderList, na)
        End If
        ' Only non-root nodes switch to the open-folder icon, matching DirTree_AfterCollapse.
        If na.Parent IsNot Nothing Then
            na.ImageKey = mstrOpenIconKey
            na.SelectedImageKey = mstrOpenIconKey
        End If
        ' The listing moved the engine onto the expanded node; this puts it back on the selected
        ' node's folder.
        Call SetTreeFolder()
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Requires a selection; item 0 is the up entry, so double-clicking it moves to the parent
    ''' folder.
    ''' </summary>
    Private Sub DirView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DirView.DoubleClick
        If pclsTKFP.IsConnected = False Then Exit Sub
        If pclsCONTROL.GetListViewSelectIndex(DirView) < 0 Then Exit Sub
        Call ShowRefWin(FTPRefWin.REFMODE.DVDC)
        Call RefreshInfoPanel()
    End Sub

    ' Enter opens the selected folder and Back goes up, so OK is not the accept button here.
    Private Sub DirView_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles DirView.Enter
        Me.AcceptButton = Nothing
    End Sub

    Private Sub DirView_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles DirView.Leave
        ' Leaving the folder list makes OK the form's accept button again.
        Me.AcceptButton = OKKey
    End Sub

    Private Sub DirView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DirView.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                Call DirView_DoubleClick(sender, New System.EventArgs)
                e.Handled = True
            ' Back selects the up entry at index 0 and opens it, moving to the parent; an empty
            ' list does nothing.
            Case Keys.Back
                If DirView.Items.Count = 0 Then Exit Sub
                DirView.SelectedItems.Clear()
                DirView.Items(0).Selected = True
                Call DirView_DoubleClick(sender, New System.EventArgs)
                e.Handled = True
        End Select
    End Sub

    Private Sub DirView_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles DirView.KeyPress
        ' Enter and Back are done in KeyDown; their characters would only beep.
        If e.KeyChar = ChrW(13) Or e.KeyChar = ChrW(8) Then e.Handled = True
    End Sub

    Private Sub FileView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileView.DoubleClick
        ' A double-click accepts the selected file; SelectedIndexChanged has already copied its
        ' name into FileName.
        If pclsCONTROL.GetListViewSelectIndex(FileView) < 0 Then Exit Sub
        Call OKKey_Click(OKKey, New System.EventArgs)
    End Sub

    Private Sub FileView_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileView.GotFocus
        ' Focuses the first item when the list has items but no focused one, so arrow keys start
        ' from the top.
        If FileView.Items.Count <> 0 AndAlso FileView.FocusedItem Is Nothing Then
            FileView.FocusedItem = FileView.Items(0)
        End If
        Call RefreshInfoPanel()
    End Sub

    Private Sub FileView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileView.SelectedIndexChanged
        Dim intIdx As Integer = pclsCONTROL.GetListViewSelectIndex(FileView)
        ' With no selection FileName keeps its text, so a typed name is not wiped out.
        If intIdx >= 0 Then FileName.Text = FileView.Items(intIdx).Text
        Call RefreshInfoPanel()
    End Sub

    Private Sub LogLine_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles LogLine.DoubleClick
        ' Opens the log viewer modally as a new instance each time.
        pfrmFTPLogViewerWin = Nothing
        pfrmFTPLogViewerWin = New FTPLogViewerWin
        pfrmFTPLogViewerWin.ShowDialog()
    End Sub

    ' The log line only shows the engine's log: it keeps no caret, focus goes on to the file name.
    Private Sub LogLine_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles LogLine.Enter
        FileName.Focus()
    End Sub

End Class
