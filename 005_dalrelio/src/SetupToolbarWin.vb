''' <summary>
''' Lets the user choose which toolbar buttons appear, and in what order, using two tree views:
''' BTree0 lists the buttons not yet placed and BTree1 lists the toolbar's current buttons. Load
''' reads a comma-separated list from registry value TBO2 and splits the known button keys between
''' the two trees. The Add, Delete, Up, Down and Reset handlers move nodes between the trees or
''' within them, then call the AfterSelect handlers to refresh which buttons are enabled. OK sets
''' mbolSaveFlg before closing, and FormClosing writes BTree1's order back to TBO2 only when that
''' flag is set, so Cancel or the window's close box discards every change.
''' </summary>
Public Class SetupToolbarWin

    '秀丸エディタのウィンドウ操作モードを保持
    Private mintHMWindowMode As Integer = 0

    '保存フラグ
    Private mbolSaveFlg As Boolean = False


    ''' <summary>
    ''' Runs in order: scale and owner setup, button captions and layout, filling both trees from
    ''' the registry, then help text and help handlers.
    ''' </summary>
    Private Sub SetupToolbarWin_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim strToolbarControls() As String = Nothing
        Dim strAllToolbarControls() As String = Nothing
        Dim intMaxCnt As Integer = 0

        Dim strBTReg As String = ""

        Dim i As Integer = 0
        Dim j As Integer = 0

        ' SIZEPARAM becomes ScaleLabel's actual width divided by its 60-pixel base width; for
        ' example, a width of 90 gives 1.5, and a width of exactly 60 leaves SIZEPARAM unchanged.
        If ScaleLabel.Width <> 60 Then
            pclsCONTROL.SIZEPARAM = ScaleLabel.Width / 60.0
        End If

        ' Follows the TopMost state of the window HM_HWnd so the dialog does not end up behind it.
        If pclsOF.IsTopMost(HM_HWnd) = True Then
            TopMost = True
        End If

        mintHMWindowMode = -1
        ' The value returned here is kept, and FormClosing reads it to decide whether to make the
        ' matching call with False.
        mintHMWindowMode = pclsHM.SetDialogShowMode(HM_HWnd, Handle, True)

        ' Publishes this dialog's handle in the shared pintTopWindowHwnd.
        pintTopWindowHwnd = Handle

        ' Both trees share one image list, so every node's ImageKey, such as TBIMG_HTTP_PREV, must
        ' name an image that SetToolbarImage loads.
        SetToolbarImage(TBListImage)
        BTree0.ImageList = TBListImage
        BTree1.ImageList = TBListImage

        Me.Text = "ツールバーの詳細"

        '--------------------------------
        'コントロールのサイズ・配置をする
        '--------------------------------
        With pclsCONTROL

            AddKey.Text = "追加(&A) ->"
            DeleteKey.Text = "<- 削除(&R)"
            CloseKey.Text = "キャンセル"
            ResetKey.Text = "リセット(&E)"
            HelpKey.Text = "ヘルプ(&H)"
            UpKey.Text = "上へ(&U)"
            DownKey.Text = "下へ(&D)"

            AddKey.Height = .BUTTONHEIGHT
            DeleteKey.Height = .BUTTONHEIGHT
            CloseKey.Height = .BUTTONHEIGHT
            ResetKey.Height = .BUTTONHEIGHT
            HelpKey.Height = .BUTTONHEIGHT
            UpKey.Height = .BUTTONHEIGHT
            DownKey.Height = .BUTTONHEIGHT
            OkKey.Height = .BUTTONHEIGHT

            Dim intButtonWidth As Integer = 0

            '最大長のボタンの文字を含むコントロールを取得(手動入力)
            intButtonWidth = .GetMaxButtonWidth(Me, Label3)

            ' A result of -1 from GetMaxButtonWidth falls back to the fixed BUTTONWIDTH, so all
            ' eight buttons always get one shared width.
            If intButtonWidth = -1 Then
                intButtonWidth = .BUTTONWIDTH
            End If

            AddKey.Width = intButtonWidth
            DeleteKey.Width = intButtonWidth
            CloseKey.Width = intButtonWidth
            ResetKey.Width = intButtonWidth
            HelpKey.Width = intButtonWidth
            UpKey.Width = intButtonWidth
            DownKey.Width = intButtonWidth
            OkKey.Width = intButtonWidth

            '------------
            '内部コントロール
            '------------
            .Move(Label1, .FORMMARGIN, .FORMMARGIN, -1, -1)
            .Move(BTree0, Label1.Left, Label1.Top + Label1.Height + .FORMMARGIN_H, 200, 180)
            ' AddKey's top is the tree's midpoint minus one button height and one margin, and
            ' DeleteKey sits one height and one margin below it, so DeleteKey starts at the
            ' midpoint; with Top 30, height 180, margin 5 and button height 23, AddKey.Top is 92
            ' and DeleteKey.Top is 120.
            .Move(AddKey, BTree0.Left + BTree0.Width + .FORMMARGIN_H, BTree0.Top + (BTree0.Height / 2) - (.FORMMARGIN_H + AddKey.Height), -1, -1)
            .Move(DeleteKey, AddKey.Left, AddKey.Top + AddKey.Height + .FORMMARGIN_H, -1, -1)
            .Move(Label2, DeleteKey.Left + DeleteKey.Width + .FORMMARGIN_H, Label1.Top, -1, -1)
            .Move(BTree1, Label2.Left, Label2.Top + Label2.Height + .FORMMARGIN_H, 200, 180)

            ' The OK, Cancel, Reset and Help column stacks down from the top of Label2, and Up and
            ' Down are placed against the bottom of the trees.
            .Move(OkKey, BTree1.Left + BTree1.Width + .FORMMARGIN_H, Label2.Top, -1, -1)
            .Move(CloseKey, OkKey.Left, OkKey.Top + OkKey.Height + .FORMMARGIN_H, -1, -1)
            .Move(ResetKey, CloseKey.Left, CloseKey.Top + CloseKey.Height + .FORMMARGIN_H, -1, -1)
            .Move(HelpKey, ResetKey.Left, ResetKey.Top + ResetKey.Height + .FORMMARGIN_H, -1, -1)

            .Move(DownKey, HelpKey.Left, BTree1.Top + BTree0.Height - DownKey.Height, -1, -1)
            .Move(UpKey, DownKey.Left, DownKey.Top - (UpKey.Height + .FORMMARGIN_H), -1, -1)

            '----------------
            'Formのサイズ設定
            '----------------
            Me.Width = CloseKey.Left + CloseKey.Width + .FORMMARGIN + (pclsSYS.GetFormBorderSize(clsSystem.GFBSM.WIDTH) * 2)
            ' Client extent plus the title bar and twice the border size converts the content size
            ' into the outer size that Width and Height expect.
            Me.Height = BTree1.Top + BTree1.Height + .FORMMARGIN + pclsSYS.GetFormTitleHeight() + (pclsSYS.GetFormBorderSize(clsSystem.GFBSM.HEIGHT) * 2)
        End With

        ' Enter runs OkKey, which saves, and Esc runs CloseKey, which closes without saving.
        AcceptButton = OkKey
        CancelButton = CloseKey

        '--------------------------------
        '登録からツールバーのボタン情報を取得する
        '--------------------------------
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        ' FormClosing reads and writes the same HKEY_CURRENT_USER subkey and value name.
        pclsREG.SubKey = "Software\Evdeza\DalreLio\WinSize"

        ' The full default list is passed as the fallback, so a fresh profile starts with every
        ' button on the toolbar in default order.
        pclsREG.GetValue("TBO2", _
                         "PREV,NEXT,ADDRESS,RELOAD,STOP,SRC,SEARCHBOX,FAV,HIST,RSS,SETUP,HELP", strBTReg)

        ' Example: a stored value of "PREV, ,FAV" splits into PREV, a single space that stands for
        ' a separator, and FAV; PREV and FAV are then blanked in the full list, and the other nine
        ' keys go to BTree0.
        strToolbarControls = Split(strBTReg, ",")
        strAllToolbarControls = Split("PREV,NEXT,ADDRESS,RELOAD,STOP,SRC,SEARCHBOX,FAV,HIST,RSS,SETUP,HELP", ",")

        intMaxCnt = UBound(strToolbarControls)

        ' Any key that appears in the stored list is blanked in the full list, so each key is
        ' placed in only one of the two trees.
        For i = 0 To intMaxCnt
            For j = 0 To UBound(strAllToolbarControls)
                If strToolbarControls(i) = strAllToolbarControls(j) Then
                    '同じものが存在するので、配列(j)を""で初期化する
                    strAllToolbarControls(j) = ""
                    Exit For
                End If
            Next
        Next

        '--------------------------------
        '全てのボタン配列にあるが、
        'ツールバーのボタンにないものを登録する
        '--------------------------------
        For i = 0 To UBound(strAllToolbarControls)
            '空白なら登録しない
            If strAllToolbarControls(i) <> "" Then
                '対象のメニューが設定されているかを取得
                Select Case strAllToolbarControls(i)
                    Case "PREV"
                        BTree0.Nodes.Add("PREV", "戻る (Alt+←)", "TBIMG_HTTP_PREV", "TBIMG_HTTP_PREV")
                    Case "NEXT"
                        BTree0.Nodes.Add("NEXT", "進む (Alt+→)", "TBIMG_HTTP_NEXT", "TBIMG_HTTP_NEXT")
                    Case "STOP"
                        BTree0.Nodes.Add("STOP", "中止 (Esc)", "TBIMG_HTTP_STOP", "TBIMG_HTTP_STOP")
                    Case "RELOAD"
                        BTree0.Nodes.Add("RELOAD", "更新 (F5 or Ctrl+R)", "TBIMG_HTTP_RELOAD", "TBIMG_HTTP_RELOAD")
                    ' SRC gets a node only when pclsHM.Major is "8" through "11"; for any other
                    ' version it is left out of both trees, so a save made on OK drops it from
                    ' TBO2.
                    Case "SRC"
                        '秀丸8以降の場合
                        Select Case pclsHM.Major
                            Case "8", "9", "10", "11"
                                'ソース表示
                                BTree0.Nodes.Add("SRC", _
                                                        "このページのソースを開く (Ctrl+S)", "TBIMG_HTTP_SRC", "TBIMG_HTTP_SRC")
                        End Select
                    Case "FAV"
                        BTree0.Nodes.Add("FAV", "お気に入り (Ctrl+I)", "TBIMG_HTTP_FAV", "TBIMG_HTTP_FAV")
                    Case "HIST"
                        BTree0.Nodes.Add("HIST", "履歴 (Ctrl+H)", "TBIMG_HTTP_HIST", "TBIMG_HTTP_HIST")
                    Case "RSS"
                        BTree0.Nodes.Add("RSS", "RSSリーダ (Ctrl+J)", "TBIMG_HTTP_RSS", "TBIMG_HTTP_RSS")
                    Case "SETUP"
                        BTree0.Nodes.Add("SETUP", "詳細", "TBIMG_PUBLIC_SETUP", "TBIMG_PUBLIC_SETUP")
                    Case "HELP"
                        BTree0.Nodes.Add("HELP", "ヘルプ", "TBIMG_PUBLIC_HELP", "TBIMG_PUBLIC_HELP")
                    Case "ADDRESS"
                        BTree0.Nodes.Add("ADDRESS", _
                                                   "アドレスバー", "TBIMG_HTTP_BOX", "TBIMG_HTTP_BOX")
                    Case "SEARCHBOX"
                        BTree0.Nodes.Add("SEARCHBOX", _
                                                   "検索ボックス", "TBIMG_HTTP_BOX", "TBIMG_HTTP_BOX")
                    ' Separator keys get the loop index as a suffix so each one has its own Name,
                    ' and FormClosing turns any name beginning with SPACE back into a single
                    ' space.
                    Case " "
                        BTree0.Nodes.Add("SPACE" & i, "区切り")
                End Select
            End If
        Next

        '選択項目を設定
        If BTree0.Nodes.Count = 0 Then
            ' With nothing left to add, AddKey stays disabled until DeleteKey moves a node back
            ' into BTree0.
            AddKey.Enabled = False
        Else
            BTree0.SelectedNode = BTree0.Nodes(0)
            AddKey.Enabled = True
        End If

        'ツールバーのボタン一覧を設定する
        For i = 0 To UBound(strToolbarControls)
            ' Empty entries, such as those left by consecutive commas, are skipped, and unknown
            ' keys match no Case and are dropped.
            If strToolbarControls(i) <> "" Then
                Select Case strToolbarControls(i)
                    Case "PREV"
                        BTree1.Nodes.Add("PREV", "戻る (Alt+←)", "TBIMG_HTTP_PREV", "TBIMG_HTTP_PREV")
                    Case "NEXT"
                        BTree1.Nodes.Add("NEXT", "進む (Alt+→)", "TBIMG_HTTP_NEXT", "TBIMG_HTTP_NEXT")
                    Case "STOP"
                        BTree1.Nodes.Add("STOP", "中止 (Esc)", "TBIMG_HTTP_STOP", "TBIMG_HTTP_STOP")
                    Case "RELOAD"
                        BTree1.Nodes.Add("RELOAD", "更新 (F5 or Ctrl+R)", "TBIMG_HTTP_RELOAD", "TBIMG_HTTP_RELOAD")
                    Case "SRC"
                        '秀丸8以降の場合
                        Select Case pclsHM.Major
                            Case "8", "9", "10", "11"
                                'ソース表示
                                BTree1.Nodes.Add("SRC", _
                                                 "このページのソースを開く (Ctrl+S)", "TBIMG_HTTP_SRC", "TBIMG_HTTP_SRC")
                        End Select
                    Case "FAV"
                        BTree1.Nodes.Add("FAV", "お気に入り (Ctrl+I)", "TBIMG_HTTP_FAV", "TBIMG_HTTP_FAV")
                    Case "HIST"
                        BTree1.Nodes.Add("HIST", "履歴 (Ctrl+H)", "TBIMG_HTTP_HIST", "TBIMG_HTTP_HIST")
                    Case "RSS"
                        BTree1.Nodes.Add("RSS", "RSSリーダ (Ctrl+J)", "TBIMG_HTTP_RSS", "TBIMG_HTTP_RSS")
                    Case "SETUP"
                        BTree1.Nodes.Add("SETUP", "詳細", "TBIMG_PUBLIC_SETUP", "TBIMG_PUBLIC_SETUP")
                    Case "HELP"
                        BTree1.Nodes.Add("HELP", "ヘルプ", "TBIMG_PUBLIC_HELP", "TBIMG_PUBLIC_HELP")
                    Case "ADDRESS"
                        BTree1.Nodes.Add("ADDRESS", _
                                                   "アドレスバー", "TBIMG_HTTP_BOX", "TBIMG_HTTP_BOX")
                    Case "SEARCHBOX"
                        BTree1.Nodes.Add("SEARCHBOX", _
                                                   "検索ボックス", "TBIMG_HTTP_BOX", "TBIMG_HTTP_BOX")
                    ' The index comes from the stored list, so "PREV, ,FAV" produces the node name
                    ' SPACE1.
                    Case " "
                        BTree1.Nodes.Add("SPACE" & i, "区切り")
                End Select
            End If
        Next

        '選択項目を設定
        If BTree1.Nodes.Count = 0 Then
            ' With an empty toolbar list, nothing can be removed or reordered.
            DeleteKey.Enabled = False
            UpKey.Enabled = False
            DownKey.Enabled = False
        Else
            BTree1.SelectedNode = BTree1.Nodes(0)
            DeleteKey.Enabled = True

            ' The first node is selected and has no node above it, so Up starts disabled, and Down
            ' is enabled only when a second node exists.
            If BTree1.Nodes.Count > 1 Then
                UpKey.Enabled = False
                DownKey.Enabled = True
            End If
        End If

        '------------------
        'コントロールのヘルプをセット
        '------------------
        Dim strHelp As String = ""

        ' Help text is attached per control for the popup shown by Control_HelpRequested.
        With HelpCtl
            strHelp = "ツールバーに追加可能なボタンが表示されます。"
            .SetHelpString(BTree0, strHelp)
            strHelp = "利用可能なボタンで選択されているボタンがツールバーに追加されます。"
            .SetHelpString(AddKey, strHelp)
            strHelp = "ツールバーのボタンで選択されているボタンが、ツールバーから削除されます。" & vbCrLf
            strHelp = strHelp & "削除されたボタンは、利用可能なボタンの法に表示されます。" & vbCrLf
            strHelp = strHelp & "選択されているRSSフィードを削除します。"
            .SetHelpString(DeleteKey, strHelp)
            strHelp = "今現在のツールバーに設定されているボタンが表示されます。"
            .SetHelpString(BTree1, strHelp)
            strHelp = "ダイアログを閉じます。"
            .SetHelpString(CloseKey, strHelp)
            strHelp = "ツールバーの状態を初期の状態にリセットします。"
            .SetHelpString(ResetKey, strHelp)
            strHelp = "ヘルプを表示します。"
            .SetHelpString(HelpKey, strHelp)
            strHelp = "ツールバーのボタンで選択されているボタンを一つ上に移動します。"
            .SetHelpString(UpKey, strHelp)
            strHelp = "ツールバーのボタンで選択されているボタンを一つ下に移動します。"
            .SetHelpString(DownKey, strHelp)

            '各コントロールにコントロールヘルプイベント
            Dim subMultiCtl As Control = Nothing

            ' Turning off the built-in help for every control and adding this handler sends F1 and
            ' the help-button click to the popup instead.
            For Each subMultiCtl In pclsCONTROL.GetAllControls(Me)
                .SetShowHelp(subMultiCtl, False)
                AddHandler subMultiCtl.HelpRequested, AddressOf Control_HelpRequested
            Next
        End With
    End Sub

    ''' <summary>
    ''' Serves every control on the form; sender decides which help string appears.
    ''' </summary>
    Private Sub Control_HelpRequested(sender As Object, hlpevent As HelpEventArgs)

        'ヘルプ表示
        pclsCONTROL.ShowPopupHelp(HelpCtl, sender)

        'ヘルプを表示したことを伝える(F1+CTRLヘルプが出ないように)
        hlpevent.Handled = True
    End Sub

    Private Sub SetupToolbarWin_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Clears the shared reference to this dialog once it has closed.
        pfrmSetupToolbarWin = Nothing
    End Sub

    Private Sub SetupToolbarWin_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only an OK click sets this flag; any other way of closing leaves it False, so nothing is
        ' written.
        If mbolSaveFlg = True Then

            Dim zeroFav As System.Windows.Forms.TreeNode = Nothing
            Dim tmpFav As System.Windows.Forms.TreeNode = Nothing

            Dim strGetUrl As String = ""

            '最初を取得する
            zeroFav = BTree1.Nodes(0)

            ' Walks PrevNode from the first node to make sure the walk starts at the head of the
            ' list.
            Do
                tmpFav = Nothing
                tmpFav = zeroFav.PrevNode

                If tmpFav Is Nothing Then
                    Exit Do
                Else
                    '-----------------------------
                    'マスター化
                    '-----------------------------
                    zeroFav = tmpFav
                End If
            Loop

            ' Follows NextNode to the end and appends each node's Name plus a comma; separators
            ' become a single space, so the nodes PREV, SPACE1, FAV build "PREV, ,FAV,".
            Do
                tmpFav = zeroFav

                If tmpFav Is Nothing Then
                    Exit Do
                Else
                    '-----------------------------
                    'ボタンを文字列とする
                    '-----------------------------
                    strGetUrl = strGetUrl & If(tmpFav.Name.StartsWith("SPACE"), " ", tmpFav.Name) & ","

                    '-----------------------------
                    'インスタンス解放
                    '-----------------------------
                    zeroFav = Nothing

                    '-----------------------------
                    'マスター化
                    '-----------------------------
                    zeroFav = tmpFav.NextNode
                End If
            Loop

            ' Drops the trailing comma, so "PREV, ,FAV," is stored as "PREV, ,FAV".
            If "," = Microsoft.VisualBasic.Right(strGetUrl, 1) Then
                strGetUrl = Mid(strGetUrl, 1, Len(strGetUrl) - 1)
            End If

            '変更後のバーの設定を保存
            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            pclsREG.SubKey = "Software\Evdeza\DalreLio\WinSize"

            '初期値とツールバーに設定されている項目文字列と同じなら、登録を削除する
            If strGetUrl = "PREV,NEXT,ADDRESS,RELOAD,STOP,SRC,SEARCHBOX,FAV,HIST,RSS,SETUP,HELP" Then
                ' When the order matches the default exactly, the value is deleted rather than
                ' stored, and the next Load falls back to the default list.
                pclsREG.DeleteKey("TBO2")
            Else
                pclsREG.SetValue("TBO2", strGetUrl)
            End If
        End If

        ' The show mode is passed back, on OK and Cancel alike, only when the call in Load
        ' returned 1.
        If mintHMWindowMode = 1 Then
            pclsHM.SetDialogShowMode(HM_HWnd, Handle, False)
        End If
    End Sub

    ''' <summary>
    ''' The node-count test runs last, so it decides the final AddKey state: AddKey is enabled
    ''' whenever BTree0 has any node, even when e.Node is Nothing.
    ''' </summary>
    Private Sub BTree0_AfterSelect(sender As Object, _
        e As TreeViewEventArgs) Handles BTree0.AfterSelect
        If e.Node Is Nothing Then
            AddKey.Enabled = False
        Else
            AddKey.Enabled = True
        End If

        If BTree0.Nodes.Count = 0 Then
            AddKey.Enabled = False
        Else
            AddKey.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Sets Delete, Up and Down from the given node's position in BTree1; other handlers call it
    ''' directly after they move or rebuild nodes.
    ''' </summary>
    Private Sub BTree1_AfterSelect(sender As Object, _
       e As TreeViewEventArgs) Handles BTree1.AfterSelect

        Dim tmpFav As System.Windows.Forms.TreeNode = Nothing
        Dim tmpPrevFav As System.Windows.Forms.TreeNode = Nothing
        Dim tmpNextFav As System.Windows.Forms.TreeNode = Nothing

        tmpFav = e.Node

        If tmpFav Is Nothing Then
            DeleteKey.Enabled = False
            UpKey.Enabled = False
            DownKey.Enabled = False
        Else
            DeleteKey.Enabled = True
            tmpPrevFav = tmpFav.PrevNode
            tmpNextFav = tmpFav.NextNode

            If tmpPrevFav Is Nothing Then
                UpKey.Enabled = False
            Else
                UpKey.Enabled = True
            End If

            If tmpNextFav Is Nothing Then
                DownKey.Enabled = False
            Else
                DownKey.Enabled = True
            End If

            ' Removing the last remaining button is blocked here, and DeleteKey_Click checks the
            ' same rule again.
            If BTree1.Nodes.Count = 1 Then
                DeleteKey.Enabled = False
            End If
        End If
    End Sub


    ''' <summary>
    ''' Moves the selected available button to the end of the toolbar list, then selects a neighbour
    ''' in BTree0 so repeated clicks keep adding.
    ''' </summary>
    Private Sub AddKey_Click(sender As Object, e As EventArgs) Handles AddKey.Click

        Dim tmpFav As System.Windows.Forms.TreeNode = Nothing
        Dim tmpPrevFav As System.Windows.Forms.TreeNode = Nothing
        Dim tmpNextFav As System.Windows.Forms.TreeNode = Nothing

        Dim insFav As System.Windows.Forms.TreeNode = Nothing

        tmpFav = BTree0.SelectedNode

        If tmpFav Is Nothing = False Then
            ' The neighbours are read before RemoveAt, because they can no longer be reached from
            ' a removed node.
            tmpPrevFav = tmpFav.PrevNode
            tmpNextFav = tmpFav.NextNode

            ' The copy keeps Name, Text and ImageKey, and ImageKey is used for both the normal and
            ' the selected image.
            insFav = BTree1.Nodes.Add(tmpFav.Name, tmpFav.Text, tmpFav.ImageKey, tmpFav.ImageKey)
            BTree0.Nodes.RemoveAt(tmpFav.Index)
            BTree1.SelectedNode = insFav
            ' Called directly with the new node so Delete, Up and Down match the node's place at
            ' the end of the list.
            BTree1_AfterSelect(BTree1, New TreeViewEventArgs(insFav))

            tmpFav = Nothing

            ' Prefers the node above the removed one, then the one below; if neither exists,
            ' tmpFav stays Nothing and the count check then disables AddKey.
            If tmpPrevFav IsNot Nothing Then
                BTree0.SelectedNode = tmpPrevFav
                tmpFav = tmpPrevFav
            ElseIf tmpNextFav Is Nothing = False Then
                BTree0.SelectedNode = tmpNextFav
                tmpFav = tmpNextFav
            End If

            BTree0_AfterSelect(BTree0, New TreeViewEventArgs(tmpFav))

            BTree0.Focus()
        End If
    End Sub

    ''' <summary>
    ''' The reverse of AddKey_Click: the selected toolbar button is appended to the end of BTree0,
    ''' so BTree0 does not keep the default order.
    ''' </summary>
    Private Sub DeleteKey_Click(sender As Object, e As EventArgs) Handles DeleteKey.Click

        Dim tmpFav As System.Windows.Forms.TreeNode = Nothing
        Dim tmpPrevFav As System.Windows.Forms.TreeNode = Nothing
        Dim tmpNextFav As System.Windows.Forms.TreeNode = Nothing

        Dim insFav As System.Windows.Forms.TreeNode = Nothing

        tmpFav = BTree1.SelectedNode

        If tmpFav Is Nothing = False Then

            ' Keeps at least one button in BTree1.
            If BTree1.Nodes.Count = 1 Then Exit Sub

            tmpPrevFav = tmpFav.PrevNode
            tmpNextFav = tmpFav.NextNode

            ' Separator nodes move too, keeping their SPACE name, and can later be added back from
            ' BTree0.
            insFav = BTree0.Nodes.Add(tmpFav.Name, tmpFav.Text, tmpFav.ImageKey, tmpFav.ImageKey)
            BTree1.Nodes.RemoveAt(tmpFav.Index)

            BTree0.SelectedNode = insFav
            BTree0_AfterSelect(BTree0, New TreeViewEventArgs(insFav))

            tmpFav = Nothing

            ' Selects the previous neighbour in BTree1 if there is one, otherwise the next; the
            ' list cannot end up empty because a lone node is never deleted.
            If tmpPrevFav IsNot Nothing Then
                BTree1.SelectedNode = tmpPrevFav
                tmpFav = tmpPrevFav
            ElseIf tmpNextFav Is Nothing = False Then
                BTree1.SelectedNode = tmpNextFav
                tmpFav = tmpNextFav
            End If

            BTree1_AfterSelect(BTree1, New TreeViewEventArgs(tmpFav))

            BTree1.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Clearing the flag makes FormClosing skip the registry write.
    ''' </summary>
    Private Sub CloseKey_Click(sender As Object, e As EventArgs) Handles CloseKey.Click
        'フラグをfalse
        mbolSaveFlg = False
        'ダイアログを閉じる
        Close()
    End Sub

    ''' <summary>
    ''' Rebuilds the default layout in the dialog only; nothing is written until OK.
    ''' </summary>
    Private Sub ResetKey_Click(sender As Object, e As EventArgs) Handles ResetKey.Click

        Dim strBTReg() As String = Nothing
        Dim i As Integer = 0

        ' Both trees are emptied, so after reset every button sits in BTree1 and BTree0 is empty.
        BTree0.Nodes.Clear()
        BTree1.Nodes.Clear()

        'レジストリのデフォルト値
        strBTReg = Split("PREV,NEXT,ADDRESS,RELOAD,STOP,SRC,SEARCHBOX,FAV,HIST,RSS,SETUP,HELP", ",")

        With BTree1
            ' Uses the same key-to-node mapping as Load, including the version check for SRC.
            For i = 0 To UBound(strBTReg)
                Select Case strBTReg(i)
                    Case "PREV"
                        .Nodes.Add("PREV", "戻る (Alt+←)", "TBIMG_HTTP_PREV", "TBIMG_HTTP_PREV")
                    Case "NEXT"
                        .Nodes.Add("NEXT", "進む (Alt+→)", "TBIMG_HTTP_NEXT", "TBIMG_HTTP_NEXT")
                    Case "STOP"
                        .Nodes.Add("STOP", "中止 (Esc)", "TBIMG_HTTP_STOP", "TBIMG_HTTP_STOP")
                    Case "RELOAD"
                        .Nodes.Add("RELOAD", "更新 (F5 or Ctrl+R)", "TBIMG_HTTP_RELOAD", "TBIMG_HTTP_RELOAD")
                    Case "SRC"
                        '秀丸8以降の場合
                        Select Case pclsHM.Major
                            Case "8", "9", "10", "11"
                                'ソース表示
                                .Nodes.Add("SRC", _
                                                        "このページのソースを開く (Ctrl+S)", "TBIMG_HTTP_SRC", "TBIMG_HTTP_SRC")
                        End Select
                    Case "FAV"
                        .Nodes.Add("FAV", "お気に入り (Ctrl+I)", "TBIMG_HTTP_FAV", "TBIMG_HTTP_FAV")
                    Case "HIST"
                        .Nodes.Add("HIST", "履歴 (Ctrl+H)", "TBIMG_HTTP_HIST", "TBIMG_HTTP_HIST")
                    Case "RSS"
                        .Nodes.Add("RSS", "RSSリーダ (Ctrl+J)", "TBIMG_HTTP_RSS", "TBIMG_HTTP_RSS")
                    Case "SETUP"
                        .Nodes.Add("SETUP", "詳細", "TBIMG_PUBLIC_SETUP", "TBIMG_PUBLIC_SETUP")
                    Case "HELP"
                        .Nodes.Add("HELP", "ヘルプ", "TBIMG_PUBLIC_HELP", "TBIMG_PUBLIC_HELP")
                    Case "ADDRESS"
                        .Nodes.Add("ADDRESS", _
                                                   "アドレスバー", "TBIMG_HTTP_BOX", "TBIMG_HTTP_BOX")
                    Case "SEARCHBOX"
                        .Nodes.Add("SEARCHBOX", _
                                                   "検索ボックス", "TBIMG_HTTP_BOX", "TBIMG_HTTP_BOX")
                    Case " "
                        .Nodes.Add("SPACE" & i, "空白")
                End Select
            Next
        End With

        'フォーカスは移動しないように、選択のみ移動
        BTree1.SelectedNode = BTree1.Nodes(0)
        ' Passing Nothing with an empty BTree0 leaves AddKey disabled.
        BTree0_AfterSelect(BTree0, New TreeViewEventArgs(Nothing))
        BTree0_AfterSelect(BTree1, New TreeViewEventArgs(BTree1.SelectedNode))

        BTree1.Focus()

    End Sub

    Private Sub HelpKey_Click(sender As Object, e As EventArgs) Handles HelpKey.Click
        ' Opens the SETUPTOOLBARWIN topic in the help file at pstrHTMLHelpPath, then moves focus
        ' back to the toolbar list.
        Help.ShowHelp(New Control(), pstrHTMLHelpPath, HelpNavigator.Topic, "/html/SETUPTOOLBARWIN.html")

        BTree1.Focus()

    End Sub

    ''' <summary>
    ''' Swaps the selected toolbar node with the one above it by removing it and inserting a copy;
    ''' the first node stays where it is.
    ''' </summary>
    Private Sub UpKey_Click(sender As Object, e As EventArgs) Handles UpKey.Click

        Dim tmpFav As System.Windows.Forms.TreeNode = Nothing
        Dim tmpPrevFav As System.Windows.Forms.TreeNode = Nothing
        Dim tmpNextFav As System.Windows.Forms.TreeNode = Nothing

        Dim strFavName As String = ""
        Dim strFavText As String = ""
        Dim strFavImageKey As String = ""

        tmpFav = BTree1.SelectedNode

        tmpPrevFav = tmpFav.PrevNode
        tmpNextFav = tmpFav.NextNode

        If tmpPrevFav Is Nothing Then
            '選択項目はフォーカスを移動しない
        Else
            strFavName = tmpFav.Name
            strFavText = tmpFav.Text
            strFavImageKey = tmpFav.ImageKey

            ' Removing the selected node does not change the index of the node above it, so that
            ' index is still the right insert position.
            BTree1.Nodes.RemoveAt(tmpFav.Index)
            tmpFav = Nothing

            ' Example: with A, B, C and C selected, B has index 1; after removing C, inserting at
            ' 1 gives A, C, B.
            tmpFav = BTree1.Nodes.Insert(tmpPrevFav.Index, _
                                                strFavName, _
                                                strFavText, _
                                                strFavImageKey, strFavImageKey)
            BTree1.SelectedNode = tmpFav
            BTree1_AfterSelect(BTree1, New TreeViewEventArgs(tmpFav))
            BTree1.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Swaps the selected toolbar node with the one below it; the last node stays where it is.
    ''' </summary>
    Private Sub DownKey_Click(sender As Object, e As EventArgs) Handles DownKey.Click

        Dim tmpFav As System.Windows.Forms.TreeNode = Nothing
        Dim tmpPrevFav As System.Windows.Forms.TreeNode = Nothing
        Dim tmpNextFav As System.Windows.Forms.TreeNode = Nothing

        Dim strFavName As String = ""
        Dim strFavText As String = ""
        Dim strFavImageKey As String = ""

        Dim nextIndex As Integer = 0

        tmpFav = BTree1.SelectedNode

        tmpNextFav = tmpFav.NextNode

        If tmpNextFav Is Nothing Then
            '選択項目はフォーカスを移動しない
        Else
            ' The index is read before removal; removing the selected node moves its neighbour up
            ' one place, so inserting at the old index puts the copy just after it.
            nextIndex = tmpNextFav.Index
            strFavName = tmpFav.Name
            strFavText = tmpFav.Text
            strFavImageKey = tmpFav.ImageKey

            BTree1.Nodes.RemoveAt(tmpFav.Index)
            tmpFav = Nothing

            ' Example: with A, B, C and A selected, B has index 1; after removing A the list is B,
            ' C, and inserting at 1 gives B, A, C.
            tmpFav = BTree1.Nodes.Insert(nextIndex, _
                                                strFavName, _
                                                strFavText, _
                                                strFavImageKey, strFavImageKey)
            BTree1.SelectedNode = tmpFav
            BTree1_AfterSelect(BTree1, New TreeViewEventArgs(tmpFav))
            BTree1.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Setting the flag before Close lets FormClosing write the new order to the registry.
    ''' </summary>
    Private Sub OkKey_Click(sender As Object, e As EventArgs) Handles OkKey.Click

        mbolSaveFlg = True

        Me.Close()
    End Sub
End Class
