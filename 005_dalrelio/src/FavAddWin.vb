' Lets the user add the current page to favorites, or create a folder, in one of three stores. The
' page name starts as pstrPageTitle and the target is pstrTrueURL. EnvValue.FavType, and for type
' 3 EnvValue.FavSubType, picks the store: .url files under pstrFavPath, or the shared line array
' parrstrFFBM written back to EnvValue.FavFilePath in either an HTML-list layout or a record
' layout of "#URL" and "#FOLDER" blocks. Load builds the tree and, in the list modes, snapshots
' parrstrFFBM through BackupFFBM; in those modes NewFolderKey changes only the in-memory array,
' OkKey inserts the page and rewrites the file after renaming the old one to .bak, and CancelKey
' copies the snapshot back. The list-mode branches find a folder's closing entry as the selected
' node's Name followed by "_E", and give new folders entries named that way. Saving sets
' pbolEditFavFlg, and closing clears pfrmFavAddWin.
Option Strict Off
Option Explicit On

Imports TKFP
Public Class FavAddWin

    ''' <summary>
    ''' Snapshot of parrstrFFBM taken by BackupFFBM when the list-mode tree is loaded; CancelKey
    ''' copies it back so folders added in memory by NewFolderKey are discarded. Holds indices 0 to
    ''' 10000.
    ''' </summary>
    Private marrstrFFBM(10000) As FFBM
    ''' <summary>
    ''' Result of pclsHM.SetDialogShowMode at load; FormClosing releases the mode only when this is
    ''' 1, so any other result, including the -1 stored before the call, leaves it alone.
    ''' </summary>
    Private mlngHMWindowMode As Integer = 0
    '   画面制御情報
    Private mstrCloseIcon As String = ""
    Private mstrOpenIcon As String = ""
    Private mstrHTMLIcon As String = ""

    Private Sub FavAddWin_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        '   こちらはフォーム終了後のイベント

        '   他から呼ばれても大丈夫なようにフォーム変数をクリア
        pfrmFavAddWin = Nothing

    End Sub

    ''' <summary>
    ''' Pairs with the SetDialogShowMode call made with True in Load.
    ''' </summary>
    Private Sub FavAddWin_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        '   こちらはフォーム終了前のイベント

        '   モードレスダイアログのモード解除
        If mlngHMWindowMode = 1 Then
            pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle.ToInt32, False)
        End If

    End Sub

    ''' <summary>
    ''' Sizes and places the controls from pclsCONTROL's scale and margins, fills FavTree for the
    ''' current store type, centres the form and registers help strings. File mode adds only a root
    ''' with a placeholder child that AfterExpand later replaces; the list modes read the whole tree
    ''' from parrstrFFBM at once.
    ''' </summary>
    Private Sub FavAddWin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim NewPageNode As TreeNode = Nothing
        Dim ImageKey As String = ""

        '   スケール取得
        If ScaleLabel.Width <> 60 Then pclsCONTROL.SIZEPARAM = ScaleLabel.Width / 60

        ' Reset so the flag ends up True only if this dialog saves something; OkKey and file-mode
        ' folder creation set it.
        pbolEditFavFlg = False

        If pclsOF.IsTopMost(HM_HWnd) = True Then
            '   表示中のHMは最前面属性を持つの？
            TopMost = True 'HMが最前面属性を持っていたらここのフォームも最前面指定
        End If

        '   当プログラムのウィンドウハンドルを退避
        mlngHMWindowMode = -1 '   先に事態確定
        '   モーダルダイアログの表示を実施可能？
        mlngHMWindowMode = pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle.ToInt32, True)
        pintTopWindowHwnd = Me.Handle.ToInt32

        With pclsCONTROL

            ' Design size is 400 by 200 at scale 1; with ScaleLabel 75 pixels wide, SIZEPARAM
            ' above is 75 / 60 = 1.25 and the form becomes 500 by 250.
            Me.Width = 400 * pclsCONTROL.SIZEPARAM
            Me.Height = 200 * pclsCONTROL.SIZEPARAM

            ' The width of this caption's label plus FORMMARGIN becomes the common width of all
            ' four buttons.
            Label4.Text = "新規フォルダ(&W)..."
            NewFolderKey.Width = Label4.Width + .FORMMARGIN
            OkKey.Width = NewFolderKey.Width
            CancelKey.Width = NewFolderKey.Width
            HelpKey.Width = NewFolderKey.Width
            OkKey.Height = .BUTTONHEIGHT
            CancelKey.Height = .BUTTONHEIGHT
            NewFolderKey.Height = .BUTTONHEIGHT
            HelpKey.Height = .BUTTONHEIGHT

            '   表示位置調整
            .Move(Label1, .FORMMARGIN, .FORMMARGIN, -1, -1)
            .Move(Label2, _
                  Label1.Left, _
                  Label1.Top + Label1.Height + .FORMMARGIN_H + (PageName.Height - Label2.Height) / 2, _
                  -1, _
                  -1)
            ' PageName takes the client width left after three margins, Label3's width and the
            ' button column, so the buttons placed to its right fit inside the form.
            .Move(PageName, _
                  Label2.Left + Label3.Width + .FORMMARGIN_H, _
                  Label1.Top + Label1.Height + .FORMMARGIN_H, _
                  Me.ClientRectangle.Width - (.FORMMARGIN * 3 + Label3.Width + OkKey.Width), _
                  -1)

            .Move(Label3, Label2.Left, PageName.Top + PageName.Height + .FORMMARGIN_H, -1, -1)
            ' The tree shares PageName's left edge and width and stretches from Label3's top to
            ' one margin above the bottom of the client area.
            .Move(FavTree, _
                  PageName.Left, _
                  Label3.Top, _
                  PageName.Width, _
                  Me.ClientRectangle.Height - (Label3.Top + .FORMMARGIN))

            ' Buttons stack downward from PageName's top, each FORMMARGIN_H below the one before.
            .Move(OkKey, PageName.Left + PageName.Width + .FORMMARGIN_H, PageName.Top, -1, -1)
            .Move(CancelKey, OkKey.Left, OkKey.Top + OkKey.Height + .FORMMARGIN_H, -1, -1)
            .Move(NewFolderKey, CancelKey.Left, CancelKey.Top + CancelKey.Height + .FORMMARGIN_H, -1, -1)
            .Move(HelpKey, NewFolderKey.Left, NewFolderKey.Top + NewFolderKey.Height + .FORMMARGIN_H, -1, -1)
        End With

        '   コントロール設定処理
        Dim aCtl As Control
        For Each aCtl In pclsCONTROL.GetAllControls(Me)
            If TypeOf aCtl Is Label Then
                CType(aCtl, Label).TextAlign = ContentAlignment.MiddleLeft
            End If
        Next
        ' Enter triggers OkKey and Escape triggers CancelKey, so Escape also restores parrstrFFBM.
        Me.CancelButton = CancelKey
        Me.AcceptButton = OkKey

        PageName.Text = pstrPageTitle
        '   お気に入りアイコン設定
        SetImage()
        ' Indices 0 to 2 hold the closed-folder, open-folder and HTML icons only because SetImage
        ' adds them first and in that order.
        mstrCloseIcon = FavImage.Images.Keys(0)
        mstrOpenIcon = FavImage.Images.Keys(1)
        mstrHTMLIcon = FavImage.Images.Keys(2)

        FavTree.ImageList = FavImage
        FavTree.Nodes.Clear()

        ' Case 3 defers to FavSubType by jumping into the labels inside the other cases; any other
        ' FavType, or a subtype outside 0 to 2, leaves the tree empty.
        Select Case EnvValue.FavType
            Case 0 'ファイル一覧

TYPE_FILE_LIST:

                ' File mode: the root stands for pstrFavPath and gets a "(なし)" placeholder child
                ' so it can be expanded; the Expand call below runs FavTree_AfterExpand, which
                ' swaps the placeholder for the folder's real contents.
                NewPageNode = FavTree.Nodes.Add("FavRoot", "お気に入り", ImageKey)
                SetNodeColor(FavTree, NewPageNode)
                NewPageNode = NewPageNode.Nodes.Add("(なし)")
                SetNodeColor(FavTree, NewPageNode)
                '   一覧画面を表示させる
                FavTree.SelectedNode = FavTree.Nodes(0)
                FavTree.SelectedNode.Expand()

            Case 1 'IE

TYPE_IE_LIST:

                ImageKey = FavTree.ImageList.Images.Keys(0)   ' FOLDER_CLOSE_ICON
                Dim FolderOpenIcon As String = FavTree.ImageList.Images.Keys(1)
                Dim FolderHTMLIcon As String = FavTree.ImageList.Images.Keys(2)
                FavTree.Nodes.Clear()
                NewPageNode = FavTree.Nodes.Add("FavRoot", "お気に入り", ImageKey)
                SetNodeColor(FavTree, NewPageNode)
                ' The snapshot is taken before any NewFolderKey edit, and it is what CancelKey
                ' restores.
                BackupFFBM()
                ReadFavItem(FavTree, NewPageNode, CInt(EnvValue.FavType), 1)
                FavTree.SelectedNode = FavTree.Nodes(0)
                FavTree.SelectedNode.Expand()

            Case 2 'Firefox
                ' Type 2 is shown through the same reading path as type 1, while OkKey and
                ' NewFolderKey send type 2 to their record-format branch.
                GoTo TYPE_IE_LIST
            Case 3 'Firefox

TYPE_FF_LIST:
                Select Case EnvValue.FavSubType
                    Case 0 'ファイル一覧
                        GoTo TYPE_FILE_LIST
                    Case 1 'IE
                        GoTo TYPE_IE_LIST
                    Case 2 'Firefox
                        GoTo TYPE_IE_LIST
                End Select

        End Select

        '   画面位置設定
        pclsHM.ShowCenter(Me)

        '   ヘルプ設定
        Dim strHelpString As String = ""
        With HelpCtl
            strHelpString = "お気に入りに追加するページの名前を指定します。"
            .SetHelpString(PageName, strHelpString)
            strHelpString = "追加するフォルダを指定します。「おきにいり」はお気に入りのルートとなります。"
            .SetHelpString(FavTree, strHelpString)
            strHelpString = "追加を実行します。"
            .SetHelpString(OkKey, strHelpString)
            strHelpString = "追加を止めます。"
            .SetHelpString(CancelKey, strHelpString)
            strHelpString = "新規にフォルダを作成します。"
            .SetHelpString(NewFolderKey, strHelpString)
            strHelpString = "ヘルプを表示します。"
            .SetHelpString(HelpKey, strHelpString)
        End With
    End Sub

    ''' <summary>
    ''' Copies parrstrFFBM into marrstrFFBM entry by entry, stopping after the first entry whose ID
    ''' is "END"; both branches copy, so that entry is included, and with no such entry every index
    ''' of parrstrFFBM is copied.
    ''' </summary>
    Private Sub BackupFFBM()
        'FFBMのバックアップ
        Dim lngI As Integer = 0
        For lngI = 0 To UBound(parrstrFFBM)
            If parrstrFFBM(lngI).ID = "END" Then
                '   保存用変数に設定
                marrstrFFBM(lngI) = parrstrFFBM(lngI)
                Exit For
            Else
                '   保存用変数に設定
                marrstrFFBM(lngI) = parrstrFFBM(lngI)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Checks the name, saves the page through the branch for the current store type and closes the
    ''' form. File mode writes one .url file; the list modes insert entries into parrstrFFBM at the
    ''' chosen folder, rename the old favorites file to .bak and write every SRC line before the
    ''' "EOF" entry as a new UTF-8 file. Unlike Load, FavType 2 goes to the record-format branch
    ''' here.
    ''' </summary>
    Private Sub OkKey_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkKey.Click
        Dim strPath As String = ""            '2008.06.22 要望#1646
        Dim strMessageString As String = ""
        Dim strGuideString As String = ""     '2008.06.22 要望#1647
        Dim strData As String = ""
        Dim InputNode As TreeNode = Nothing
        Dim strDate As String = ""
        Dim strFolderID As String = ""
        Dim NewFFBM(10000) As FFBM
        Dim Insertpoint As Integer = 0
        Dim Startpoint As Integer = 0
        Dim Endpoint As Integer = 0
        Dim Cnt1 As Integer = 0
        Dim Cnt2 As Integer = 0
        Dim TempStr1 As String = ""
        Dim TempStr2 As String = ""
        Dim TempStr3 As String = ""
        Dim TempStr4 As String = ""
        Dim TempStr5 As String = ""
        Dim intID As Integer = 0


        '   入力チェックを行う
        If PageName.Text = "" Then
            MsgBox("名前が入力されていません。", MsgBoxStyle.Critical, pstrMyName)
            PageName.Focus()
            Exit Sub
        End If

        Select Case EnvValue.FavType
            Case 0 'ファイル一覧
                GoTo TYPE_FILE_LIST
            Case 1 'IE
                GoTo TYPE_IE_LIST
            Case 2 'Firefox
                GoTo TYPE_FF_LIST
            Case 3 'Firefox
                Select Case EnvValue.FavSubType
                    Case 0 'ファイル一覧
                        GoTo TYPE_FILE_LIST
                    Case 1 'IE
                        GoTo TYPE_IE_LIST
                    Case 2 'Firefox
                        GoTo TYPE_FF_LIST
                End Select
                Exit Sub
            Case Else
                Exit Sub
        End Select

TYPE_FILE_LIST:
        ' From here on, error 52 (bad file name) shows the character list and leaves. Any other
        ' error shows its description and leaves.
        On Error GoTo ERROR_HANDLE

        ' In file mode a node's Name is its folder path, except the root, whose Name "FavRoot"
        ' maps to pstrFavPath.
        strFolderID = FavTree.SelectedNode.Name
        If strFolderID = "FavRoot" Then strFolderID = pstrFavPath
        strPath = strFolderID & "\" & PageName.Text & ".url"

        '   ページを追加する（既存ページは上書き）
        If pclsFS.CheckFile(strFolderID & "\" & PageName.Text & ".url") = True Then 'この場合は上書き

            strGuideString = "既に同名のお気に入りショートカットが存在します。" & vbCrLf
            strGuideString = strGuideString & "上書きしますか？"
            ' Only Yes continues; No and Cancel both return to the name box with nothing changed.
            If vbYes <> MsgBox(strGuideString, vbQuestion + vbYesNoCancel, pstrMyName) Then  '2008.06.22 要望#1647
                PageName.Focus()
                Exit Sub
            End If

            ' The old shortcut is deleted here and written again below.
            pclsFS.DeleteFile(strFolderID & "\" & PageName.Text & ".url", clsFileSystem.FILEDELETEMODE.NoMessage)

        Else

            ' A placeholder write tests whether the name works as a file name before the real
            ' content is written; on failure pclsFS.ErrorNo picks the message, and on success the
            ' test file is deleted.
            If pclsFS.TextFileWrite(strPath, "TEXT", False, clsFileSystem.FILEENCODETYPE.UTF8) = False Then

                Select Case pclsFS.ErrorNo

                    Case clsFileSystem.ERRORINDEX.FILENOTSTRING
                        strMessageString = "　名前に使用できない文字が使用されています。" & vbCrLf
                        strMessageString = strMessageString & "　「/\:*?""<>|#{}%&~」の文字は名前には使用できません。"

                    Case clsFileSystem.ERRORINDEX.FILELONGLENGTH
                        strMessageString = "　名前の文字数が多すぎます。" & vbCrLf
                        ' The allowed length is 240 minus the folder path length; for a
                        ' 40-character folder path the message says 200.
                        strMessageString = strMessageString & "　名前の文字数は、" & 240 - strFolderID.Length & "文字まで"
                        strMessageString = strMessageString & "にしてください。"

                    Case Else
                        strMessageString = "　指定のページはお気に入りへの登録ができません。" & vbCrLf & vbCrLf
                        strMessageString = strMessageString & pclsFS.ErrorMessage

                End Select

                MsgBox(strMessageString, MsgBoxStyle.Critical, pstrMyName)
                PageName.Focus()
                Exit Sub
            End If
            pclsFS.DeleteFile(strPath, clsFileSystem.FILEDELETEMODE.NoMessage)
        End If

        ' Shortcut body in two sections, each carrying pstrTrueURL, written in Shift-JIS, unlike
        ' the UTF-8 test write.
        strData = strData & "[Default]" & vbCrLf
        strData = strData & "BASEURL=" & pstrTrueURL & vbCrLf
        strData = strData & "[InternetShortcut]" & vbCrLf
        strData = strData & "URL=" & pstrTrueURL & vbCrLf

        pclsFS.TextFileWrite(strPath, strData, False, clsFileSystem.FILEENCODETYPE.SHIFTJIS)

        pbolEditFavFlg = True

        Me.Close()
        Exit Sub

TYPE_IE_LIST:
        On Error GoTo ERROR_HANDLE

        InputNode = FavTree.SelectedNode

        ' Finds the selected folder's closing entry, whose ID is the node's Name plus "_E"; if
        ' none matches, the index runs past the array and the error goes to ERROR_HANDLE. The new
        ' line is indented four spaces deeper than that entry: InStr gives the 1-based position of
        ' its first "<", so "    </DL><p>" gives Startpoint 4 and the item gets 8 spaces.
        For Cnt1 = 0 To UBound(parrstrFFBM)
            If parrstrFFBM(Cnt1).ID = InputNode.Name & "_E" Then
                Exit For
            End If
        Next

        '＜インデント量決め＞
        Startpoint = InStr(1, parrstrFFBM(Cnt1).SRC, "<") - 1

        '＜日付＞
        strDate = pclsOF.UnixTime(Now, clsOldFunction.UTM.DECODE)

        '＜追加フォルダID＞
        TempStr1 = FavTree.SelectedNode.Name

        '＜リスト追加文字列作成＞
        TempStr2 = Space(Startpoint + 4) & "<DT><A HREF=""" & pstrTrueURL _
        & """ ADD_DATE=""" & strDate _
        & """>" & ConvFavTitleForFF(PageName.Text, CFTFFFM.ENCODE) & "</A>"
        '＜リスト追加文字列作成END＞

        '＜出力先決め＆排他＞
        For Cnt2 = 0 To UBound(parrstrFFBM)
            ' The "EOF" entry itself is not copied; NewFFBM instead gets a fresh entry with ID
            ' "EOF" at the current output position.
            If parrstrFFBM(Cnt2).ID = "EOF" Then
                NewFFBM(Endpoint).ID = "EOF"
                Exit For
            End If
            ' The new item goes just before the folder's closing entry, making it the folder's
            ' last child; every later entry sits one index higher in NewFFBM than in parrstrFFBM.
            If Cnt1 = Cnt2 Then         '追加先の排他処理

                ' The item's ID is "I" followed by the same time string used for ADD_DATE, and its
                ' Parent is the selected node's Name.
                NewFFBM(Endpoint).ID = "I" & strDate
                NewFFBM(Endpoint).Parent = TempStr1
                NewFFBM(Endpoint).SRC = TempStr2
                NewFFBM(Endpoint).Title = ConvFavTitleForFF(PageName.Text, CFTFFFM.DECODE)
                NewFFBM(Endpoint).URL = pstrTrueURL

                Endpoint = Endpoint + 1
                NewFFBM(Endpoint) = parrstrFFBM(Cnt2)

                Endpoint = Endpoint + 1

            Else
                NewFFBM(Endpoint) = parrstrFFBM(Cnt2)

                Endpoint = Endpoint + 1

            End If

            '旧データ初期化
            parrstrFFBM(Cnt2).ID = ""
            parrstrFFBM(Cnt2).Parent = ""
            parrstrFFBM(Cnt2).SRC = ""
            parrstrFFBM(Cnt2).Title = ""
            parrstrFFBM(Cnt2).URL = ""

        Next Cnt2
        '＜出力先決め＆排他＞END

        '＜正規化＞
        For Cnt2 = 0 To UBound(NewFFBM)
            ' All of NewFFBM is copied back, so indices after the new "EOF" entry receive empty
            ' records; any entry whose ID starts with "LM" gets its SRC replaced by a Bookmarks
            ' heading stamped with the current time.
            parrstrFFBM(Cnt2) = NewFFBM(Cnt2)
            If "LM" = Mid(parrstrFFBM(Cnt2).ID, 1, 2) Then
                parrstrFFBM(Cnt2).SRC = "<H1 LAST_MODIFIED=""" & pclsOF.UnixTime(Now, clsOldFunction.UTM.DECODE) & """>Bookmarks</H1>"
            End If
        Next
        '＜正規化＞END

        If pclsFS.CheckFile(EnvValue.FavFilePath & ".bak") = True Then
            ' Only one backup is kept: an older .bak is deleted, then the current file is renamed
            ' to .bak before the new content is written under the original name.
            pclsFS.DeleteFile(EnvValue.FavFilePath & ".bak", clsFileSystem.FILEDELETEMODE.NoMessage)
        End If
        pclsFS.Rename(EnvValue.FavFilePath, EnvValue.FavFilePath & ".bak")


        strData = ""

        ' Output is every SRC line before the first "EOF" entry, each ended with CRLF, written as
        ' UTF-8.
        For Cnt1 = 0 To UBound(parrstrFFBM)

            If parrstrFFBM(Cnt1).ID = "EOF" Then
                Exit For
            End If

            strData = strData & parrstrFFBM(Cnt1).SRC & vbCrLf

        Next

        pclsFS.TextFileWrite(EnvValue.FavFilePath, strData, False, clsFileSystem.FILEENCODETYPE.UTF8)

        InputNode.Expand()
        InputNode.EnsureVisible()
        FavTree.SelectedNode = InputNode

        '最終更新日が変わっていることを取得できるようにする
        pbolEditFavFlg = True

        Me.Close()
        Exit Sub

TYPE_FF_LIST:

        InputNode = FavTree.SelectedNode

        ' With the root selected, the record goes just before the "EOF" entry, at the end of the
        ' file.
        If InputNode.Name = "FavRoot" Then

            '例外処理=お気に入りの一番下にリスト追加する
            For Cnt1 = 0 To UBound(parrstrFFBM)
                If parrstrFFBM(Cnt1).ID = "EOF" Then
                    Insertpoint = Cnt1
                    Exit For
                End If
            Next

        Else

            ' For any other folder the loop runs on to "EOF", so the last entry named Name plus
            ' "_E" wins; if none exists, Insertpoint stays 0 and the record goes first.
            For Cnt1 = 0 To UBound(parrstrFFBM)
                If parrstrFFBM(Cnt1).ID = InputNode.Name & "_E" Then
                    Insertpoint = Cnt1
                ElseIf parrstrFFBM(Cnt1).ID = "EOF" Then
                    Exit For
                End If
            Next

        End If

        Endpoint = Cnt1

        For Cnt1 = Endpoint To 0 Step -1
            If "ID=" = Mid(parrstrFFBM(Cnt1).SRC, 2, 3) Then

                TempStr3 = Mid(parrstrFFBM(Cnt1).SRC, 5)

                Exit For
            End If
        Next

        '＜追加フォルダID＞
        TempStr1 = FavTree.SelectedNode.Name

        '＜リスト追加文字列作成>
        TempStr2 = "#URL"
        TempStr3 = vbTab & "ID=" & CType(CInt(TempStr3) + 1, String)
        TempStr4 = vbTab & "NAME=" & PageName.Text
        TempStr5 = vbTab & "URL=" & pstrTrueURL
        '＜リスト追加文字列作成>END

        intID = 11
        ' ID lines are renumbered from 11 in file order as entries are copied, so with two ID
        ' lines above the insertion point the new record gets 13 and the next ID line after it
        ' becomes 14.
        Endpoint = 0

        For Cnt1 = 0 To UBound(parrstrFFBM)


            ' At the insertion point six entries come before the original one: the "#URL" header,
            ' a tab ID line, the NAME line, the URL line that carries the entry's ID, Parent,
            ' Title and URL, and a blank line.
            If Insertpoint = Cnt1 Then                              '追加先の排他処理

                NewFFBM(Endpoint).ID = ""
                NewFFBM(Endpoint).Parent = ""
                NewFFBM(Endpoint).SRC = TempStr2
                NewFFBM(Endpoint).Title = ""
                NewFFBM(Endpoint).URL = ""
                Endpoint = Endpoint + 1

                NewFFBM(Endpoint).ID = ""
                NewFFBM(Endpoint).Parent = ""
                NewFFBM(Endpoint).SRC = vbTab & "ID=" & intID
                NewFFBM(Endpoint).Title = ""
                NewFFBM(Endpoint).URL = ""
                Endpoint = Endpoint + 1

                NewFFBM(Endpoint).ID = ""
                NewFFBM(Endpoint).Parent = ""
                NewFFBM(Endpoint).SRC = TempStr4
                NewFFBM(Endpoint).Title = ""
                NewFFBM(Endpoint).URL = ""
                Endpoint = Endpoint + 1

                ' Only this entry has an ID, "I" plus the number just written on the ID line,
                ' which ties the record to its tree item.
                NewFFBM(Endpoint).ID = "I" & intID
                NewFFBM(Endpoint).Parent = TempStr1
                NewFFBM(Endpoint).SRC = TempStr5
                NewFFBM(Endpoint).Title = PageName.Text
                NewFFBM(Endpoint).URL = pstrTrueURL
                intID = intID + 1
                Endpoint = Endpoint + 1

                NewFFBM(Endpoint).ID = ""
                NewFFBM(Endpoint).Parent = ""
                NewFFBM(Endpoint).SRC = ""
                NewFFBM(Endpoint).Title = ""
                NewFFBM(Endpoint).URL = ""
                Endpoint = Endpoint + 1

                NewFFBM(Endpoint) = parrstrFFBM(Cnt1)
                Endpoint = Endpoint + 1

            ElseIf vbTab & "ID=" = Mid(parrstrFFBM(Cnt1).SRC, 1, 4) Then

                ' Each existing tab-prefixed ID line gets the next running number, keeping the IDs
                ' unique and in order after the insertion.
                parrstrFFBM(Cnt1).SRC = vbTab & "ID=" & intID
                NewFFBM(Endpoint) = parrstrFFBM(Cnt1)

                Endpoint = Endpoint + 1
                intID = intID + 1

            Else
                NewFFBM(Endpoint) = parrstrFFBM(Cnt1)
                Endpoint = Endpoint + 1
            End If

            ' The "EOF" entry has already been copied, so NewFFBM ends with it followed by one
            ' more entry whose ID is "EOF"; the write loop below stops at the first of them.
            If parrstrFFBM(Cnt1).ID = "EOF" Then
                NewFFBM(Endpoint).ID = "EOF"
                Exit For
            End If

            '旧データ初期化
            parrstrFFBM(Cnt1).ID = ""
            parrstrFFBM(Cnt1).Parent = ""
            parrstrFFBM(Cnt1).SRC = ""
            parrstrFFBM(Cnt1).Title = ""
            parrstrFFBM(Cnt1).URL = ""

        Next

        '旧データに戻す

        For Cnt1 = 0 To UBound(NewFFBM)
            ' Unlike the HTML-list branch, no "LM" heading is rewritten here.
            parrstrFFBM(Cnt1) = NewFFBM(Cnt1)
        Next

        ' Same single-backup rename and UTF-8 rewrite as the HTML-list branch.
        If pclsFS.CheckFile(EnvValue.FavFilePath & ".bak") = True Then
            pclsFS.DeleteFile(EnvValue.FavFilePath & ".bak", clsFileSystem.FILEDELETEMODE.NoMessage)
        End If
        pclsFS.Rename(EnvValue.FavFilePath, EnvValue.FavFilePath & ".bak")

        strData = ""
        For Cnt1 = 0 To UBound(parrstrFFBM)

            If parrstrFFBM(Cnt1).ID = "EOF" Then
                Exit For
            End If

            strData = strData & parrstrFFBM(Cnt1).SRC & vbCrLf
        Next

        pclsFS.TextFileWrite(EnvValue.FavFilePath, strData, False, clsFileSystem.FILEENCODETYPE.UTF8)

        InputNode.Expand()
        InputNode.EnsureVisible()
        FavTree.SelectedNode = InputNode

        pbolEditFavFlg = True

        Me.Close()
        Exit Sub

' Only the file and HTML-list branches set this handler; both messages leave the dialog open for
' another try.
ERROR_HANDLE:
        Select Case Err.Number
            Case 52
                strMessageString = "お気に入りの名前には次の文字は使用できません。" & vbCrLf
                strMessageString = strMessageString & "\ / : , ; * ? "" < > |"
                MsgBox(strMessageString, MsgBoxStyle.Critical, pstrMyName)
                Exit Sub
        End Select
        MsgBox(Err.Description, MsgBoxStyle.Critical, pstrMyName)
        Exit Sub

    End Sub

#Region "コントロールイベント処理"
    '   イベント処理

    Private Sub CancelKey_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelKey.Click
        'キャンセルボタン

        Dim Cnt1 As Integer

        ' Copies marrstrFFBM back into parrstrFFBM up to and including the first "END" entry, then
        ' closes without setting pbolEditFavFlg. Folders already created on disk in file mode
        ' remain.
        For Cnt1 = 0 To UBound(parrstrFFBM)
            If marrstrFFBM(Cnt1).ID = "END" Then
                '   保存用変数に設定
                parrstrFFBM(Cnt1) = marrstrFFBM(Cnt1)
                Exit For
            Else
                '   保存用変数に設定
                parrstrFFBM(Cnt1) = marrstrFFBM(Cnt1)
            End If
        Next

        '   終わり
        Me.Close()

    End Sub

    ''' <summary>
    ''' In file mode only, replaces a collapsed folder's loaded children with a single "(なし)"
    ''' placeholder, so the next expansion reloads them from disk through AfterExpand. A node with
    ''' no children, or whose first child is already the placeholder, is left alone; in the list
    ''' modes the tree stays as it was read.
    ''' </summary>
    Private Sub FavTree_AfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles FavTree.AfterCollapse

        Dim InputNode As TreeNode = Nothing

        Select Case EnvValue.FavType
            Case 0 'ファイル一覧
                GoTo TYPE_FILE_LIST
            Case 1 'IE(バイナリデータの為ダミー)
            Case 2 'Firefox(バイナリデータの為ダミー)
            Case 3 'Firefox
                Select Case EnvValue.FavSubType
                    Case 0 'ファイル一覧
                        GoTo TYPE_FILE_LIST
                    Case 1 'IE(バイナリデータの為ダミー)
                    Case 2 'Firefox(バイナリデータの為ダミー)
                End Select
        End Select
        Exit Sub

TYPE_FILE_LIST:

        InputNode = e.Node
        If InputNode.Nodes.Count = 0 Then Exit Sub          'しまるサブフォルダが存在しない場合

        '子ノードが存在する（＝サブフォルダ有り）とき
        If "(なし)" = InputNode.FirstNode.Text Then Exit Sub

        '   しまられるサブフォルダが存在する場合、項目の削除
        While InputNode.GetNodeCount(False) <> 0  'FirstItem以降をすべて削除
            ' Removing the first child until none remain clears the whole subtree, since
            ' grandchildren go with their parents.
            InputNode.Nodes.RemoveAt(InputNode.FirstNode.Index)
        End While
        InputNode = InputNode.Nodes.Add("(なし)")
        SetNodeColor(FavTree, InputNode)

        Exit Sub

    End Sub

    ''' <summary>
    ''' In file mode only, removes the node's first child, which is expected to be the "(なし)"
    ''' placeholder from Load or AfterCollapse, and has ReadFavItem add the folder's real contents.
    ''' If nothing was added the node collapses again, and AfterCollapse returns at once because the
    ''' node has no children.
    ''' </summary>
    Private Sub FavTree_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles FavTree.AfterExpand
        Dim NewpageNode As TreeNode = Nothing

        Select Case EnvValue.FavType
            Case 0 'ファイル一覧
                GoTo TYPE_FILE_LIST
            Case 1 'IE(バイナリデータの為ダミー)
            Case 2 'Firefox(バイナリデータの為ダミー)
            Case 3 'Firefox
                Select Case EnvValue.FavSubType
                    Case 0 'ファイル一覧
                        GoTo TYPE_FILE_LIST
                    Case 1 'IE(バイナリデータの為ダミー)
                    Case 2 'Firefox(バイナリデータの為ダミー)
                End Select
            Case Else
                Exit Sub
        End Select
        Exit Sub

TYPE_FILE_LIST:

        NewpageNode = e.Node
        NewpageNode.Nodes.RemoveAt(NewpageNode.FirstNode.Index)

        ReadFavItem(FavTree, e.Node, EnvValue.FavType, 1)

        If e.Node.GetNodeCount(False) = 0 Then
            e.Node.Collapse()
            Exit Sub
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Opens this dialog's topic in the HTML help file at pstrHTMLHelpPath.
    ''' </summary>
    Private Sub HelpKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpKey.Click

        Help.ShowHelp(New Control, pstrHTMLHelpPath, HelpNavigator.Topic, "/html/FAVADDWIN.html")

    End Sub

    ''' <summary>
    ''' Asks for a folder name through InputWin and adds the folder under the selected node, using
    ''' the same store dispatch as OkKey. File mode creates the folder on disk at once; the list
    ''' modes only insert entries into parrstrFFBM and a node into FavTree, so the folder reaches
    ''' the favorites file when OkKey writes it and is dropped if CancelKey restores the snapshot.
    ''' </summary>
    Private Sub NewFolderKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewFolderKey.Click

        Dim InputNode As TreeNode = Nothing
        Dim InputFolderPos As String = ""              '   入力先（親）フォルダ ポジション
        Dim InputFolderName As String = ""             '   入力フォルダ名
        Dim NewFolderID As String = ""
        Dim TempStr1 As String = ""
        Dim NewFFBM(10000) As FFBM
        Dim Startpoint As Integer = 0
        Dim Insertpoint As Integer = 0
        Dim Cnt1 As Integer = 0
        Dim Cnt2 As Integer = 0
        Dim TempStr2 As String = ""
        Dim TempStr3 As String = ""
        Dim TempStr4 As String = ""
        Dim TempStr5 As String = ""
        Dim TempStr6 As String = ""
        Dim TempStr7 As String = ""
        Dim intID As Integer = 0


        '   新規フォルダ処理
        InputNode = FavTree.SelectedNode
        ' The root maps to pstrFavPath; any other node's Name is used as it stands, which is a
        ' folder path only in file mode.
        If InputNode.Name = "FavRoot" Then
            '   ページ入力処理
            InputFolderPos = pstrFavPath
        Else
            '   ページ入力処理
            InputFolderPos = InputNode.Name
        End If

        Select Case EnvValue.FavType
            Case 0 'ファイル一覧
                GoTo TYPE_FILE_LIST
            Case 1 'IE
                GoTo TYPE_IE_LIST
            Case 2 'Firefox
                GoTo TYPE_FF_LIST
            Case 3 'Firefox
                Select Case EnvValue.FavSubType
                    Case 0 'ファイル一覧
                        GoTo TYPE_FILE_LIST
                    Case 1 'IE
                        GoTo TYPE_IE_LIST
                    Case 2 'Firefox
                        GoTo TYPE_FF_LIST
                End Select
                Exit Sub
            Case Else
                Exit Sub
        End Select

TYPE_FILE_LIST:

        ' InputWin reads its settings from these globals and returns its result in pintIWKeyCode
        ' and pstrIWInputString; a key code of 0 means nothing was entered.
        pstrIWCFolder = InputFolderPos
        pintIWInputMode = IWM_FAVMAKEFOLDER
        pfrmInputWin = Nothing  '   これを指定しておかねば、HMの作成が優先
        pfrmInputWin = New InputWin
        pfrmInputWin.ShowDialog()
        If pintIWKeyCode = 0 Then
            '   入力が行われなかった場合
            Exit Sub
        End If

        '   新規フォルダ名を取得
        InputFolderName = pstrIWInputString

        GetAttr(InputFolderPos)

        pclsFS.CreateFolder(InputFolderPos & "\" & InputFolderName)

        If Not pclsFS.CheckFolder(InputFolderPos & "\" & InputFolderName) Then
            MsgBox("フォルダの作成に失敗しました。", MsgBoxStyle.Critical, pstrMyName)
            Exit Sub
        Else
            SetAttr(InputFolderPos & "\" & InputFolderName, vbReadOnly)
        End If

        ' The node key is the new folder's full path, keeping the file-mode rule that a node's
        ' Name is its path, and the icons are the closed and open folder images.
        InputNode = InputNode.Nodes.Add(InputFolderPos & "\" & InputFolderName, InputFolderName, mstrCloseIcon, mstrOpenIcon)
        SetNodeColor(FavTree, InputNode)

        FavTree.SelectedNode = InputNode

        InputNode.EnsureVisible()
        PageName.Focus()

        '   終わり
        pbolEditFavFlg = True   'お気に入りメニュー最終更新日変更のため
        Exit Sub


TYPE_IE_LIST:

        pstrIWCFolder = ""
        pintIWInputMode = IWM_FAVMAKEFOLDER
        pfrmInputWin = New InputWin
        pfrmInputWin.ShowDialog()

        If pintIWKeyCode = 0 Then
            '   入力が行われなかった場合
            Exit Sub
        End If

        '   新規フォルダ名を取得
        InputFolderName = pstrIWInputString

        '＜追加先の決定＞
        For Insertpoint = 0 To UBound(parrstrFFBM)
            ' As in OkKey, the folder goes just before the selected folder's closing entry.
            If parrstrFFBM(Insertpoint).ID = InputNode.Name & "_E" Then
                Exit For
            End If
        Next

        '＜インデント量決め＞
        Startpoint = InStr(1, parrstrFFBM(Insertpoint).SRC, "<") - 1

        '＜日付＞
        NewFolderID = pclsOF.UnixTime(Now, clsOldFunction.UTM.DECODE)

        '＜追加フォルダID＞
        TempStr1 = FavTree.SelectedNode.Name

        '＜リスト追加文字列作成＞
        TempStr2 = Space(Startpoint + 4) & "<DT><H3 ADD_DATE=""" & pclsOF.UnixTime(Now, clsOldFunction.UTM.DECODE) _
        & """>" & ConvFavTitleForFF(InputFolderName, CFTFFFM.ENCODE) & "</H3>"
        ' The folder is written as a heading line, an opening list line and a closing list line,
        ' all four spaces deeper than the parent's closing entry.
        TempStr3 = Space(Startpoint + 4) & "<DL><p>"
        TempStr4 = Space(Startpoint + 4) & "</DL><p>"
        '＜リスト追加文字列作成END＞

        '＜出力先決め＆排他＞
        For Cnt1 = 0 To UBound(parrstrFFBM)
            If parrstrFFBM(Cnt1).ID = "EOF" Then
                NewFFBM(Cnt2).ID = "EOF"
                Exit For
            End If
            If Insertpoint = Cnt1 Then         '追加先の排他処理

                ' IDs are the parent's Name, "F" and the time string, with "_S" and "_E" for the
                ' opening and closing lines; for parent Name P and time string T, the node is
                ' named P & "F" & T, so selecting it later finds the closing entry P & "F" & T &
                ' "_E".
                NewFFBM(Cnt2).ID = TempStr1 & "F" & NewFolderID
                NewFFBM(Cnt2).Parent = TempStr1
                NewFFBM(Cnt2).SRC = TempStr2
                NewFFBM(Cnt2).Title = ConvFavTitleForFF(InputFolderName, CFTFFFM.DECODE)
                NewFFBM(Cnt2).URL = ""

                Cnt2 = Cnt2 + 1

                NewFFBM(Cnt2).ID = TempStr1 & "F" & NewFolderID & "_S"
                NewFFBM(Cnt2).Parent = ""
                NewFFBM(Cnt2).SRC = TempStr3
                NewFFBM(Cnt2).Title = ""
                NewFFBM(Cnt2).URL = ""

                Cnt2 = Cnt2 + 1

                NewFFBM(Cnt2).ID = TempStr1 & "F" & NewFolderID & "_E"
                NewFFBM(Cnt2).Parent = ""
                NewFFBM(Cnt2).SRC = TempStr4
                NewFFBM(Cnt2).Title = ""
                NewFFBM(Cnt2).URL = ""

                Cnt2 = Cnt2 + 1

                NewFFBM(Cnt2) = parrstrFFBM(Cnt1)

                Cnt2 = Cnt2 + 1

            Else
                NewFFBM(Cnt2) = parrstrFFBM(Cnt1)

                Cnt2 = Cnt2 + 1

            End If

            '旧データ初期化
            parrstrFFBM(Cnt1).ID = ""
            parrstrFFBM(Cnt1).Parent = ""
            parrstrFFBM(Cnt1).SRC = ""
            parrstrFFBM(Cnt1).Title = ""
            parrstrFFBM(Cnt1).URL = ""

        Next
        '＜出力先決め＆排他＞END

        '＜正規化＞
        For Cnt1 = 0 To UBound(NewFFBM)
            parrstrFFBM(Cnt1) = NewFFBM(Cnt1)
            If "LM" = Mid(parrstrFFBM(Cnt1).ID, 1, 2) Then
                parrstrFFBM(Cnt1).SRC = "<H1 LAST_MODIFIED=""" & pclsOF.UnixTime(Now, clsOldFunction.UTM.DECODE) & """>Bookmarks</H1>"
            End If
        Next
        '＜正規化＞END

        '   新規項目追加
        InputNode = InputNode.Nodes.Add(TempStr1 & "F" & NewFolderID, _
                InputFolderName, mstrCloseIcon, mstrOpenIcon)
        SetNodeColor(FavTree, InputNode)
        InputNode.Parent.Expand()
        InputNode.EnsureVisible()
        FavTree.SelectedNode = InputNode

        Exit Sub


TYPE_FF_LIST:

        pstrIWCFolder = ""
        pintIWInputMode = IWM_FAVMAKEFOLDER
        pfrmInputWin = New InputWin
        pfrmInputWin.ShowDialog()

        If pintIWKeyCode = 0 Then
            '   入力が行われなかった場合
            Exit Sub
        End If

        '   新規フォルダ名を取得
        InputFolderName = pstrIWInputString

        '＜フォルダ追加解析＞
        If InputNode.Name = "FavRoot" Then
            '例外処理=お気に入りの一番下にリスト追加する
            For Cnt1 = 0 To UBound(parrstrFFBM)
                If parrstrFFBM(Cnt1).ID = "EOF" Then
                    Insertpoint = Cnt1
                    Exit For
                End If
            Next
        Else
            ' Insertion point rules match OkKey's record-format branch: the root appends before
            ' "EOF", otherwise the last matching "_E" entry wins, or index 0 if none matches.
            For Cnt1 = 0 To UBound(parrstrFFBM)
                If parrstrFFBM(Cnt1).ID = InputNode.Name & "_E" Then
                    Insertpoint = Cnt1
                ElseIf parrstrFFBM(Cnt1).ID = "EOF" Then
                    Exit For
                End If
            Next
        End If

        For Cnt2 = Cnt1 To 0 Step -1

            '最後のIDを取得
            If "ID=" = Mid(parrstrFFBM(Cnt2).SRC, 2, 3) Then

                NewFolderID = Mid(parrstrFFBM(Cnt2).SRC, 5)

                Exit For

            End If
        Next

        '＜追加フォルダID＞
        TempStr1 = FavTree.SelectedNode.Name

        '＜リスト追加文字列作成＞
        TempStr2 = "#FOLDER"
        TempStr3 = vbTab & "ID=" & CType(NewFolderID, Integer) + 1
        TempStr4 = vbTab & "NAME=" & InputFolderName
        TempStr5 = ""
        TempStr6 = "-"
        TempStr7 = ""
        intID = 11

        ' Numbering restarts at 11 as in OkKey, and the new folder takes the next number at its
        ' position.
        Cnt2 = 0

        For Cnt1 = 0 To UBound(parrstrFFBM)

            ' Six entries go before the original one: "#FOLDER", the ID line, the NAME line
            ' carrying the folder's ID, an empty "_S" entry, a "-" line as the "_E" entry and a
            ' blank line. With intID at 13 here, the folder's ID is the parent's Name followed by
            ' "F13".
            If Insertpoint = Cnt1 Then                '追加先の排他処理

                NewFFBM(Cnt2).ID = ""
                NewFFBM(Cnt2).Parent = ""
                NewFFBM(Cnt2).SRC = TempStr2
                NewFFBM(Cnt2).Title = ""
                NewFFBM(Cnt2).URL = ""

                Cnt2 = Cnt2 + 1

                NewFFBM(Cnt2).ID = ""
                NewFFBM(Cnt2).Parent = ""
                NewFFBM(Cnt2).SRC = vbTab & "ID=" & intID
                NewFFBM(Cnt2).Title = ""
                NewFFBM(Cnt2).URL = ""

                Cnt2 = Cnt2 + 1

                NewFFBM(Cnt2).ID = TempStr1 & "F" & intID
                NewFFBM(Cnt2).Parent = TempStr1
                NewFFBM(Cnt2).SRC = TempStr4
                NewFFBM(Cnt2).Title = InputFolderName
                NewFFBM(Cnt2).URL = ""

                Cnt2 = Cnt2 + 1

                NewFFBM(Cnt2).ID = TempStr1 & "F" & intID & "_S"
                NewFFBM(Cnt2).Parent = ""
                NewFFBM(Cnt2).SRC = TempStr5
                NewFFBM(Cnt2).Title = ""
                NewFFBM(Cnt2).URL = ""

                Cnt2 = Cnt2 + 1

                NewFFBM(Cnt2).ID = TempStr1 & "F" & intID & "_E"
                NewFFBM(Cnt2).Parent = ""
                NewFFBM(Cnt2).SRC = TempStr6
                NewFFBM(Cnt2).Title = ""
                NewFFBM(Cnt2).URL = ""

                Cnt2 = Cnt2 + 1

                NewFFBM(Cnt2).ID = ""
                NewFFBM(Cnt2).Parent = ""
                NewFFBM(Cnt2).SRC = TempStr7
                NewFFBM(Cnt2).Title = ""
                NewFFBM(Cnt2).URL = ""

                Cnt2 = Cnt2 + 1

                NewFFBM(Cnt2) = parrstrFFBM(Cnt1)

                Cnt2 = Cnt2 + 1

                ' Kept so the tree node added below gets the same key as the folder's entry: the
                ' parent's Name, "F" and the number.
                NewFolderID = "F" & intID

                intID = intID + 1

            ElseIf vbTab & "ID=" = Mid(parrstrFFBM(Cnt1).SRC, 1, 4) Then
                'IDの振り直し
                parrstrFFBM(Cnt1).SRC = vbTab & "ID=" & intID
                ' Existing ID lines are renumbered with the running counter, as in OkKey.
                NewFFBM(Cnt2) = parrstrFFBM(Cnt1)

                Cnt2 = Cnt2 + 1
                intID = intID + 1

            Else

                NewFFBM(Cnt2) = parrstrFFBM(Cnt1)
                Cnt2 = Cnt2 + 1

            End If

            If parrstrFFBM(Cnt1).ID = "EOF" Then
                NewFFBM(Cnt2).ID = "EOF"
                Exit For
            End If

            '旧データ初期化
            parrstrFFBM(Cnt1).ID = ""
            parrstrFFBM(Cnt1).Parent = ""
            parrstrFFBM(Cnt1).SRC = ""
            parrstrFFBM(Cnt1).Title = ""
            parrstrFFBM(Cnt1).URL = ""

        Next

        '旧データに戻す
        For Cnt1 = 0 To UBound(NewFFBM)
            ' Unlike the HTML-list branch, no "LM" heading is refreshed, and nothing is written to
            ' disk until OkKey runs.
            parrstrFFBM(Cnt1) = NewFFBM(Cnt1)
        Next

        '   新規項目追加
        InputNode = InputNode.Nodes.Add(TempStr1 & NewFolderID, _
                InputFolderName, mstrCloseIcon, mstrOpenIcon)
        SetNodeColor(FavTree, InputNode)
        InputNode.Parent.Expand()
        InputNode.EnsureVisible()
        FavTree.SelectedNode = InputNode

        Exit Sub

    End Sub

    ''' <summary>
    ''' Fills FavImage with the closed and open forms of pstrMyPath's folder icon under keys built
    ''' from their handles, the icon the system gives an .html file under "ICON:HTML", and a
    ''' resource icon under "ICON:RSS". Load reads the first three keys by position, so this order
    ''' must be kept.
    ''' </summary>
    Private Sub SetImage()
        '   お気に入りアイコン設定
        Dim aIcon As System.Drawing.Icon = Nothing
        Dim strKey As String = ""
        Dim strDummyFilePath As String = ""

        '   ＣＬＯＳＥ状態アイコン
        aIcon = pclsSYS.GetIcon(pstrMyPath & "\", _
                                clsSystem.SHGFI.SHGFI_ICON Or clsSystem.SHGFI.SHGFI_SMALLICON)
        strKey = "ICON:" & aIcon.Handle.ToString
        AddImage(FavImage, strKey, aIcon)

        '   ＯＰＥＮ状態アイコン
        aIcon = pclsSYS.GetIcon(pstrMyPath & "\", _
                                clsSystem.SHGFI.SHGFI_ICON Or clsSystem.SHGFI.SHGFI_OPENICON Or clsSystem.SHGFI.SHGFI_SMALLICON)
        strKey = "ICON:" & aIcon.Handle.ToString
        AddImage(FavImage, strKey, aIcon)

        '   ＨＴＭＬアイコン（ユニークに一つ）
        strDummyFilePath = pstrTempDir & "\temp.html"
        ' A small HTML file is written to pstrTempDir so GetIcon can return the icon tied to that
        ' file type.
        pclsFS.TextFileWrite(strDummyFilePath, "<html>tempfile</html>", False, clsFileSystem.FILEENCODETYPE.SHIFTJIS)
        aIcon = pclsSYS.GetIcon(strDummyFilePath, _
                                clsSystem.SHGFI.SHGFI_ICON Or clsSystem.SHGFI.SHGFI_SMALLICON)
        strKey = "ICON:HTML"
        AddImage(FavImage, strKey, aIcon)

        'RSSアイコン
        strKey = "ICON:RSS"
        AddImage(FavImage, strKey, My.Resources.ico101.ToBitmap)

    End Sub

    ''' <summary>
    ''' Selecting the whole name means typing replaces the suggested page title.
    ''' </summary>
    Private Sub PageName_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageName.GotFocus
        PageName.SelectAll()
    End Sub
End Class
