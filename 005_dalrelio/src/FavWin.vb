''' <summary>
''' Side pane that LoadToolbar type 1 puts into the editor: favourites, history or RSS feeds in
''' FavTree, by pintFavViewMode. SetFavWinViewMode fills it; the events go to the functions of
''' basFavCode, basSideWindowFunction and basRSSCode.
''' </summary>
Public Class FavWin
    Public URL As String = ""

    Private Sub FavWin_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If Me.ScaleLabel.Width <> 60 Then
            pclsCONTROL.SIZEPARAM = Me.ScaleLabel.Width / 60
        End If

        SetFavImage(FAVImage)
        FavTree.ImageList = FAVImage
        DTree.ImageList = FAVImage

        FavTree.BackColor = System.Drawing.ColorTranslator.FromOle(EnvValue.FavTreeBackColor)
        FavTree.ForeColor = System.Drawing.ColorTranslator.FromOle(EnvValue.FavTreeForeColor)
        DTree.BackColor = FavTree.BackColor
        DTree.ForeColor = FavTree.ForeColor
        If EnvValue.FavTreeFontName <> "" AndAlso EnvValue.FavTreeFontSize > 0 Then
            FavTree.Font = New Font(EnvValue.FavTreeFontName, EnvValue.FavTreeFontSize, FavTree.Font.Style, FavTree.Font.Unit, FavTree.Font.GdiCharSet)
            DTree.Font = FavTree.Font
        End If

        ' Ctrl+H is ignored while the first fill runs.
        pbolFavWinLoadFlg = True
        SetFavWinViewMode()
        pbolFavWinLoadFlg = False

    End Sub

    Private Sub FavWin_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        With pclsCONTROL
            AddKey.Height = .BUTTONHEIGHT
            EditKey.Height = .BUTTONHEIGHT
            ReloadKey.Height = .BUTTONHEIGHT
            .Move(FavTitle, 0, 0, Me.ClientRectangle.Width)
            .Move(AddKey, .FORMMARGIN_H, FavTitle.Top + FavTitle.Height + .FORMMARGIN_H)
            .Move(EditKey, AddKey.Left + AddKey.Width + .FORMMARGIN_H, AddKey.Top)
            .Move(ReloadKey, EditKey.Left + EditKey.Width + .FORMMARGIN_H, AddKey.Top)
            .Move(FavTree, 0, AddKey.Top + AddKey.Height + .FORMMARGIN_H, Me.ClientRectangle.Width, Math.Max(0, Me.ClientRectangle.Height - (AddKey.Top + AddKey.Height + .FORMMARGIN_H)))
            .Move(DTree, FavTree.Left, FavTree.Top, FavTree.Width, FavTree.Height)
        End With
    End Sub

    Private Sub FavWin_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The open view is remembered so the next toolbar opens the pane again
        ' (ShowSideWindow removes the value when the pane is closed on purpose).
        If CInt(pintFavViewMode) <> -1 Then
            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            pclsREG.SubKey = "Software\Evdeza\DalreLio\Config"
            pclsREG.SetValue("FavViewFlg", CInt(pintFavViewMode))
        End If
    End Sub

    Private Sub FavWin_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        pfrmFavWin = Nothing
    End Sub

#Region "FavTree"

    Private Sub FavTree_KeyDown(sender As Object, e As KeyEventArgs) Handles FavTree.KeyDown
        If MainCode.MainKeyEvent(FavTree, e.KeyCode, pclsSYS.ConvertMaskKey(e)) = True Then
            e.SuppressKeyPress = True
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' FavAddWin and RSSAddWin set pbolEditFavFlg on OK and ShowDialog gives the tree the focus
    ''' back: the tree is then filled again with what was added.
    ''' </summary>
    Private Sub FavTree_GotFocus(sender As Object, e As EventArgs) Handles FavTree.GotFocus
        If pbolEditFavFlg Then
            pbolEditFavFlg = False
            SetFavWinViewMode()
        End If
    End Sub

    ''' <summary>
    ''' Folders and days are read when first opened: their "(なし)" child is swapped for the
    ''' contents. An RSS feed is read again from its downloaded file when there is one.
    ''' </summary>
    Private Sub FavTree_BeforeExpand(sender As Object, e As TreeViewCancelEventArgs) Handles FavTree.BeforeExpand
        Dim strFile As String = ""

        Select Case pintFavViewMode
            Case FVM.FAV
                If e.Node.Nodes.Count > 0 AndAlso e.Node.FirstNode.Text = "(なし)" Then
                    e.Node.FirstNode.Remove()
                    ReadFavItem(FavTree, e.Node, EnvValue.FavType, 0)
                End If
            Case FVM.HIS
                If e.Node.Nodes.Count > 0 AndAlso e.Node.FirstNode.Text = "(なし)" Then
                    e.Node.FirstNode.Remove()
                    ReadHisItem(FavTree, e.Node, 0, 0)
                End If
            Case FVM.RSS
                If e.Node.ImageKey = "ICON:RSS" Then
                    pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                    pclsREG.SubKey = "Software\Evdeza\DalreLio\RSS"
                    pclsREG.GetValue(GetRSSURL(e.Node.Name), "", strFile)
                    If strFile <> "" AndAlso pclsFS.CheckFile(pstrTempDir & "\" & strFile) Then
                        basRSSCode.ReadRSS(FavTree, e.Node, pstrTempDir & "\" & strFile)
                    End If
                End If
        End Select
    End Sub

    Private Sub FavTree_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles FavTree.NodeMouseClick
        pintFTButton = e.Button
        FavTree.SelectedNode = e.Node
        URL = FavTree_NodeClick(e.Node)
    End Sub

    Private Sub FavTree_NodeMouseDoubleClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles FavTree.NodeMouseDoubleClick
        ' A folder opens and closes by itself on a double click; a page is opened.
        If e.Node.Nodes.Count = 0 Then FavTree_EnterPress(e.Node)
    End Sub

#End Region

#Region "ボタン・ポップアップメニュー"

    Private Sub AddKey_Click(sender As Object, e As EventArgs) Handles AddKey.Click
        AddKeyFunction()
    End Sub

    Private Sub EditKey_Click(sender As Object, e As EventArgs) Handles EditKey.Click
        ' Alt+Q: organise, as the key does.
        MainCode.MainKeyEvent(FavTree, Keys.Q, 4)
    End Sub

    Private Sub ReloadKey_Click(sender As Object, e As EventArgs) Handles ReloadKey.Click
        ReloadKeyFunction()
    End Sub

    Private Sub PopupOpen_Click(sender As Object, e As EventArgs) Handles PFM_Open.Click, PHM_Open.Click, PRM_Open.Click
        FavTree_EnterPress(FavTree.SelectedNode)
    End Sub

    Private Sub PFM_Add_Click(sender As Object, e As EventArgs) Handles PFM_Add.Click
        AddKeyFunction()
    End Sub

    Private Sub PopupEdit_Click(sender As Object, e As EventArgs) Handles PFM_Edit.Click, PRM_Edit.Click
        MainCode.MainKeyEvent(FavTree, Keys.Q, 4)
    End Sub

    ''' <summary>
    ''' Deletes the selected entry of a #FOLDER/#URL bookmark file through DeleteFavItem and lists
    ''' the file again. A folder of .url files is organised in FavEditWin instead; an entry of an
    ''' HTML bookmark file, which DeleteFavItem can't rewrite, is not deleted.
    ''' </summary>
    Private Sub PFM_Delete_Click(sender As Object, e As EventArgs) Handles PFM_Delete.Click
        Dim objParent As TreeNode = Nothing
        If FavTree.SelectedNode Is Nothing Then Exit Sub
        If IsFolderType() Then
            basSideWindowFunction.ShowDialog("faveditwin", 1, 0)
            Exit Sub
        End If
        If Not CanDeleteFavItem() Then Exit Sub
        DeleteFavItem(pintFavViewMode, FavTree, objParent)
        FavTree.Nodes.Clear()
        ReadFavItem(FavTree, Nothing, EnvValue.FavType, 0)
        FavTree.Focus()
    End Sub

    Private Sub PHM_Delete_Click(sender As Object, e As EventArgs) Handles PHM_Delete.Click
        ' In the history view the add button deletes.
        AddKeyFunction()
    End Sub

    Private Sub PRM_Add_Click(sender As Object, e As EventArgs) Handles PRM_Add.Click
        basSideWindowFunction.ShowDialog("rssaddwin", 1, 0)
    End Sub

    Private Sub PRM_Reload_Click(sender As Object, e As EventArgs) Handles PRM_Reload.Click
        RSSReload()
    End Sub

    Private Sub PRM_Info_Click(sender As Object, e As EventArgs) Handles PRM_Info.Click
        ReloadKeyFunction()
    End Sub

#End Region
End Class
