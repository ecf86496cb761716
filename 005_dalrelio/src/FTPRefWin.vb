''' <summary>
''' A short-lived status form that runs one list refresh or server action chosen by Mode and then
''' closes itself. Callers set Mode, ANode, IntegerParam and StringParam before showing it. Load
''' shows a status text and starts Timer1 at 10 ms, so the form appears before the work in
''' Timer1_Tick begins. The tick handler dispatches on Mode and stores fetched lists in shared
''' variables such as parrFolderList and parrFileList before redrawing the dialog's views, or writes
''' results into pbolFTPRWResult and pstrSDShareLinkResult. Load registers the window through
''' SetDialogShowMode, FormClosing undoes that only when the registration returned 1, and FormClosed
''' clears pfrmFTPRefWin.
''' </summary>
Public Class FTPRefWin
    ''' <summary>
    ''' Each value selects one branch of Timer1_Tick; DVRL, DVMN and DVRF run identical code, as do
    ''' FLRL, FLRF and FLDF.
    ''' </summary>
    Public Enum REFMODE
        DVDC = 1
        DVRL = 2
        DVMN = 3
        DVRF = 4
        DVDF = 5
        DTBE = 6
        DVOC = 7
        FLRL = 8
        FLRF = 9
        FLDF = 10
        DTNC = 11
        RLDC = 12
        FLSR = 13
        FLSL = 14
        FLDS = 15
        DUMMY = 16
    End Enum

    ''' <summary>
    ''' Holds what SetDialogShowMode returned in Load; only the value 1 makes FormClosing reverse
    ''' the dialog mode.
    ''' </summary>
    Dim mintHMWindowMode As Integer = 0

    ''' <summary>
    ''' The default 0 matches no Case, so with an unset Mode the tick handler does nothing and just
    ''' closes the form.
    ''' </summary>
    Public Mode As REFMODE = 0
    ''' <summary>
    ''' Read by the FLSL, DVDF, DTBE and DTNC branches, whose Name is used as a folder or item key,
    ''' so it must be set for those modes.
    ''' </summary>
    Public ANode As TreeNode = Nothing
    ''' <summary>
    ''' In DUMMY mode this is the close delay in milliseconds; in FLSL mode it is passed as the
    ''' second argument of GetLinkURL.
    ''' </summary>
    Public IntegerParam As Integer = 0
    Public StringParam As String = ""

    ''' <summary>
    ''' Runs only in DUMMY mode; it disables itself before closing so the close happens once.
    ''' </summary>
    Private Sub DummyCloseTimer_Tick(sender As Object, e As EventArgs) Handles DummyCloseTimer.Tick


        DummyCloseTimer.Enabled = False

        Close()

    End Sub

    ''' <summary>
    ''' Timer1 is disabled first so this one-shot handler cannot fire again while DoEvents or a long
    ''' call is running.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        Timer1.Enabled = False

        Select Case Mode
            ' DUMMY returns without closing; DummyCloseTimer closes the form later, e.g.
            ' IntegerParam 1500 keeps StringParam on screen for 1.5 seconds.
            Case REFMODE.DUMMY
                InfoLabel.Text = StringParam
                DummyCloseTimer.Interval = IntegerParam
                DummyCloseTimer.Enabled = True
                Exit Sub
            Case REFMODE.FLSL
                InfoLabel.Text = "共有リンクの取得中..."
                ' DoEvents lets the new label text paint before the blocking GetLinkURL call.
                Application.DoEvents()
                pstrSDShareLinkResult = pclsSD.GetLinkURL(ANode.Name, IntegerParam)
            Case REFMODE.FLDS
                ' The file list is refetched and redrawn only when DeleteShare returns True for
                ' the selected FileView item.
                If pclsSD.DeleteShare(pfrmDialogWin.FileView.Items(pclsCONTROL.GetListViewSelectIndex(pfrmDialogWin.FileView)).Name) = True Then
                    parrFileList = GetFTPFileList(False, pfrmDialogWin.FileName.Text)
                    RefreshFileView(parrFileList)
                End If
            Case REFMODE.FLSR
                parrRevFileList = pclsDB.GetRevisions(pfrmDialogWin.FileView.Items(pclsCONTROL.GetListViewSelectIndex(pfrmDialogWin.FileView)).Name)
                RefreshRevList(parrRevFileList)
            Case REFMODE.RLDC
                parrRemoteFolderList = GetFTPFolderList(EnvValue.CACHE_Flg)
                parrRemoteFileList = GetFTPFileList(EnvValue.CACHE_Flg, "")
                RefreshRemoteView(parrRemoteFolderList, parrRemoteFileList)
            ' Opens the selected DirView folder, then reselects the folder that was current
            ' before, looked up by its ID as the item key.
            Case REFMODE.DVDC
                Dim strCurrentID As String = ""
                Dim itmCurrent As ListViewItem = Nothing

                strCurrentID = pclsTKFP.CurrentFolder
                itmCurrent = pfrmDialogWin.DirView.Items(pclsCONTROL.GetListViewSelectIndex(pfrmDialogWin.DirView))
                pclsTKFP.CurrentFolder = itmCurrent.Name
                parrFolderList = GetFTPFolderList(EnvValue.CACHE_Flg)
                RefreshFolderView(parrFolderList, Nothing)
                itmCurrent = pfrmDialogWin.DirView.Items(strCurrentID)
                ' The key lookup gives Nothing when the previous folder is not in the new list, so
                ' the selection step is skipped.
                If (itmCurrent IsNot Nothing) Then
                    itmCurrent.Selected = True
                    pfrmDialogWin.DirView.EnsureVisible(itmCurrent.Index)
                    pfrmDialogWin.DirView.FocusedItem = itmCurrent
                End If
                parrFileList = GetFTPFileList(EnvValue.CACHE_Flg, pfrmDialogWin.FileName.Text)
                RefreshFileView(parrFileList)
            Case REFMODE.DVRL
                ' The refetch is skipped entirely while DirView is hidden.
                If (pfrmDialogWin.DirView.Visible) Then
                    pclsTKFP.RefreshFolderList()
                    parrFolderList = GetFTPFolderList(False)
                    RefreshFolderView(parrFolderList, Nothing)
                End If
            Case REFMODE.DVMN
                If (pfrmDialogWin.DirView.Visible) Then
                    pclsTKFP.RefreshFolderList()
                    parrFolderList = GetFTPFolderList(False)
                    RefreshFolderView(parrFolderList, Nothing)
                End If
            Case REFMODE.DVRF
                If (pfrmDialogWin.DirView.Visible) Then
                    'フォルダ一覧の更新
                    pclsTKFP.RefreshFolderList()
                    'フォルダ情報の再取得
                    parrFolderList = GetFTPFolderList(False)
                    'フォルダ情報の再表示
                    RefreshFolderView(parrFolderList, Nothing)
                End If
            Case REFMODE.DVDF
                ' The parent node is captured before deletion because its Name becomes the new
                ' current folder and the redraw target.
                If (pbolSDShareLinkMode) Then
                    Dim objNode As TreeNode

                    objNode = ANode.Parent
                    InfoLabel.Text = "フォルダの削除処理中..."
                    InfoLabel.Refresh()
                    If (pclsTKFP.DeleteFolder(ANode.Name)) Then

                        pclsTKFP.CurrentFolder = objNode.Name
                        pclsTKFP.RefreshFolderList()
                        parrFolderList = GetFTPFolderList(False)
                        parrFileList = GetFTPFileList(False, "")
                        RefreshFileTree(parrFolderList, parrFileList, objNode)
                        ' pbolFTPRWResult reports the outcome to the caller; the other branch of
                        ' this mode leaves it unchanged.
                        pbolFTPRWResult = True
                    Else
                        pbolFTPRWResult = False
                    End If
                Else
                    If (pfrmDialogWin.DirView.Visible) Then
                        'フォルダ一覧の更新
                        pclsTKFP.RefreshFolderList()
                        'フォルダ情報の再取得
                        parrFolderList = GetFTPFolderList(False)
                        'フォルダ情報の再表示
                        RefreshFolderView(parrFolderList, Nothing)
                    End If
                End If

            Case REFMODE.DTBE
                Dim strTimer As Long = 0

                strTimer = Environment.TickCount()
                'ドリルダウン中はカーソル変化
                Cursor.Current = Cursors.WaitCursor

                ' The current folder is switched before fetching, so both branches below list the
                ' contents of ANode.
                pclsTKFP.CurrentFolder = ANode.Name

                '# 次の処理の場合により処理が異なる
                If (pbolSDShareLinkMode) Then

                    'フォルダ情報と配下のすべてのファイル情報を取得・表示
                    parrFolderList = GetFTPFolderList(False)
                    parrFileList = GetFTPFileList(False, "")
                    RefreshFileTree(parrFolderList, parrFileList, ANode)
                Else
                    'フォルダ一覧の再取得
                    parrFolderList = GetFTPFolderList(True)

                    'フォルダ情報の再表示
                    RefreshFolderView(parrFolderList, ANode)
                End If

                ' The cursor is restored only when the branch above finishes without an exception.
                Cursor.Current = Cursors.Default
            Case REFMODE.DVOC
                If (pfrmDialogWin.DirView.Visible) Then
                    parrFolderList = GetFTPFolderList(EnvValue.CACHE_Flg)
                    RefreshFolderView(parrFolderList, Nothing)
                    ' The first folder and file are selected only when each list is non-empty,
                    ' because Items(0) on an empty list would throw.
                    If (pfrmDialogWin.DirView.Items.Count <> 0) Then
                        pfrmDialogWin.DirView.Items(0).Selected = True
                        pfrmDialogWin.DirView.FocusedItem = pfrmDialogWin.DirView.Items(0)
                        pfrmDialogWin.DirView.EnsureVisible(0)
                    End If
                    parrFileList = GetFTPFileList(EnvValue.CACHE_Flg, pfrmDialogWin.FileName.Text)
                    RefreshFileView(parrFileList)
                    If (pfrmDialogWin.FileView.Items.Count <> 0) Then
                        pfrmDialogWin.FileView.Items(0).Selected = True
                        pfrmDialogWin.FileView.FocusedItem = pfrmDialogWin.FileView.Items(0)
                        pfrmDialogWin.FileView.EnsureVisible(0)
                    End If
                End If
            ' FLRL, FLRF and FLDF do the same thing: reload the folder list, then refetch files
            ' uncached with the FileName filter.
            Case REFMODE.FLRL
                'フォルダ一覧の更新
                pclsTKFP.RefreshFolderList()
                'ファイルをドリルダウン
                parrFileList = GetFTPFileList(False, pfrmDialogWin.FileName.Text)

                RefreshFileView(parrFileList)
            Case REFMODE.FLRF
                'フォルダ一覧の更新
                pclsTKFP.RefreshFolderList()
                'ファイルをドリルダウン
                parrFileList = GetFTPFileList(False, pfrmDialogWin.FileName.Text)

                RefreshFileView(parrFileList)
            Case REFMODE.FLDF
                'フォルダ一覧の更新
                pclsTKFP.RefreshFolderList()
                'ファイルをドリルダウン
                parrFileList = GetFTPFileList(False, pfrmDialogWin.FileName.Text)

                RefreshFileView(parrFileList)
            Case REFMODE.DTNC
                ' Server types 1 and 2 switch to ANode; type 0 and any other value keep the
                ' current folder, so the file list comes from that folder.
                Select Case (pclsTKFP.ServerType)
                    Case 1
                        'TKFPのCurFolderを設定する必要がある・・・
                        pclsTKFP.CurrentFolder = ANode.Name
                    Case 2
                        'TKFPのCurFolderを設定する必要がある・・・
                        pclsTKFP.CurrentFolder = ANode.Name
                    Case 0
                End Select

                'ファイルをドリルダウン
                parrFileList = GetFTPFileList(False, pfrmDialogWin.FileName.Text)
                RefreshFileView(parrFileList)
        End Select

        ' Every mode except DUMMY closes here once its work is done.
        Close()

    End Sub

    ''' <summary>
    ''' Clears the shared reference to this form after it closes.
    ''' </summary>
    Private Sub FTPRefWin_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed


        '変数開放
        pfrmFTPRefWin = Nothing

    End Sub

    Private Sub FTPRefWin_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' Only a registration that returned 1 in Load is reversed here.
        If (mintHMWindowMode = 1) Then
            Call pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle, False)
        End If

    End Sub

    Private Sub FTPRefWin_Load(sender As Object, e As EventArgs) Handles Me.Load


        ' The label is 60 wide at design time, so the ratio gives the scale factor; a rendered
        ' width of 90 sets SIZEPARAM to 1.5, and a width of 60 leaves SIZEPARAM as it was.
        If (Not ScaleLabel.Width = 60) Then
            pclsCONTROL.SIZEPARAM = CDbl(ScaleLabel.Width / 60)
        End If
        ' The form becomes topmost when IsTopMost reports true for HM_HWnd.
        If (pclsOF.IsTopMost(HM_HWnd)) Then
            Me.TopMost = True
        End If

        'メインウィンドウにモーダルウィンドウが開いている状態にする
        mintHMWindowMode = -1
        mintHMWindowMode = pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle, True)

        With pclsCONTROL
            ' InfoLabel is stretched over the client area inside the scaled form margins.
            .Move(InfoLabel, .FORMMARGIN, .FORMMARGIN, Me.ClientRectangle.Width - .FORMMARGIN_W, Me.ClientRectangle.Height - .FORMMARGIN_W)
        End With

        '初期表示
        InfoLabel.Text = "リストの更新処理"


        'リストの更新処理
        Timer1.Interval = 10
        Timer1.Enabled = True

    End Sub
End Class
