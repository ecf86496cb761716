' Turns key presses from the toolbar, the favorites tree and other controls into viewer actions:
' navigating, toggling the favorites, history and RSS side window, reloading, opening dialogs,
' moving focus and launching help. MainKeyEvent checks the key code first, then the sending
' control's Name and the modifier mask, and its Boolean result reports whether the key was
' consumed. Much of the work is handed to the shared pclsHM object with the HMT_HWnd handle,
' usually after BreakHttpLoadFile has stopped any pending load. The side-window keys read and
' write the shared pintFavViewMode, which later keys such as F5, Shift+F10 and Alt+Q, X and L
' depend on. MakeHTMLHelpCmdLine builds the compiled-help address used by F1.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VBFixedString = Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString
Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices

Partial Module MainCode

    'SECTION: ツールバーコントロール
    'SECTION: お気に入り管理ウィンドウコントロール
    Public pfrmFavWin As FavWin                 'お気に入り管理ウィンドウオブジェクト
    'SECTION: SWInfoウィンドウ
    Public pfrmSWInfoWin As SWInfoWin
    'SECTION: Enum
    Public pintFavViewMode As FVM
    'SECTION: Coolapi定数
    'SECTION: オブジェクト
    'SECTION: Boolean
    'SECTION: String
    'SECTION: Integer

    'SECTION: Boolean

    'SECTION: String

    'SECTION: ﾒｲﾝｳｨﾝﾄﾞｳｲﾍﾞﾝﾄ
    Public Function MainKeyEvent(ByVal AControl As Object, ByVal KeyCode As Short, ByVal Shift As Short) As Boolean
        ' Only the F1 branch uses this; it holds the argument passed to hh.exe.
        Dim strCmndnStr As String = ""

        ' Shift follows the VB6 KeyDown mask: 0 is no modifier, 1 is Shift, 2 is Ctrl and 4 is
        ' Alt. Combinations add up, so Ctrl+Alt+X gives 6 and matches none of the Alt-only tests.
        ' Any branch that never assigns the result leaves it at the function's default of False,
        ' so the key counts as not handled.
        Select Case KeyCode
            Case System.Windows.Forms.Keys.Enter
                ' AControl is late-bound under Option Strict Off, so Name and Text are looked up
                ' at run time. A control without those members would raise an error here.
                Select Case AControl.Name
                    Case "AddressBar"
                        If Shift = 0 Then
                            'URLだったら
                            BreakHttpLoadFile()
                            ' Text that lacks all four scheme prefixes gets one added before
                            ' navigation. The test is an exact match on the leftmost characters.
                            If "http://" <> VB.Left(AControl.Text, Len("http://")) AndAlso "https://" <> VB.Left(AControl.Text, Len("https://")) AndAlso "file://" <> VB.Left(AControl.Text, Len("file://")) AndAlso "ftp://" <> VB.Left(AControl.Text, Len("ftp://")) Then
                                If VB.Mid(AControl.Text, 2, 2) = ":\" Then
                                    AControl.Text = "file://" & AControl.Text
                                ElseIf VB.Left(AControl.Text, 2) = "\\" Then
                                    AControl.Text = "file://" & AControl.Text
                                Else
                                    AControl.Text = "http://" & AControl.Text
                                End If
                            End If
                            ' The text is saved to the toolbar history and the list is reloaded
                            ' before the navigation command is sent, so the history stores the
                            ' address with its added prefix.
                            SetToolbarHistory(AControl.Text)
                            LoadToolbarHistory()
                            pclsHM.SendCommand(HMT_HWnd, 4113, 0)
                            MainKeyEvent = True
                        End If
                    Case "SearchBox"
                        If Shift = 0 Then
                            StartInetSearch(pfrmToolbarWin.SearchBox.Text)
                            MainKeyEvent = True
                        End If
                    ' Only unmodified Enter acts on the selected node, which may be Nothing and is
                    ' passed as it is.
                    Case "FavTree"
                        If Shift = 0 Then
                            FavTree_EnterPress(pfrmFavWin.FavTree.SelectedNode)
                            MainKeyEvent = True
                        Else
                            '一応本体が反応しないよう無視
                            '(MainKeyEvent=Trueだと以後の処理がなくなる)
                            MainKeyEvent = True
                        End If
                    Case Else
                End Select
            ' Escape is left alone in the text boxes and the tree so they keep their own Escape
            ' handling. In any other control, an unmodified Escape only stops the current load.
            Case System.Windows.Forms.Keys.Escape
                Select Case AControl.Name
                    Case "AddressBar", "SearchBox", "FavTree", "ABox"
                    Case Else
                        If Shift = 0 Then
                            BreakHttpLoadFile()
                            MainKeyEvent = True
                        End If
                End Select
            ' Ctrl+I, Ctrl+H and Ctrl+J share one pattern for favorites, history and RSS. If the
            ' side window is not open, it is shown in that mode. If it is open in the same mode,
            ' it is hidden and the mode is set to -1. If it is open in another mode, only the mode
            ' is switched. SetFavWinViewMode then applies the resulting mode. These keys work only
            ' from the four named controls.
            Case System.Windows.Forms.Keys.I
                Select Case AControl.Name
                    Case "AddressBar", "SearchBox", "FavTree", "ABox"
                        If Shift = 2 Then
                            If GetFormObject(0, "FavWin") Is Nothing Then
                                pintFavViewMode = FVM.FAV
                                ShowSideWindow(pintFavViewMode, 1)
                            Else
                                If pintFavViewMode = False Then
                                    pintFavViewMode = -1
                                    ShowSideWindow(pintFavViewMode, 0)
                                Else
                                    pintFavViewMode = FVM.FAV
                                End If
                            End If
                            SetFavWinViewMode()
                            MainKeyEvent = True
                        End If
                End Select
            Case System.Windows.Forms.Keys.H
                Select Case AControl.Name
                    Case "AddressBar", "SearchBox", "FavTree", "ABox"
                        If Shift = 2 Then
                            ' The history toggle is also blocked while pbolFavWinLoadFlg is set,
                            ' but the key is still consumed so nothing else reacts to it.
                            If pbolFavWinLoadFlg = True Then
                                '初期表示が終了していなければ何もしない
                                MainKeyEvent = True
                            Else
                                If GetFormObject(0, "FavWin") Is Nothing Then
                                    pintFavViewMode = FVM.HIS
                                    ShowSideWindow(pintFavViewMode, 1)
                                Else
                                    If pintFavViewMode = FVM.HIS Then
                                        pintFavViewMode = -1
                                        ShowSideWindow(pintFavViewMode, 0)
                                    Else
                                        pintFavViewMode = FVM.HIS
                                    End If
                                End If
                                SetFavWinViewMode()
                                MainKeyEvent = True
                            End If
                        End If
                End Select
            Case System.Windows.Forms.Keys.J
                Select Case AControl.Name
                    Case "AddressBar", "SearchBox", "FavTree", "ABox"
                        If Shift = 2 Then
                            If GetFormObject(0, "FavWin") Is Nothing Then
                                pintFavViewMode = FVM.RSS
                                ShowSideWindow(pintFavViewMode, 1)
                            Else
                                If pintFavViewMode = FVM.RSS Then
                                    pintFavViewMode = -1
                                    ShowSideWindow(pintFavViewMode, 0)
                                Else
                                    pintFavViewMode = FVM.RSS
                                End If
                            End If
                            SetFavWinViewMode()
                            MainKeyEvent = True
                        End If
                End Select
            ' Ctrl+S stops loading and sends command 4116. Unlike F5, it does not set
            ' pbolWantReload.
            Case System.Windows.Forms.Keys.S
                Select Case AControl.Name
                    Case "AddressBar", "SearchBox", "FavTree", "ABox"
                        If Shift = 2 Then
                            BreakHttpLoadFile()
                            pclsHM.SendCommand(HMT_HWnd, 4116, 0)
                            MainKeyEvent = True
                        End If
                End Select
            ' F5 normally stops loading, sets pbolWantReload and sends ENV_HTTPKEY_CTRL_I.
            ' RSSReload runs instead only when three things hold: the RSS view is active, the side
            ' window exists, and the selected node's ImageKey is "ICON:RSS". A Nothing selection
            ' maps to "" and so takes the page-reload path.
            Case System.Windows.Forms.Keys.F5
                Select Case AControl.Name
                    Case "AddressBar", "SearchBox", "FavTree", "ABox"
                        If Shift = 0 Then
                            Select Case pintFavViewMode
                                Case FVM.RSS
                                    If Not GetFormObject(0, "FavWin") Is Nothing Then
                                        Select Case If(pfrmFavWin.FavTree.SelectedNode Is Nothing, "", pfrmFavWin.FavTree.SelectedNode.ImageKey)
                                            Case "ICON:RSS"
                                                RSSReload()
                                            Case Else
                                                BreakHttpLoadFile()
                                                pbolWantReload = True
                                                pclsHM.SendCommand(HMT_HWnd, ENV_HTTPKEY_CTRL_I, 0)
                                        End Select
                                    Else
                                        BreakHttpLoadFile()
                                        pbolWantReload = True
                                        pclsHM.SendCommand(HMT_HWnd, ENV_HTTPKEY_CTRL_I, 0)
                                    End If
                                Case Else
                                    BreakHttpLoadFile()
                                    pbolWantReload = True
                                    pclsHM.SendCommand(HMT_HWnd, ENV_HTTPKEY_CTRL_I, 0)
                            End Select
                            MainKeyEvent = True
                        End If
                End Select
            ' Backspace is left to the text boxes for editing. From any other control, with any
            ' modifier, it stops loading and sends command 4100, the same command Alt+Left sends.
            Case System.Windows.Forms.Keys.Back
                Select Case AControl.Name
                    Case "AddressBar", "SearchBox", "ABox"
                    Case Else
                        BreakHttpLoadFile()
                        pclsHM.SendCommand(HMT_HWnd, 4100, 0)
                        MainKeyEvent = True
                End Select
            Case System.Windows.Forms.Keys.F1
                If AControl.Name = "FavTree" Then
                    If Shift = 0 Then
                        ' The help ID "FAVWIN" selects html/FAVWIN.html inside the help file at
                        ' pstrHTMLHelpPath, and hh.exe opens it in a normal window.
                        strCmndnStr = MakeHTMLHelpCmdLine(pstrHTMLHelpPath, "FAVWIN")
                        pclsSYS.ShellEx("hh.exe", strCmndnStr, clsSystem.SHEX.shexWSNormal, False, 0)
                        MainKeyEvent = True
                    End If
                End If
            Case System.Windows.Forms.Keys.F10
                If AControl.Name = "FavTree" Then
                    ' Shift+F10 opens the tree's context menu only when one of the three known
                    ' view modes is set. With mode -1 the key is not consumed.
                    If Shift = 1 Then
                        Select Case pintFavViewMode
                            Case FVM.FAV, FVM.HIS, FVM.RSS
                                pfrmFavWin.FavTree.ContextMenuStrip.Show()
                                MainKeyEvent = True
                        End Select
                    End If
                End If
            Case System.Windows.Forms.Keys.Q
                If Shift = 4 Then
                    If AControl.Name = "FavTree" Then
                        Select Case pintFavViewMode
                            Case FVM.FAV, FVM.HIS
                                ShowDialog("faveditwin", 1, 0)
                                MainKeyEvent = True
                            Case FVM.RSS
                                ' When the RSS tree has no nodes, a notice box appears instead of
                                ' the organize dialog. Either way the key is consumed.
                                If pfrmFavWin.FavTree.Nodes.Count = 0 Then
                                    MsgBox("整理対象となるRSSフィードが登録されていません。", MsgBoxStyle.Information, pstrMyName)
                                Else
                                    ShowDialog("faveditwin", 1, 0)
                                End If
                                MainKeyEvent = True
                        End Select
                    End If
                End If
            Case System.Windows.Forms.Keys.X
                If Shift = 4 Then
                    If AControl.Name = "FavTree" Then
                        Select Case pintFavViewMode
                            Case FVM.FAV
                                ' In favorites mode, Alt+X is consumed only when pstrFavPath is
                                ' set. Adding also needs pstrTrueURL; when that is empty, an error
                                ' box appears and nothing is added.
                                If pstrFavPath <> "" Then
                                    If pstrTrueURL = "" Then
                                        MsgBox("現在開いているページのURLを取得できませんでした。", MsgBoxStyle.Critical, pstrMyName)
                                    Else
                                        AddKeyFunction()
                                    End If
                                    MainKeyEvent = True
                                End If
                            Case FVM.HIS
                                ' In history mode, the add happens only while the side window
                                ' exists. Focus then returns to the tree so it stays the active
                                ' control.
                                If Not GetFormObject(0, "FavWin") Is Nothing Then
                                    AddKeyFunction()
                                    pfrmFavWin.FavTree.Focus()
                                    MainKeyEvent = True
                                End If
                            Case FVM.RSS
                                'RSS追加ウィンドウを表示する
                                ShowDialog("rssaddwin", 1, 0)
                                MainKeyEvent = True
                        End Select
                    End If
                End If
            Case System.Windows.Forms.Keys.L
                If Shift = 4 Then
                    If AControl.Name = "FavTree" Then
                        Select Case pintFavViewMode
                            Case FVM.RSS
                                ShowDialog("rssinfowin", 1, 0)
                                pfrmFavWin.FavTree.Focus()
                                MainKeyEvent = True
                        End Select
                    End If
                End If
            ' Alt+A, Alt+D, Ctrl+E and Alt+G move focus between the favorites tree, the address
            ' bar and the search box. Alt+A does nothing and is not consumed while the side window
            ' is closed. Ctrl+E and Alt+G work from any control.
            Case System.Windows.Forms.Keys.A
                If Shift = 4 Then
                    Select Case AControl.name
                        Case "AddressBar", "SearchBox"
                            If Not GetFormObject(0, "FavWin") Is Nothing Then
                                pfrmFavWin.FavTree.Focus()
                                MainKeyEvent = True
                            End If
                    End Select
                End If
            Case System.Windows.Forms.Keys.D
                If Shift = 4 Then
                    Select Case AControl.name
                        Case "FavTree", "SearchBox"
                            pfrmToolbarWin.AddressBar.Focus()
                            MainKeyEvent = True
                    End Select
                End If
            Case System.Windows.Forms.Keys.E
                If Shift = 2 Then
                    pfrmToolbarWin.SearchBox.Focus()
                    MainKeyEvent = True
                End If
            Case System.Windows.Forms.Keys.G
                If Shift = 4 Then
                    pfrmToolbarWin.SearchBox.Focus()
                    MainKeyEvent = True
                End If
            ' Alt+Left and Alt+Right work from any control; they stop the load and then send 4100
            ' or 4101.
            Case System.Windows.Forms.Keys.Left
                If Shift = 4 Then
                    BreakHttpLoadFile()
                    pclsHM.SendCommand(HMT_HWnd, 4100, 0)
                    MainKeyEvent = True
                End If
            Case System.Windows.Forms.Keys.Right
                If Shift = 4 Then
                    BreakHttpLoadFile()
                    pclsHM.SendCommand(HMT_HWnd, 4101, 0)
                    MainKeyEvent = True
                End If
            Case System.Windows.Forms.Keys.R
                If Shift = 4 Then
                    If AControl.name = "RegKey" Then
                        ' The dialog is shown modally, and pfrmSWInfoWin refers to it while it is
                        ' open. The Using block disposes the form once ShowDialog returns.
                        Using frmSWInfo As New SWInfoWin
                            pfrmSWInfoWin = frmSWInfo
                            frmSWInfo.ShowDialog()
                        End Using
                        MainKeyEvent = True
                    End If
                End If
            Case System.Windows.Forms.Keys.P
                If Shift = 4 Then
                    Select Case AControl.name
                        Case "AddressBar", "SearchBox", "FavTree"
                            ' Alt+P passes keyboard focus to the pclsHM client window when pressed
                            ' in the toolbar boxes or the tree.
                            pclsHM.SetClientFocus(HMT_HWnd)
                            MainKeyEvent = True
                    End Select
                End If
            ' Tab has an empty case, so it is never consumed and its usual focus movement is left
            ' to Windows Forms.
            Case System.Windows.Forms.Keys.Tab
            Case Else
                MainKeyEvent = False
        End Select

    End Function

    'SECTION: その他のコード
    Public Function MakeHTMLHelpCmdLine(ByVal HTMLHelpFileName As String, Optional ByRef HelpID As String = "") As String
        Dim strReturn As String
        Dim strHTMLName As String

        strHTMLName = HTMLHelpFileName

        ' Builds an mk:@MSITStore address for a compiled help file. With file "help.chm" and
        ' HelpID "FAVWIN", the result is "mk:@MSITStore:help.chm::/html/FAVWIN.html". With an
        ' empty HelpID, it is just "mk:@MSITStore:help.chm". HelpID is declared ByRef but is never
        ' changed.
        If HelpID <> "" Then
            'ページを指定するHelpIDが与えられていた場合
            strReturn = "mk:@MSITStore:" & strHTMLName & "::/html/" & HelpID & ".html"
        Else
            'ページを指定するHelpIDの与えられていない場合
            strReturn = "mk:@MSITStore:" & strHTMLName
        End If
        MakeHTMLHelpCmdLine = strReturn
    End Function

End Module
