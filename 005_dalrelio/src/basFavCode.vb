' Builds and drives the side window's tree for favorites, browsing history and RSS feeds, and
' records visited pages in a per-day history in the registry. SetFavWinViewMode fills the tree for
' the current pintFavViewMode by calling ReadFavItem, ReadHisItem or basRSSCode.ReadRSSItem.
' FavTree_EnterPress and FavTree_NodeClick turn an activated node into navigation by writing a URL
' into the toolbar's address bar and passing it an Enter key. Favorites come either from a folder
' of shortcut files, whose display order LoadFav and SaveFav keep in the registry, or from a
' bookmark file parsed line by line into parrstrFFBM, which GetFavURL later searches by node name.
' AddRireki updates the history store and, when the history view is open, the tree; ReadHisItem
' prunes and lists the same store.
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports Microsoft.VisualBasic.Compatibility

Module basFavCode
    ''' <summary>
    ''' Holds one record per line of the last bookmark file parsed by ReadFavItem, indexed by the
    ''' line's position in the file. It is cleared at the start of each parse, and the slot after
    ''' the last line gets the ID "EOF". Valid indexes run from 0 to 10000.
    ''' </summary>
    Public parrstrFFBM(10000) As FFBM
    Public parrstrFFBM2(10000) As FFBM
    ''' <summary>
    ''' FavTree_NodeClick sets this to True, together with pbolRSSLoad, just before it submits an
    ''' RSS feed URL from the tree; nothing in this module sets it back.
    ''' </summary>
    Public pbolFavToLoad As Boolean = False
    ''' <summary>
    ''' Gives the direction for ConvFavTitleForFF: ENCODE replaces characters with HTML entities,
    ''' and DECODE turns entities back into characters.
    ''' </summary>
    Enum CFTFFFM
        ENCODE = 0
        DECODE = 1
    End Enum
    ''' <summary>
    ''' Holds one bookmark-file line. SRC keeps the raw line. Folder and bookmark lines also get ID
    ''' (the tree node name), Parent (the joined folder IDs of the enclosing list, empty at the top)
    ''' and Title, and bookmarks also get URL. List start and end lines get an ID ending in "_S" or
    ''' "_E".
    ''' </summary>
    Structure FFBM
        Dim ID As String
        Dim Parent As String
        Dim Title As String
        Dim URL As String
        Dim SRC As String
    End Structure
    ''' <summary>
    ''' Acts on a node activated with Enter in the side tree, choosing by the node's ImageKey
    ''' compared with the image list's first four keys. Folder nodes toggle between expanded and
    ''' collapsed. URL nodes navigate by writing the address into the toolbar's address bar and
    ''' passing an Enter key to MainCode.MainKeyEvent. How the address is obtained from the node
    ''' depends on pintFavViewMode.
    ''' </summary>
    Public Sub FavTree_EnterPress(ByVal SelectNode As TreeNode)
        Dim SelectNode2 As TreeNode = Nothing
        Dim strNowImageKeyFav As String = ""
        Dim strNowImageKeyIE As String = ""
        Dim strNowImageKeyURL As String = ""
        Dim strNowImageKeyDIR As String = ""
        Dim strTargetURL As String = ""
        If SelectNode Is Nothing Then Exit Sub
        ' The tree is read through pfrmFavWin, so nothing happens unless the FavWin MDI child is
        ' currently found.
        If MainCode.GetFormObject(FORM_TYPE.MDICHILD, "FavWin") Is Nothing Then Exit Sub
        With pfrmFavWin
            ' In the favorites and history views keys 0 and 1 both count as folders, key 2 is a
            ' URL leaf, and in the RSS view key 3 is a folder.
            strNowImageKeyFav = .FavTree.ImageList.Images.Keys(0)
            strNowImageKeyIE = .FavTree.ImageList.Images.Keys(1)
            strNowImageKeyURL = .FavTree.ImageList.Images.Keys(2)
            strNowImageKeyDIR = .FavTree.ImageList.Images.Keys(3)
            Select Case pintFavViewMode
                Case FVM.FAV
                    '--- お気に入りが選択された時の動き
                    SelectNode2 = SelectNode
                    Select Case SelectNode2.ImageKey
                        Case strNowImageKeyFav, strNowImageKeyIE ' フォルダの時
                            If SelectNode2.IsExpanded Then
                                SelectNode2.Collapse()
                            Else
                                SelectNode2.Expand()
                            End If
                        Case strNowImageKeyURL
                            ' Only FavType values 0 through 3 navigate; with any other value,
                            ' Enter on a URL node has no effect.
                            Select Case EnvValue.FavType
                                Case 0 To 3
                                    If SelectNode2.Name = "" Then Exit Sub
                                    ' BreakHttpLoadFile and a DoEvents pass both run before the
                                    ' address bar text changes, so pending window messages are
                                    ' handled before the new navigation starts.
                                    BreakHttpLoadFile()
                                    Application.DoEvents()
                                    ' In the favorites view the node name is a file path or, for
                                    ' bookmark files, a generated record ID, so GetFavURL is
                                    ' needed to turn it into the address.
                                    strTargetURL = GetFavURL(SelectNode2.Name)
                                    pfrmToolbarWin.AddressBar.Text = strTargetURL
                                    MainCode.MainKeyEvent(pfrmToolbarWin.AddressBar, Keys.Enter, 0)
                            End Select
                    End Select
                Case FVM.HIS
                    '--- 履歴が選択された時の動き
                    SelectNode2 = SelectNode
                    Select Case SelectNode2.ImageKey
                        Case strNowImageKeyFav, strNowImageKeyIE ' フォルダの時
                            If SelectNode2.IsExpanded Then
                                SelectNode2.Collapse()
                            Else
                                SelectNode2.Expand()
                            End If
                        Case strNowImageKeyURL
                            Select Case EnvValue.FavType
                                Case 0 To 3
                                    If SelectNode2.Name = "" Then Exit Sub
                                    BreakHttpLoadFile()
                                    Application.DoEvents()
                                    ' History leaves are named with the URL itself (the registry
                                    ' value name ReadHisItem lists), so the name is submitted
                                    ' directly without a lookup.
                                    strTargetURL = SelectNode2.Name
                                    pfrmToolbarWin.AddressBar.Text = strTargetURL
                                    MainCode.MainKeyEvent(pfrmToolbarWin.AddressBar, Keys.Enter, 0)
                            End Select
                    End Select
                Case FVM.RSS
                    '--- RSSリストが選択された時の動き
                    SelectNode2 = SelectNode
                    Select Case SelectNode2.ImageKey
                        ' In the RSS view only key 3 counts as a folder; nodes with keys 0 and 1
                        ' get no action.
                        Case strNowImageKeyDIR 'フォルダの時
                            If SelectNode2.IsExpanded Then
                                SelectNode2.Collapse()
                            Else
                                SelectNode2.Expand()
                            End If
                        Case strNowImageKeyURL
                            Select Case EnvValue.FavType
                                Case 0 To 3
                                    ' RSS leaves also carry the URL as their name. Unlike the
                                    ' other views there is no BreakHttpLoadFile call, an address
                                    ' already in the address bar is not submitted again, and focus
                                    ' goes back to the tree afterwards.
                                    If SelectNode2.Name = "" Then Exit Sub
                                    Application.DoEvents()
                                    strTargetURL = SelectNode2.Name
                                    If strTargetURL = pfrmToolbarWin.AddressBar.Text Then Exit Sub
                                    pfrmToolbarWin.AddressBar.Text = strTargetURL
                                    MainCode.MainKeyEvent(pfrmToolbarWin.AddressBar, Keys.Enter, 0)
                                    .FavTree.Focus()
                            End Select
                    End Select
            End Select
        End With
    End Sub
    ''' <summary>
    ''' Handles a click in the side tree and returns the address it submitted, or an empty string.
    ''' In the favorites view it stores the selected node's path, and whether that node is expanded,
    ''' in the Config registry key. In the RSS view, a click with any button but the right one on a
    ''' feed folder loads that feed when EnvValue.RSSReadOpt is False.
    ''' </summary>
    Public Function FavTree_NodeClick(ByVal ClickNode As TreeNode) As String
        Dim SelectNode2 As TreeNode = Nothing
        Dim boExpanded As Boolean = False
        Dim strFavFile As String = ""
        Dim strNowImageKeyDIR As String = ""
        Dim strTargetURL As String = ""
        If ClickNode Is Nothing Then Return ""
        If GetFormObject(FORM_TYPE.MDICHILD, "FavWin") Is Nothing Then Return ""
        With pfrmFavWin
            Select Case pintFavViewMode
                Case FVM.FAV
                    ' The path is taken from the tree's SelectedNode rather than from ClickNode,
                    ' and is built from the leaf upward by putting each parent's text and Chr(1)
                    ' in front.
                    SelectNode2 = .FavTree.SelectedNode
                    boExpanded = SelectNode2.IsExpanded
                    If SelectNode2 Is Nothing = False Then
                        strFavFile = SelectNode2.Text
                        Do
                            SelectNode2 = SelectNode2.Parent
                            If SelectNode2 Is Nothing Then Exit Do
                            strFavFile = SelectNode2.Text & Chr(1) & strFavFile
                        Loop
                        With pclsREG
                            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                            .SubKey = "Software\Evdeza\DalreLio\Config"
                            ' The stored value is the expanded flag, Chr(1), then the path. For an
                            ' expanded node "News" under the top-level node "Sites" it is "1" &
                            ' Chr(1) & "Sites" & Chr(1) & "News".
                            If boExpanded Then
                                .SetValue("FavTreeSelectedItem", CStr(1) & Chr(1) & strFavFile)
                            Else
                                .SetValue("FavTreeSelectedItem", CStr(0) & Chr(1) & strFavFile)
                            End If
                            ' Reading the value straight back keeps EnvValue.FavTreeSelectedItem
                            ' equal to what was just written to the registry.
                            .GetValue("FavTreeSelectedItem", "", EnvValue.FavTreeSelectedItem)
                        End With
                    Else
                    End If
                Case FVM.RSS
                    strNowImageKeyDIR = .FavTree.ImageList.Images.Keys(3)
                    If pintFTButton <> System.Windows.Forms.MouseButtons.Right Then
                        If ClickNode.ImageKey = strNowImageKeyDIR Then '---- RSS の時
                            '--- フォルダが選択された時の動き
                            If EnvValue.RSSReadOpt = False Then '--- RSSを常に更新しない時
                                ' pbolRSSLoadC is raised while the feed is looked up and
                                ' submitted; the end of this Case clears it again.
                                pbolRSSLoadC = True
                                If .FavTree.SelectedNode.Name = "" Then Return ""
                                Application.DoEvents()
                                ' GetRSSURL maps the folder's node name to a feed address through
                                ' parrstrRSS. When the address bar already shows that address, it
                                ' is returned without being submitted again.
                                strTargetURL = GetRSSURL(.FavTree.SelectedNode.Name)
                                If strTargetURL = pfrmToolbarWin.AddressBar.Text Then Return strTargetURL
                                pfrmToolbarWin.AddressBar.Text = strTargetURL
                                ' Both flags are set before MainKeyEvent is called, so they are
                                ' already True while the Enter key is processed.
                                pbolFavToLoad = True
                                pbolRSSLoad = True
                                MainCode.MainKeyEvent(pfrmToolbarWin.AddressBar, Keys.Enter, 0)
                                .FavTree.Focus()
                            End If
                        End If
                    End If
                    ' Any RSS-view click that reaches here, and any click in a view other than
                    ' favorites or RSS, leaves pbolRSSLoadC False.
                    pbolRSSLoadC = False
                Case Else
                    pbolRSSLoadC = False
            End Select
        End With
        Return strTargetURL
    End Function
    ''' <summary>
    ''' Turns the side window off (ShowMode 0) or on in the view FavMode gives when it is 0, 1 or 2
    ''' cast to FVM. Any other FavMode is handled like turning it off: the mode becomes -1 and
    ''' FavViewFlg is deleted under the Config key. Command 4114 goes to HMT_HWnd only when the
    ''' window's presence differs from the wanted state, that is, when turning off while FavWin
    ''' exists or turning on while it does not.
    ''' </summary>
    Public Sub ShowSideWindow(ByVal FavMode As Integer, ByVal ShowMode As Integer)
        Dim frmFavWin2 As Form = Nothing
        ' もし ShowMode が 0だったら OFFモードへ
        ' それ以外なら FavMode のモードでサイドWIN表示

        frmFavWin2 = MainCode.GetFormObject(FORM_TYPE.MDICHILD, "FavWin")
        If ShowMode = 0 Then
            pintFavViewMode = CType(-1, FVM)
            If frmFavWin2 Is Nothing = False Then pclsHM.SendCommand(HMT_HWnd, 4114, 0)
            With pclsREG
                .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                .SubKey = "Software\Evdeza\DalreLio\Config"
                .DeleteKey("FavViewFlg")
            End With
        Else
            Select Case FavMode
                Case 0, 1, 2
                    pintFavViewMode = CType(FavMode, FVM)
                    If frmFavWin2 Is Nothing Then pclsHM.SendCommand(HMT_HWnd, 4114, 0)
                Case Else
                    If frmFavWin2 Is Nothing = False Then pclsHM.SendCommand(HMT_HWnd, 4114, 0)
                    pintFavViewMode = CType(-1, FVM)
                    With pclsREG
                        .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                        .SubKey = "Software\Evdeza\DalreLio\Config"
                        .DeleteKey("FavViewFlg")
                    End With
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Records one visit to URL with PageTitle in the registry history and, when the history view
    ''' is open, updates the tree to match. History lives under HTTP\_History with one subkey per
    ''' day named yyyyMMdd. Each value there is named by the URL and holds "count,title".
    ''' </summary>
    Public Function AddRireki(ByVal URL As String, ByVal PageTitle As String) As Boolean
        Dim boPTControl As Boolean = False
        Dim strHistoryKey(-1) As String
        Dim strHistoryKey2(-1) As String
        Dim strDate As String = ""
        Dim strHPath As String = ""
        Dim strSrcPTitle As String = ""
        Dim lngCntPosP As Integer = 0
        Dim strSrcPURL As String = ""
        Dim lngCntPosC As Integer = 0
        Dim strDateTgt As String = ""
        Dim boNewRireki As Boolean = False

        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\DalreLio\HTTP\_History"
            strHistoryKey = .GetKeyNames
            ReDim strHistoryKey2(strHistoryKey.Length + 1)
            .SubKey = "Software\Evdeza\DalreLio\HTTP\_History"
            lngCntPosC = 0
            ' Day subkeys more than two weeks old are deleted during the walk. Each name yyyyMMdd
            ' is reformatted to yyyy/MM/dd and parsed, and DateDiff from now counts days. A key
            ' from 15 days ago gives -15 and is deleted, while one from 14 days ago gives -14 and
            ' is kept.
            For lngCntPosP = 0 To UBound(strHistoryKey)
                strDateTgt = strHistoryKey(lngCntPosP)
                ' An empty name ends the scan early, and the names after it are not checked.
                If strDateTgt = "" Then Exit For
                strDate = _
                    VB.Left(strDateTgt, 4) & "/" & _
                    Mid(strDateTgt, 5, 2) & "/" & _
                    Mid(strDateTgt, 7)
                If DateAndTime.DateDiff(DateInterval.Day, Now, basSWCode.ParseDateTimeExact(strDate)) < -14 Then
                    .DeleteSubKey(strDateTgt)
                Else
                    strHistoryKey2(lngCntPosC) = strDateTgt
                    lngCntPosC += 1
                End If
            Next
            ' Only today's subkey is looked up, so a URL visited on several days has a separate
            ' count in each day's subkey.
            strHPath = "Software\Evdeza\DalreLio\HTTP\_History\" & VB6.Format(Now, "yyyyMMdd")
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = strHPath
            If .GetValue(URL, "", strDateTgt) Then
                ' The stored value splits at its first comma: "3,My, page" gives count 3 and title
                ' "My, page", so titles may contain commas. A value without a comma is read as a
                ' bare title with count 0.
                lngCntPosP = InStr(1, strDateTgt, ",")
                If lngCntPosP = 0 Then
                    strSrcPTitle = strDateTgt
                    strSrcPURL = "0"
                Else
                    strSrcPTitle = Mid(strDateTgt, lngCntPosP + 1)
                    strSrcPURL = VB.Left(strDateTgt, lngCntPosP - 1)
                End If
                ' A changed title replaces the stored one, and boPTControl tells the tree update
                ' below to rename the node.
                If strSrcPTitle <> PageTitle Then
                    strSrcPTitle = PageTitle
                    boPTControl = True
                End If
                ' The count is incremented as text through Integer, so "3" becomes "4". A first
                ' visit is written as "1,title" and flagged in boNewRireki.
                strSrcPURL = CType(CType(strSrcPURL, Integer) + 1, String)
                boNewRireki = False
            Else
                strSrcPTitle = PageTitle
                strSrcPURL = "1"
                boNewRireki = True
            End If
            ' The value is written on every visit, so a page opened repeatedly on one day keeps a
            ' single value whose count grows.
            pclsREG.SetValue(URL, strSrcPURL & "," & strSrcPTitle)
        End With

        Dim frmFW As Form = Nothing
        Dim tndFW As TreeNode = Nothing
        ' From here on an error does not stop the function; a missing node or form only means the
        ' next statement runs.
        On Error Resume Next
        frmFW = Nothing
        tndFW = Nothing
        ' The tree is touched only when the history view is active and FavWin exists.
        If pintFavViewMode <> FVM.HIS Then Return True
        frmFW = GetFormObject(FORM_TYPE.MDICHILD, "FavWin")
        If frmFW Is Nothing Then Return True
        With pfrmFavWin
            ' Day nodes are keyed "H:" plus yyyyMMdd, the same keys ReadHisItem gives them.
            tndFW = .FavTree.Nodes("H:" & VB6.Format(Now, "yyyyMMdd"))
            ' When today's day node is missing, for example on the first visit of the day, the
            ' whole history tree is rebuilt from the registry and today's node is expanded.
            If tndFW Is Nothing Then
                .FavTree.Nodes.Clear()
                ReadHisItem(.FavTree, Nothing, 0, 0)
                tndFW = .FavTree.Nodes("H:" & VB6.Format(Now, "yyyyMMdd"))
                If tndFW Is Nothing = False Then
                    tndFW.Expand()
                    .FavTree.SelectedNode = .FavTree.Nodes(URL)
                End If
            Else
                ' Nothing in the tree changes while today's node is collapsed.
                If tndFW.IsExpanded Then
                    ' A new URL has no node yet, so the day node is collapsed and expanded again,
                    ' with DoEvents in between, before the URL's node is selected. For a URL
                    ' already listed, only its text is changed, and only when the title differs.
                    If boNewRireki Then
                        tndFW.Collapse()
                        Application.DoEvents()
                        tndFW.Expand()
                        tndFW = Nothing
                        .FavTree.SelectedNode = .FavTree.Nodes(URL)
                    Else
                        If boPTControl Then
                            .FavTree.Nodes(URL).Text = strSrcPTitle
                            .FavTree.SelectedNode = .FavTree.Nodes(URL)
                        Else
                            .FavTree.SelectedNode = .FavTree.Nodes(URL)
                        End If
                    End If
                End If
            End If
        End With
    End Function
    ''' <summary>
    ''' Fills TreeCtl with favorites, either at the top (ParentNode Nothing) or as the children of
    ''' ParentNode, from the source BType selects. That source is a folder of shortcut files
    ''' (FavStep) or a bookmark file in one of two text formats (IEStep, FireFoxStep). Mode 0 also
    ''' adds bookmark leaves; any other Mode adds only folders. The bookmark-file branches record
    ''' every line in parrstrFFBM either way.
    ''' </summary>
    Public Function ReadFavItem(ByVal TreeCtl As TreeView, ByVal ParentNode As TreeNode, ByVal BType As Integer, ByVal Mode As Integer) As Integer
        ' ErrJmp resumes at the statement after the one that failed, so a bad line or a missing
        ' node skips only that statement and reading goes on.
        On Error GoTo ErrJmp
        Dim strSrcTitle As String = ""
        Dim strSrcURL As String = ""
        Dim intTemp As Integer = 0
        Dim strTitle As String = ""
        Dim strLnkFile As String = ""
        Dim strOutput As String = ""
        Dim strTempU As String = ""
        Dim strFavFiles(-1) As String
        Dim strFavFiles2(-1) As String
        Dim imglstTree As ImageList = Nothing
        Dim strImageKeyDir As String = ""
        Dim strImageKeyFav As String = ""
        Dim strImageKeyUrl As String = ""
        Dim strFolderList(-1) As String
        Dim strFileList(-1) As String
        Dim lngFolderCount As Integer = 0
        Dim lngFileCount As Integer = 0
        Dim tndTmp As TreeNode = Nothing
        Dim strIniFile As String = ""
        Dim bytTmp(-1) As Byte
        Dim encOutput As System.Text.Encoding = Nothing
        Dim strRf As String = ""
        Dim strURLLines(-1) As String
        Dim strTitleLines(-1) As String
        Dim strPreN As String = ""
        Dim strPreB As String = ""

        '---- お気入りコードを取得
        InfoErrorLog("FC:ReadFavItem(CHECK1)")
        imglstTree = TreeCtl.ImageList
        ' For every node this function adds, key 0 is the folder image, key 1 the folder's
        ' selected image and key 2 the URL image.
        strImageKeyFav = imglstTree.Images.Keys(0)
        strImageKeyDir = imglstTree.Images.Keys(1)
        strImageKeyUrl = imglstTree.Images.Keys(2)

        ' FAVTYPE.HMNET has no statement and falls through to FavStep right after End Select. AUTO
        ' picks a branch from EnvValue.FavSubType, and any unknown type adds nothing.
        Select Case BType
            Case FAVTYPE.HMNET
            Case FAVTYPE.IE
                GoTo IEStep
            Case FAVTYPE.FIREFOX
                GoTo FireFoxStep
            Case FAVTYPE.AUTO
                Select Case EnvValue.FavSubType
                    Case clsRegistory.FAVSubType.HMNET
                        GoTo FavStep
                    Case clsRegistory.FAVSubType.IE
                        GoTo IEStep
                    Case clsRegistory.FAVSubType.FIREFOX
                        GoTo FireFoxStep
                End Select
                Exit Function
            Case Else
                Exit Function
        End Select

FavStep:
        '----　葉モードの時
        If ParentNode Is Nothing = True Then
            ' At the top level the saved order comes from the value named "FavRoot" that SaveFav
            ' writes, and the disk listing comes from pstrFavPath.
            Array.Clear(strFolderList, 0, strFolderList.Length)
            Array.Clear(strFileList, 0, strFileList.Length)
            strFolderList = pclsFS.GetFolderList(pstrFavPath)
            strFileList = pclsFS.GetFileList(pstrFavPath, "*.*")
            lngFolderCount = strFolderList.Length
            lngFileCount = strFileList.Length

            strRf = LoadFav(Nothing)
            ' Without a saved order, the folder listing is added first and the file listing after
            ' it. Each folder gets a "(なし)" child so the tree shows it as expandable.
            If strRf = "" Then
                For intTemp = 0 To strFolderList.Length - 1
                    If strFolderList(intTemp) = "" Then Exit For
                    strTempU = CStr(pclsFS.GetFileInfo(strFolderList(intTemp), clsFileSystem.GFIII.Name))
                    tndTmp = TreeCtl.Nodes.Add(strFolderList(intTemp), strTempU, strImageKeyFav, strImageKeyDir)
                    SetNodeColor(TreeCtl, tndTmp)
                    tndTmp = tndTmp.Nodes.Add(tndTmp.Name & "\" & strTempU, "(なし)")
                    SetNodeColor(TreeCtl, tndTmp)
                Next
                If Mode = 0 Then
                    Dim intCount As Integer = 0
                    For intCount = 0 To strFileList.Length - 1
                        If strFileList(intCount) = "" Then Exit For
                        strTempU = CStr(pclsFS.GetFileInfo(strFileList(intCount), clsFileSystem.GFIII.Name))
                        ' The display text drops the extension, which is found case-insensitively
                        ' from the end, so "News.URL" shows as "News". A file with neither .url
                        ' nor .lnk is added only when GetFavURL finds a URL in it, and it is then
                        ' renamed on disk with ".url" appended.
                        intTemp = InStrRev(LCase(strTempU), ".url")
                        If intTemp = 0 Then
                            intTemp = InStrRev(LCase(strTempU), ".lnk")
                            If intTemp = 0 Then
                                If "" <> GetFavURL(pstrFavPath & "\" & strFileList(intCount)) Then
                                    pclsFS.Rename(strFileList(intCount), strFileList(intCount) & ".url")
                                    strFileList(intCount) = strFileList(intCount) & ".url"
                                    strTempU = strTempU & ".url"
                                    intTemp = InStrRev(LCase(strTempU), ".url")
                                    strTempU = Mid(strFileList(intCount), 1, intTemp - 1)
                                    ' ファイル検出 / URL
                                    tndTmp = TreeCtl.Nodes.Add(pstrFavPath & "\" & strFileList(intCount), strTempU, strImageKeyUrl, strImageKeyUrl)
                                    SetNodeColor(TreeCtl, tndTmp)
                                End If
                            Else
                                strTempU = Mid(strTempU, 1, intTemp - 1)
                                ' ファイル検出 / URL
                                tndTmp = TreeCtl.Nodes.Add(strFileList(intCount), strTempU, strImageKeyUrl, strImageKeyUrl)
                                SetNodeColor(TreeCtl, tndTmp)
                            End If
                        Else
                            strTempU = Mid(strTempU, 1, intTemp - 1)
                            ' ファイル検出 / URL
                            tndTmp = TreeCtl.Nodes.Add(strFileList(intCount), strTempU, strImageKeyUrl, strImageKeyUrl)
                            SetNodeColor(TreeCtl, tndTmp)
                        End If
                    Next intCount
                End If
                Exit Function
            End If

            Dim intCount2 As Integer = 0
            ' Saved entries are the Chr(1)-separated node names written by SaveFav. Each becomes a
            ' node whose key ends in "@", marking it as not yet matched against the disk listing.
            ' An entry without .url or .lnk is added as a folder.
            strFavFiles = Split(strRf, Chr(1), , CompareMethod.Binary)
            For intCount2 = 0 To strFavFiles.Length - 1
                If strFavFiles(intCount2) = "" Then Exit For
                ' Here ".url" is matched case-sensitively, while ".lnk" is matched
                ' case-insensitively.
                intTemp = InStrRev(strFavFiles(intCount2), ".url")
                If intTemp = 0 Then
                    intTemp = InStrRev(LCase(strFavFiles(intCount2)), ".lnk")
                    If intTemp = 0 Then
                        intTemp = InStrRev(strFavFiles(intCount2), "\")
                        strTempU = Mid(strFavFiles(intCount2), intTemp + 1)
                        ' ファイル検出 / フォルダ
                        tndTmp = TreeCtl.Nodes.Add(strFavFiles(intCount2) & "@", strTempU, strImageKeyFav, strImageKeyDir)
                        SetNodeColor(TreeCtl, tndTmp)
                        tndTmp = tndTmp.Nodes.Add("(なし)")
                        SetNodeColor(TreeCtl, tndTmp)
                    Else
                        If Mode = 0 Then
                            intTemp = InStrRev(strFavFiles(intCount2), "\")
                            strTempU = Mid(strFavFiles(intCount2), intTemp + 1)
                            intTemp = InStrRev(strTempU, ".url")
                            If intTemp = 0 Then
                                intTemp = InStrRev(LCase(strTempU), ".lnk")
                                If intTemp = 0 Then
                                Else
                                    strTempU = Left(strTempU, intTemp - 1)
                                    ' ファイル検出 / URL
                                    tndTmp = TreeCtl.Nodes.Add(strFavFiles(intCount2) & "@", strTempU, strImageKeyUrl, strImageKeyUrl)
                                    SetNodeColor(TreeCtl, tndTmp)
                                End If
                            Else
                                strTempU = Left(strFavFiles(intCount2), intTemp - 1)
                                ' ファイル検出 / URL
                                tndTmp = TreeCtl.Nodes.Add(strFavFiles(intCount2) & "@", strTempU, strImageKeyUrl, strImageKeyUrl)
                                SetNodeColor(TreeCtl, tndTmp)
                            End If
                        End If
                    End If
                Else
                    If Mode = 0 Then
                        intTemp = InStrRev(strFavFiles(intCount2), "\")
                        strTempU = Mid(strFavFiles(intCount2), intTemp + 1)
                        intTemp = InStrRev(strTempU, ".url")
                        If intTemp = 0 Then
                            intTemp = InStrRev(LCase(strTempU), ".lnk")
                            If intTemp = 0 Then
                            Else
                                strTempU = Left(strTempU, intTemp - 1)
                                ' ファイル検出 / URL
                                tndTmp = TreeCtl.Nodes.Add(strFavFiles(intCount2) & "@", strTempU, strImageKeyUrl, strImageKeyUrl)
                                SetNodeColor(TreeCtl, tndTmp)
                            End If
                        Else
                            strTempU = Left(strTempU, intTemp - 1)
                            ' ファイル検出 / URL
                            tndTmp = TreeCtl.Nodes.Add(strFavFiles(intCount2) & "@", strTempU, strImageKeyUrl, strImageKeyUrl)
                            SetNodeColor(TreeCtl, tndTmp)
                        End If
                    End If
                End If
            Next
            ' The disk listing is merged into the saved order. A folder or file whose "@" node
            ' exists has the "@" removed from the node name, and one missing from the saved order
            ' is appended after the saved entries. The Nodes indexer gives Nothing for a missing
            ' key.
            On Error Resume Next
            For intTemp = 0 To lngFolderCount - 1
                If strFolderList(intTemp) = "" Then Exit For
                tndTmp = Nothing
                tndTmp = TreeCtl.Nodes(strFolderList(intTemp) & "@")
                If tndTmp Is Nothing = True Then
                    strTempU = CStr(pclsFS.GetFileInfo(strFolderList(intTemp), clsFileSystem.GFIII.Name))
                    tndTmp = TreeCtl.Nodes.Add(strFolderList(intTemp), strTempU, strImageKeyFav, strImageKeyDir)
                    SetNodeColor(TreeCtl, tndTmp)
                    tndTmp = tndTmp.Nodes.Add(tndTmp.Name & "\" & strTempU, "(なし)")
                    SetNodeColor(TreeCtl, tndTmp)
                Else
                    tndTmp.Name = Left(tndTmp.Name, Len(tndTmp.Name) - 1)
                End If
            Next
            If Mode = 0 Then
                For intCount2 = 0 To lngFileCount - 1
                    If strFileList(intCount2) = "" Then Exit For
                    tndTmp = Nothing
                    tndTmp = TreeCtl.Nodes(strFileList(intCount2) & "@")
                    If tndTmp Is Nothing = True Then
                        strTempU = CStr(pclsFS.GetFileInfo(strFileList(intCount2), clsFileSystem.GFIII.Name))
                        intTemp = InStrRev(LCase(strTempU), ".url")
                        If intTemp = 0 Then
                            intTemp = InStrRev(LCase(strTempU), ".lnk")
                            If intTemp = 0 Then
                            Else
                                strTempU = Left(strTempU, intTemp - 1)
                                ' ファイル検出 / URL
                                tndTmp = TreeCtl.Nodes.Add(strFileList(intCount2), strTempU, strImageKeyUrl, strImageKeyUrl)
                                SetNodeColor(TreeCtl, tndTmp)
                            End If
                        Else
                            strTempU = Left(strTempU, intTemp - 1)
                            ' ファイル検出 / URL
                            tndTmp = TreeCtl.Nodes.Add(strFileList(intCount2), strTempU, strImageKeyUrl, strImageKeyUrl)
                            SetNodeColor(TreeCtl, tndTmp)
                        End If
                    Else
                        tndTmp.Name = Left(tndTmp.Name, Len(tndTmp.Name) - 1)
                    End If
                Next
            End If
            strLnkFile = ""
            ' Nodes still ending in "@" were saved but are no longer on disk. Their indexes are
            ' gathered as text such as "2,5," and removed from the highest down, so each removal
            ' leaves the indexes still to be removed unchanged.
            For intTemp = 0 To TreeCtl.Nodes.Count - 1
                If "@" = Right(TreeCtl.Nodes(intTemp).Name, 1) Then
                    strLnkFile = strLnkFile & intTemp & ","
                End If
            Next
            strFavFiles2 = Split(strLnkFile, ",", , CompareMethod.Binary)
            For intTemp = strFavFiles2.Length - 1 To 0 Step -1
                If strFavFiles2(intTemp) = "" = False Then
                    TreeCtl.Nodes.RemoveAt(CInt(strFavFiles2(intTemp)))
                End If
            Next
            ' The merged order, with vanished entries gone and new ones at the end, is written
            ' back under FavRoot.
            SaveFav(ParentNode, TreeCtl)
            Exit Function
        End If

        InfoErrorLog("FC:ReadFavItem(CHECK2(" & ParentNode.Text & "))")
        Dim strFavFolder2 As String = ""
        ' Child nodes are named with their folder path; a node named FavRoot is read from
        ' pstrFavPath instead.
        If ParentNode.Name = "FavRoot" Then
            strFavFolder2 = pstrFavPath
        Else
            strFavFolder2 = ParentNode.Name
        End If
        InfoErrorLog("FC:ReadFavItem(CHECK3(" & strFavFolder2 & "))")
        Array.Clear(strFolderList, 0, strFolderList.Length)
        Array.Clear(strFileList, 0, strFileList.Length)
        strFolderList = pclsFS.GetFolderList(strFavFolder2)
        strFileList = pclsFS.GetFileList(strFavFolder2, "*.*")
        lngFolderCount = strFolderList.Length
        lngFileCount = strFileList.Length

        ' This is the same merge as at the top level, applied under ParentNode, with the saved
        ' order read from the value named after ParentNode. Existing folder and file nodes are
        ' looked up by the folder path, "\", the entry name and "@".
        strRf = LoadFav(ParentNode)
        InfoErrorLog("FC:ReadFavItem(CHECK4(" & strRf & "))")
        If strRf = "" Then
            For intTemp = 0 To lngFolderCount - 1
                If strFolderList(intTemp) = "" Then Exit For
                strTempU = CStr(pclsFS.GetFileInfo(strFolderList(intTemp), clsFileSystem.GFIII.Name))
                On Error Resume Next
                tndTmp = ParentNode.Nodes.Add(strFolderList(intTemp), strTempU, strImageKeyFav, strImageKeyDir)
                SetNodeColor(TreeCtl, tndTmp)
                tndTmp = tndTmp.Nodes.Add(tndTmp.Name & "\" & strTempU, "(なし)")
                SetNodeColor(TreeCtl, tndTmp)
            Next
            If Mode = 0 Then
                Dim intCount3 As Integer = 0
                For intCount3 = 0 To lngFileCount - 1
                    If strFileList(intCount3) = "" Then Exit For
                    strTempU = CStr(pclsFS.GetFileInfo(strFileList(intCount3), clsFileSystem.GFIII.Name))
                    intTemp = InStrRev(LCase(strTempU), ".url")
                    If intTemp = 0 Then
                        intTemp = InStrRev(LCase(strTempU), ".lnk")
                        If intTemp = 0 Then
                        Else
                            strTempU = Left(strTempU, intTemp - 1)
                            ' ファイル検出 / URL
                            tndTmp = ParentNode.Nodes.Add(strFileList(intCount3), strTempU, strImageKeyUrl, strImageKeyUrl)
                            SetNodeColor(TreeCtl, tndTmp)
                        End If
                    Else
                        strTempU = Left(strTempU, intTemp - 1)
                        ' ファイル検出 / URL
                        tndTmp = ParentNode.Nodes.Add(strFileList(intCount3), strTempU, strImageKeyUrl, strImageKeyUrl)
                        SetNodeColor(TreeCtl, tndTmp)
                    End If
                Next
            End If
            Exit Function
        End If

        Dim intPos As Integer = 0
        strFavFiles = Split(strRf, Chr(1), , CompareMethod.Binary)
        InfoErrorLog("FC:ReadFavItem(CHECK5(" & ParentNode.Nodes.Count & "))")
        InfoErrorLog("FC:ReadFavItem(CHECK6(" & TreeCtl.Nodes.Count & "))")
        For intPos = 0 To UBound(strFavFiles)
            InfoErrorLog("FC:ReadFavItem(CHECK7(" & intPos & ":" & strFavFiles(intPos) & "))")
            If strFavFiles(intPos) = "" Then Exit For
            intTemp = InStrRev(strFavFiles(intPos), ".url")
            ' At this level only ".url" in a saved entry makes it a bookmark; every other entry is
            ' added as a folder.
            If intTemp = 0 Then
                intTemp = InStrRev(strFavFiles(intPos), "\")
                strTempU = Mid(strFavFiles(intPos), intTemp + 1)
                ' ファイル検出 / フォルダ
                tndTmp = ParentNode.Nodes.Add(strFavFiles(intPos) & "@", strTempU, strImageKeyFav, strImageKeyDir)
                SetNodeColor(TreeCtl, tndTmp)
                tndTmp = tndTmp.Nodes.Add("(なし)")
                SetNodeColor(TreeCtl, tndTmp)
            Else
                If Mode = 0 Then
                    intTemp = InStrRev(strFavFiles(intPos), "\")
                    strTempU = Mid(strFavFiles(intPos), intTemp + 1)
                    intTemp = InStrRev(strTempU, ".url")
                    If intTemp = 0 Then
                        intTemp = InStrRev(LCase(strTempU), ".lnk")
                        If intTemp = 0 Then
                        Else
                            strTempU = Left(strTempU, intTemp - 1)
                            ' ファイル検出 / URL
                            tndTmp = ParentNode.Nodes.Add(strFavFiles(intPos) & "@", strTempU, strImageKeyUrl, strImageKeyUrl)
                            SetNodeColor(TreeCtl, tndTmp)
                        End If
                    Else
                        strTempU = Left(strTempU, intTemp - 1)
                        ' ファイル検出 / URL
                        tndTmp = ParentNode.Nodes.Add(strFavFiles(intPos) & "@", strTempU, strImageKeyUrl, strImageKeyUrl)
                        SetNodeColor(TreeCtl, tndTmp)
                    End If
                End If
            End If
        Next
        On Error Resume Next
        For intTemp = 0 To lngFolderCount - 1
            If strFolderList(intTemp) = "" Then Exit For
            strTempU = CStr(pclsFS.GetFileInfo(strFolderList(intTemp), clsFileSystem.GFIII.Name))
            tndTmp = Nothing
            tndTmp = ParentNode.Nodes(strFavFolder2 & "\" & strTempU & "@")
            If tndTmp Is Nothing = True Then
                tndTmp = ParentNode.Nodes.Add(strFolderList(intTemp), strTempU, strImageKeyFav, strImageKeyDir)
                SetNodeColor(TreeCtl, tndTmp)
                tndTmp = tndTmp.Nodes.Add(tndTmp.Name & "\" & strFolderList(intTemp), "(なし)")
                SetNodeColor(TreeCtl, tndTmp)
            Else
                tndTmp.Name = Left(tndTmp.Name, Len(tndTmp.Name) - 1)
            End If
        Next
        If Mode = 0 Then
            For intPos = 0 To lngFileCount - 1
                If strFileList(intPos) = "" Then Exit For
                strTempU = CStr(pclsFS.GetFileInfo(strFileList(intPos), clsFileSystem.GFIII.Name))
                tndTmp = Nothing
                tndTmp = ParentNode.Nodes(strFavFolder2 & "\" & strTempU & "@")
                If tndTmp Is Nothing = True Then
                    intTemp = InStrRev(LCase(strTempU), ".url")
                    If intTemp = 0 Then
                        intTemp = InStrRev(LCase(strTempU), ".lnk")
                        If intTemp = 0 Then
                        Else
                            strTempU = Left(strTempU, intTemp - 1)
                            ' ファイル検出 / URL
                            tndTmp = ParentNode.Nodes.Add(strFileList(intPos), strTempU, strImageKeyUrl, strImageKeyUrl)
                            SetNodeColor(TreeCtl, tndTmp)
                        End If
                    Else
                        strTempU = Mid(strTempU, 1, intTemp - 1)
                        ' ファイル検出 / URL
                        tndTmp = ParentNode.Nodes.Add(strFileList(intPos), strTempU, strImageKeyUrl, strImageKeyUrl)
                        SetNodeColor(TreeCtl, tndTmp)
                    End If
                Else
                    tndTmp.Name = Left(tndTmp.Name, Len(tndTmp.Name) - 1)
                End If
            Next
        End If
        ' Unmatched "@" nodes are removed directly, walking backward so the indexes of nodes not
        ' yet visited stay valid.
        For intTemp = ParentNode.Nodes.Count - 1 To 0 Step -1
            If "@" = Right(ParentNode.Nodes(intTemp).Name, 1) Then
                ParentNode.Nodes.RemoveAt(intTemp)
            End If
        Next
        Exit Function

' Reads the bookmark file at EnvValue.FavFilePath in the encoding pclsFS.CheckFileCode reports,
' falling back to code page 932. It splits the text into lines using the first kind of break
' found: CRLF, CR or LF. A file with no break leaves the line array empty, so only the "EOF"
' marker is written, at index 0.
IEStep:
        strIniFile = EnvValue.FavFilePath
        If pclsFS.CheckFile(strIniFile) = False Then
            MsgBox("ブックマークファイルが見つかりませんでした。", MsgBoxStyle.Critical, pstrMyName)
            Exit Function
        End If
        ReDim bytTmp(FileLen(strIniFile))
        encOutput = pclsFS.CheckFileCode(strIniFile)
        If encOutput Is Nothing Then encOutput = System.Text.Encoding.GetEncoding(932)

        strRf = pclsFS.TextFileReadAll(strIniFile, encOutput.CodePage)

        Array.Clear(strURLLines, 0, strURLLines.Length)
        Array.Clear(strTitleLines, 0, strTitleLines.Length)
        strSrcTitle = ""

        intTemp = 0
        intTemp = InStr(1, strRf, vbCr)
        If intTemp = 0 Then
            intTemp = InStr(1, strRf, vbLf)
            If intTemp = 0 Then
            Else
                strURLLines = Split(strRf, vbLf)
            End If
        Else
            If vbLf = Mid(strRf, intTemp + 1, 1) Then
                strURLLines = Split(strRf, vbCrLf)
            Else
                strURLLines = Split(strRf, vbCr)
            End If
        End If

        'Note エントリーが空なら、最後の空行を削る
        For intTemp = UBound(strURLLines) To 0 Step -1
            ' Walking from the end, each line equal to Chr(0) cuts the array off just before it,
            ' so the array ends up ending before the earliest such line.
            If strURLLines(intTemp) = Chr(0) Then
                ReDim Preserve strURLLines(intTemp - 1)
            End If
        Next intTemp

        Array.Clear(parrstrFFBM, 0, parrstrFFBM.Length)
        ' strPreN joins the folder IDs of the lists currently open, which is the parent path for
        ' new nodes, and strPreB holds the ID of the folder seen last. When ParentNode is given,
        ' both start from its name.
        If ParentNode Is Nothing Then
            strPreN = ""
            strPreB = ""
        Else
            strPreN = ParentNode.Name
            strPreB = ParentNode.Name
        End If
        ' Each line's raw text goes into SRC at the line's own index, so parrstrFFBM mirrors the
        ' file line for line.
        For intTemp = 0 To UBound(strURLLines)
            strOutput = strURLLines(intTemp)
            parrstrFFBM(intTemp).SRC = strOutput
            ' The tag checks are tried in this order, and a line matching none of them keeps only
            ' its SRC.
            If InStr(1, strOutput, "<H1 LAST_MODIFIED=") Then
                parrstrFFBM(intTemp).ID = "LM" & GetTickCount()
            ElseIf InStr(1, strOutput, "<DT><H3") Then
                'Note フォルダ検出
                strSrcTitle = Trim(strOutput)
                'Note \0\0<DT><H3 ADD〜
                intPos = InStr(8, strSrcTitle, ">")
                ' The title lies between the first ">" from position 8, which skips the opening
                ' "<DT><H3", and "</H3>"; it is then entity-decoded.
                strSrcTitle = Mid(strSrcTitle, intPos + 1)
                'Note \0\0>フォルダ名〜
                intPos = InStr(1, strSrcTitle, "</H3>")
                strSrcTitle = ConvFavTitleForFF(Left(strSrcTitle, intPos - 1), CFTFFFM.DECODE)
                ' Folder IDs are "F" plus GetTickCount, drawn again until no node anywhere in the
                ' tree has the full key, since folders read within one tick would share an ID. A
                ' nested folder's key is its parent path plus its own ID, for example "F100" and
                ' then "F100F200".
                strPreB = "F" & GetTickCount()
                On Error Resume Next
                Do
                    tndTmp = Nothing
                    tndTmp = TreeCtl.Nodes.Find(strPreN & strPreB, True).FirstOrDefault()
                    If tndTmp Is Nothing Then Exit Do
                    strPreB = "F" & GetTickCount()
                Loop
                On Error GoTo ErrJmp
                If strPreN = "" Then
                    tndTmp = TreeCtl.Nodes.Add(strPreB, strSrcTitle, strImageKeyFav, strImageKeyDir)
                    SetNodeColor(TreeCtl, tndTmp)
                Else
                    ' The parent folder is found by searching the whole tree for the node keyed
                    ' strPreN.
                    tndTmp = TreeCtl.Nodes.Find(strPreN, True)(0).Nodes.Add(strPreN & strPreB, strSrcTitle, strImageKeyFav, strImageKeyDir)
                    SetNodeColor(TreeCtl, tndTmp)
                End If
                parrstrFFBM(intTemp).ID = tndTmp.Name
                parrstrFFBM(intTemp).Parent = strPreN
                parrstrFFBM(intTemp).Title = strSrcTitle
            ElseIf InStr(1, strOutput, "<DT><A HREF") Then
                'Note ファイル検出
                strSrcTitle = Trim(strOutput)

                'Note \0\0<DT><A HREF=http://〜
                intPos = InStr(1, strSrcTitle, """")
                ' The URL is the text between the first two double quotes, and the title sits
                ' between the next ">" and "</A>". For example, <DT><A HREF="U"
                ' ADD_DATE="1">Home</A> gives URL U and title Home.
                strSrcTitle = Mid(strSrcTitle, intPos + 1)
                'Note \0\0http://〜
                intPos = InStr(1, strSrcTitle, """")
                strSrcURL = Left(strSrcTitle, intPos - 1)
                'Note \0\0"〜
                strSrcTitle = Mid(strSrcTitle, intPos + 1)
                intPos = InStr(1, strSrcTitle, ">")
                strSrcTitle = Mid(strSrcTitle, intPos + 1)
                'Note \0\0>ファイル名〜
                intPos = InStr(1, strSrcTitle, "</A>")
                strSrcTitle = ConvFavTitleForFF(Left(strSrcTitle, intPos - 1), CFTFFFM.DECODE)
                If Mode = 0 Then
                    'Note ファイルが検出された時の動き
                    strTitle = "I" & CStr(GetTickCount)
                    ' Bookmark keys are "I" plus the tick count, drawn again until unused; unlike
                    ' folder keys, they are not prefixed with the parent path.
                    On Error Resume Next
                    Do
                        tndTmp = Nothing
                        tndTmp = TreeCtl.Nodes.Find(strTitle, True).FirstOrDefault()
                        If tndTmp Is Nothing Then Exit Do
                        strTitle = "I" & CStr(GetTickCount)
                    Loop
                    On Error GoTo ErrJmp
                    If strPreN = "" Then
                        tndTmp = TreeCtl.Nodes.Add(strTitle, strSrcTitle, strImageKeyUrl, strImageKeyUrl)
                        SetNodeColor(TreeCtl, tndTmp)
                    Else
                        tndTmp = TreeCtl.Nodes.Find(strPreN, True)(0).Nodes.Add(strTitle, strSrcTitle, strImageKeyUrl, strImageKeyUrl)
                        SetNodeColor(TreeCtl, tndTmp)
                    End If
                End If
                ' The record's ID is the node's name, which is what FavTree_EnterPress later
                ' passes to GetFavURL.
                parrstrFFBM(intTemp).ID = tndTmp.Name
                parrstrFFBM(intTemp).Parent = strPreN
                parrstrFFBM(intTemp).Title = strSrcTitle
                parrstrFFBM(intTemp).URL = strSrcURL
            ElseIf InStr(1, strOutput, "<DL>") Then
                ' An opening list belongs to the folder just read, so that folder's ID is appended
                ' to strPreN, and the line's record ID is the new path plus "_S".
                If "" <> strPreB And "FavRoot" <> strPreB Then strPreN = strPreN & strPreB
                parrstrFFBM(intTemp).ID = strPreN & "_S"
            ElseIf InStr(1, strOutput, "</DL>") Then
                ' A closing list removes the last "F" segment. "F100F200" becomes "F100" with
                ' strPreB "F100"; closing again finds "F" at position 1 and returns to the top
                ' with both values empty.
                parrstrFFBM(intTemp).ID = strPreN & "_E"
                intPos = InStrRev(strPreN, "F")
                If intPos = 0 Then
                Else
                    If intPos = 1 Then
                        strPreN = ""
                        strPreB = ""
                    Else
                        strPreN = Left(strPreN, intPos - 1)
                        intPos = InStrRev(strPreN, "F")
                        If intPos = 0 Then
                            strPreB = ""
                        ElseIf intPos = 1 Then
                            strPreB = strPreN
                        Else
                            strPreB = Mid(strPreN, intPos)
                        End If
                    End If
                End If
            Else

            End If
        Next intTemp

        ' After the loop intTemp is one past the last line, so this slot marks the end of the
        ' parsed records.
        parrstrFFBM(intTemp).ID = "EOF"
        Exit Function

' Loads the file the same way as IEStep, but for a format of "#FOLDER", "#URL" and "-" lines.
' Their fields sit on the following lines, with one leading character before each "ID=", "NAME="
' or "URL=" tag.
FireFoxStep:
        strIniFile = EnvValue.FavFilePath
        If pclsFS.CheckFile(strIniFile) = False Then
            MsgBox("ブックマークファイルが見つかりませんでした。", MsgBoxStyle.Critical, pstrMyName)
            Exit Function
        End If
        ReDim bytTmp(FileLen(strIniFile))
        encOutput = pclsFS.CheckFileCode(strIniFile)
        If encOutput Is Nothing Then encOutput = System.Text.Encoding.GetEncoding(932)

        strRf = pclsFS.TextFileReadAll(strIniFile, encOutput.CodePage)

        Array.Clear(strURLLines, 0, strURLLines.Length)
        Array.Clear(strTitleLines, 0, strTitleLines.Length)
        strSrcTitle = ""

        intTemp = 0
        intTemp = InStr(1, strRf, vbCr)
        If intTemp = 0 Then
            intTemp = InStr(1, strRf, vbLf)
            If intTemp = 0 Then
            Else
                strURLLines = Split(strRf, vbLf)
            End If
        Else
            If vbLf = Mid(strRf, intTemp + 1, 1) Then
                strURLLines = Split(strRf, vbCrLf)
            Else
                strURLLines = Split(strRf, vbCr)
            End If
        End If

        'Note エントリーが空なら、最後の空行を削る
        For intTemp = UBound(strURLLines) To 0 Step -1
            If strURLLines(intTemp) = Chr(0) Then
                ReDim Preserve strURLLines(intTemp - 1)
            End If
        Next intTemp

        Array.Clear(parrstrFFBM, 0, parrstrFFBM.Length)
        If ParentNode Is Nothing Then
            strPreN = ""
            strPreB = ""
        Else
            strPreN = ParentNode.Name
            strPreB = ParentNode.Name
        End If
        For intTemp = 0 To UBound(strURLLines)
            strOutput = strURLLines(intTemp)
            parrstrFFBM(intTemp).SRC = strOutput
            ' A folder entry spans the "#FOLDER" line, its ID and NAME lines, and further lines up
            ' to a blank one. The loop index is advanced past all of them so the For loop does not
            ' visit them again, and each consumed line still gets its SRC.
            If "#FOLDER" = strOutput Then
                'Note フォルダ検出
                intTemp = intTemp + 1
                strOutput = strURLLines(intTemp)
                parrstrFFBM(intTemp).SRC = strOutput
                ' The folder key is "F" plus the text after "ID=", so " ID=12" gives "F12".
                If "ID=" = Mid(strOutput, 2, 3) Then strPreB = "F" & Mid(strOutput, 5)
                intTemp = intTemp + 1
                strOutput = strURLLines(intTemp)
                parrstrFFBM(intTemp).SRC = strOutput
                If "NAME=" = Mid(strOutput, 2, 5) Then
                    strSrcTitle = Mid(strOutput, 7)
                End If
                On Error GoTo ErrJmp
                If strPreN = "" Then
                    tndTmp = TreeCtl.Nodes.Add(strPreB, strSrcTitle, strImageKeyFav, strImageKeyDir)
                    SetNodeColor(TreeCtl, tndTmp)
                Else
                    tndTmp = TreeCtl.Nodes.Find(strPreN, True)(0).Nodes.Add(strPreN & strPreB, strSrcTitle, strImageKeyFav, strImageKeyDir)
                    SetNodeColor(TreeCtl, tndTmp)
                End If
                parrstrFFBM(intTemp).ID = tndTmp.Name
                parrstrFFBM(intTemp).Parent = strPreN
                parrstrFFBM(intTemp).Title = strSrcTitle
                Do
                    intTemp = intTemp + 1
                    strOutput = strURLLines(intTemp)
                    parrstrFFBM(intTemp).SRC = strOutput
                    If InStr(1, UCase(strOutput), "TRASH FOLDER=YES") Then
                        TreeCtl.Nodes.RemoveAt(CInt(tndTmp.Name))
                    End If
                Loop Until strOutput = ""
                ' After the folder's blank line its children follow directly, so the nesting is
                ' opened here instead of on a separate list line; the blank line's record gets the
                ' "_S" ID.
                If "" <> strPreB And "FavRoot" <> strPreB Then strPreN = strPreN & strPreB
                parrstrFFBM(intTemp).ID = strPreN & "_S"
            ElseIf "#URL" = strOutput Then
                'Note ファイル検出
                intTemp = intTemp + 1
                strOutput = strURLLines(intTemp)
                parrstrFFBM(intTemp).SRC = strOutput
                ' A bookmark entry is "#URL" followed by ID, NAME and URL lines. Its key is "I"
                ' plus the ID value, and its record is stored at the URL line's index.
                If "ID=" = Mid(strOutput, 2, 3) Then strTitle = "I" & Mid(strOutput, 5)
                intTemp = intTemp + 1
                strOutput = strURLLines(intTemp)
                parrstrFFBM(intTemp).SRC = strOutput
                If "NAME=" = Mid(strOutput, 2, 5) Then
                    strSrcTitle = Mid(strOutput, 7)
                End If
                intTemp = intTemp + 1
                strOutput = strURLLines(intTemp)
                parrstrFFBM(intTemp).SRC = strOutput
                If "URL=" = Mid(strOutput, 2, 4) Then
                    strSrcURL = Mid(strOutput, 6)
                End If
                If Mode = 0 Then
                    On Error GoTo ErrJmp
                    If strPreN = "" Then
                        tndTmp = TreeCtl.Nodes.Add(strTitle, strSrcTitle, strImageKeyUrl, strImageKeyUrl)
                        SetNodeColor(TreeCtl, tndTmp)
                    Else
                        tndTmp = TreeCtl.Nodes.Find(strPreN, True)(0).Nodes.Add(strTitle, strSrcTitle, strImageKeyUrl, strImageKeyUrl)
                        SetNodeColor(TreeCtl, tndTmp)
                    End If
                End If
                parrstrFFBM(intTemp).ID = tndTmp.Name
                parrstrFFBM(intTemp).Parent = strPreN
                parrstrFFBM(intTemp).Title = strSrcTitle
                parrstrFFBM(intTemp).URL = strSrcURL
            ElseIf "-" = strOutput Then
                parrstrFFBM(intTemp).ID = strPreN & "_E"
                intPos = InStrRev(strPreN, "F")
                If intPos = 0 Then
                Else
                    If intPos = 1 Then
                        strPreN = ""
                        strPreB = ""
                    Else
                        strPreN = Left(strPreN, intPos - 1)
                        intPos = InStrRev(strPreN, "F")
                        If intPos = 0 Then
                            strPreB = ""
                        ElseIf intPos = 1 Then
                            strPreB = strPreN
                        Else
                            strPreB = Mid(strPreN, intPos)
                        End If
                    End If
                End If
            Else

            End If
        Next intTemp

        parrstrFFBM(intTemp).ID = "EOF"
        Exit Function

' This is the shared error exit; it resumes after the failing statement, which matches what the On
' Error Resume Next sections do.
ErrJmp:
        Resume Next
    End Function
    ''' <summary>
    ''' Rebuilds the side window for the current pintFavViewMode: captions, buttons, context menu
    ''' and tree contents. It checks the matching one of the three toolbar buttons and unchecks the
    ''' other two. For other modes, and when pfrmFavWin is Nothing, it unchecks all three.
    ''' </summary>
    Public Function SetFavWinViewMode() As Boolean
        '-------------------------------------------------------------
        ' 各モードによってToolBarの表示状態・ビューの表示などを変える
        '-------------------------------------------------------------
        On Error GoTo ErrJmp
        Dim strTemp As String = ""
        Dim frmFW As Form = Nothing
        Dim tbIF As ToolStripButton = Nothing
        Dim tbIH As ToolStripButton = Nothing
        Dim tbIS As ToolStripButton = Nothing

        If pfrmFavWin Is Nothing Then
            tbIF = CType(pfrmToolbarWin.TB.Items("TB_HTTP_FAV"), ToolStripButton)
            tbIH = CType(pfrmToolbarWin.TB.Items("TB_HTTP_HIST"), ToolStripButton)
            tbIS = CType(pfrmToolbarWin.TB.Items("TB_HTTP_RSS"), ToolStripButton)
            tbIF.Checked = False
            tbIH.Checked = False
            tbIS.Checked = False
            Exit Function
        End If

        ' While FavTree is emptied and refilled it is hidden, and the disabled DTree is shown in
        ' its place; the two are switched back after the Select.
        With pfrmFavWin
            .DTree.Visible = True
            .DTree.Enabled = False
            .FavTree.Visible = False
            .FavTree.Nodes.Clear()
            Select Case pintFavViewMode
                Case FVM.FAV
                    frmFW = GetFormObject(FORM_TYPE.MDICHILD, "FavWin")
                    If frmFW Is Nothing Then Exit Function
                    ' : 各スタティックを書き換える
                    .FavTree.ShowPlusMinus = False
                    .FavTree.ShowRootLines = False
                    .DTree.ShowPlusMinus = False
                    .DTree.ShowRootLines = False
                    .FavTitle.Text = "お気に入り(&A)"
                    .AddKey.Text = "追加(&X)..."
                    .EditKey.Visible = True
                    .ReloadKey.Visible = False
                    .FavLabel.Text = "お気に入り(&A)"
                    ' : ブックマークファイルをTreeview構成
                    strTemp = pclsSYS.GetSpecialFolder(clsSystem.GSF.Favorites, True)
                    If strTemp = "" Then
                        With pclsREG
                            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                            .SubKey = "Software\Evdeza\DalreLio\HTTP\Fav"
                            .GetValue("FavPath", "", strTemp)
                        End With
                        If strTemp = "" Then
                            MsgBox("気に入りフォルダをレジストリから取得することができませんでした。", MsgBoxStyle.Critical, pstrMyName)
                            With pfrmFavWin
                                .FBD.Description = "お気に入りのフォルダを指定してください。"
                                .FBD.SelectedPath = pstrMyPath
                                Select Case .FBD.ShowDialog()
                                    Case System.Windows.Forms.DialogResult.OK
                                        pstrFavPath = .FBD.SelectedPath
                                        With pclsREG
                                            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                                            .SubKey = "Software\Evdeza\DalreLio\HTTP\Fav"
                                            .SetValue("FavPath", pstrFavPath)
                                        End With
                                    Case Else
                                        '' Do Nothing
                                End Select
                            End With
                        Else
                            pstrFavPath = strTemp
                        End If
                    Else
                        pstrFavPath = strTemp
                    End If
                    ' For FAVTYPE.AUTO, pstrFavPath becomes EnvValue.FavFilePath, which FavStep
                    ' then lists when the AUTO sub type selects that branch.
                    If EnvValue.FavType = FAVTYPE.AUTO Then pstrFavPath = EnvValue.FavFilePath
                    If pstrFavPath = "" = False Then
                        ' Only the top level is read here, with bookmark leaves (Mode 0), and the
                        ' first node is selected when any node was added.
                        Call ReadFavItem(.FavTree, Nothing, EnvValue.FavType, 0)
                        If .FavTree.Nodes.Count Then .FavTree.SelectedNode = .FavTree.Nodes(0)
                        .AddKey.Enabled = True
                        .EditKey.Enabled = True
                    Else
                        .AddKey.Enabled = False
                        .EditKey.Enabled = False
                    End If
                    ' Each view installs its own context menu: mPopupFav, mPopupHis or mPopupRss.
                    pfrmFavWin.FavTree.ContextMenuStrip = pfrmFavWin.mPopupFav
                    tbIF = CType(pfrmToolbarWin.TB.Items("TB_HTTP_FAV"), ToolStripButton)
                    tbIH = CType(pfrmToolbarWin.TB.Items("TB_HTTP_HIST"), ToolStripButton)
                    tbIS = CType(pfrmToolbarWin.TB.Items("TB_HTTP_RSS"), ToolStripButton)
                    tbIF.Checked = True
                    tbIH.Checked = False
                    tbIS.Checked = False
                Case FVM.HIS
                    frmFW = GetFormObject(FORM_TYPE.MDICHILD, "FavWin")
                    If frmFW Is Nothing Then Exit Function
                    ' : 各スタティックを書き換える
                    .FavTree.ShowPlusMinus = False
                    .FavTree.ShowRootLines = False
                    .DTree.ShowPlusMinus = False
                    .DTree.ShowRootLines = False
                    .FavTitle.Text = "履歴(&A)"
                    .AddKey.Text = "削除(&X)"
                    .EditKey.Visible = False
                    .ReloadKey.Visible = False
                    .FavLabel.Text = "履歴(&A)"
                    Call ReadHisItem(.FavTree, Nothing, 0, 0)
                    If .FavTree.Nodes.Count Then .FavTree.SelectedNode = .FavTree.Nodes(0)
                    .AddKey.Enabled = True
                    .EditKey.Enabled = True
                    pfrmFavWin.FavTree.ContextMenuStrip = pfrmFavWin.mPopupHis
                    tbIF = CType(pfrmToolbarWin.TB.Items("TB_HTTP_FAV"), ToolStripButton)
                    tbIH = CType(pfrmToolbarWin.TB.Items("TB_HTTP_HIST"), ToolStripButton)
                    tbIS = CType(pfrmToolbarWin.TB.Items("TB_HTTP_RSS"), ToolStripButton)
                    tbIF.Checked = False
                    tbIH.Checked = True
                    tbIS.Checked = False
                Case FVM.RSS
                    frmFW = GetFormObject(FORM_TYPE.MDICHILD, "FavWin")
                    If frmFW Is Nothing Then Exit Function
                    ' : 各スタティックを書き換える
                    .FavTree.ShowPlusMinus = True
                    .FavTree.ShowRootLines = False
                    .DTree.ShowPlusMinus = True
                    .DTree.ShowRootLines = False
                    .FavTitle.Text = "RSSリーダー(&A)"
                    .AddKey.Text = "追加(&X)..."
                    .EditKey.Visible = True
                    .ReloadKey.Visible = True
                    .FavLabel.Text = "RSSリーダー(&A)"
                    Call basRSSCode.ReadRSSItem(.FavTree, Nothing, 0, True)
                    pfrmFavWin.FavTree.ContextMenuStrip = pfrmFavWin.mPopupRss
                    tbIF = CType(pfrmToolbarWin.TB.Items("TB_HTTP_FAV"), ToolStripButton)
                    tbIH = CType(pfrmToolbarWin.TB.Items("TB_HTTP_HIST"), ToolStripButton)
                    tbIS = CType(pfrmToolbarWin.TB.Items("TB_HTTP_RSS"), ToolStripButton)
                    tbIF.Checked = False
                    tbIH.Checked = False
                    tbIS.Checked = True
                Case Else
                    tbIF = CType(pfrmToolbarWin.TB.Items("TB_HTTP_FAV"), ToolStripButton)
                    tbIH = CType(pfrmToolbarWin.TB.Items("TB_HTTP_HIST"), ToolStripButton)
                    tbIS = CType(pfrmToolbarWin.TB.Items("TB_HTTP_RSS"), ToolStripButton)
                    tbIF.Checked = False
                    tbIH.Checked = False
                    tbIS.Checked = False
            End Select
            .DTree.Visible = False
            .DTree.Enabled = True
            .FavTree.Visible = True
            .FavTree.Focus()
        End With
        Exit Function
' Any error resumes at the next statement, so a missing toolbar button or form skips only the
' statement that failed.
ErrJmp:
        Resume Next
    End Function
    ''' <summary>
    ''' Lists the browsing history kept by AddRireki. Without ParentNode, it clears the tree,
    ''' deletes day subkeys more than 14 days old by the same test AddRireki uses, and adds one day
    ''' node per remaining subkey. With a day node as ParentNode, it adds that day's URLs under it.
    ''' </summary>
    Public Sub ReadHisItem(ByVal TreeCtl As TreeView, ByVal ParentNode As TreeNode, ByVal BType As Integer, ByVal Mode As Integer)
        Dim intCountp As Integer = 0
        Dim intCountc As Integer = 0
        Dim strSrcURL As String = ""
        Dim imglstTree As ImageList = Nothing
        Dim strImageKeyUrl As String = ""
        Dim strImageKeyLeaf As String = ""
        Dim strImageKeyDir As String = ""
        Dim strTempU As String = ""
        Dim strSKeyNames(-1) As String
        Dim strVal(-1) As String
        Dim strDateReg As String = ""
        Dim strDateDisp As String = ""
        Dim tndTmp As TreeNode = Nothing

        InfoErrorLog("FavCode:ReadHisItem(CHECK1)")
        ' : イメージキーをとりだしておく
        imglstTree = TreeCtl.ImageList
        strImageKeyLeaf = imglstTree.Images.Keys(0)
        strImageKeyDir = imglstTree.Images.Keys(1)
        strImageKeyUrl = imglstTree.Images.Keys(2)
        pstrHisPath = pstrMyPath & "\History"
        If ParentNode Is Nothing Then
            TreeCtl.Nodes.Clear()
            With pclsREG
                .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                .SubKey = "Software\Evdeza\DalreLio\HTTP\_History"
                strSKeyNames = .GetKeyNames
                ' strVal gets one slot more than there are subkeys. After the scan it is cut to
                ' the number kept, which leaves an empty array when no day remains.
                ReDim strVal(strSKeyNames.Length)
                .SubKey = "Software\Evdeza\DalreLio\HTTP\_History"
                intCountc = 0
                For intCountp = 0 To strSKeyNames.Length - 1
                    strTempU = strSKeyNames(intCountp)
                    If strTempU = "" Then Exit For
                    strDateReg = VB.Left(strTempU, 4) & "/" & _
                        Mid(strTempU, 5, 2) & "/" & _
                        Mid(strTempU, 7)
                    If DateAndTime.DateDiff(DateInterval.Day, Now, basSWCode.ParseDateTimeExact(strDateReg)) < -14 Then
                        .DeleteSubKey(strTempU)
                    Else
                        strVal(intCountc) = strTempU
                        intCountc = intCountc + 1
                    End If
                Next
            End With
            ReDim Preserve strVal(intCountc - 1)
            ' Nodes are added from the last element of the sorted array to the first, so they
            ' appear in the reverse of QuickSortV's order, and the top node of the tree is
            ' expanded at the end.
            QuickSortV(strVal, True)
            For intCountp = strVal.Length - 1 To 0 Step -1
                If strVal(intCountp) = "" Then Exit For
                strTempU = strVal(intCountp)
                ' A name yyyyMMdd is shown as yyyy年MM月dd日, and the node is keyed "H:" plus the
                ' name so that AddRireki can find today's node.
                strDateDisp = VB.Left(strTempU, 4) & "年" & _
                    Mid(strTempU, 5, 2) & "月" & _
                    Mid(strTempU, 7) & "日"
                tndTmp = TreeCtl.Nodes.Add("H:" & strTempU, strDateDisp, strImageKeyLeaf)
                SetNodeColor(TreeCtl, tndTmp)
                ' Each day gets a "(なし)" child keyed with its own name plus "\DAMMY", so the day
                ' shows as expandable before its URLs are listed.
                tndTmp = tndTmp.Nodes.Add(tndTmp.Name & "\DAMMY", "(なし)")
                SetNodeColor(TreeCtl, tndTmp)
            Next
            If TreeCtl.Nodes.Count = 0 Then Exit Sub
            If TreeCtl.Nodes(0).IsExpanded = False Then TreeCtl.Nodes(0).Expand()
        Else
            With pclsREG
                .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                ' Mid from position 3 strips the "H:" prefix to get the day subkey. Each value
                ' name is a URL and becomes the child's key, and the text is the title after the
                ' first comma, or the whole value when it has no comma.
                .SubKey = "Software\Evdeza\DalreLio\HTTP\_History\" & Mid(ParentNode.Name, 3)
                strSKeyNames = .GetValueNames
                If strSKeyNames Is Nothing Then Exit Sub
                ReDim Preserve strVal(strSKeyNames.Length - 1)
                For intCountp = 0 To strSKeyNames.Length - 1
                    If strSKeyNames(intCountp) = "" Then Exit For
                    ' The first value that cannot be read, or that is empty, ends the listing, so
                    ' the values after it are not added.
                    If .GetValue(strSKeyNames(intCountp), "", strTempU) = False Then Exit Sub
                    If strTempU = "" Then Exit Sub
                    intCountc = InStr(1, strTempU, ",")
                    If intCountc = 0 Then
                        strDateDisp = strTempU
                    Else
                        strDateDisp = Mid(strTempU, intCountc + 1)
                        strSrcURL = Left(strTempU, intCountc - 1)
                    End If
                    tndTmp = ParentNode.Nodes.Add(strSKeyNames(intCountp), strDateDisp, strImageKeyUrl, strImageKeyUrl)
                    SetNodeColor(TreeCtl, tndTmp)
                Next
            End With
        End If
        Exit Sub
        Resume Next
    End Sub
    ''' <summary>
    ''' Returns the URL of the first parrstrRSS entry whose ID equals RSSName, or an empty string
    ''' when no entry matches.
    ''' </summary>
    Public Function GetRSSURL(ByVal RSSName As String) As String
        Dim intTemp As Integer = 0
        Dim strRF As String = ""

        For intTemp = 0 To parrstrRSS.Length - 1
            If parrstrRSS(intTemp).ID = RSSName Then
                strRF = parrstrRSS(intTemp).URL
                Exit For
            End If
        Next
        Return strRF
    End Function

    ''' <summary>
    ''' Returns the saved child order for ParentNode, or for the top level under the name "FavRoot".
    ''' The order is a Chr(1)-separated list of node names that SaveFav stores under HTTP\Fav. A
    ''' missing value yields an empty string, which ReadFavItem takes as meaning no saved order.
    ''' </summary>
    Public Function LoadFav(ByVal ParentNode As TreeNode) As String
        Dim strFavFile As String = ""
        Dim strRf As String = ""

        If ParentNode Is Nothing Then
            strFavFile = "FavRoot"
        Else
            strFavFile = ParentNode.Name
        End If
        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\DalreLio\HTTP\Fav"
            .GetValue(strFavFile, "", strRf)
        End With

        Return strRf
    End Function
    Public Function GetFavURL(ByVal FavFile As String) As String
        Dim strURL As String = ""
        Dim intCount As Integer = 0

        ' HMNET, and AUTO with the SyroZo type, read FavFile as a shortcut file's
        ' [InternetShortcut] URL entry. The bookmark-file types look the key up among the parsed
        ' records instead.
        Select Case EnvValue.FavType
            Case FAVTYPE.HMNET
            Case FAVTYPE.IE
                GoTo FFBMStep
            Case FAVTYPE.FIREFOX
                GoTo FFBMStep
            Case FAVTYPE.AUTO
                Select Case EnvValue.FavSubType
                    Case clsRegistory.FAVSubType.HMNET
                    Case clsRegistory.FAVSubType.IE
                        GoTo FFBMStep
                    Case clsRegistory.FAVSubType.FIREFOX
                        GoTo FFBMStep
                    Case Else
                        Return strURL
                End Select
            Case Else
                Return strURL
        End Select
        ' A failed read returns an empty string; ReadFavItem relies on this to decide whether a
        ' file with no known extension is a shortcut.
        If pclsREG.GetINIValue("InternetShortcut", "URL", "", strURL, FavFile) = False Then Return ""
        Return strURL

FFBMStep:
        ' Bookmark-file names are the node names ReadFavItem stored as record IDs, so the first
        ' record with that ID supplies the URL. Folders and list markers carry no URL, and a name
        ' with no matching record returns an empty string.
        For intCount = 0 To parrstrFFBM.Length - 1
            If parrstrFFBM(intCount).ID = FavFile Then
                strURL = parrstrFFBM(intCount).URL
                Exit For
            End If
        Next
        Return strURL
    End Function
    ''' <summary>
    ''' Stores the current order of ParentNode's children, or of the top-level nodes when ParentNode
    ''' is Nothing, as node names joined by Chr(1) under HTTP\Fav, in the value LoadFav reads back.
    ''' Nodes "A" and "B" give "A" &amp; Chr(1) &amp; "B".
    ''' </summary>
    Public Sub SaveFav(ByVal ParentNode As TreeNode, Optional ByVal TreeCtl As TreeView = Nothing)
        Dim strFavFile As String = ""
        Dim tndTmp As TreeNode = Nothing
        Dim strRF As String = ""

        If ParentNode Is Nothing Then
            strFavFile = "FavRoot"
            ' Without TreeCtl the top-level value is written as an empty string.
            If TreeCtl Is Nothing = False Then
                Dim intCount As Integer = 0
                For intCount = 0 To TreeCtl.Nodes.Count - 1
                    strRF = strRF & TreeCtl.Nodes(intCount).Name & Chr(1)
                Next
            End If
        Else
            strFavFile = ParentNode.Name
            ' A collapsed ParentNode is expanded first, and its children are then read from
            ' FirstNode through NextNode.
            If ParentNode.IsExpanded = False Then
                ParentNode.Expand()
            End If
            tndTmp = ParentNode.FirstNode
            Do
                If tndTmp Is Nothing Then Exit Do
                strRF = strRF & tndTmp.Name & Chr(1)
                tndTmp = tndTmp.NextNode
            Loop
        End If
        ' The trailing Chr(1) after the last name is dropped; a node without children saves an
        ' empty string.
        If Right(strRF, 1) = Chr(1) Then strRF = Left(strRF, Len(strRF) - 1)

        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\DalreLio\HTTP\Fav"
            .SetValue(strFavFile, strRF)
        End With
    End Sub
    ''' <summary>
    ''' Converts a bookmark title between plain text and HTML entities through a fixed sequence of
    ''' ConvMacro calls, each applied to the result of the one before, so the order of the steps
    ''' decides the output. ReadFavItem uses DECODE on folder and bookmark titles read from the
    ''' bookmark file.
    ''' </summary>
    Public Function ConvFavTitleForFF(ByVal TitleString As String, ByVal Mode As CFTFFFM) As String
        Dim strOutput As String = TitleString
        Select Case Mode
            Case CFTFFFM.ENCODE
                strOutput = ConvMacro(strOutput, " ", "&nbsp;")
                strOutput = ConvMacro(strOutput, """", "&quot;")
                strOutput = ConvMacro(strOutput, "<", "&lt;")
                strOutput = ConvMacro(strOutput, ">", "&gt;")
                strOutput = ConvMacro(strOutput, "&", "&amp;")
                strOutput = ConvMacro(strOutput, " ", "&nbsp;")
            Case CFTFFFM.DECODE
                ' "&nbsp" without a semicolon is also turned into a space. For example,
                ' "&quot;A&quot;" decodes to "A" in double quotes.
                strOutput = ConvMacro(strOutput, "&nbsp;", " ")
                strOutput = ConvMacro(strOutput, "&amp;", "&")
                strOutput = ConvMacro(strOutput, "&nbsp;", " ")
                strOutput = ConvMacro(strOutput, "&quot;", """")
                strOutput = ConvMacro(strOutput, "&nbsp", " ")
                strOutput = ConvMacro(strOutput, "&lt;", "<")
                strOutput = ConvMacro(strOutput, "&gt;", ">")
        End Select

        Return strOutput
    End Function

End Module
