' Lets the user browse a OneDrive server configured in the registry, upload, delete or create
' items on it, and produce a share link for a chosen file, which is written to a text file in the
' home directory given by pclsHMM. Load lays out the controls and builds the folder icons, then
' STimer fires once to run the licence checks and StartDialog, which selects the last-used server.
' Selecting a server in SList triggers SList_SelectedValueChanged, which connects and fills
' FileTree. Tree nodes are told apart as folders or files only by comparing ImageKey with the two
' icon keys built at load. Work is handed to modal helper windows such as FTPRefWin, InfoWin,
' FTPInfoWin and InputWin through shared globals set before ShowDialog, and their results are read
' back from globals afterwards.
Imports TKFP
Imports pelnevex

Public Class SDShareLinkDlgWin

#Region "ローカル定数定義"

    Public Enum ENDMODE As Integer
        NORMAL = 0      'Normal End
        NOLINK = 1      'No Link Data
    End Enum

    ''' <summary>
    ''' Interval in milliseconds given to ShowFileListTimer at load, where that timer is also left
    ''' disabled.
    ''' </summary>
    Private Const SFT_INTERVALTIME As Integer = 300

#End Region

#Region "ローカル変数定義"

    ''' <summary>
    ''' Key of the closed-folder icon, made as "ICON:" plus the icon handle. A node whose ImageKey
    ''' equals this or mstrOpenIconKey counts as a folder everywhere in this form.
    ''' </summary>
    Private mstrCloseIconKey As String = ""
    Private mstrOpenIconKey As String = ""
    ''' <summary>
    ''' Full path of the link output file, set in StartDialog. Only OkKey_Click writes to it.
    ''' </summary>
    Private mstrSaveFileName As String = ""
    ''' <summary>
    ''' Set True at the start of Load and reset only at the end of a StartDialog run that finds at
    ''' least one server.
    ''' </summary>
    Private mbolLoadFlg As Boolean = False

#End Region

#Region "コントロールイベント"

    ''' <summary>
    ''' Returns "" when pbolCheckMain is False, when a beta build is past its limit, or when the
    ''' transfer window reports failure. Otherwise it returns pstrFTPIWUrl as it stands after the
    ''' transfer window closes.
    ''' </summary>
    Private Function UploadFile(ByVal ParentHwnd As Integer, ByVal URL As String, ByVal FileName As String) As String

        UploadFile = ""
        If pbolCheckMain = False Then Exit Function

        If pbolBetaFlg = True Then
            If CheckBetaLimit() = False Then Exit Function
        End If

        ' The upload arguments go into shared globals in mode 1 before FTPInfoWin is shown
        ' modally, and the outcome is read back from pbolFTPIWResult.
        HM_HWnd = ParentHwnd
        pintProcHWnd = HM_HWnd
        pstrHostTitle = Me.SList.Text
        pintFTPIWMode = 1

        'アップロードするURL
        pstrFTPIWUrl = URL
        'アップロードするファイル名
        pstrFTPIWFileName = FileName

        pfrmFTPInfoWin = Nothing
        pfrmFTPInfoWin = New FTPInfoWin()

        Call pfrmFTPInfoWin.ShowDialog()

        If pbolFTPIWResult = False Then Exit Function

        ' After a successful upload, the cached listing of the remote directory is dropped so that
        ' the next listing includes the new file.
        Call basFTP.DeleteCache(pstrHostTitle, pclsTKFP.RemoteDir)
        Call LocalSave(pstrHostTitle, URL, FileName)

        If pclsFS.CheckFile(pstrTempDir & "\dalrelioftp.tmp") = True Then
            Dim strDataURL As String = ""
            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            pclsREG.SubKey = "Software\Evdeza\DalreLio\FTP"
            Call pclsREG.GetValue("LastURL", "", strDataURL)
            If strDataURL = "" Then
                Call pclsFS.DeleteFile(pstrTempDir & "\dalrelioftp.tmp", clsFileSystem.FILEDELETEMODE.NoMessage)
            Else
                Dim intWork As Integer
                intWork = InStr(1, strDataURL, ",")
                If intWork = 0 Then

                ElseIf Mid$(strDataURL, intWork + 1) = URL Then
                    pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                    pclsREG.SubKey = "Software\Evdeza\DalreLio\FTP"
                    Call pclsREG.DeleteKey("LastURL")
                    Call pclsFS.DeleteFile(pstrTempDir & "\dalrelioftp.tmp", clsFileSystem.FILEDELETEMODE.NoMessage)
                End If
            End If
        Else
            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            pclsREG.SubKey = "Software\Evdeza\DalreLio\FTP"
            Call pclsREG.DeleteKey("LastURL")
        End If

        UploadFile = pstrFTPIWUrl

    End Function

    ''' <summary>
    ''' Uploads one local file into the folder node that is selected, or into the parent folder of a
    ''' selected file. The remote path is the folder node's Name followed by the file name, so for
    ''' the root "/" and "a.txt" it is "/a.txt". Afterwards the folder is re-listed and the new
    ''' file's node is selected.
    ''' </summary>
    Private Sub UploadKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UploadKey.Click

        Dim na As TreeNode
        Dim strDataFolder As String
        Dim strURL As String
        Dim intLoop As Integer

' Answering No to the overwrite question jumps back here. The selection is re-read and the file
' dialog opens again.
FUPLOADSTART:
        'Connect & Select Node
        na = FileTree.SelectedNode
        If na Is Nothing Then
            Exit Sub
        End If

        'Select File
        With Me.OFD

            strDataFolder = ""
            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            pclsREG.SubKey = "Software\Evdeza\DalreLio\Config"
            ' The last upload folder is remembered under SDShareLinkUploadFolder. An empty value
            ' leaves the dialog's default start folder.
            Call pclsREG.GetValue("SDShareLinkUploadFolder", "", strDataFolder)

            .InitialDirectory = strDataFolder
            .CheckFileExists = True
            .CheckPathExists = True
            .FileName = "*.*"
            .Filter = "すべてのファイル (*.*)|*.*"
            .FilterIndex = 0
            .Title = "アップロードするファイルの選択"

            If .ShowDialog() <> DialogResult.OK Then GoTo FUPLOADEXIT

            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            pclsREG.SubKey = "Software\Evdeza\DalreLio\Config"
            Call pclsREG.SetValue("SDShareLinkUploadFolder", pclsFS.GetFileInfo(.FileName, clsFileSystem.GFIII.FolderName))

            ' A file node is replaced by its parent folder. An empty ImageKey is treated as a
            ' folder here.
            If na.ImageKey <> mstrCloseIconKey AndAlso na.ImageKey <> mstrOpenIconKey AndAlso na.ImageKey <> "" Then
                na = na.Parent
            End If

            strURL = na.Name & .SafeFileName
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            If pclsTKFP.ExistsFile(strURL) = True Then
                Dim strMsg As String = ""
                strMsg = "指定のフォルダには、すでに同名のファイルが存在します。" & vbCrLf
                strMsg = strMsg & "上書きしますか？"
                If MsgBoxResult.No = MsgBox(strMsg, MsgBoxStyle.Question + MsgBoxStyle.YesNo, pstrMyName) Then
                    GoTo FUPLOADSTART
                End If
            End If

            If pclsTKFP.ConvAddressOpt = True Then
                strURL = "ftp://<" & pclsTKFP.Title & ">" & strURL
            Else
                strURL = "ftp://" & pclsTKFP.Domain & strURL
            End If

            ' The default cursor is restored while the modal transfer window is up, and the wait
            ' cursor is set again for the refresh that follows.
            Cursor.Current = System.Windows.Forms.Cursors.Default
            strURL = Me.UploadFile(Me.Handle.ToInt32, strURL, .FileName)
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            ' The folder is re-listed whatever UploadFile returned. The client is pointed at the
            ' folder's path, its cache is dropped, and the node's children are rebuilt from fresh
            ' folder and file lists.
            pclsTKFP.CurrentFolder = na.Name
            Call pclsTKFP.RefreshFolderList()
            Call basFTP.DeleteCache(pclsTKFP.Title, na.Name)
            basFTP.parrFolderList = basFTP.GetFTPFolderList(False)
            basFTP.parrFileList = basFTP.GetFTPFileList(False, "")
            Call basFTP.RefreshFileTree(basFTP.parrFolderList, basFTP.parrFileList, na)
            If na.IsExpanded = False Then
                na.Expand()
            End If

            ' The uploaded file's node is found by its full remote path, which is the same string
            ' used to build the upload URL.
            For intLoop = 0 To na.Nodes.Count - 1
                If na.Nodes(intLoop).Name = (na.Name & .SafeFileName) Then
                    FileTree.SelectedNode = na.Nodes(intLoop)
                    na.Nodes(intLoop).EnsureVisible()
                    FileTree.Focus()
                    Exit For
                End If
            Next
' A cancelled file dialog jumps here, still inside the With block, and skips the upload and the
' refresh.
FUPLOADEXIT:
        End With
        Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Switching server disables every action button, closes and clears the current connection,
    ''' reconnects to the server shown in SList.Text, and then re-enables the buttons. An empty
    ''' selection leaves everything disabled.
    ''' </summary>
    Private Sub SList_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SList.SelectedValueChanged

        OkKey.Enabled = False
        NewFolderKey.Enabled = False
        UploadKey.Enabled = False
        DeleteKey.Enabled = False
        ReloadKey.Enabled = False
        If SList.SelectedIndex = -1 Then
            ReloadKey.Enabled = False
            Exit Sub
        End If
        ReloadKey.Enabled = True

        Call pclsTKFP.Close()
        Call pclsTKFP.Clear()

        ' When CACHEKill_Flg is set, the server's DirCache and FileCache subkeys are deleted so
        ' that listings are fetched fresh after the reconnect.
        If EnvValue.CACHEKill_Flg = True Then
            With pclsREG
                .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                .SubKey = "Software\Evdeza\DalreLio\FTP\" & SList.Text
                Call .DeleteSubKey("DirCache")
                Call .DeleteSubKey("FileCache")
            End With
        End If

        FileTree.Nodes.Clear()
        pclsTKFP.Clear()
        pclsSD.ClearAccountInfo(False)

        ' Without a pending pstrOpenURL, the remote directory is reset to empty before the
        ' connection values are set.
        If pstrOpenURL = "" Then pclsTKFP.RemoteDir = ""
        Call SetFTPValue(SList.Text, pstrOpenURL, Nothing)

        ' The connect wait is shown modally. A set pbolIFWCancelFlg afterwards is treated as a
        ' failure to connect, and the flag is cleared for the next use.
        pfrmInfoWin = Nothing
        pfrmInfoWin = New InfoWin()

        pstrIFWMessage = Me.SList.Text & " に接続中..."
        pbolIFWCancelFlg = False
        pfrmInfoWin.ShowDialog()

        If pbolIFWCancelFlg = True Then
            Dim strMsg As String = ""
            pbolIFWCancelFlg = False
            strMsg = SList.Text & "に接続できませんでした。" & vbCrLf
            strMsg = strMsg & "サーバーの設定ダイアログを表示しますか？"
            ' Yes opens the server settings, which may re-select a server and so run this handler
            ' again.
            If MsgBoxResult.Yes = MsgBox(strMsg, MsgBoxStyle.Question + MsgBoxStyle.YesNo, pstrMyName) Then
                Call Me.HostListKey_Click(Me, New System.EventArgs())
            Else
                pstrSDShareLinkResult = ""
            End If
            Exit Sub
        End If

        NewFolderKey.Enabled = True
        UploadKey.Enabled = True
        EditOpt.Enabled = True

        ' A node must be selected once the connection is made, because its ImageKey is read
        ' without a null check.
        If FileTree.SelectedNode.ImageKey = mstrCloseIconKey OrElse FileTree.SelectedNode.ImageKey = mstrOpenIconKey Then
            OkKey.Enabled = False
        Else
            OkKey.Enabled = True
        End If
        FileTree.Focus()

        ' The server that connected is stored so that StartDialog selects it on the next start.
        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\DalreLio\Config"
            Call .SetValue("SDShareLinkSelectHost", SList.Text)
        End With

    End Sub

    ''' <summary>
    ''' Sizes and places the controls, loads the environment, builds the folder icons, fills the
    ''' server list, attaches help to every control and centres the form. The connection itself is
    ''' left to STimer.
    ''' </summary>
    Private Sub frmSDShareLinkDlgWin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim icoTmp As System.Drawing.Icon
        Dim hwnd As Integer

        With pclsCONTROL

            mbolLoadFlg = True

            ' ScaleLabel is laid out at 60 pixels, so its actual width gives the scale. At width
            ' 75, SIZEPARAM is 1.25 and the form becomes 750 by 500. At exactly 60, SIZEPARAM
            ' keeps its earlier value.
            If Me.ScaleLabel.Width <> 60 Then
                .SIZEPARAM = Me.ScaleLabel.Width / 60
            End If

            Me.Width = .SIZEPARAM * 600
            Me.Height = .SIZEPARAM * 400

            Me.OkKey.Height = .BUTTONHEIGHT
            Me.CancelKey.Height = .BUTTONHEIGHT
            Me.NewFolderKey.Height = .BUTTONHEIGHT
            Me.UploadKey.Height = .BUTTONHEIGHT
            Me.DeleteKey.Height = .BUTTONHEIGHT
            Me.ReloadKey.Height = .BUTTONHEIGHT
            Me.HostListKey.Height = .BUTTONHEIGHT
            Me.HelpKey.Height = .BUTTONHEIGHT

            ' The hidden Dummy label measures the upload caption. Every button then takes the
            ' wider of that caption plus FORMMARGIN and BUTTONWIDTH, so the button column has one
            ' width.
            Me.Dummy.Text = Me.UploadKey.Text
            If (Me.Dummy.Width + .FORMMARGIN) > .BUTTONWIDTH Then
                Me.UploadKey.Width = (Me.Dummy.Width + .FORMMARGIN)
            Else
                Me.UploadKey.Width = .BUTTONWIDTH
            End If
            Me.OkKey.Width = Me.UploadKey.Width
            Me.CancelKey.Width = Me.UploadKey.Width
            Me.Dummy.Text = Me.UploadKey.Width
            Me.NewFolderKey.Width = Me.UploadKey.Width
            Me.DeleteKey.Width = Me.UploadKey.Width
            Me.ReloadKey.Width = Me.UploadKey.Width
            Me.HostListKey.Width = Me.UploadKey.Width
            Me.HelpKey.Width = Me.UploadKey.Width

            'Setup Top
            Dim scnWidth As Integer = Me.ClientRectangle.Width - (Me.OkKey.Width + .FORMMARGIN_H * 5)
            ' SList and FileTree fill scnWidth, which is the client width less one button width
            ' and five horizontal margins. FileTree stretches down to just above EditOpt. The
            ' buttons stack downward in the right column, starting level with SList.
            Call .Move(Me.Label1, .FORMMARGIN, ((Me.SList.Height - Me.Label1.Height) / 2 + .FORMMARGIN), -1, -1)
            Call .Move(Me.SList, (Me.Label1.Left + Me.Label1.Width + .FORMMARGIN_H), .FORMMARGIN, (scnWidth - (Me.Label1.Left + Me.Label1.Width) + .FORMMARGIN_H), -1)
            Call .Move(Me.FileTree, Me.Label1.Left, (Me.SList.Top + Me.SList.Height + .FORMMARGIN_H), scnWidth, (Me.ClientRectangle.Height - (Me.SList.Top + Me.SList.Height + .FORMMARGIN_W + Me.EditOpt.Height)))
            Call .Move(Me.EditOpt, Me.FileTree.Left, (Me.FileTree.Top + Me.FileTree.Height + .FORMMARGIN_H), -1, -1)

            Call .Move(Me.OkKey, (Me.SList.Left + Me.SList.Width + .FORMMARGIN_H), Me.SList.Top, -1, -1)
            Call .Move(Me.CancelKey, (Me.OkKey.Left), (Me.OkKey.Top + Me.OkKey.Height + .FORMMARGIN_H), -1, -1)
            Call .Move(Me.NewFolderKey, (Me.CancelKey.Left), (Me.CancelKey.Top + Me.CancelKey.Height + .FORMMARGIN_H), -1, -1)
            Call .Move(Me.UploadKey, (Me.NewFolderKey.Left), (Me.NewFolderKey.Top + Me.NewFolderKey.Height + .FORMMARGIN_H), -1, -1)
            Call .Move(Me.DeleteKey, (Me.UploadKey.Left), (Me.UploadKey.Top + Me.UploadKey.Height + .FORMMARGIN_H), -1, -1)
            Call .Move(Me.ReloadKey, (Me.DeleteKey.Left), (Me.DeleteKey.Top + Me.DeleteKey.Height + .FORMMARGIN_H), -1, -1)
            Call .Move(Me.HostListKey, (Me.ReloadKey.Left), (Me.ReloadKey.Top + Me.ReloadKey.Height + .FORMMARGIN_H), -1, -1)
            Call .Move(Me.HelpKey, (Me.HostListKey.Left), (Me.HostListKey.Top + Me.HostListKey.Height + .FORMMARGIN_H), -1, -1)

        End With

        '環境情報のロード
        Call LoadEnvInfo()

        'アイコンイメージリストの設定
        icoTmp = Nothing
        ' Both icons come from the shell for the program folder, one closed and one open. Because
        ' the handle is part of each key, the two keys differ.
        icoTmp = pclsSYS.GetIcon(pstrMyPath & "\", clsSystem.SHGFI.SHGFI_SMALLICON Or clsSystem.SHGFI.SHGFI_ICON)
        mstrCloseIconKey = "ICON:" & icoTmp.Handle.ToString()
        Call AddImage(FileImage, mstrCloseIconKey, icoTmp)
        icoTmp = pclsSYS.GetIcon(pstrMyPath & "\", clsSystem.SHGFI.SHGFI_OPENICON Or clsSystem.SHGFI.SHGFI_SMALLICON Or clsSystem.SHGFI.SHGFI_ICON)
        mstrOpenIconKey = "ICON:" & icoTmp.Handle.ToString()
        Call AddImage(FileImage, mstrOpenIconKey, icoTmp)

        With FileTree
            .Visible = True
            .ShowPlusMinus = True
            .ShowRootLines = True
            .LabelEdit = False
            .FullRowSelect = False
            .ImageList = FileImage
        End With

        'タイマーを設定
        Me.ShowFileListTimer.Interval = SFT_INTERVALTIME
        Me.ShowFileListTimer.Enabled = False

        'サーバーをリスト
        Call SetServerList()

        'Set Control Help
        With Me.HelpCtl
            Dim strMsg As String = ""

            'SList
            strMsg = pstrMyName & "に登録されているアクセス可能なOneDriveサーバーが表示されます。" & vbCrLf
            strMsg = strMsg & "複数登録されている場合は選択して切り替える事が出来ます。"
            Call .SetHelpString(Me.Label1, strMsg)
            Call .SetHelpString(Me.SList, strMsg)

            'FileTree
            strMsg = "接続サーバーで選択されているサーバーのフォルダとファイルがツリー形式で表示されます。" & vbCrLf
            strMsg = strMsg & "F5キーを押すと最新の状態に更新され、フォルダまたはファイルを選択した状態でDeleteキー"
            strMsg = strMsg & "を押すと削除する事が出来ます。"
            Call .SetHelpString(Me.FileTree, strMsg)

            'NewFolderKey
            strMsg = "新しいフォルダを作成します。"
            Call .SetHelpString(Me.NewFolderKey, strMsg)

            'UploadKey
            strMsg = "接続中のOneDriveにファイルをアップロードする事が出来ます。"
            Call .SetHelpString(Me.UploadKey, strMsg)

            'EditOpt
            strMsg = "このオプションにチェックを入れると共有リンクを編集許可モードで作成します。"
            Call .SetHelpString(Me.EditOpt, strMsg)

            'OkKey
            strMsg = "選択されているファイルの共有リンクを作成します。"
            Call .SetHelpString(Me.OkKey, strMsg)

            'CancelKey
            strMsg = "共有リンクの作成を中断してこのダイアログを閉じます。"
            Call .SetHelpString(Me.CancelKey, strMsg)

            'DeleteKey
            strMsg = "選択中のフォルダ又はファイルを削除します。"
            Call .SetHelpString(Me.DeleteKey, strMsg)

            'ReloadKey
            strMsg = "ファイルツリーを最新の状態に更新します。"
            Call .SetHelpString(Me.ReloadKey, strMsg)

            'HostListKey
            strMsg = "サーバーの設定を行う事が出来ます。"
            Call .SetHelpString(Me.HostListKey, strMsg)

            'HelpKey
            strMsg = "ヘルプを表示します。"
            Call .SetHelpString(Me.HelpKey, strMsg)

            'Set All Help Control Event
            Dim ctlControl As Control = Nothing
            ' Every control, including nested ones returned by GetAllControls, gets the pop-up
            ' help handler.
            For Each ctlControl In pclsCONTROL.GetAllControls(Me)
                Call .SetShowHelp(ctlControl, False)
                AddHandler ctlControl.HelpRequested, AddressOf Me.Control_HelpRequested
            Next

        End With

        'メイン画面の情報をロード
        hwnd = GetParent(pintHMMHandle)
        ' GetParent gives 0 when the host window has no parent, and the host handle itself is used
        ' then.
        If hwnd = 0 Then hwnd = pintHMMHandle
        ' When the window has one particular title, the form is centred on the primary screen's
        ' working area. Otherwise it is centred on that window.
        If "SyroZo" = pclsCONTROL.GetWindowTitle(CType(hwnd, Object)) Then
            With System.Windows.Forms.Screen.PrimaryScreen.WorkingArea
                Me.Left = ((.Width - Me.Width) / 2)
                Me.Top = ((.Height - Me.Height) / 2)
            End With
        Else
            Call pclsHMM.ShowCenter(Me, hwnd)
        End If

        ' The checks and the first connection are deferred for 100 ms, until the form has loaded.
        STimer.Interval = 100
        STimer.Enabled = True

    End Sub

    Private Sub STimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles STimer.Tick

        ' The timer is disabled first, so this handler runs only once.
        STimer.Enabled = False

        'チェック
        If pbolBetaFlg = False Then
            ' Non-beta builds check registration and fall back to CheckSw. Beta builds check their
            ' limit. A failed check closes the form before any connection is made.
            If IsSwRegister() = False Then
                If CheckSw() = False Then
                    Me.Close()
                    Exit Sub
                End If
            End If
        Else
            If CheckBetaLimit() = False Then
                Me.Close()
                Exit Sub
            End If
        End If
        Call StartDialog()

    End Sub

    ' What the startup checks guard: the link file's place, and the first connection.
    Private Sub StartDialog()

        Dim strDefaultServer As String
        Dim strSaveHome As String
        Dim intLoop As Integer

        ' The home directory must be non-empty and must exist. Otherwise the result is cleared and
        ' the dialog closes.
        strSaveHome = pclsHMM.HomeDir
        If strSaveHome = "" Then
            MsgBox("秀丸メールのホームディレクトリが取得できませんでした。", MsgBoxStyle.Critical, pstrMyName)
            pstrSDShareLinkResult = ""
            Me.Close()
            Exit Sub
        End If
        If pclsFS.CheckFolder(strSaveHome) = False Then
            MsgBox("秀丸メールのホームディレクトリを見つける事が出来ませんでした。", MsgBoxStyle.Critical, pstrMyName)
            pstrSDShareLinkResult = ""
            Me.Close()
            Exit Sub
        End If

        ' Any existing link file is deleted, so a link from an earlier run does not remain
        ' alongside this one.
        mstrSaveFileName = strSaveHome & "\sd_sharelink.txt"
        If pclsFS.CheckFile(mstrSaveFileName) = True Then
            Call pclsFS.DeleteFile(mstrSaveFileName, clsFileSystem.FILEDELETEMODE.NoMessage)
        End If

        'Check Server List
        If SList.Items.Count = 0 Then
            MsgBox("" & pstrMyName & "にOneDriveアクセス用のサーバー設定が見つかりませんでした。" & vbCrLf &
                    "サーバーの設定からOneDriveアクセス用のサーバーを登録してください。" & vbCrLf,
                     MsgBoxStyle.Information, pstrMyName)
            Exit Sub
        End If

        ' A DUMMY-mode FTPRefWin is shown with parameter 10 and an initialisation message.
        ' DoEvents then lets pending window messages run before the server is selected.
        pfrmFTPRefWin = Nothing
        pfrmFTPRefWin = New FTPRefWin()
        pfrmFTPRefWin.Mode = FTPRefWin.REFMODE.DUMMY
        pfrmFTPRefWin.IntegerParam = 10
        pfrmFTPRefWin.StringParam = "OneDrive情報の初期化処理中..."
        pfrmFTPRefWin.ShowDialog()
        System.Windows.Forms.Application.DoEvents()

        '接続するサーバーをセット
        strDefaultServer = ""
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = "Software\Evdeza\DalreLio\Config"
        Call pclsREG.GetValue("SDShareLinkSelectHost", "", strDefaultServer)
        ' Names are matched ignoring case. A saved name that is no longer listed selects nothing
        ' and leaves the tree empty. A match changes SelectedIndex from -1, which fires
        ' SList_SelectedValueChanged and so connects.
        If strDefaultServer = "" Then
            strDefaultServer = SList.Items(0)
        End If
        For intLoop = 0 To SList.Items.Count - 1
            If LCase(SList.Items(intLoop).ToString()) = LCase(strDefaultServer) Then
                SList.SelectedIndex = intLoop
                Exit For
            End If
        Next

        'On Start
        mbolLoadFlg = False

    End Sub

    ''' <summary>
    ''' Double-clicking a file acts as OK. Folders only expand or collapse.
    ''' </summary>
    Private Sub FileTree_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileTree.DoubleClick

        Dim tn As TreeNode
        tn = FileTree.SelectedNode
        If tn Is Nothing Then Exit Sub

        If tn.ImageKey <> mstrCloseIconKey AndAlso tn.ImageKey <> mstrOpenIconKey Then
            Call OkKey_Click(sender, New System.EventArgs())
        End If

    End Sub

    ''' <summary>
    ''' Asks FTPRefWin in FLSL mode to make a link for the selected file, with IntegerParam 1 when
    ''' EditOpt is checked and 0 otherwise. A non-empty pstrSDShareLinkResult is written to
    ''' mstrSaveFileName as UTF-8. The dialog closes even when no link was produced.
    ''' </summary>
    Private Sub OkKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkKey.Click

        Dim na As TreeNode

        ' Nothing happens for folder nodes or nodes with an empty ImageKey. SelectedNode is not
        ' checked for null.
        If FileTree.SelectedNode.ImageKey = mstrCloseIconKey OrElse FileTree.SelectedNode.ImageKey = mstrOpenIconKey OrElse FileTree.SelectedNode.ImageKey = "" Then
            Exit Sub
        End If

        na = FileTree.SelectedNode

        pfrmFTPRefWin = Nothing
        pfrmFTPRefWin = New FTPRefWin()
        pfrmFTPRefWin.Mode = FTPRefWin.REFMODE.FLSL
        pfrmFTPRefWin.ANode = na

        If EditOpt.CheckState = Windows.Forms.CheckState.Checked Then
            pfrmFTPRefWin.IntegerParam = 1
        Else
            pfrmFTPRefWin.IntegerParam = 0
        End If

        pfrmFTPRefWin.ShowDialog()

        If pstrSDShareLinkResult <> "" Then
            Call pclsFS.TextFileWrite(mstrSaveFileName, pstrSDShareLinkResult, False, clsFileSystem.FILEENCODETYPE.UTF8)
        End If

        Me.Close()

    End Sub

    ''' <summary>
    ''' Opens the server settings, then rebuilds the server list and re-selects a server. The choice
    ''' is pstrSDSHost if the settings set it, otherwise the prior selection, otherwise the first
    ''' item.
    ''' </summary>
    Private Sub HostListKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HostListKey.Click

        Dim strBackNode As String = ""
        Dim intLoop As Integer

        ' Cleared first, so that a value left over from an earlier call is not taken as a server
        ' chosen in the settings.
        pstrSDSHost = ""

        OkKey.Enabled = False
        NewFolderKey.Enabled = False
        UploadKey.Enabled = False
        DeleteKey.Enabled = False
        ReloadKey.Enabled = False

        '終了方法の変更、接続情報の再取得
        Dim bolBackMode As Boolean = pbolFTPClientMode
        ' pbolFTPClientMode is forced True only while FTPSetupWin (OpenMode 2) is open, and its
        ' earlier value is restored right after.
        If pbolFTPClientMode = False Then
            pbolFTPClientMode = True
        End If

        pfrmFTPSetupWin = Nothing
        pfrmFTPSetupWin = New FTPSetupWin()
        pfrmFTPSetupWin.OpenMode = 2
        pfrmFTPSetupWin.ShowDialog()

        pbolFTPClientMode = bolBackMode

        If SList.SelectedIndex <> -1 Then
            strBackNode = SList.SelectedItem
        End If

        'Server List を更新
        Call SetServerList()
        If pstrSDSHost <> "" Then
            strBackNode = pstrSDSHost
        End If

        For intLoop = 0 To SList.Items.Count - 1
            If LCase(SList.Items(intLoop).ToString()) = LCase(strBackNode) Then
                SList.SelectedIndex = intLoop
                Exit For
            End If
        Next
        If SList.SelectedIndex = -1 AndAlso SList.Items.Count <> 0 Then
            SList.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' Lists each subkey of the FTP registry key whose ServerType value is 2, defaulting to 0, and
    ''' clears the tree as well.
    ''' </summary>
    Private Sub SetServerList()

        Dim strValue() As String = Nothing
        Dim intKey As Integer
        Dim intLoop As Integer

        SList.Items.Clear()
        FileTree.Nodes.Clear()

        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\DalreLio\FTP"
        End With
        strValue = pclsREG.GetKeyNames()
        If strValue.Length > 0 Then
            For intLoop = 0 To (strValue.Length - 1)
                intKey = 0
                pclsREG.SubKey = "Software\Evdeza\DalreLio\FTP\" & strValue(intLoop)
                Call pclsREG.GetValue("ServerType", 0, intKey)
                If intKey = 2 Then
                    'OneDriveサーバー
                    SList.Items.Add(strValue(intLoop))
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Runs on every close path, including the early closes from STimer_Tick and StartDialog. Only
    ''' the two missing-library exceptions are swallowed, and any other exception propagates.
    ''' </summary>
    Private Sub SDShareLinkDlgWin_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        Try
            Call pclsHMM.SetDialogShowMode(HM_HWnd, Handle.ToInt32, False)
        Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
            ' No user32: no editor window here was disabled for the dialog.
        End Try

    End Sub

    Private Sub SDShareLinkDlgWin_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' F5 with an empty tree reconnects fully through the selection handler. Otherwise the
        ' server's whole cache is dropped (an empty path) and the tree is rebuilt from its first
        ' root node.
        If e.KeyCode = Keys.F5 Then

            '最新の情報に更新
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            If FileTree.Nodes.Count = 0 Then
                Call SList_SelectedValueChanged(Me, New System.EventArgs())
            Else
                Dim tnNode As TreeNode = FileTree.Nodes(0)
                Call basFTP.DeleteCache(pclsTKFP.Title, "")
                pclsTKFP.CurrentFolder = tnNode.Name
                Call pclsTKFP.RefreshFolderList()
                basFTP.parrFolderList = basFTP.GetFTPFolderList(False)
                basFTP.parrFileList = basFTP.GetFTPFileList(False, "")
                Call basFTP.RefreshFileTree(basFTP.parrFolderList, basFTP.parrFileList, tnNode)
                Cursor.Current = System.Windows.Forms.Cursors.Default
            End If
            e.Handled = True

        ElseIf e.KeyCode = Keys.Delete Then

            Dim tnTarget As TreeNode
            Dim tnParent As TreeNode

            tnTarget = FileTree.SelectedNode
            If tnTarget Is Nothing Then Exit Sub
            tnParent = tnTarget.Parent

            ' A folder, meaning either icon key or an empty ImageKey, is removed by FTPRefWin in
            ' DVDF mode after two confirmations. In the second, only Yes proceeds and Cancel or No
            ' aborts. A file is removed directly by its Name, and then its parent is re-listed.
            Select Case tnTarget.ImageKey
                Case mstrCloseIconKey, mstrOpenIconKey, ""
                    ' A folder without a parent is the root and is never deleted.
                    If tnParent Is Nothing Then
                        MsgBox("指定のフォルダは削除する事が出来ません。", MsgBoxStyle.Critical, pstrMyName)
                        Exit Sub
                    End If
                    Dim strWork As String = ""
                    strWork = tnTarget.Text & " を削除しますか？"
                    If MsgBoxResult.No = MsgBox(strWork, MsgBoxStyle.Question + MsgBoxStyle.YesNo, pstrMyName) Then Exit Sub
                    strWork = "フォルダに含まれるファイルとサブフォルダもすべて削除されますがよろしいですか？"
                    If MsgBoxResult.Yes <> MsgBox(strWork, MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel, pstrMyName) Then Exit Sub
                    ' pbolFTPRWResult is reset first, so that a True left from an earlier
                    ' operation cannot pass for success.
                    pbolFTPRWResult = False
                    pfrmFTPRefWin = Nothing
                    pfrmFTPRefWin = New FTPRefWin()
                    pfrmFTPRefWin.Mode = FTPRefWin.REFMODE.DVDF
                    pfrmFTPRefWin.ANode = tnTarget
                    pfrmFTPRefWin.ShowDialog()
                    If pbolFTPRWResult = False Then
                        MsgBox(pclsTKFP.ErrorMessage, MsgBoxStyle.Critical, pstrMyName)
                        Exit Sub
                    End If
                    e.Handled = True
                Case Else
                    Dim strWork As String = ""
                    strWork = tnTarget.Text & " を削除しますか？"
                    If MsgBoxResult.No = MsgBox(strWork, MsgBoxStyle.Question + MsgBoxStyle.YesNo, pstrMyName) Then Exit Sub
                    Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                    If pclsTKFP.DeleteFile(tnTarget.Name) = False Then
                        MsgBox(pclsTKFP.ErrorMessage, MsgBoxStyle.Critical, pstrMyName)
                        Exit Sub
                    End If
                    pclsTKFP.RefreshFolderList()
                    pclsTKFP.CurrentFolder = tnParent.Name
                    Call pclsTKFP.RefreshFolderList()
                    basFTP.parrFolderList = basFTP.GetFTPFolderList(False)
                    basFTP.parrFileList = basFTP.GetFTPFileList(False, "")
                    Call basFTP.RefreshFileTree(basFTP.parrFolderList, basFTP.parrFileList, tnParent)
                    Cursor.Current = System.Windows.Forms.Cursors.Default
                    e.Handled = True
            End Select
            ' Rerunning the selection handler brings OK and Delete in line with whatever node is
            ' selected after the change. Mono's TreeView selects none once the selected node is
            ' removed, where Windows selects another: the parent is taken then.
            If FileTree.SelectedNode Is Nothing Then FileTree.SelectedNode = tnParent
            ' The selection handler is called only when nodes remain, because it reads ImageKey
            ' from e.Node, which would be Nothing on an empty tree.
            If FileTree.Nodes.Count <> 0 Then
                Call FileTree_AfterSelect(Me, New TreeViewEventArgs(FileTree.SelectedNode))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Creates a folder under the selected folder, or under a selected file's parent, using
    ''' InputWin mode 2001. A pintIWKeyCode of 0 means the input was cancelled.
    ''' </summary>
    Private Sub NewFolderKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewFolderKey.Click

        Dim na As TreeNode = Nothing
        Dim strMode As String = ""

        If FileTree.Nodes.Count = 0 Then Exit Sub

        na = Nothing
        na = FileTree.SelectedNode

        If na Is Nothing Then Exit Sub
        If na.ImageKey <> mstrCloseIconKey AndAlso na.ImageKey <> mstrOpenIconKey Then
            na = na.Parent
        End If
        pclsTKFP.CurrentFolder = na.Name

        pintIWInputMode = 2001
        pstrIWCFolder = pclsTKFP.CurrentFolder

        pfrmInputWin = Nothing
        pfrmInputWin = New InputWin()
        pfrmInputWin.ShowDialog()

        If pintIWKeyCode = 0 Then
            Exit Sub
        End If
        If pbolIWReturnCode = False Then
            MsgBox(pclsTKFP.ErrorMessage, MsgBoxStyle.Critical, pstrMyName)
            Exit Sub
        End If

        strMode = pstrIWInputString
        ' The folder's cache is dropped and the node is re-expanded, so that FileTree_BeforeExpand
        ' lists it again.
        pclsTKFP.RefreshFolderList()

        Call basFTP.DeleteCache(pclsTKFP.Title, na.Name)

        ' An expanded node is collapsed and re-expanded to fire BeforeExpand. A collapsed node
        ' with no children first gets a placeholder named after its own Name plus "?Dummy?", such
        ' as "/docs/?Dummy?", so that it can expand.
        If na.IsExpanded = True Then
            na.Collapse()
            na.Expand()
        Else
            If na.GetNodeCount(False) = 0 Then
                na.Nodes.Add(na.Name & "?Dummy?", "?Dummy?")
            End If
            na.Expand()
        End If

    End Sub

    ''' <summary>
    ''' Folders, and nodes with an empty ImageKey, disable OK. The root, named "/", also disables
    ''' Delete. Files enable both.
    ''' </summary>
    Private Sub FileTree_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles FileTree.AfterSelect

        Dim na As TreeNode = e.Node

        Select Case na.ImageKey
            Case mstrCloseIconKey, mstrOpenIconKey, ""
                OkKey.Enabled = False
                If na.Name = "/" Then
                    DeleteKey.Enabled = False
                Else
                    DeleteKey.Enabled = True
                End If
            Case Else
                OkKey.Enabled = True
                DeleteKey.Enabled = True
        End Select

    End Sub

    ''' <summary>
    ''' Lists a folder when it is expanded and logs the elapsed milliseconds from
    ''' Environment.TickCount. When pbolNotClearNode is set, the handler returns after the start log
    ''' line and before any listing.
    ''' </summary>
    Private Sub FileTree_BeforeExpand(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles FileTree.BeforeExpand

        Dim intStartTime As Integer = Environment.TickCount
        Call InfoErrorLog("SDShareLinkDlgWin:FTBE-Start")

        Dim na As TreeNode = Nothing

        If pbolNotClearNode = True Then
            Exit Sub
        End If
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        na = e.Node

        ' The placeholder child, matched ignoring case, is removed before the real listing fills
        ' the node.
        If na.Nodes.Count = 0 Then
        ElseIf LCase(na.Nodes(0).Name) = LCase(na.Name & "?Dummy?") Then
            na.Nodes.Clear()
        End If

        ' With no InfoWin open, the listing runs inside a modal FTPRefWin in DTBE mode. With one
        ' open, it runs directly on this thread.
        If GetFormObject(0, "InfoWin") Is Nothing Then
            pfrmFTPRefWin = Nothing
            pfrmFTPRefWin = New FTPRefWin()
            pfrmFTPRefWin.Mode = FTPRefWin.REFMODE.DTBE
            pfrmFTPRefWin.ANode = na
            pfrmFTPRefWin.ShowDialog()
        Else
            pclsTKFP.CurrentFolder = na.Name
            basFTP.parrFolderList = basFTP.GetFTPFolderList(False)
            basFTP.parrFileList = basFTP.GetFTPFileList(False, "")
            Call basFTP.RefreshFileTree(basFTP.parrFolderList, basFTP.parrFileList, na)
        End If

        Cursor.Current = System.Windows.Forms.Cursors.Default
        Call InfoErrorLog("SDShareLinkDlgWin:FTBE-End(" & (Environment.TickCount - intStartTime) & ")")

    End Sub

#End Region

#Region "ヘルプ処理"

    ''' <summary>
    ''' Shows the sender control's help string as a pop-up.
    ''' </summary>
    Private Sub Control_HelpRequested(ByVal sender As System.Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs)

        '選択されたコントロールの HelpRequestedイベントハンドラ
        Call pclsCONTROL.ShowPopupHelp(HelpCtl, CType(sender, Control))

        ' イベント引数のHandledをtrueにしないと，
        'フォームにHelpRequestedイベントハンドラが設定される
        hlpevent.Handled = True

    End Sub

    ''' <summary>
    ''' Clears pstrSDShareLinkResult, so the shared result holds no link after the dialog closes,
    ''' and no link file is written.
    ''' </summary>
    Private Sub CancelKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelKey.Click

        pstrSDShareLinkResult = ""
        Me.Close()

    End Sub

    Private Sub HelpKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpKey.Click

        ' Opens the topic page of the HTML help file named by pstrHTMLHelpPath.
        Help.ShowHelp(New Control(), pstrHTMLHelpPath, HelpNavigator.Topic, "/html/SDShareLinkDlgWin.html")

    End Sub

    ''' <summary>
    ''' The button shares the F5 path. Handled is set only on the new KeyEventArgs created here.
    ''' </summary>
    Private Sub ReloadKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReloadKey.Click

        Call SDShareLinkDlgWin_KeyDown(sender, New KeyEventArgs(Keys.F5))

    End Sub

    Private Sub DeleteKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteKey.Click

        ' The button shares the Delete-key path, so the confirmations and the re-selection logic
        ' are the same.
        Call Me.SDShareLinkDlgWin_KeyDown(sender, New KeyEventArgs(Keys.Delete))

    End Sub

#End Region

End Class
