''' <summary>
''' Shows a wrapped message while a connection is made through pclsTKFP, then closes itself and
''' reports the outcome in pbolIFWCancelFlg. Load wraps pstrIFWMessage to the window width, sizes
''' the form to the text and starts Timer1. The one timer tick closes any open connection, chooses
''' credentials, opening LoginWin when they must be entered, and connects. On success, InitControl
''' uses SetInitDir to pick a start folder and fills whichever remote view is active: the FTP client
''' list, the share link tree, or the dialog's list or tree. Every path through the tick ends by
''' closing the form.
''' </summary>
Public Class InfoWin
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Return value of SetDialogShowMode from Load; only 1 makes FormClosing undo the mode.
    ''' </summary>
    Private mintHMWindowMode As Integer = 0

    '==================================================================
    'ウィンドウロード処理
    '==================================================================
    Private Sub InfoWin_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        pfrmInfoWin = Nothing

    End Sub

    Private Sub InfoWin_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If mintHMWindowMode = 1 Then
            Call pclsHM.SetDialogShowMode(HM_HWnd, CInt(Me.Handle), False)
        End If

    End Sub

    Private Sub InfoWin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim pintWindowWidth As Integer
        ' Working copy of the message that the wrap loop inserts line breaks into.
        Dim pstrWork As String = pstrIFWMessage
        Dim pintCount As Integer = 0

        If Me.ScaleLabel.Width <> 60 Then
            pclsCONTROL.SIZEPARAM = Me.ScaleLabel.Width / 60
        End If

        If pclsOF.IsTopMost(HM_HWnd) Then Me.TopMost = True

        ' Preset to -1 so a failed call leaves nothing for FormClosing to undo.
        mintHMWindowMode = -1
        mintHMWindowMode = pclsHM.SetDialogShowMode(HM_HWnd, CInt(Me.Handle), True)

        With pclsCONTROL

            Me.CancelKey.Height = .BUTTONHEIGHT
            Me.CancelKey.Width = .BUTTONWIDTH

            Call .Move(Me.Label1, .FORMMARGIN, .FORMMARGIN, -1, -1)
            ' Cancel is centred horizontally and kept one margin above the bottom of the client
            ' area.
            Call .Move(Me.CancelKey, CInt(((Me.ClientRectangle.Width) - Me.CancelKey.Width) / 2), _
                        Me.ClientRectangle.Height - (Me.CancelKey.Height + .FORMMARGIN), -1, -1)

        End With

        ' Width the text may use: the client width less FORMMARGIN_W.
        pintWindowWidth = Me.ClientRectangle.Width - pclsCONTROL.FORMMARGIN_W
        ' Measures growing prefixes in DLabel. When a prefix of pintCount characters is too wide,
        ' a line break goes before its last character and counting restarts from the start of the
        ' changed string. The loop stops once the count passes the string's current length, which
        ' grows by two for each vbNewLine inserted.
        Do While pintCount <= Len(pstrWork)
            Me.DLabel.Text = Mid(pstrWork, 1, pintCount)
            If Me.DLabel.Width > pintWindowWidth Then
                pstrWork = Mid(pstrWork, 1, pintCount - 1) & vbNewLine & Mid(pstrWork, pintCount)
                pintCount = 0
            End If
            pintCount += 1
        Loop

        ' Only the finished wrapped text goes into the visible label; DLabel is used just for
        ' measuring.
        Me.Label1.Text = pstrWork

        ' Form height fits Label1 plus a bottom margin, the title bar and both borders.
        Me.Height = Me.Label1.Top + Me.Label1.Height + pclsCONTROL.FORMMARGIN +
                    pclsSYS.GetFormTitleHeight + (pclsSYS.GetFormBorderSize(clsSystem.GFBSM.HEIGHT) * 2)

        ' The connection work runs in Timer1_Tick about 100 ms after Load, not inside Load itself.
        Me.Timer1.Interval = 100
        Me.Timer1.Enabled = True
    End Sub

    '==================================================================
    '初期化処理(リモート)
    '==================================================================
    Private Sub InitControl()

        pstrHostTitle = pclsTKFP.Title

        Dim pstrWork As String
        Dim pstrRemoteDir As String
        pstrWork = Me.SetInitDir
        pstrRemoteDir = pstrWork

        ' Only the first matching mode is initialised: FTP client, then share link, then an open
        ' dialog window.
        If pbolFTPClientMode Then

            '../FTPClientの場合----------------------------------------
            pfrmFTPMainWin.RemoteList.Items.Clear()
            pclsTKFP.CurrentFolder = pstrRemoteDir

            'リモートフォルダ一覧取得
            parrRemoteFolderList = GetFTPFolderList(EnvValue.CACHE_Flg)

            'リモートファイル一覧取得
            parrRemoteFileList = GetFTPFileList(EnvValue.CACHE_Flg, "")

            'リストへのファイルの反映
            Call RefreshRemoteView(parrRemoteFolderList, parrRemoteFileList)

            ' A non-zero count selects, focuses and scrolls to the first remote entry.
            If pfrmFTPMainWin.RemoteList.Items.Count Then
                pfrmFTPMainWin.RemoteList.Items(0).Selected = True
                pfrmFTPMainWin.RemoteList.FocusedItem = pfrmFTPMainWin.RemoteList.Items(0)
                pfrmFTPMainWin.RemoteList.EnsureVisible(0)
            End If
            pfrmFTPMainWin.RefreshClientInfoPanel()
            Exit Sub

        ElseIf pbolSDShareLinkMode Then

            '../FTPShareLinkの場合------------------------------------
            pfrmSDShareLinkWin.FileTree.Nodes.Clear()       'ツリークリア

            ' CurrentFolder is read from the tree's selected node, so MakeFolderTree must leave a
            ' node selected.
            Call MakeFolderTree(pstrRemoteDir)
            pclsTKFP.CurrentFolder = pfrmSDShareLinkWin.FileTree.SelectedNode.Name
            Exit Sub

        ElseIf pfrmDialogWin Is Nothing = False Then

            '../FTPDialogの場合---------------------------------------

            Select Case EnvValue.FolderViewOpt

                ' FolderViewOpt 0 fills both the folder and file lists, and 1 builds a tree; any
                ' other value fills neither.
                Case 0  'リストビュー-----------------------------------

                    pfrmDialogWin.DirView.Items.Clear()

                    pclsTKFP.CurrentFolder = pstrRemoteDir

                    'リモートフォルダ一覧取得
                    parrFolderList = GetFTPFolderList(EnvValue.CACHE_Flg)
                    'リストへのフォルダの反映
                    Call RefreshFolderView(parrFolderList, Nothing)
                    If pfrmDialogWin.DirView.Items.Count Then
                        pfrmDialogWin.DirView.Items(0).Selected = True
                        pfrmDialogWin.DirView.FocusedItem = pfrmDialogWin.DirView.Items(0)
                        pfrmDialogWin.DirView.EnsureVisible(0)
                    End If

                    'リモートファイル一覧取得
                    parrFileList = GetFTPFileList(EnvValue.CACHE_Flg, "")
                    'リストへのファイルの反映
                    Call RefreshFileView(parrFileList)
                    If pfrmDialogWin.FileView.Items.Count Then
                        pfrmDialogWin.FileView.Items(0).Selected = True
                        pfrmDialogWin.FileView.FocusedItem = pfrmDialogWin.FileView.Items(0)
                        pfrmDialogWin.FileView.EnsureVisible(0)
                    End If
                Case 1  'ツリービュー-----------------------------------
                    pfrmDialogWin.DirTree.Nodes.Clear()       'ツリークリア

                    Call MakeFolderTree(pstrRemoteDir)
                    pclsTKFP.CurrentFolder = pfrmDialogWin.DirTree.SelectedNode.Name

            End Select

            ' Pre-fills the file name box only when a name was supplied.
            If pstrFTPDWFileName <> "" Then
                pfrmDialogWin.FileName.Text = pstrFTPDWFileName
            End If

            Call RefreshInfoPanel()

        End If
    End Sub

    ''' <summary>
    ''' Picks RemoteDir, or else LastDir when LFOpt is 1, or else InitDir, and returns StartDir if
    ''' all are empty. A chosen folder is kept only when it exists on the current server type, else
    ''' StartDir is returned. A ServerType other than 0, 1 or 2 returns an empty string.
    ''' </summary>
    Private Function SetInitDir() As String

        Dim strWork As String = ""
        Dim strReturn As String = ""

        strWork = pclsTKFP.RemoteDir
        If strWork = "" Then
            If pclsTKFP.LFOpt = 1 Then
                strWork = pclsTKFP.LastDir
            End If
            If strWork = "" Then
                strWork = pclsTKFP.InitDir
            End If
        End If

        If strWork = "" Then
            SetInitDir = pclsTKFP.StartDir
        Else
            ' Existence is checked through a different object for each server type: pclsTKFP,
            ' pclsDB or pclsSD.
            Select Case pclsTKFP.ServerType
                Case 0  'SERVERTYPE_NORMAL
                    If pclsTKFP.ExistsFolder(strWork) Then
                        strReturn = strWork
                    Else
                        strReturn = pclsTKFP.StartDir
                    End If
                Case 1  'SERVERTYPE_DATADIR
                    If pclsDB.FolderExists(strWork) Then
                        strReturn = strWork
                    Else
                        strReturn = pclsTKFP.StartDir
                    End If
                Case 2  'SERVERTYPE_SHAREMODE
                    If pclsSD.FolderExists(strWork, "") Then
                        strReturn = strWork
                    Else
                        strReturn = pclsTKFP.StartDir
                    End If
            End Select
            SetInitDir = strReturn
        End If
    End Function

    '==================================================================
    '本体
    '==================================================================
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Dim pbolLWFlg As Boolean = False

        ' Disabled first so the body runs only once per Load.
        Timer1.Enabled = False

        With pclsTKFP

            ' An empty host title cancels at once without connecting.
            If (.Title = "") Then
                pbolIFWCancelFlg = True
                Me.Close()
                Exit Sub
            End If

            ' Any earlier connection is closed before credentials are changed and Connect is
            ' called again.
            If .IsConnected Then
                Call .Close()
            End If

            'ログインユーザー設定
            If (.LoginOpt <> 0) Then
                .UserName = "anonymous"
                If (.MailAddressOpt <> 0) Then
                    If EnvValue.MailAddress = "" Then
                        .Password = "user@mail.example"
                    Else
                        .Password = EnvValue.MailAddress
                    End If
                End If
            ElseIf (.ServerType = 0) Then
                If (.SaveOpt = 0) Then
                    pbolLWFlg = True
                Else
                    If (.UserName = "") Or _
                       (.Password = "") Then
                        pbolLWFlg = True
                    End If
                End If
            End If

            If pbolLWFlg Then
                '前回の値をクリア
                pstrLIWHostTitle = .Title       'ホスト名設定
                pstrLIWUserName = .UserName
                pstrLIWPassword = .Password
                pfrmLoginWin = Nothing

                'ログイン
                pfrmLoginWin = New LoginWin
                pfrmLoginWin.ShowDialog()

                ' A non-zero key code means the login window was cancelled, so no connection is
                ' attempted.
                If pintLIWKeycode Then  'ログインウィンドウでキャンセルが押された
                    pbolIFWCancelFlg = True
                    Me.Close()
                    Exit Sub
                End If

                .UserName = pstrLIWUserName
                .Password = pstrLIWPassword

            End If

            ' pbolIFWCancelFlg ends False only when Connect succeeds; the remote view is then
            ' filled before the form closes.
            If .Connect Then
                pbolIFWCancelFlg = False
                Me.CancelKey.Enabled = True

                'リモートフォルダの初期化
                InitControl()
            Else
                Me.CancelKey.Enabled = True
                pbolIFWCancelFlg = True
            End If
        End With

        ' Reached after both success and failure, so the caller learns the outcome only from
        ' pbolIFWCancelFlg.
        Me.Close()

    End Sub

    Private Sub CancelKey_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelKey.Click

        pbolIFWCancelFlg = True
        Me.Close()
    End Sub

End Class
