''' <summary>
''' Organises the favourites of the side pane (Alt+Q): the selected item is moved to the folder
''' chosen in FavMoveWin, which reads this FavTree, or deleted. Folder nodes are keyed by their
''' path, the root by "FavRoot", as FavMoveWin keys them.
''' </summary>
Public Class FavEditWin

    Dim mlngHMWindowMode As Integer = 0
    ''' <summary>
    ''' These image keys are taken by position after SetFavImage fills FAVImage: closed folder, open
    ''' folder, page. Move and Delete use the page key to tell a file node from a folder node.
    ''' </summary>
    Dim mstrCloseIcon As String = ""
    Dim mstrOpenIcon As String = ""
    Dim mstrHTMLIcon As String = ""

    Private Sub FavEditWin_Load(sender As Object, e As EventArgs) Handles Me.Load

        If ScaleLabel.Width <> 60 Then
            pclsCONTROL.SIZEPARAM = ScaleLabel.Width / 60
        End If
        If pclsOF.IsTopMost(HM_HWnd) = True Then
            Me.TopMost = True
        End If

        mlngHMWindowMode = -1
        mlngHMWindowMode = pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle, True)
        pintTopWindowHwnd = Me.Handle

        SetFavImage(FAVImage)
        mstrCloseIcon = FAVImage.Images.Keys(0)
        mstrOpenIcon = FAVImage.Images.Keys(1)
        mstrHTMLIcon = FAVImage.Images.Keys(2)
        FavTree.ImageList = FAVImage

        With pclsCONTROL
            ' The base size is scaled. For example, a SIZEPARAM of 1.5 gives 540 by 420, and the
            ' buttons and tree below are laid out inside that size.
            Me.Width = 360 * pclsCONTROL.SIZEPARAM
            Me.Height = 280 * pclsCONTROL.SIZEPARAM

            MoveKey.Height = .BUTTONHEIGHT
            MoveKey.Width = .BUTTONWIDTH
            DeleteKey.Height = .BUTTONHEIGHT
            DeleteKey.Width = .BUTTONWIDTH
            CloseKey.Height = .BUTTONHEIGHT
            CloseKey.Width = .BUTTONWIDTH

            .Move(Label1, .FORMMARGIN, .FORMMARGIN, -1, -1)
            ' The buttons stack in a right-hand column starting under Label1. The tree fills the
            ' space to their left, and Close is aligned with the tree's bottom edge.
            .Move(MoveKey, Me.ClientRectangle.Width - (MoveKey.Width + .FORMMARGIN), Label1.Top + Label1.Height + .FORMMARGIN_H, -1, -1)
            .Move(DeleteKey, MoveKey.Left, MoveKey.Top + MoveKey.Height + .FORMMARGIN_H, -1, -1)
            .Move(FavTree, Label1.Left, MoveKey.Top, MoveKey.Left - (Label1.Left + .FORMMARGIN_H), Me.ClientRectangle.Height - (MoveKey.Top + .FORMMARGIN))
            .Move(CloseKey, MoveKey.Left, FavTree.Top + FavTree.Height - CloseKey.Height, -1, -1)
        End With

        ' Moving is for favourites only; feeds keep their place in the feed list.
        MoveKey.Enabled = (pintFavViewMode = FVM.FAV)

        MakeTree()

    End Sub

    ''' <summary>
    ''' A folder of .url files starts with the root node and reads each folder when opened; a
    ''' bookmark file is read whole. History and RSS come as the side pane reads them.
    ''' </summary>
    Private Sub MakeTree()
        Dim objRootNode As TreeNode = Nothing

        ' The tree is rebuilt from scratch on load and after every move or delete, so any expanded
        ' folders collapse back to the root.
        FavTree.Nodes.Clear()
        Select Case pintFavViewMode
            Case FVM.FAV
                If EnvValue.FavType = FAVTYPE.AUTO Then pstrFavPath = EnvValue.FavFilePath
                objRootNode = FavTree.Nodes.Add("FavRoot", "お気に入り", mstrCloseIcon, mstrOpenIcon)
                SetNodeColor(FavTree, objRootNode)
                If IsFolderType() Then
                    ' The "(なし)" placeholder makes the root expandable. BeforeExpand replaces it
                    ' with the folder's contents on the first expansion.
                    SetNodeColor(FavTree, objRootNode.Nodes.Add("(なし)"))
                Else
                    ReadFavItem(FavTree, objRootNode, EnvValue.FavType, 0)
                End If
                FavTree.SelectedNode = objRootNode
                objRootNode.Expand()
            Case FVM.HIS
                ' Nothing is passed as the parent node for history and RSS, unlike the favourites
                ' root.
                ReadHisItem(FavTree, Nothing, 0, 0)
            Case FVM.RSS
                basRSSCode.ReadRSSItem(FavTree, Nothing, 0, False)
        End Select
    End Sub

    Private Sub FavTree_BeforeExpand(sender As Object, e As TreeViewCancelEventArgs) Handles FavTree.BeforeExpand
        ' Only a node whose first child is the placeholder gets filled, so later expansions read
        ' nothing again. RSS nodes are never filled here.
        If e.Node.Nodes.Count = 0 OrElse e.Node.FirstNode.Text <> "(なし)" Then Exit Sub
        e.Node.FirstNode.Remove()
        Select Case pintFavViewMode
            Case FVM.FAV
                ReadFavItem(FavTree, e.Node, EnvValue.FavType, 0)
            Case FVM.HIS
                ReadHisItem(FavTree, e.Node, 0, 0)
        End Select
    End Sub

    ''' <summary>
    ''' FavMoveWin returns the destination folder in pstrFMWSelectPath with pintFMWKeyCode 1. In a
    ''' folder of .url files the file or folder is moved there.
    ''' </summary>
    Private Sub MoveKey_Click(sender As Object, e As EventArgs) Handles MoveKey.Click
        Dim objNode As TreeNode = FavTree.SelectedNode
        Dim strSource As String = ""
        Dim bolResult As Boolean = False

        ' Nodes without a parent are excluded, which covers the favourites root, and the
        ' placeholder is excluded too.
        If objNode Is Nothing OrElse objNode.Parent Is Nothing Then Exit Sub
        If objNode.Text = "(なし)" Then Exit Sub

        ' Both values are cleared before the dialog, so closing FavMoveWin without choosing leaves
        ' the code at 0 and nothing moves.
        pintFMWKeyCode = 0
        pstrFMWSelectPath = ""
        pfrmFavMoveWin = Nothing
        pfrmFavMoveWin = New FavMoveWin
        pfrmFavMoveWin.ShowDialog()
        If pintFMWKeyCode <> 1 Then Exit Sub

        If Not IsFolderType() Then
            MsgBox("ブックマークファイルの項目は移動できません。", MsgBoxStyle.Information, pstrMyName)
            Exit Sub
        End If
        ' For .url folders a node's Name holds its full path. A page keeps its file name in the
        ' chosen folder, for example ...\a.url becomes <chosen>\a.url. A folder is moved into the
        ' chosen folder as a whole.
        strSource = objNode.Name
        If objNode.ImageKey = mstrHTMLIcon Then
            bolResult = pclsFS.MoveFile(strSource, pstrFMWSelectPath & "\" & pclsFS.GetFileInfo(strSource, clsFileSystem.GFIII.Name), False)
        Else
            bolResult = pclsFS.MoveFolder(strSource, pstrFMWSelectPath, False)
        End If
        If bolResult = False Then
            MsgBox(objNode.Text & vbCrLf & "を移動できませんでした。", MsgBoxStyle.Critical, pstrMyName)
        End If
        ' The tree is rebuilt even after a failed move, so it shows what is actually on disk.
        Changed()
    End Sub

    Private Sub DeleteKey_Click(sender As Object, e As EventArgs) Handles DeleteKey.Click
        Dim objNode As TreeNode = FavTree.SelectedNode
        Dim objParent As TreeNode = Nothing

        ' The root and the placeholder cannot be deleted.
        If objNode Is Nothing OrElse objNode.Name = "FavRoot" Then Exit Sub
        If objNode.Text = "(なし)" Then Exit Sub

        Select Case pintFavViewMode
            Case FVM.FAV
                If IsFolderType() Then
                    If MsgBox(objNode.Text & vbCrLf & "を削除してよろしいですか？", MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, pstrMyName) <> MsgBoxResult.Ok Then Exit Sub
                    If objNode.ImageKey = mstrHTMLIcon Then
                        ' A page is deleted without the file system's own prompt, since the
                        ' confirmation above has already been asked.
                        pclsFS.DeleteFile(objNode.Name, clsFileSystem.FILEDELETEMODE.NoMessage)
                    Else
                        pclsFS.DeleteFolder(objNode.Name)
                    End If
                ElseIf CanDeleteFavItem() Then
                    ' Asks and rewrites the #FOLDER/#URL bookmark file itself.
                    DeleteFavItem(FVM.FAV, FavTree, objParent)
                Else
                    ' When CanDeleteFavItem returns False, nothing is deleted and the tree is not
                    ' rebuilt.
                    Exit Sub
                End If
            Case FVM.HIS
                If MsgBox(objNode.Text & vbCrLf & "を削除してよろしいですか？", MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, pstrMyName) <> MsgBoxResult.Ok Then Exit Sub
                pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                ' A top-level history node is a day, and its whole subkey is removed. Any other
                ' node is a single entry, deleted from its day's subkey, which is found by
                ' dropping "H:" from the parent's Name.
                If objNode.Parent Is Nothing Then
                    ' A day node is keyed "H:" & yyyyMMdd, its subkey is the date.
                    pclsREG.SubKey = "Software\Evdeza\DalreLio\HTTP\_History"
                    pclsREG.DeleteSubKey(Mid(objNode.Name, 3))
                Else
                    pclsREG.SubKey = "Software\Evdeza\DalreLio\HTTP\_History\" & Mid(objNode.Parent.Name, 3)
                    pclsREG.DeleteKey(objNode.Name)
                End If
            Case FVM.RSS
                ' Only feed nodes, those with image key "ICON:RSS", can be deleted. The feed's
                ' Name is handed to WriteRSSFile.
                If objNode.ImageKey <> "ICON:RSS" Then Exit Sub
                If MsgBox(objNode.Text & vbCrLf & "を削除してよろしいですか？", MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, pstrMyName) <> MsgBoxResult.Ok Then Exit Sub
                WriteRSSFile(objNode.Name)
        End Select
        ' Every path that reaches this line has deleted something, so this tree and the side pane
        ' are listed again.
        Changed()
    End Sub

    ''' <summary>
    ''' Lists this tree again, and the side pane's when it is open.
    ''' </summary>
    Private Sub Changed()
        MakeTree()
        ' The side pane is refreshed only while FavWin is open.
        If GetFormObject(0, "FavWin") IsNot Nothing Then
            SetFavWinViewMode()
        End If
        FavTree.Focus()
    End Sub

    Private Sub CloseKey_Click(sender As Object, e As EventArgs) Handles CloseKey.Click
        Me.Close()
    End Sub

    Private Sub FavEditWin_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Dialog mode is released only if the load call reported 1.
        If mlngHMWindowMode = 1 Then
            pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle, False)
        End If
    End Sub

    Private Sub FavEditWin_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        pfrmFavEditWin = Nothing
    End Sub
End Class
