''' <summary>
''' A dialog that lets the user pick a destination folder for the item selected in the favorites
''' edit window's tree, and passes the choice back through the globals pintFMWKeyCode and
''' pstrFMWSelectPath. Load builds FavTree in one of two ways, chosen by EnvValue.FavType and
''' FavSubType. In FavType 0 and submenu subtype 0, a "FavRoot" node holds a "(なし)" placeholder, and
''' the expand and collapse handlers swap it for folders read by ReadFavItem. In the other handled
''' modes, the non-HTML top-level nodes of pfrmFavEditWin.FavTree are copied in. OkKey_Click
''' validates the choice against the same mode split, and FormClosing hands HM back its normal mode
''' when Load had switched it.
''' </summary>
Public Class FavMoveWin

    ''' <summary>
    ''' Holds what SetDialogShowMode returned in Load. Only the value 1 makes FormClosing call it
    ''' again with False, so HM is only restored when this form was the one that switched it.
    ''' </summary>
    Dim mlngHMWindowMode As Integer = 0 'HmDialogSHowModeの実行結果（HMを使用不能にしたらTrue）
    ''' <summary>
    ''' These four keys are filled in Load from the first four keys of FAVImage, which SetImage adds
    ''' in the order closed folder, open folder, HTML, RSS. mstrHTMLIcon is the key that Load and
    ''' OkKey_Click use to tell a file node from a folder node.
    ''' </summary>
    Dim mstrCloseIcon As String = ""    '閉フォルダアイコンキー
    Dim mstrOpenIcon As String = ""     '開フォルダアイコンキー
    Dim mstrHTMLIcon As String = ""     'HTMLファイルアイコンキー
    Dim mstrRSSIcon As String = ""      'RSSファイルアイコンキー

    ''' <summary>
    ''' Clearing the shared reference keeps it from pointing at a disposed form once this one is
    ''' gone.
    ''' </summary>
    Private Sub FavMoveWin_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

        'フォーム使用終了
        pfrmFavMoveWin = Nothing

    End Sub
    ''' <summary>
    ''' FormClosing runs for OK, Cancel and the title-bar close alike, so every way out restores HM
    ''' when Load set the mode to 1.
    ''' </summary>
    Private Sub FavMoveWin_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        If mlngHMWindowMode = 1 Then
            pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle, False) 'HMを使用可能にする
        End If

    End Sub
    ''' <summary>
    ''' The order matters here: the scale factor is set before the sizes that use it, and SetImage
    ''' fills FAVImage before the icon keys are read. The favorites path is settled before the tree
    ''' is built, because OkKey_Click maps "FavRoot" to pstrFavPath.
    ''' </summary>
    Private Sub FavMoveWin_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        Dim strFavPath As String = ""   'フォルダパス
        Dim objRootNode As TreeNode = Nothing     'ノードオブジェクト
        Dim objFolderNode As TreeNode = Nothing   'ノードオブジェクト
        Dim objFileNode As TreeNode = Nothing     'ノードオブジェクト

        'UI調整用ラベルの幅設定
        If ScaleLabel.Width <> 60 Then
            ' The label's designed width is 60, so its actual width gives the display scale. For
            ' example, a label 120 wide gives 120 / 60 = 2, and the form then becomes 720 by 560.
            pclsCONTROL.SIZEPARAM = ScaleLabel.Width / 60
        End If

        '本体が常に最前面表示されているかを確認し、
        'Trueならば自身を常に最前面表示に設定する
        If pclsOF.IsTopMost(HM_HWnd) = True Then
            Me.TopMost = True
        End If

        'ＨＭがダイアログ表示中でなければ、ＨＭにダイアログ表示中の設定をさせ、
        '自身をトップウィンドウに設定する
        mlngHMWindowMode = -1
        ' Setting -1 first means the field can only read 1 when this call itself returns 1.
        mlngHMWindowMode = pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle, True)
        pintTopWindowHwnd = Me.Handle

        'ImageList設定
        SetImage()
        'ツリーアイコン設定
        mstrCloseIcon = FAVImage.Images.Keys(0)
        mstrOpenIcon = FAVImage.Images.Keys(1)
        mstrHTMLIcon = FAVImage.Images.Keys(2)
        mstrRSSIcon = FAVImage.Images.Keys(3)
        FavTree.ImageList = FAVImage

        With pclsCONTROL
            'フォームのサイズ設定
            Me.Width = 360 * pclsCONTROL.SIZEPARAM
            Me.Height = 280 * pclsCONTROL.SIZEPARAM

            'コントロールのサイズ設定
            OkKey.Height = .BUTTONHEIGHT
            OkKey.Width = .BUTTONWIDTH
            CancelKey.Height = .BUTTONHEIGHT
            CancelKey.Width = .BUTTONWIDTH

            'レイアウト設定
            .Move(Label1, .FORMMARGIN, .FORMMARGIN, -1, -1)
            ' The tree starts one margin under the label and stretches across the client area. Its
            ' height gives up the margins, the label and a button row, so the buttons fit
            ' underneath it.
            .Move(FavTree, Label1.Left, Label1.Top + Label1.Height + .FORMMARGIN_H, Me.ClientRectangle.Width - .FORMMARGIN_W, Me.ClientRectangle.Height - (.FORMMARGIN_W + .FORMMARGIN + OkKey.Height + Label1.Height))
            ' Cancel is right-aligned with the tree's right edge, and OK sits to its left,
            ' separated by FORMMARGIN_H.
            .Move(CancelKey, FavTree.Left + FavTree.Width - CancelKey.Width, FavTree.Top + FavTree.Height + .FORMMARGIN_H, -1, -1)
            .Move(OkKey, CancelKey.Left - (.FORMMARGIN_H + OkKey.Width), CancelKey.Top, -1, -1)

            'キャンセルキー
            Me.AcceptButton = OkKey
            ' With these set, Enter clicks OK and Esc clicks Cancel, so the keyboard goes through
            ' the same click handlers.
            Me.CancelButton = CancelKey

        End With

        strFavPath = pclsSYS.GetSpecialFolder(clsSystem.GSF.Favorites, True)
        ' Where the system has none, the folder the side pane uses (HTTP\Fav\FavPath).
        If strFavPath = "" Then strFavPath = pstrFavPath
        ' When neither source yields a folder, Load stops after the warning. The tree stays empty,
        ' but the form itself still opens.
        If strFavPath = "" Then
            MsgBox("お気に入りフォルダが見つかりませんでした。", MsgBoxStyle.Critical, pstrMyName)
            Exit Sub
        Else
            'お気に入りフォルダを保持
            pstrFavPath = strFavPath
        End If

        '設定を元にお気に入りメニューを作成する
        Select Case EnvValue.FavType
            ' The single placeholder child gives the root an expand glyph. The Expand call below
            ' fires FavTree_AfterExpand, which swaps the placeholder for the folder list read from
            ' disk.
            Case 0
                'なし
                objRootNode = FavTree.Nodes.Add("FavRoot", "お気に入り", mstrCloseIcon, mstrOpenIcon)
                SetNodeColor(FavTree, objRootNode)
                objFolderNode = objRootNode.Nodes.Add("(なし)")
                SetNodeColor(FavTree, objFolderNode)

                '選択中のノード設定
                FavTree.SelectedNode = FavTree.Nodes(0)

                '一段階目のノードの場合、ノードを展開する
                FavTree.Nodes(0).Expand()
            ' Only folders may be destinations, so the HTML-icon nodes are skipped. Each copy
            ' keeps the source node's Name, which OkKey_Click later compares against the edit
            ' window's nodes.
            Case 1
                'ブックマーク
                FavTree.Nodes.Clear()
                ' Only the edit window's top-level nodes are visited here; a Nothing entry ends
                ' the copy early.
                For lngCnt As Integer = 0 To pfrmFavEditWin.FavTree.Nodes.Count - 1
                    'ノード取得
                    objFileNode = pfrmFavEditWin.FavTree.Nodes(lngCnt)
                    If objFileNode Is Nothing Then
                        'データがないならば終了
                        Exit For
                    End If
                    'ブックマークの場合
                    If objFileNode.ImageKey = mstrHTMLIcon Then
                        'HTMLファイルならば登録しない
                    Else
                        '親ノードが存在するかを確認する
                        objFolderNode = objFileNode.Parent
                        ' In a TreeView a top-level node's Parent is Nothing, so each node visited
                        ' by this loop is copied to the root of FavTree.
                        If objFolderNode Is Nothing Then
                            objRootNode = FavTree.Nodes.Add(objFileNode.Name, objFileNode.Text, objFileNode.ImageKey)
                            SetNodeColor(FavTree, objRootNode)
                        Else
                            objRootNode = objFolderNode.Nodes.Add(objFileNode.Name, objFileNode.Text, objFileNode.ImageKey)
                            SetNodeColor(FavTree, objRootNode)
                        End If
                    End If
                Next
                '選択中のノード設定
                FavTree.SelectedNode = FavTree.Nodes(0)
                '一段階目のノードの場合、ノードを展開する
                FavTree.Nodes(0).Expand()
            ' This mode builds the same tree as case 1; only what happens when a menu item is
            ' clicked elsewhere differs.
            Case 2
                'HTMLファイル
                'お気に入りメニューのツリー表示はブックマークと同一、
                'メニュー項目がクリックされた際の処理が異なります
                FavTree.Nodes.Clear()
                For lngCnt As Integer = 0 To pfrmFavEditWin.FavTree.Nodes.Count - 1
                    'ノード取得
                    objFileNode = pfrmFavEditWin.FavTree.Nodes(lngCnt)
                    If objFileNode Is Nothing Then
                        'データがないならば終了
                        Exit For
                    End If
                    'ブックマークの場合
                    If objFileNode.ImageKey = mstrHTMLIcon Then
                        'HTMLファイルならば登録しない
                    Else
                        '親ノードが存在するかを確認する
                        objFolderNode = objFileNode.Parent
                        If objFolderNode Is Nothing Then
                            objRootNode = FavTree.Nodes.Add(objFileNode.Name, objFileNode.Text, objFileNode.ImageKey)
                            SetNodeColor(FavTree, objRootNode)
                        Else
                            objRootNode = objFolderNode.Nodes.Add(objFileNode.Name, objFileNode.Text, objFileNode.ImageKey)
                            SetNodeColor(FavTree, objRootNode)
                        End If
                    End If
                Next
                '選択中のノード設定
                FavTree.SelectedNode = FavTree.Nodes(0)
                '一段階目のノードの場合、ノードを展開する
                FavTree.Nodes(0).Expand()
            Case 3
                'サブメニュー
                Select Case EnvValue.FavSubType
                    Case 0
                        'ディレクトリ選択
                        pstrFavPath = EnvValue.FavFilePath
                        objRootNode = FavTree.Nodes.Add("FavRoot", "お気に入り", mstrCloseIcon, mstrOpenIcon)
                        SetNodeColor(FavTree, objRootNode)
                        objFolderNode = objRootNode.Nodes.Add("(なし)")
                        SetNodeColor(FavTree, objFolderNode)

                        '選択中のノード設定
                        FavTree.SelectedNode = FavTree.Nodes(0)

                        '一段階目のノードの場合、ノードを展開する
                        FavTree.Nodes(0).Expand()
                    ' Subtypes 1 and 2 repeat the copy from FavType cases 1 and 2.
                    Case 1
                        'ブックマーク
                        FavTree.Nodes.Clear()
                        For lngCnt As Integer = 0 To pfrmFavEditWin.FavTree.Nodes.Count - 1
                            'ノード取得
                            objFileNode = pfrmFavEditWin.FavTree.Nodes(lngCnt)
                            If objFileNode Is Nothing Then
                                'データがないならば終了
                                Exit For
                            End If
                            'ブックマークの場合
                            If objFileNode.ImageKey = mstrHTMLIcon Then
                                'HTMLファイルならば登録しない
                            Else
                                '親ノードが存在するかを確認する
                                objFolderNode = objFileNode.Parent
                                If objFolderNode Is Nothing Then
                                    objRootNode = FavTree.Nodes.Add(objFileNode.Name, objFileNode.Text, objFileNode.ImageKey)
                                    SetNodeColor(FavTree, objRootNode)
                                Else
                                    objRootNode = objFolderNode.Nodes.Add(objFileNode.Name, objFileNode.Text, objFileNode.ImageKey)
                                    SetNodeColor(FavTree, objRootNode)
                                End If
                            End If
                        Next
                        '選択中のノード設定
                        FavTree.SelectedNode = FavTree.Nodes(0)
                        '一段階目のノードの場合、ノードを展開する
                        FavTree.Nodes(0).Expand()
                    Case 2
                        'HTMLファイル
                        'お気に入りメニューのツリー表示はブックマークと同一、
                        'メニュー項目がクリックされた際の処理が異なります
                        FavTree.Nodes.Clear()
                        For lngCnt As Integer = 0 To pfrmFavEditWin.FavTree.Nodes.Count - 1
                            'ノード取得
                            objFileNode = pfrmFavEditWin.FavTree.Nodes(lngCnt)
                            If objFileNode Is Nothing Then
                                'データがないならば終了
                                Exit For
                            End If
                            'ブックマークの場合
                            If objFileNode.ImageKey = mstrHTMLIcon Then
                                'HTMLファイルならば登録しない
                            Else
                                '親ノードが存在するかを確認する
                                objFolderNode = objFileNode.Parent
                                If objFolderNode Is Nothing Then
                                    objRootNode = FavTree.Nodes.Add(objFileNode.Name, objFileNode.Text, objFileNode.ImageKey)
                                    SetNodeColor(FavTree, objRootNode)
                                Else
                                    objRootNode = objFolderNode.Nodes.Add(objFileNode.Name, objFileNode.Text, objFileNode.ImageKey)
                                    SetNodeColor(FavTree, objRootNode)
                                End If
                            End If
                        Next
                        '選択中のノード設定
                        FavTree.SelectedNode = FavTree.Nodes(0)
                        '一段階目のノードの場合、ノードを展開する
                        FavTree.Nodes(0).Expand()
                End Select
        End Select


    End Sub
    ''' <summary>
    ''' Fills FAVImage in a fixed order: closed folder, open folder, HTML file, RSS. Load reads the
    ''' keys back by position 0 to 3, so the order here must not change.
    ''' </summary>
    Private Sub SetImage()

        Dim lngCnt As Integer = 0       '汎用カウンタ
        Dim objIcon As Icon = Nothing   'アイコンオブジェクト
        Dim strKey As String = ""       'アイコンキー
        Dim strFileName As String = ""  'ファイル名


        '閉フォルダアイコン追加
        objIcon = pclsSYS.GetIcon(pstrMyPath & "\", clsSystem.SHGFI.SHGFI_ICON Or clsSystem.SHGFI.SHGFI_SMALLICON)
        ' The folder icons come from the shell for the application's own folder. Each is keyed by
        ' its handle, so the two icons get different keys.
        strKey = "ICON:" & objIcon.Handle.ToString
        AddImage(FAVImage, strKey, objIcon)

        '開フォルダアイコン追加
        objIcon = pclsSYS.GetIcon(pstrMyPath & "\", clsSystem.SHGFI.SHGFI_ICON Or clsSystem.SHGFI.SHGFI_SMALLICON Or clsSystem.SHGFI.SHGFI_OPENICON)
        strKey = "ICON:" & objIcon.Handle.ToString
        AddImage(FAVImage, strKey, objIcon)

        'htmlファイルアイコン追加
        strFileName = pstrTempDir & "\temp.html"
        ' A throwaway file with an .html extension is written, so that the shell can return the
        ' icon registered for that file type.
        pclsFS.TextFileWrite(strFileName, "<html>tempfile</html>", False, clsFileSystem.FILEENCODETYPE.SHIFTJIS)
        ' This waits up to 100 rounds of 100 ms, about 10 seconds, pumping messages, until the
        ' file exists. If it never appears, GetIcon is still called.
        For lngCnt = 0 To 99
            Application.DoEvents()
            Sleep(100)
            If pclsFS.CheckFile(strFileName) Then
                Exit For
            End If
        Next
        objIcon = pclsSYS.GetIcon(strFileName, clsSystem.SHGFI.SHGFI_ICON Or clsSystem.SHGFI.SHGFI_SMALLICON)
        ' This fixed key is the value that node ImageKeys are compared against to spot HTML files.
        strKey = "ICON:HTML"
        AddImage(FAVImage, strKey, objIcon)

        'RSSファイルアイコン追加
        strKey = "ICON:RSS"
        ' The RSS icon comes from the application's resources rather than from the shell.
        AddImage(FAVImage, strKey, My.Resources.ico101.ToBitmap)

    End Sub

    ''' <summary>
    ''' Cancel reports code 0 and an empty path. The HM restore still happens in FormClosing.
    ''' </summary>
    Private Sub CancelKey_Click(sender As Object, e As EventArgs) Handles CancelKey.Click

        pintFMWKeyCode = 0
        pstrFMWSelectPath = ""
        Me.Close()

    End Sub

    ''' <summary>
    ''' In the modes that read folders from disk, collapsing drops the loaded children and puts the
    ''' placeholder back, so the next expand reads the folder again. If the placeholder is already
    ''' the first child, nothing is reset. The copied trees of the other modes stay as they are.
    ''' </summary>
    Private Sub FavTree_AfterCollapse(sender As Object, e As TreeViewEventArgs) Handles FavTree.AfterCollapse

        Dim objNode As TreeNode = Nothing   'ノードオブジェクト

        Select Case EnvValue.FavType
            Case 0
                'なし
                If e.Node.FirstNode.Text = "(なし)" Then
                Else
                    ' Removing FirstNode until the count reaches zero clears the direct children
                    ' one at a time.
                    Do While 0 <> e.Node.GetNodeCount(False)
                        e.Node.FirstNode.Remove()
                    Loop
                    objNode = e.Node.Nodes.Add("(なし)")
                    SetNodeColor(FavTree, objNode)
                End If
            Case 1
                'ブックマーク
            Case 2
                'HTMLファイル
            Case 3
                'サブメニュー
                Select Case EnvValue.FavSubType
                    Case 0
                        'パス指定
                        If e.Node.FirstNode.Text = "(なし)" Then
                        Else
                            Do While 0 <> e.Node.GetNodeCount(False)
                                e.Node.FirstNode.Remove()
                            Loop
                            objNode = e.Node.Nodes.Add("(なし)")
                            SetNodeColor(FavTree, objNode)
                        End If
                    Case 1
                        'ブックマーク
                    Case 2
                        'HTMLファイル
                End Select
        End Select


    End Sub

    ''' <summary>
    ''' Expanding removes the placeholder first and then has ReadFavItem fill the node. In the
    ''' submenu branch FavType is passed as it stands, so it is 3 there.
    ''' </summary>
    Private Sub FavTree_AfterExpand(sender As Object, e As TreeViewEventArgs) Handles FavTree.AfterExpand

        Select Case EnvValue.FavType
            Case 0
                'なし
                '一覧を再表示
                e.Node.FirstNode.Remove()
                ReadFavItem(FavTree, e.Node, EnvValue.FavType, 1)
                'データがなければ、ノードを閉じる
                If 0 = e.Node.GetNodeCount(False) Then
                    ' When the read found nothing, the node is collapsed, which runs
                    ' FavTree_AfterCollapse on it.
                    e.Node.Collapse()
                End If
            Case 1
                'ブックマーク
            Case 2
                'HTMLファイル
            Case 3
                'サブメニュー
                Select Case EnvValue.FavSubType
                    Case 0
                        'パス指定
                        '一覧を再表示
                        e.Node.FirstNode.Remove()
                        ReadFavItem(FavTree, e.Node, EnvValue.FavType, 1)
                        'データがなければ、ノードを閉じる
                        If 0 = e.Node.GetNodeCount(False) Then
                            e.Node.Collapse()
                        End If
                    Case 1
                        'ブックマーク
                    Case 2
                        'HTMLファイル
                End Select
        End Select


    End Sub

    ''' <summary>
    ''' There are two ways to accept a destination. Copied-tree modes compare node names and return
    ''' the destination node's Name. Disk modes fall through past the Select and check the file
    ''' system, then return a folder path.
    ''' </summary>
    Private Sub OkKey_Click(sender As Object, e As EventArgs) Handles OkKey.Click

        Dim objNode As TreeNode = Nothing   'ノードオブジェクト
        Dim lngType As Integer = 0          '選択したもの：0=フォルダ、1=ファイル
        Dim strPath As String = ""          'フォルダパス
        Dim strFPath As String = ""         '項目のファイル名（ディレクトリ移動時には、項目の名称と異なるため）
        Dim strSelectPath As String = ""    '選択したファイルの移動先フォルダパス
        Dim lngCnt As Integer = 0           '汎用カウンタ

        Select Case EnvValue.FavType
            Case 0
                'なし
            Case 1
                'ブックマーク
                objNode = pfrmFavEditWin.FavTree.SelectedNode
                ' This refuses the move when the destination is the folder that already holds the
                ' source. For example, a source under "FavRootF1" cannot be moved to "FavRootF1".
                If objNode.Parent.Name = FavTree.SelectedNode.Name Then
                    MsgBox("移動元と移動先のフォルダが同じです。", MsgBoxStyle.Critical, pstrMyName)
                    Exit Sub
                End If
                ' A folder's node name is its parent's name, "F" and its ID, so a destination whose
                ' name starts with the source's name and "F" lies inside it. For example,
                ' "FavRootF1F5" lies inside "FavRootF1", but "FavRootF11" does not. Picking the
                ' source folder itself is refused the same way.
                If FavTree.SelectedNode.Name = objNode.Name OrElse InStr(1, FavTree.SelectedNode.Name, objNode.Name & "F") = 1 Then
                    MsgBox("移動元フォルダ配下のフォルダへの移動はできません。", MsgBoxStyle.Critical, pstrMyName)
                    Exit Sub
                End If
                ' In this mode the result is the destination node's Name as it stands, not a
                ' file-system path, and no duplicate check is made on disk.
                strSelectPath = FavTree.SelectedNode.Name
                pintFMWKeyCode = 1
                pstrFMWSelectPath = strSelectPath
                Me.Close()
                Exit Sub
            Case 2
                'HTMLファイル
                objNode = pfrmFavEditWin.FavTree.SelectedNode
                If objNode.Parent.Name = FavTree.SelectedNode.Name Then
                    MsgBox("移動元と移動先のフォルダが同じです。", MsgBoxStyle.Critical, pstrMyName)
                    Exit Sub
                End If
                If FavTree.SelectedNode.Name = objNode.Name OrElse InStr(1, FavTree.SelectedNode.Name, objNode.Name & "F") = 1 Then
                    MsgBox("移動元フォルダ配下のフォルダへの移動はできません。", MsgBoxStyle.Critical, pstrMyName)
                    Exit Sub
                End If
                strSelectPath = FavTree.SelectedNode.Name
                pintFMWKeyCode = 1
                pstrFMWSelectPath = strSelectPath
                Me.Close()
                Exit Sub
            Case 3
                'サブメニュー
                Select Case EnvValue.FavSubType
                    ' Subtype 0 does nothing inside this Select, so it continues to the disk-based
                    ' checks below, the same as FavType 0.
                    Case 0
                        'パス指定
                    Case 1
                        'ブックマーク
                        objNode = pfrmFavEditWin.FavTree.SelectedNode
                        If objNode.Parent.Name = FavTree.SelectedNode.Name Then
                            MsgBox("移動元と移動先のフォルダが同じです。", MsgBoxStyle.Critical, pstrMyName)
                            Exit Sub
                        End If
                        If FavTree.SelectedNode.Name = objNode.Name OrElse InStr(1, FavTree.SelectedNode.Name, objNode.Name & "F") = 1 Then
                            MsgBox("移動元フォルダ配下のフォルダへの移動はできません。", MsgBoxStyle.Critical, pstrMyName)
                            Exit Sub
                        End If
                        strSelectPath = FavTree.SelectedNode.Name
                        pintFMWKeyCode = 1
                        pstrFMWSelectPath = strSelectPath
                        Me.Close()
                        Exit Sub
                    Case 2
                        'HTMLファイル
                        objNode = pfrmFavEditWin.FavTree.SelectedNode
                        If objNode.Parent.Name = FavTree.SelectedNode.Name Then
                            MsgBox("移動元と移動先のフォルダが同じです。", MsgBoxStyle.Critical, pstrMyName)
                            Exit Sub
                        End If
                        If FavTree.SelectedNode.Name = objNode.Name OrElse InStr(1, FavTree.SelectedNode.Name, objNode.Name & "F") = 1 Then
                            MsgBox("移動元フォルダ配下のフォルダへの移動はできません。", MsgBoxStyle.Critical, pstrMyName)
                            Exit Sub
                        End If
                        strSelectPath = FavTree.SelectedNode.Name
                        pintFMWKeyCode = 1
                        pstrFMWSelectPath = strSelectPath
                        Me.Close()
                        Exit Sub
                    ' Any other subtype, or any other FavType below, returns without setting a
                    ' result, and the dialog stays open.
                    Case Else
                        Exit Sub
                End Select
            Case Else
                Exit Sub
        End Select

        'リストの選択データを取得する
        objNode = pfrmFavEditWin.FavTree.SelectedNode
        ' A node showing the HTML icon is a file entry, and any other node is a folder.
        If objNode.ImageKey = mstrHTMLIcon Then
            lngType = 1
            strPath = objNode.Parent.Name
            'ファイルの場合は、ノードの名称とファイル名称が異なるので、ファイル名称を抽出する
            lngCnt = InStrRev(objNode.Name, "\")
            If lngCnt <> 0 Then
                strFPath = Mid(objNode.Name, lngCnt + 1)
            ElseIf InStrRev(LCase(objNode.Name), ".url") <> 0 Then
                strFPath = objNode.Text & ".url"
            ElseIf InStrRev(LCase(objNode.Name), ".lnk") <> 0 Then
                strFPath = objNode.Text & ".lnk"
            Else
                strFPath = objNode.Text
            End If
        Else
            ' For a folder, the node Name is its path and the Text is the folder name that is
            ' checked at the destination.
            lngType = 0
            strPath = objNode.Name
            strFPath = objNode.Text
        End If
        If strPath = "FavRoot" Then
            strPath = pstrFavPath
        End If

        'TreeViewから選択されているノード：移動先フォルダ格納用
        strSelectPath = FavTree.SelectedNode.Name
        ' The root's name "FavRoot" stands for the favorites folder, and any other destination
        ' name is used as the folder path.
        If strSelectPath = "FavRoot" Then
            strSelectPath = pstrFavPath
        End If

        '移動先に同名ファイルが存在する場合、処理を中断する
        Select Case lngType
            Case 0
                'フォルダ
                If pclsFS.CheckFolder(strSelectPath & "\" & strFPath) Then
                    MsgBox("既に同名のフォルダが存在します。", MsgBoxStyle.Critical, pstrMyName)
                    FavTree.Focus()
                    Exit Sub
                End If
            Case 1
                'ファイル
                If pclsFS.CheckFile(strSelectPath & "\" & strFPath) Then
                    MsgBox("既に同名のファイルが存在します。", MsgBoxStyle.Critical, pstrMyName)
                    FavTree.Focus()
                    Exit Sub
                End If
        End Select

        ' Success reports code 1 and the destination folder path.
        pintFMWKeyCode = 1
        pstrFMWSelectPath = strSelectPath
        Me.Close()

    End Sub

End Class
