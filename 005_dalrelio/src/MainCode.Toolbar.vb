' Holds shared helpers for the toolbar window and the module's common checks. RefreshToolbar
' rebuilds a ToolStrip from a comma-separated token list kept in the current user's registry,
' SaveToolbarBuf writes the current item order back as the same tokens, and SetToolbarImage fills
' the ImageList whose keys the rebuilt buttons use. After a rebuild, SetToolbar2 sizes the address
' and search placeholders from the space left on the strip and lays the form's real address box,
' search box and progress bar over them, so it must run after the items exist. GetFormObject finds
' open forms by handle or name, and the other routines use it to test whether a window is open.
' BreakHttpLoadFile raises the shared pbolCancelFlg, and InfoErrorLog appends timestamped lines to
' the file named by pstrErrorLogFileName.
Partial Module MainCode

    '/* ============================================================================================== */
    '/*  main code (part.2)                                                                            */
    '/* ============================================================================================== */
    Function CheckCallHwnd(ParentHwnd As Integer) As Boolean
        ' Decides whether ParentHwnd belongs to an accepted host process. The executable name from
        ' pclsOF.GetExeFileName is lowercased and searched for each of four fixed file names, so a
        ' match anywhere in the returned string counts, including inside a full path. When none
        ' matches, pbolDebugFlg still lets any caller through; otherwise the result is False.
        Dim strExeFileName As String = ""

        '/* --------------------------------------------- */
        '/*  秀丸ウィンドウかチェック                     */
        '/* --------------------------------------------- */
        strExeFileName = pclsOF.GetExeFileName(ParentHwnd)
        ' Only the searched string is lowercased, and the names being sought are already
        ' lowercase, so vbBinaryCompare still matches regardless of letter case; an upper-case
        ' path ending in the first name is a hit.
        If InStr(1, LCase(strExeFileName), "hidemaru.exe", vbBinaryCompare) <> 0 Then
            Return True
        ElseIf InStr(1, LCase(strExeFileName), "turukame.exe", vbBinaryCompare) <> 0 Then
            Return True
        ElseIf InStr(1, LCase(strExeFileName), "maruo.exe", vbBinaryCompare) <> 0 Then
            Return True
        ElseIf InStr(1, LCase(strExeFileName), "syrozo.exe", vbBinaryCompare) <> 0 Then
            Return True
        ElseIf pbolDebugFlg = True Then
            Return True
        Else
            Return False
        End If
    End Function

    '/* ============================================================================================== */
    '/*  ツールバー設定を保存                                                                          */
    '/* ============================================================================================== */
    Sub SaveToolbarBuf(ToolbarCtl As ToolStrip)
        ' Turns the toolbar into the token string that RefreshToolbar parses. Each recognised item
        ' adds its token plus a comma, in item order, and the result is stored in the current
        ' user's registry. For example, PREV, NEXT, a SPACE separator and HELP give "PREV,NEXT,
        ' ,HELP" once the trailing comma is dropped.
        Dim i As Short = 0
        Dim strBuffer As String = ""

        ' Errors from the registry and log calls are skipped, so saving does not interrupt the
        ' caller; the closing OK log line is still attempted after a failed step.
        On Error Resume Next
        InfoErrorLog("C MC:STB")
        ' An empty strip stores nothing, and whatever list was saved before stays in place.
        If 0 = ToolbarCtl.Items.Count Then
            Return
        End If

        '/* --------------------------------------------- */
        '/*  ツールバーのアイテムを取得                   */
        '/* --------------------------------------------- */
        For i = 0 To CShort(ToolbarCtl.Items.Count - 1)
            ' SPACE separators are saved as a single-space token. Other items whose name is not
            ' listed here add nothing to the saved string.
            Select Case ToolbarCtl.Items(i).Name
                Case TB_HTTP_PREV
                    strBuffer = strBuffer & "PREV,"
                Case TB_HTTP_NEXT
                    strBuffer = strBuffer & "NEXT,"
                Case TB_HTTP_STOP
                    strBuffer = strBuffer & "STOP,"
                Case TB_HTTP_FAV
                    strBuffer = strBuffer & "FAV,"
                Case TB_HTTP_SRC
                    strBuffer = strBuffer & "SRC,"
                Case TB_HTTP_RELOAD
                    strBuffer = strBuffer & "RELOAD,"
                Case TB_PUBLIC_SETUP
                    strBuffer = strBuffer & "SETUP,"
                Case TB_PUBLIC_HELP
                    strBuffer = strBuffer & "HELP,"
                Case TB_HTTP_HIST
                    strBuffer = strBuffer & "HIST,"
                Case TB_HTTP_RSS
                    strBuffer = strBuffer & "RSS,"
                Case TB_HTTP_ADDRESS
                    strBuffer = strBuffer & "ADDRESS,"
                Case TB_HTTP_SEARCHBOX
                    strBuffer = strBuffer & "SEARCHBOX,"
                Case Else
                    ' RefreshToolbar names separators "SPACE" plus their position, so this prefix
                    ' test catches all of them. Separators inside the help drop-down are not
                    ' top-level items and never reach this loop.
                    If ToolbarCtl.Items(i).Name.StartsWith("SPACE") Then
                        strBuffer = strBuffer & " ,"
                    End If
            End Select
        Next

        '/* --------------------------------------------- */
        '/*  語尾の「,」を除去                           */
        '/* --------------------------------------------- */
        If "," = Mid(strBuffer, Len(strBuffer), 1) Then
            ' Every token ends with exactly one comma, so removing the last character leaves a
            ' clean list.
            strBuffer = Mid(strBuffer, 1, Len(strBuffer) - 1)
        End If

        '/* --------------------------------------------- */
        '/*  レジストリに保存                             */
        '/* --------------------------------------------- */
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = REGSUBKEY_WINSIZE
        ' The default list is not stored as a value. The entry is removed instead, and
        ' RefreshToolbar then gets TB_DEF_IMAGE through its GetValue fallback, which gives the
        ' same layout.
        If TB_DEF_IMAGE <> strBuffer Then
            pclsREG.SetValue(REGKEY_TOOLBARBUTTONOPTION, strBuffer)
        Else
            pclsREG.DeleteKey(REGKEY_TOOLBARBUTTONOPTION)
        End If

        InfoErrorLog("S MC:STB(OK)")
    End Sub

    '/* ============================================================================================== */
    '/*  β有効期限チェック                                                                            */
    '/* ============================================================================================== */
    Function CheckBetaLimit() As Boolean
        ' Shows the notice and returns False when DateDiff counts zero or fewer days from now to
        ' pdateBetaLimit. A limit on the same calendar day, or on any earlier day, already blocks;
        ' a limit several days ahead returns True with no message.
        If 0 >= DateDiff(DateInterval.Day, Now(), pdateBetaLimit) Then
            MsgBox("このβ版は使用期限が過ぎています。" & vbNewLine & _
                   "最新のβ版にバージョンアップするか、正式版へ移行してください。" & vbNewLine & vbNewLine & _
                   "お手数おかけしますがよろしくお願いします。", MsgBoxStyle.Information, pstrMyName)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Strips tab, carriage-return and line-feed characters from a TextBox, so a pasted "host"
    ''' followed by a line break becomes the single-line "host". Other control types are left
    ''' unchanged, and the text is written back even when nothing was removed.
    ''' </summary>
    Sub CheckFTPParam(ByRef FTPParam As Control)
        If TypeOf FTPParam Is TextBox Then
            Dim strFTPParam As String = FTPParam.Text
            strFTPParam = strFTPParam.Replace(vbTab, "")
            strFTPParam = strFTPParam.Replace(vbCr, "")
            strFTPParam = strFTPParam.Replace(vbLf, "")
            FTPParam.Text = strFTPParam
        End If
    End Sub

    '/* ============================================================================================== */
    '/*  ツールバーアイコンを読込/設定                                                                */
    '/* ============================================================================================== */
    Sub SetToolbarImage(ImageCtl As ImageList)
        ' Refills the image list from embedded resources under the same keys that RefreshToolbar
        ' assigns as ImageKey; the constant names must match for icons to appear. Clearing first
        ' lets the routine run again without adding a key twice. The size is set before any image
        ' is added, so every icon is stored 25 pixels wide and ENV_HTTPKEY_CTRL_H high.
        Dim ImgSize As New Size
        Dim ImageList As ImageList = ImageCtl

        ImgSize.Width = 25
        ImgSize.Height = ENV_HTTPKEY_CTRL_H
        ImageList.Images.Clear()
        ImageList.ImageSize = ImgSize
        ImageList.Images.Add(TBIMG_HTTP_PREV, My.Resources.TBIMG_HTTP_PREV)
        ImageList.Images.Add(TBIMG_HTTP_NEXT, My.Resources.TBIMG_HTTP_NEXT)
        ImageList.Images.Add(TBIMG_HTTP_STOP, My.Resources.TBIMG_HTTP_STOP)
        ImageList.Images.Add(TBIMG_HTTP_FAV, My.Resources.TBIMG_HTTP_FAV)
        ImageList.Images.Add(TBIMG_HTTP_RELOAD, My.Resources.TBIMG_HTTP_RELOAD)
        ImageList.Images.Add(TBIMG_HTTP_SAVE, My.Resources.TBIMG_HTTP_SAVE)
        ImageList.Images.Add(TBIMG_HTTP_FORM, My.Resources.TBIMG_HTTP_FORM)
        ImageList.Images.Add(TBIMG_PUBLIC_SETUP, My.Resources.TBIMG_PUBLIC_SETUP)
        ImageList.Images.Add(TBIMG_PUBLIC_HELP, My.Resources.TBIMG_PUBLIC_HELP)
        ImageList.Images.Add(TBIMG_HTTP_HIST, My.Resources.TBIMG_HTTP_HIST)
        ImageList.Images.Add(TBIMG_HTTP_RSS, My.Resources.TBIMG_HTTP_RSS)
        ImageList.Images.Add(TBIMG_HTTP_SRC, My.Resources.TBIMG_HTTP_SRC)
        ImageList.Images.Add(TBIMG_HTTP_BOX, My.Resources.TBIMG_HTTP_BOX)
    End Sub

    '/* ============================================================================================== */
    '/*  フォームインスタンスを取得                                                                   */
    '/* ============================================================================================== */
    Function GetFormObject(ByVal FormHwnd As Integer, FormName As String) As Form
        ' Searches Application.OpenForms and returns the first form whose window handle equals
        ' FormHwnd. When FormHwnd is 0, it instead returns the first form whose Name equals
        ' FormName. Nothing means no open form matched. A nonzero handle takes priority, and
        ' FormName is then ignored.
        Dim Form2 As Form = Nothing

        ' With both keys empty there is nothing to search for.
        If 0 = FormHwnd And "" = FormName Then
            Return Nothing
        End If

        If 0 <> FormHwnd Then
            '/* --------------------------------------------- */
            '/*  ウィンドウハンドルで検索                     */
            '/* --------------------------------------------- */
            For Each Form2In As Form In Application.OpenForms
                Form2 = Form2In
                ' The Integer argument is widened to IntPtr so it can be compared with the form's
                ' handle.
                If Form2.Handle = CType(FormHwnd, IntPtr) Then
                    Exit For
                End If
                ' Reset after each miss, so a loop that ends without a match returns Nothing
                ' rather than the last form visited.
                Form2 = Nothing
            Next

        ElseIf "" <> FormName And Form2 Is Nothing Then
            '/* --------------------------------------------- */
            '/*  フォーム名で検索                             */
            '/* --------------------------------------------- */
            For Each Form2In As Form In Application.OpenForms
                Form2 = Form2In
                If Form2.Name = FormName Then
                    Exit For
                End If
                Form2 = Nothing
            Next
        End If

        Return Form2
    End Function

    '/* ============================================================================================== */
    '/*  HTTP取得を中止                                                                               */
    '/* ============================================================================================== */
    Function BreakHttpLoadFile() As Boolean
        ' Requests cancellation of the running fetch and returns True when it did so. There are
        ' two routes. When pstrHMSKey is set, the flag is raised and "END" is written under that
        ' value name in REGSUBKEY_TEMP, where a reader of that registry value can see the stop.
        ' Otherwise the downloader window's mode decides. If neither route applies, the function
        ' ends without a Return and yields False, the Boolean default.
        On Error Resume Next

        If "" <> pstrHMSKey Then
            pbolCancelFlg = True
            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            pclsREG.SubKey = REGSUBKEY_TEMP
            pclsREG.SetValue(pstrHMSKey, "END")
            ' DoEvents pumps pending window messages, so code that is waiting in a message loop
            ' can see pbolCancelFlg before this returns.
            Application.DoEvents()
            Return True
        End If

        ' The lookup by form name guards the use of the shared pfrmDWin reference below. Only its
        ' LOADING and CONVERTING modes are interrupted; any other mode leaves the flag untouched.
        Dim frmBeta As Form = GetFormObject(0, "DWin")
        If Not (frmBeta Is Nothing) Then
            '/* --------------------------------------------- */
            '/*  ダウンローダウィンドウの表示中なら中止       */
            '/* --------------------------------------------- */
            Select Case pfrmDWin.Mode
                Case DloadMode.LOADING
                    pbolCancelFlg = True
                    Application.DoEvents()
                    Return True
                Case DloadMode.CONVERTING
                    pbolCancelFlg = True
                    Application.DoEvents()
                    Return True
            End Select
            frmBeta = Nothing
        End If
    End Function

    '/* ============================================================================================== */
    '/*  ツールバー再描画                                                                             */
    '/* ============================================================================================== */
    Sub RefreshToolbar(ToolbarCtl As ToolStrip, ImageCtl As ImageList)
        ' Rebuilds every toolbar item from the saved token list and attaches the image list. It
        ' then hands off to SetToolbar2 for layout and to the toolbar form for event wiring.
        ' Tokens are matched exactly and case-sensitively, so unknown tokens, and empty strings
        ' between doubled commas, create nothing. Clearing the strip replaces all items with new
        ' objects, so their events must be attached again, which SetToolbarEvent does at the end.
        Dim i As Integer = 0
        Dim strBuf As String = ""
        Dim strToolBar As String() = {}
        Dim bolBtnChecked As Boolean = False

        Dim tbButton As New ToolStripButton
        Dim tbSplitb As New ToolStripSplitButton
        Dim tbSep As New ToolStripSeparator
        Dim tbMenuItem As New ToolStripMenuItem
        Dim tbLabel As New ToolStripLabel
        Dim tbProgressBar As New ToolStripProgressBar

        '/* --------------------------------------------- */
        '/*  レジストリからボタン情報を取得               */
        '/* --------------------------------------------- */
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = REGSUBKEY_WINSIZE
        ' TB_DEF_IMAGE is passed as the fallback for an absent value, and the next check also
        ' covers a stored empty string. A missing entry, which SaveToolbarBuf leaves for the
        ' default layout, and an empty entry both end up as the default.
        pclsREG.GetValue(REGKEY_TOOLBARBUTTONOPTION, TB_DEF_IMAGE, strBuf)
        If "" = strBuf Then
            strBuf = TB_DEF_IMAGE
        End If
        ' For example, "PREV,NEXT, ,HELP" splits into four tokens, and the third, a single space,
        ' becomes a separator.
        strToolBar = Split(strBuf, ",")

        '/* --------------------------------------------- */
        '/*  ツールバーアイコン追加                       */
        '/* --------------------------------------------- */
        If Not (GetFormObject(0, "FavWin") Is Nothing) Then
            bolBtnChecked = True
        End If
        ToolbarCtl.Items.Clear()
        ToolbarCtl.ImageList = ImageCtl
        ' Scaled from a 25 by 14 base by pclsCONTROL.SIZEPARAM. CInt rounds halves to even, so a
        ' factor of 1.5 gives 38 by 21.
        ToolbarCtl.ImageScalingSize = New Size(CInt(25 * pclsCONTROL.SIZEPARAM), CInt(14 * pclsCONTROL.SIZEPARAM))
        For i = 0 To UBound(strToolBar)
            Select Case strToolBar(i)
                Case "PREV"
                    '/* --------------------------------------------- */
                    '/*  戻るボタン                                   */
                    '/* --------------------------------------------- */
                    tbButton = New ToolStripButton
                    tbButton.Name = TB_HTTP_PREV
                    tbButton.ImageKey = TBIMG_HTTP_PREV
                    tbButton.ToolTipText = "戻る (Alt+Left)"
                    ToolbarCtl.Items.Add(tbButton)

                Case "NEXT"
                    '/* --------------------------------------------- */
                    '/*  進むボタン                                   */
                    '/* --------------------------------------------- */
                    tbButton = New ToolStripButton
                    tbButton.Name = TB_HTTP_NEXT
                    tbButton.ImageKey = TBIMG_HTTP_NEXT
                    tbButton.ToolTipText = "進む (Alt+Right)"
                    ToolbarCtl.Items.Add(tbButton)

                Case "ADDRESS"
                    '/* --------------------------------------------- */
                    '/*  アドレスバー                                 */
                    '/* --------------------------------------------- */
                    tbLabel = New ToolStripLabel
                    tbLabel.Name = TB_HTTP_ADDRESS
                    tbLabel.ToolTipText = "アドレス (Alt+D)"
                    ' AutoSize is off so the fixed width holds. 100 is only a starting value,
                    ' which SetToolbar2 replaces based on the free space. The label stays empty
                    ' and just reserves room for the real address box laid over it.
                    tbLabel.AutoSize = False
                    tbLabel.Text = ""
                    tbLabel.Width = 100
                    ToolbarCtl.Items.Add(tbLabel)

                Case "SEARCHBOX"
                    '/* --------------------------------------------- */
                    '/*  検索ボックス                                 */
                    '/* --------------------------------------------- */
                    tbLabel = New ToolStripLabel
                    ' Same placeholder scheme as the address label, here reserving room for the
                    ' real search box.
                    tbLabel.Name = TB_HTTP_SEARCHBOX
                    tbLabel.ToolTipText = "検索 (Alt+G)"
                    tbLabel.AutoSize = False
                    tbLabel.Text = ""
                    tbLabel.Width = 100
                    ToolbarCtl.Items.Add(tbLabel)

                Case "RELOAD"
                    '/* --------------------------------------------- */
                    '/*  再読込ボタン                                 */
                    '/* --------------------------------------------- */
                    tbButton = New ToolStripButton
                    tbButton.Name = TB_HTTP_RELOAD
                    tbButton.ImageKey = TBIMG_HTTP_RELOAD
                    tbButton.ToolTipText = "更新 (F5 or Ctrl+R)"
                    ToolbarCtl.Items.Add(tbButton)

                Case "STOP"
                    '/* --------------------------------------------- */
                    '/*  中止ボタン                                   */
                    '/* --------------------------------------------- */
                    tbButton = New ToolStripButton
                    tbButton.Name = TB_HTTP_STOP
                    tbButton.ImageKey = TBIMG_HTTP_STOP
                    tbButton.ToolTipText = "中止 (Esc)"
                    ToolbarCtl.Items.Add(tbButton)

                Case "SRC"
                    '/* --------------------------------------------- */
                    '/*  ソース                                       */
                    '/* --------------------------------------------- */
                    If pclsHM.Major > 7 Then
                        tbButton = New ToolStripButton
                        tbButton.Name = TB_HTTP_SRC
                        tbButton.ImageKey = TBIMG_HTTP_SRC
                        tbButton.ToolTipText = "このページのソースを開く (Ctrl+S)"
                        ToolbarCtl.Items.Add(tbButton)
                    End If

                Case "FAV"
                    '/* --------------------------------------------- */
                    '/*  お気に入り                                   */
                    '/* --------------------------------------------- */
                    tbButton = New ToolStripButton
                    tbButton.Name = TB_HTTP_FAV
                    tbButton.ImageKey = TBIMG_HTTP_FAV
                    tbButton.ToolTipText = "お気に入り (Ctrl+I)"
                    ToolbarCtl.Items.Add(tbButton)
                    ' Checked only when the favorites window is open and showing the favorites
                    ' view. HIST and RSS below follow the same rule, each with its own mode value.
                    If True = bolBtnChecked And FVM.FAV = pintFavViewMode Then
                        tbButton.Checked = True
                    End If

                Case "HIST"
                    '/* --------------------------------------------- */
                    '/*  ブラウズ履歴                                 */
                    '/* --------------------------------------------- */
                    tbButton = New ToolStripButton
                    tbButton.Name = TB_HTTP_HIST
                    tbButton.ImageKey = TBIMG_HTTP_HIST
                    tbButton.ToolTipText = "履歴 (Ctrl+H)"
                    ToolbarCtl.Items.Add(tbButton)
                    If True = bolBtnChecked And FVM.HIS = pintFavViewMode Then
                        tbButton.Checked = True
                    End If

                Case "RSS"
                    '/* --------------------------------------------- */
                    '/*  RSSリーダー                                  */
                    '/* --------------------------------------------- */
                    tbButton = New ToolStripButton
                    tbButton.Name = TB_HTTP_RSS
                    tbButton.ImageKey = TBIMG_HTTP_RSS
                    tbButton.ToolTipText = "RSSリーダ (Ctrl+J)"
                    ToolbarCtl.Items.Add(tbButton)
                    If True = bolBtnChecked And FVM.RSS = pintFavViewMode Then
                        tbButton.Checked = True
                    End If

                Case "SETUP"
                    '/* --------------------------------------------- */
                    '/*  システムボタン                               */
                    '/* --------------------------------------------- */
                    tbButton = New ToolStripButton
                    tbButton.Name = TB_PUBLIC_SETUP
                    tbButton.ImageKey = TBIMG_PUBLIC_SETUP
                    tbButton.ToolTipText = "詳細"
                    ToolbarCtl.Items.Add(tbButton)

                Case "HELP"
                    '/* --------------------------------------------- */
                    '/*  ヘルプボタン                                 */
                    '/* --------------------------------------------- */
                    tbSplitb = New ToolStripSplitButton
                    tbSplitb.Name = TB_PUBLIC_HELP
                    tbSplitb.ImageKey = TBIMG_PUBLIC_HELP
                    tbSplitb.ToolTipText = "ヘルプ"
                    ' The help entry is a split button whose drop-down holds four menu items with
                    ' a separator between each pair. Only the separator before the about entry
                    ' gets a name, TB_MENU_SWDLG_LINE.
                    With tbSplitb
                        tbMenuItem = New ToolStripMenuItem
                        tbMenuItem.Name = TB_MENU_HELP
                        tbMenuItem.Text = "ヘルプの表示"
                        .DropDownItems.Add(tbMenuItem)

                        tbSep = New ToolStripSeparator
                        .DropDownItems.Add(tbSep)

                        tbMenuItem = New ToolStripMenuItem
                        tbMenuItem.Name = TB_MENU_VERSIONCHECK
                        tbMenuItem.Text = "最新バージョンの確認..."
                        .DropDownItems.Add(tbMenuItem)

                        tbSep = New ToolStripSeparator
                        .DropDownItems.Add(tbSep)

                        tbMenuItem = New ToolStripMenuItem
                        tbMenuItem.Name = TB_MENU_SWDLG
                        tbMenuItem.Text = "送金登録..."
                        .DropDownItems.Add(tbMenuItem)

                        tbSep = New ToolStripSeparator
                        tbSep.Name = TB_MENU_SWDLG_LINE
                        .DropDownItems.Add(tbSep)

                        tbMenuItem = New ToolStripMenuItem
                        tbMenuItem.Name = TB_MENU_ABOUT
                        tbMenuItem.Text = pstrMyName & "について..."
                        .DropDownItems.Add(tbMenuItem)
                    End With
                    ToolbarCtl.Items.Add(tbSplitb)

                Case " "
                    '/* --------------------------------------------- */
                    '/*  スペース                                     */
                    '/* --------------------------------------------- */
                    tbSep = New ToolStripSeparator
                    ' Appending the position keeps separator names distinct; tokens at indexes 2
                    ' and 5 give SPACE2 and SPACE5. SaveToolbarBuf recognises both by the SPACE
                    ' prefix.
                    tbSep.Name = "SPACE" & i
                    ToolbarCtl.Items.Add(tbSep)
            End Select
        Next

        '/* --------------------------------------------- */
        '/*  アドレスバー/検索ボックスの幅を計算          */
        '/* --------------------------------------------- */
        SetToolbar2()

        '/* --------------------------------------------- */
        '/*  1つ目のコントロールの幅を取得               */
        '/* --------------------------------------------- */
        pintButtonWidth = ToolbarCtl.Items(0).Width

        '/* --------------------------------------------- */
        '/*  イベントプロシージャを追加設定               */
        '/* --------------------------------------------- */
        pfrmToolbarWin.SetToolbarEvent()
    End Sub

    '/* ============================================================================================== */
    '/*  ツールバー再描画                                                                             */
    '/* ============================================================================================== */
    Sub SetToolbar2()
        ' Sizes the address and search placeholder labels so they share the strip's free width. It
        ' then positions the form's real AddressBar, SearchBox, their labels and HPBar over the
        ' strip. It does nothing unless the toolbar form is open and its strip sits directly in
        ' the panel named TBPanel.
        If Nothing Is GetFormObject(0, "ToolbarWin") Then
            Return
        End If
        If pfrmToolbarWin.TB.Parent.Name <> "TBPanel" Then
            Return
        End If

        Dim i As Integer = 0
        Dim RestWidth As Integer = 0
        Dim tbLabel1 As ToolStripLabel = Nothing
        Dim tbLabel2 As ToolStripLabel = Nothing

        With pfrmToolbarWin
            With .TB
                '/* ------------------------------------------- */
                '/*  アドレスバー/検索ボックスを探す            */
                '/* ------------------------------------------- */
                tbLabel1 = CType(.Items(TB_HTTP_ADDRESS), ToolStripLabel)
                tbLabel2 = CType(.Items(TB_HTTP_SEARCHBOX), ToolStripLabel)

                '/* ------------------------------------------- */
                '/*  アドレスバー/検索ボックス以外の幅を取得    */
                '/* ------------------------------------------- */
                RestWidth = 0
                ' Sums the widths of every item except the two placeholders. A further 80 pixels
                ' are held back when the free space i is worked out.
                For i = 0 To .Items.Count - 1
                    Select Case .Items(i).Name
                        Case TB_HTTP_ADDRESS
                        Case TB_HTTP_SEARCHBOX
                        Case Else
                            RestWidth = RestWidth + .Items(i).Bounds.Width
                    End Select
                Next

                '/* ------------------------------------------- */
                '/*  アドレスバー/検索ボックスの幅を算出        */
                '/* ------------------------------------------- */
                i = .Width - (RestWidth + 80)
                ' Free space i falls into four bands: above 400, below 200, 200 to 400, and zero
                ' or less. For example, a strip 1000 wide whose other items sum to 320 gives i =
                ' 1000 - 400 = 600. That is the roomy band, so with both items present the address
                ' gets 400 and search gets 200.
                If 0 < i Then
                    '/* --------------------------------------- */
                    '/*  ウィンドウの余白が収まる              */
                    '/* --------------------------------------- */
                    If 400 < i Then
                        '/* ------------------------------------- */
                        '/*  幅に余裕あり                         */
                        '/* ------------------------------------- */
                        If (Not (tbLabel1 Is Nothing)) And (Not (tbLabel2 Is Nothing)) Then
                            '/* ----------------------------------*/
                            '/*  アドレスバーと検索ボックスを    */
                            '/* ----------------------------------*/
                            .Items(TB_HTTP_ADDRESS).Width = i - 200
                            .Items(TB_HTTP_SEARCHBOX).Width = 200
                        ElseIf (Not (tbLabel1 Is Nothing)) And (tbLabel2 Is Nothing) Then
                            '/* ----------------------------------*/
                            '/*  アドレスバーのみの場合          */
                            '/* ----------------------------------*/
                            .Items(TB_HTTP_ADDRESS).Width = i
                        ElseIf (tbLabel1 Is Nothing) And (Not (tbLabel2 Is Nothing)) Then
                            '/* ----------------------------------*/
                            '/*  検索ボックスのみの場合          */
                            '/* ----------------------------------*/
                            .Items(TB_HTTP_SEARCHBOX).Width = 200
                        End If
                    ElseIf (i / 2) < 100 Then
                        '/* ----------------------------------*/
                        '/*  100以下にならないよう制御      */
                        '/* ----------------------------------*/
                        If (Not (tbLabel1 Is Nothing)) And (Not (tbLabel2 Is Nothing)) Then
                            ' Here i is between 0 and 200. Both items get the 100 floor even when
                            ' together they exceed i. A single item takes i only if i exceeds 100,
                            ' so i = 150 gives 150 and i = 80 gives 100.
                            .Items(TB_HTTP_ADDRESS).Width = 100
                            .Items(TB_HTTP_SEARCHBOX).Width = 100
                        ElseIf (Not (tbLabel1 Is Nothing)) And (tbLabel2 Is Nothing) Then
                            '/* ----------------------------------*/
                            '/*  アドレスバーのみの場合          */
                            '/* ----------------------------------*/
                            If 100 < i Then
                                .Items(TB_HTTP_ADDRESS).Width = i
                            Else
                                .Items(TB_HTTP_ADDRESS).Width = 100
                            End If
                        ElseIf (tbLabel1 Is Nothing) And (Not (tbLabel2 Is Nothing)) Then
                            '/* ----------------------------------*/
                            '/*  検索ボックスのみの場合          */
                            '/* ----------------------------------*/
                            If 100 < i Then
                                .Items(TB_HTTP_SEARCHBOX).Width = i
                            Else
                                .Items(TB_HTTP_SEARCHBOX).Width = 100
                            End If
                        End If
                    Else
                        '/* ------------------------------------- */
                        '/*  それ以外                             */
                        '/* ------------------------------------- */
                        If (Not (tbLabel1 Is Nothing)) And (Not (tbLabel2 Is Nothing)) Then
                            ' In the 200 to 400 band, both items split i, and CInt rounds halves
                            ' to even, so i = 301 gives 150 each. A lone address takes all of i,
                            ' while a lone search box is capped at 200.
                            .Items(TB_HTTP_ADDRESS).Width = CInt(i / 2)
                            .Items(TB_HTTP_SEARCHBOX).Width = CInt(i / 2)
                        ElseIf (Not (tbLabel1 Is Nothing)) And (tbLabel2 Is Nothing) Then
                            .Items(TB_HTTP_ADDRESS).Width = i
                        ElseIf (tbLabel1 Is Nothing) And (Not (tbLabel2 Is Nothing)) Then
                            If 200 < i Then
                                .Items(TB_HTTP_SEARCHBOX).Width = 200
                            Else
                                .Items(TB_HTTP_SEARCHBOX).Width = i
                            End If
                        End If
                    End If
                Else
                    ' With no free space, each present item falls back to 100.
                    If (Not (tbLabel1 Is Nothing)) Then
                        .Items(TB_HTTP_ADDRESS).Width = 100
                    End If
                    If (Not (tbLabel2 Is Nothing)) Then
                        .Items(TB_HTTP_SEARCHBOX).Width = 100
                    End If
                End If
            End With

            '/* ------------------------------------------- */
            '/*  アドレスバー/検索ボックスの表示を制御      */
            '/* ------------------------------------------- */
            If tbLabel1 Is Nothing Then
                ' The real address and search controls are separate from the strip and are shown
                ' only when their placeholder exists. Removing the ADDRESS token from the saved
                ' list therefore hides the address box as well.
                .AddressBar.Visible = False
            Else
                .AddressBar.Visible = True
            End If
            If tbLabel2 Is Nothing Then
                .SearchBox.Visible = False
            Else
                .SearchBox.Visible = True
            End If

            '/* ------------------------------------------- */
            '/*  アドレスバー/検索ボックスの位置を調整      */
            '/* ------------------------------------------- */
            RestWidth = 0
            With .TB
                For i = 0 To CInt(.Items.Count - 1)
                    If 0 = i Then
                        '/* ------------------------------- */
                        '/*  1つめのコントロールの左位置   */
                        '/* ------------------------------- */
                        RestWidth = .Items(i).Bounds.Left
                        ' The running x starts at the first item's left edge; an edge under 3 is
                        ' replaced by 9.
                        If RestWidth < 3 Then
                            RestWidth = 9
                        End If
                    End If

                    '/* ------------------------------- */
                    '/*  アドレスバー                   */
                    '/* ------------------------------- */
                    Select Case .Items(i).Name
                        ' Each overlay takes the x where its placeholder begins, because RestWidth
                        ' has not yet added this item's width. The overlay's width is copied from
                        ' the placeholder that SetToolbar2 sized above.
                        Case TB_HTTP_ADDRESS
                            pfrmToolbarWin.AddressBar.Left = RestWidth
                            ' Vertical centering rounds halves away from zero: a 31-pixel strip
                            ' and a 22-pixel box give 4.5, so Top becomes 5. The caption label
                            ' then shares the box's top-left corner.
                            pfrmToolbarWin.AddressBar.Top = CInt(Math.Round((pfrmToolbarWin.TB.Height - pfrmToolbarWin.AddressBar.Height) / 2, MidpointRounding.AwayFromZero))
                            pfrmToolbarWin.AddressBar.Width = .Items(i).Width
                            pfrmToolbarWin.AddressLabel.Left = pfrmToolbarWin.AddressBar.Left
                            pfrmToolbarWin.AddressLabel.Top = pfrmToolbarWin.AddressBar.Top
                        Case TB_HTTP_SEARCHBOX
                            pfrmToolbarWin.SearchBox.Left = RestWidth
                            pfrmToolbarWin.SearchBox.Top = CInt(Math.Round((pfrmToolbarWin.TB.Height - pfrmToolbarWin.SearchBox.Height) / 2, MidpointRounding.AwayFromZero))
                            pfrmToolbarWin.SearchBox.Width = .Items(i).Width
                            pfrmToolbarWin.SearchBoxLabel.Left = pfrmToolbarWin.SearchBox.Left
                            pfrmToolbarWin.SearchBoxLabel.Top = pfrmToolbarWin.SearchBox.Top
                    End Select

                    ' Advances by the item's Width to reach the next item's x; the earlier sum
                    ' used Bounds.Width.
                    RestWidth = RestWidth + .Items(i).Width
                Next
                ' HPBar is pinned to the strip's right edge and aligned with the top of the first
                ' item, so Items(0) must exist here, just as RefreshToolbar needs it for
                ' pintButtonWidth.
                pfrmToolbarWin.HPBar.Left = pfrmToolbarWin.TB.Width - pfrmToolbarWin.HPBar.Width
                pfrmToolbarWin.HPBar.Top = pfrmToolbarWin.TB.Top + pfrmToolbarWin.TB.Items(0).Bounds.Top
                pfrmToolbarWin.Refresh()
            End With
        End With
    End Sub

    '/* ============================================================================================== */
    '/*  コントロール情報の書き込み(InfoErrorLog)                                                     */
    '/* ============================================================================================== */
    Public Sub InfoErrorLog(Message As String)
        ' Appends one timestamped UTF-8 line to pstrErrorLogFileName. Any failure is skipped by On
        ' Error Resume Next, so logging does not raise errors to callers such as SaveToolbarBuf.
        On Error Resume Next

        Dim strFileName As String = pstrErrorLogFileName
        Dim strMessage As String = ""

        ' Outside debug and beta runs, a line is written only when EnvValue.ErrorLogOpt is
        ' nonzero. Either flag forces logging regardless of that option.
        If (False = pbolDebugFlg) And (False = pbolBetaFlg) Then
            If 0 = EnvValue.ErrorLogOpt Then
                Exit Sub
            End If
        End If

        '/* --------------------------------------------- */
        '/*  サイズがオーバーしたらログを削除            */
        '/* --------------------------------------------- */
        If 1048756 < CInt(pclsFS.GetFileInfo(strFileName, clsFileSystem.GFIII.Length)) Then
            pclsFS.DeleteFile(strFileName, clsFileSystem.FILEDELETEMODE.NoMessage)
            strMessage = Format(Now, "yyyy/MM/dd HH:mm:ss") & " DELETE LOG" & vbNewLine
            pclsFS.TextFileWrite(strFileName, strMessage, True, clsFileSystem.FILEENCODETYPE.UTF8)
        End If

        '/* --------------------------------------------- */
        '/*  ログデータを追記モードで作成                */
        '/* --------------------------------------------- */
        strMessage = Format(Now, "yyyy/MM/dd HH:mm:ss") & " " & _
                     Message & vbNewLine
        ' The line is the timestamp in yyyy/MM/dd HH:mm:ss form, one space and the message. A call
        ' with "C MC:STB" writes the current time followed by " C MC:STB".
        pclsFS.TextFileWrite(strFileName, strMessage, True, clsFileSystem.FILEENCODETYPE.UTF8)
    End Sub

End Module
