' Handles the side window's favourites, history and RSS commands: it reloads through the shared
' key handler, opens the add, edit and RSS dialogs, reloads one RSS feed, and deletes entries.
' Deletion works on the module-level parrstrFFBM line array. A block of lines is located by the
' selected node's Name, and the remaining lines are packed into a scratch array with their ID=
' lines renumbered. They are then copied back up to the EOF record and written to
' EnvValue.FavFilePath, after the old file is kept as .bak. History deletions instead remove
' registry keys under HKEY_CURRENT_USER along with the matching tree nodes, and ShowDialog and
' RSSReload return at once unless GetFormObject finds the FavWin form.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports TKFP.Strings

Module basSideWindowFunction
    ''================================================================================
    ''機能      : 再読込処理
    ''関数名    : ReloadKeyFunction
    ''戻り値    : なし
    ''================================================================================
    Public Sub ReloadKeyFunction()
        ' Forwards key code &H4C with the value 4 to MainKeyEvent on FavTree, so the reload runs
        ' through MainKeyEvent's handling for that key rather than through code of its own.
        Call MainKeyEvent(pfrmFavWin.FavTree, &H4C, 4)

    End Sub
    ''' <summary>
    ''' The favourites are a folder of .url files (HMNET, or AUTO with sub type 0): the 整理 window
    ''' deletes and moves its files and folders.
    ''' </summary>
    Public Function IsFolderType() As Boolean
        Return EnvValue.FavType = FAVTYPE.HMNET OrElse (EnvValue.FavType = FAVTYPE.AUTO AndAlso EnvValue.FavSubType = 0)
    End Function
    ''' <summary>
    ''' DeleteFavItem rewrites only the #FOLDER/#URL format: for an HTML bookmark file this says that
    ''' its entries can't be deleted, and returns False.
    ''' </summary>
    Public Function CanDeleteFavItem() As Boolean
        If EnvValue.FavType = FAVTYPE.IE OrElse (EnvValue.FavType = FAVTYPE.AUTO AndAlso EnvValue.FavSubType = clsRegistory.FAVSubType.IE) Then
            MsgBox("このブックマークファイルの項目は削除できません。", MsgBoxStyle.Information, pstrMyName)
            Return False
        End If
        Return True
    End Function
    ''================================================================================
    ''機能      : 削除処理
    ''関数名    : DeleteFavItem
    ''引数　　　: FavMode
    ''          : TreeCtl
    ''          : ParentNode
    ''================================================================================
    Public Function DeleteFavItem(ByVal FavMode As Integer, _
                                  ByVal TreeCtl As TreeView, _
                                  ByRef ParentNode As TreeNode) As Boolean
        ''========================================================================
        '' LOCAL VARIABLE
        ''========================================================================
        Const CNSTPROC_NAME As String = "DeleteFavItem"            '' SUBROUTINE NAME
        Dim typNode As System.Windows.Forms.TreeNode = Nothing
        Dim lngBUFFER As Integer
        ' Scratch copy of the file lines; kept lines are packed into it from index 0, so the
        ' rewritten list must fit in 10001 entries (indices 0 to 10000).
        Dim strID() As FFBM = New FFBM(10000) {}
        Dim strPARENTID As String = ""
        Dim strFOLDERIMAGE As String = ""
        Dim strDOCIMAGE As String = ""
        Dim strFOLDER As String = ""
        Dim lngSTARTLINE As Integer
        Dim lngENDLINE As Integer
        Dim lngNO As Integer
        Dim i As Integer
        Dim j As Integer
        Dim lngSTARTNO As Integer
        Dim strBUFFER As String = ""
        ''台帳カテゴリを選択してお気に入り更新時の処理
        DeleteFavItem = False
        ' FAV mode deletes. HIS mode with FavSubType 2 jumps back to the SEPALATOR label and runs
        ' the same deletion. Other sub types and RSS mode leave the file untouched.
        Select Case FavMode
            Case pintFavViewMode.FAV
SEPALATOR:
                typNode = TreeCtl.SelectedNode
                ' The parent's key is captured before the file is rewritten so that ParentNode can
                ' be resolved at the end; it stays empty for a root node.
                If (typNode.Parent Is Nothing) Then
                    strPARENTID = ""
                Else
                    strPARENTID = typNode.Parent.Name
                End If
                ' The ImageList keys at indices 0 to 2 are fetched; a node whose ImageKey equals
                ' the index-2 key takes the first branch, and every other node takes the second.
                strFOLDERIMAGE = TreeCtl.ImageList.Images.Keys(0)
                strDOCIMAGE = TreeCtl.ImageList.Images.Keys(1)
                strFOLDER = TreeCtl.ImageList.Images.Keys(2)
                If (typNode.ImageKey = strFOLDER) Then
                    ''フォルダの削除
                    lngBUFFER = MsgBox(typNode.Text & vbCrLf & _
                                       "を削除してよろしいですか？", vbOKCancel + vbAbortRetryIgnore + vbQuestion, pstrMyName)
                    ' vbOKCancel (1) plus vbAbortRetryIgnore (2) adds to 3, the Yes/No/Cancel
                    ' button set. Only Yes gets past this check, and leaving here returns False
                    ' with nothing changed.
                    Select Case lngBUFFER
                        Case vbCancel, vbNo
                            Exit Function
                    End Select
                    lngSTARTLINE = 0
                    For i = 0 To UBound(parrstrFFBM)
                        If (parrstrFFBM(i).SRC = "#URL") Then
                            lngSTARTNO = i
                        ElseIf (parrstrFFBM(i).SRC = "") Then
                            lngENDLINE = i
                            If (lngSTARTLINE = 1) Then
                                Exit For
                            End If
                        Else
                            If (parrstrFFBM(i).ID = typNode.Name) Then
                                lngSTARTLINE = 1
                            End If
                        End If
                    Next
                    ''バッファにコピー
                    j = 0
                    ' Copies every line outside lngSTARTNO..lngENDLINE into strID, closing the
                    ' gap. Lines whose SRC has "ID=" at characters 2 to 4 (a tab, then ID=) are
                    ' renumbered from 11 in file order, so three such lines left become ID=11, 12
                    ' and 13.
                    lngSTARTLINE = 0
                    lngNO = 11                                      ''ユニークなＩＤ用
                    For i = 0 To UBound(parrstrFFBM)
                        If (i >= lngSTARTNO And lngENDLINE >= i) Then
                        Else
                            strID(j) = parrstrFFBM(i)
                            If ("ID=" = Mid(strID(j).SRC, 2, 3)) Then
                                ''１行目アルベキ             
                                strID(j).SRC = vbTab & "ID=" & lngNO
                                lngNO = lngNO + 1
                            End If
                            j = j + 1
                        End If
                        ' The EOF record stops the copy and is also placed at strID(j), so the
                        ' copy-back and write loops below find their terminator.
                        If (parrstrFFBM(i).ID = "EOF") Then
                            strID(j) = parrstrFFBM(i)
                            Exit For
                        End If
                    Next i
                Else
                    ''ドキュメントの場合フォルダの中身を全削除
                    lngBUFFER = MsgBox(typNode.Text & vbCrLf & _
                                       "を削除するとフォルダ内にあるお気に入り情報、" & vbCrLf & _
                                       "全て削除されますがよろしいですか？", vbOKCancel + vbAbortRetryIgnore + vbQuestion, pstrMyName)
                    Select Case lngBUFFER
                        Case vbCancel, vbNo
                            Exit Function
                    End Select
                    ''範囲の確定
                    lngSTARTLINE = 0
                    For i = 0 To UBound(parrstrFFBM)
                        If (lngSTARTLINE = 0) Then
                            If (parrstrFFBM(i).SRC = "#FOLDER") Then
                                lngNO = i
                                Do
                                    If ("" = parrstrFFBM(i).SRC) Then
                                        If (parrstrFFBM(i).ID = typNode.Name & "_S") Then
                                            lngSTARTNO = lngNO
                                            lngSTARTLINE = 1
                                        End If
                                        Exit Do
                                    End If
                                    i = i + 1
                                Loop
                            End If
                        Else
                            If (parrstrFFBM(i).ID = typNode.Name & "_E") Then
                                i = i + 1
                                lngENDLINE = i
                                Exit For
                            End If
                        End If
                    Next
                    ''バッファにコピー
                    j = 0
                    ' Same compaction and ID renumbering as in the first branch, applied to the
                    ' folder's range.
                    lngSTARTLINE = 0
                    lngNO = 11                                      ''ユニークなＩＤ用
                    For i = 0 To UBound(parrstrFFBM)
                        If (i >= lngSTARTNO And lngENDLINE >= i) Then
                        Else
                            strID(j) = parrstrFFBM(i)
                            If ("ID=" = Mid(strID(j).SRC, 2, 3)) Then
                                ''１行目アルベキ             
                                strID(j).SRC = vbTab & "ID=" & lngNO
                                lngNO = lngNO + 1
                            End If
                            j = j + 1
                        End If
                        If (parrstrFFBM(i).ID = "EOF") Then
                            strID(j) = parrstrFFBM(i)
                            Exit For
                        End If
                    Next i
                End If
                ''再度コピー
                For lngNO = 0 To UBound(strID)
                    parrstrFFBM(lngNO) = strID(lngNO)
                    If (parrstrFFBM(lngNO).ID = "EOF") Then
                        Exit For
                    End If
                Next lngNO
                ''ファイルの再書き込み
                If (pclsFS.CheckFile(EnvValue.FavFilePath & ".bak") = True) Then
                    pclsFS.DeleteFile(EnvValue.FavFilePath & ".bak", clsFileSystem.FILEDELETEMODE.NoMessage)
                End If
                pclsFS.Rename(EnvValue.FavFilePath, EnvValue.FavFilePath & ".bak")
                strBUFFER = ""
                ' Each SRC up to, but not including, the EOF record is joined with CRLF, and the
                ' text is written as UTF-8.
                For lngNO = 0 To UBound(parrstrFFBM)
                    If (parrstrFFBM(lngNO).ID = "EOF") Then
                        Exit For
                    End If
                    strBUFFER = strBUFFER & parrstrFFBM(lngNO).SRC & vbCrLf
                Next
                pclsFS.TextFileWrite(EnvValue.FavFilePath, strBUFFER, False, clsFileSystem.FILEENCODETYPE.UTF8)
                ''親の変更は？
                If (strPARENTID = "") Then
                    ParentNode = Nothing
                Else
                    ParentNode = TreeCtl.Nodes(strPARENTID)
                End If
            Case pintFavViewMode.HIS
                Select Case EnvValue.FavSubType
                    Case 0
                    Case 1
                    Case 2
                        GoTo SEPALATOR
                End Select
            Case pintFavViewMode.RSS
                ''以降させない
        End Select

    End Function
    ''================================================================================
    ''機能      : ダイアログの表示処理
    ''関数名    : ShowDialog
    ''引数　　　: DialogName$
    ''          : ShowMode&
    ''          : OptMode&
    ''戻り値    : なし
    ''================================================================================
    Public Sub ShowDialog(ByVal DialogName As String, _
                          ByVal ShowMode As Integer, _
                          ByVal OptMode As Integer)
        Dim i As Integer
        Dim lngBUFFER As Integer
        Dim strURLDIR As String = ""
        Dim typTEMPNODE As System.Windows.Forms.TreeNode = Nothing
        Dim objFILLNODE As System.Windows.Forms.TreeNode = Nothing
        Dim objINNODE As System.Windows.Forms.TreeNode = Nothing
        ''ダイアログを表示する
        If (GetFormObject(0, "FavWin") Is Nothing) Then Exit Sub
        Select Case LCase(DialogName)
            Case "rssinfowin"
                strURLDIR = "ICON:HTML"
                ' For the RSS info dialog, FavTree's root nodes are mirrored into DTree, skipping
                ' nodes keyed "ICON:HTML"; the count is read before DTree is cleared.
                lngBUFFER = pfrmFavWin.FavTree.Nodes.Count
                pfrmFavWin.DTree.Nodes.Clear()
                For i = 0 To lngBUFFER - 1
                    typTEMPNODE = Nothing
                    typTEMPNODE = pfrmFavWin.FavTree.Nodes.Item(i)
                    If (typTEMPNODE Is Nothing) Then Exit For
                    If (typTEMPNODE.ImageKey <> strURLDIR) Then
                        objFILLNODE = Nothing
                        objFILLNODE = typTEMPNODE.Parent
                        ' A node with no parent goes to DTree's root; otherwise its copy is added
                        ' under the source node's own parent, and each new node is coloured by
                        ' SetNodeColor.
                        If (objFILLNODE Is Nothing) Then ''親を持たない場合
                            objINNODE = pfrmFavWin.DTree.Nodes.Add(typTEMPNODE.Name, typTEMPNODE.Text, typTEMPNODE.ImageKey, typTEMPNODE.SelectedImageKey)
                            Call SetNodeColor(pfrmFavWin.DTree, objINNODE)
                        Else
                            objINNODE = objFILLNODE.Nodes.Add(typTEMPNODE.Name, typTEMPNODE.Text, typTEMPNODE.ImageKey, typTEMPNODE.SelectedImageKey)
                            Call SetNodeColor(pfrmFavWin.DTree, objINNODE)
                        End If
                    End If
                Next
                ' DTree replaces FavTree while the dialog is open. With vbModal, ShowDialog
                ' blocks, so FavTree returns only after the dialog closes; with vbModeless, Show
                ' returns at once and FavTree is restored immediately. Any other ShowMode shows
                ' nothing but still swaps the trees back.
                pfrmFavWin.DTree.Visible = True
                pfrmFavWin.FavTree.Visible = False
                ' Each call builds a new form and stores it in the module-level reference,
                ' replacing whatever instance was held there.
                pfrmRSSInfoWin = Nothing
                pfrmRSSInfoWin = New dalrelio.RSSInfoWin
                Select Case ShowMode
                    Case vbModeless
                        pfrmRSSInfoWin.Show()
                    Case vbModal
                        pfrmRSSInfoWin.ShowDialog()
                End Select
                pfrmFavWin.FavTree.Visible = True
                pfrmFavWin.DTree.Visible = False
                pfrmFavWin.FavTree.Focus()
            Case "faveditwin"
                pfrmFavEditWin = Nothing
                pfrmFavEditWin = New dalrelio.FavEditWin
                Select Case ShowMode
                    Case vbModeless
                        pfrmFavEditWin.Show()
                    Case vbModal
                        pfrmFavEditWin.ShowDialog()
                End Select
                ' Focus goes back to FavTree after each dialog, immediately when the dialog is
                ' modeless.
                pfrmFavWin.FavTree.Focus()
            Case "favaddwin"
                pfrmFavAddWin = Nothing
                pfrmFavAddWin = New dalrelio.FavAddWin
                Select Case ShowMode
                    Case vbModeless
                        pfrmFavAddWin.Show()
                    Case vbModal
                        pfrmFavAddWin.ShowDialog()
                End Select
                pfrmFavWin.FavTree.Focus()
            Case "rssaddwin"
                pfrmRSSAddWin = Nothing
                pfrmRSSAddWin = New dalrelio.RSSAddWin
                Select Case ShowMode
                    Case vbModeless
                        pfrmRSSAddWin.Show()
                    Case vbModal
                        pfrmRSSAddWin.ShowDialog()
                End Select
                pfrmFavWin.FavTree.Focus()
        End Select
    End Sub
    ''================================================================================
    ''機能      : RSS直接更新処理
    ''関数名    : RSSReload
    ''戻り値    : なし
    ''================================================================================
    Public Sub RSSReload()
        Dim typTEMPNODE As TreeNode = Nothing
        Dim strURL As String = ""
        Dim strFILE As String = ""
        ''メインウィンドウにタグジャンプ
        If (GetFormObject(0, "FavWin") Is Nothing) Then Exit Sub
        typTEMPNODE = pfrmFavWin.FavTree.SelectedNode
        ' Only a selected node keyed "ICON:RSS" is reloaded.
        If typTEMPNODE IsNot Nothing AndAlso typTEMPNODE.ImageKey = "ICON:RSS" Then
            ' The node's Name is mapped to a feed URL; an empty URL stops the reload.
            strURL = GetRSSURL(typTEMPNODE.Name)
            If (strURL <> "") Then
                ' pbolRSSLoad is set True here and is not cleared in this routine.
                pbolRSSLoad = True
                ' The registry value named by the URL under the RSS key holds the feed's temp file
                ' name. When it is absent, after a 2000 ms pause a name is built from the current
                ' time through UnixTime with an .hrt extension and stored.
                pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                pclsREG.SubKey = "Software\Evdeza\DalreLio\RSS"
                pclsREG.GetValue(strURL, "", strFILE)
                If (strFILE = "") Then
                    Call Sleep(2000)
                    strFILE = pclsOF.UnixTime(Now.ToString, clsOldFunction.UTM.DECODE) & ".hrt"
                    pclsREG.SetValue(strURL, strFILE)
                End If
                ' Any existing temp copy under that name is deleted before navigation starts.
                strFILE = pstrTempDir & "\" & strFILE
                If (pclsFS.CheckFile(strFILE) = True) Then
                    pclsFS.DeleteFile(strFILE, clsFileSystem.FILEDELETEMODE.NoMessage)
                End If
                ' Navigation goes through the toolbar: the URL is placed in the address bar, and
                ' key code &HD (Enter) is sent to MainKeyEvent for it.
                pfrmToolbarWin.AddressBar.Text = strURL
                pfrmToolbarWin.AddressBar.Focus()
                Call MainKeyEvent(pfrmToolbarWin.AddressBar, &HD, 0)
                ' The selected node is expanded afterwards only if it has direct children.
                If (pfrmFavWin.FavTree.SelectedNode.GetNodeCount(False) = 0) Then
                Else
                    pfrmFavWin.FavTree.SelectedNode.Expand()
                End If
            End If
        End If
    End Sub
    ''================================================================================
    ''機能      : 追加ボタンの実行
    ''関数名    : AddKeyFunction
    ''戻り値    : なし
    ''================================================================================
    Public Sub AddKeyFunction()
        Dim strID As String = ""
        Dim TEMPNode As TreeNode = Nothing
        Dim strFolderNodeImage As String = ""
        Dim strDocNodeImage As String = ""
        Dim strFolder As String = "ICON:HTML"
        Dim lngBUFFER As Integer
        ' FAV mode opens the add dialog, HIS mode deletes history entries, and RSS mode forwards
        ' key &H58 with 4 to MainKeyEvent.
        Select Case pintFavViewMode
            Case pintFavViewMode.FAV
                ''ポインタは一致しているか？
                ''最小構成のみチェック
                If (pstrFavPath <> "") Then
                    If (pstrTrueURL = "") Then
                        MsgBox("現在開いているページのURLを取得できませんでした。", vbCritical + vbOKOnly, pstrMyName)
                        Exit Sub
                    End If
                    Call ShowDialog("favaddwin", vbModal, 0)
                End If
            Case pintFavViewMode.HIS
                If (pfrmFavWin.FavTree.Nodes.Count = 0) Then Exit Sub
                TEMPNode = pfrmFavWin.FavTree.SelectedNode
                If (TEMPNode Is Nothing) Then Exit Sub
                ' Nodes keyed with FAVImage index 0 or 1 lose a whole history subkey, while nodes
                ' keyed "ICON:HTML" lose one key under their parent's subkey.
                strFolderNodeImage = pfrmFavWin.FAVImage.Images.Keys(0)
                strDocNodeImage = pfrmFavWin.FAVImage.Images.Keys(1)
                Select Case TEMPNode.ImageKey
                    Case strFolderNodeImage, strDocNodeImage
                        lngBUFFER = MsgBox(TEMPNode.Text & "分の履歴を全て削除してよろしいですか？", _
                                           vbQuestion + vbOKCancel + vbAbortRetryIgnore, _
                                           pstrMyName)
                        ' This is the same Yes/No/Cancel set as in DeleteFavItem; No or Cancel
                        ' skips the deletion but still refocuses the tree.
                        Select Case lngBUFFER
                            Case vbCancel, vbNo
                                GoTo FOCUSTREE
                        End Select
                        ' Dropping the first two characters of the node's Name gives the registry
                        ' subkey name; for example, "XY123" gives "123".
                        strID = Mid(TEMPNode.Name, 3)
                        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                        pclsREG.SubKey = "Software\Evdeza\DalreLio\HTTP\_History"
                        Call pclsREG.DeleteSubKey(strID)
                        ' The node is removed by its Index from FavTree's root collection.
                        Call pfrmFavWin.FavTree.Nodes.RemoveAt(TEMPNode.Index)
                    Case strFolder
                        lngBUFFER = MsgBox(TEMPNode.Text & "削除してよろしいですか？", _
                                           vbQuestion + vbOKCancel + vbAbortRetryIgnore, _
                                           pstrMyName)
                        Select Case lngBUFFER
                            Case vbCancel, vbNo
                                GoTo FOCUSTREE
                        End Select
                        strID = TEMPNode.Name
                        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                        ' The parent's Name, minus its first two characters, selects the history
                        ' subkey, and the node's full Name is the key deleted inside it; the node
                        ' is then removed from its parent's children.
                        pclsREG.SubKey = "Software\Evdeza\DalreLio\HTTP\_History\" & Mid(TEMPNode.Parent.Name, 3)
                        Call pclsREG.DeleteKey(strID)
                        Call TEMPNode.Parent.Nodes.RemoveAt(TEMPNode.Index)
                End Select
' Reached both after a deletion and when the user declines one.
FOCUSTREE:
                pfrmFavWin.FavTree.Focus()

            Case pintFavViewMode.RSS
                ' In RSS mode the command is passed on to MainKeyEvent as key code &H58 with 4 on
                ' FavTree.
                Call MainKeyEvent(pfrmFavWin.FavTree, &H58, 4)
        End Select
    End Sub
End Module
