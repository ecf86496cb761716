Imports Xunit
Imports System.Reflection

' 005's toolbar in the editor's window. LoadToolbar creates it behind the trial check; these
' tests start right behind the check and create the window as LoadToolbar does. A Form here
' stands for the editor: it takes each posted command and, for navigate (4113), reads the
' address as the editor does.
Public Class ToolbarTests
    ''' <summary>
    ''' MainCode is not public, so it is reached by reflection; its fields are shared, hence
    ''' SetValue(Nothing, …).
    ''' </summary>
    Private Shared ReadOnly MainCode As Type = GetType(dalrelio.MainCls).Assembly.GetType("dalrelio.MainCode")

    Private Class EditorStandIn
        Inherits Form
        ''' <summary>
        ''' Holds the low word of each WM_COMMAND's wParam, in arrival order.
        ''' </summary>
        Public ReadOnly Commands As New List(Of Integer)
        Public Address As String
        Public Macro As dalrelio.MainCls
        Protected Overrides Sub WndProc(ByRef m As Message)
            ' &H111 is WM_COMMAND. For a wParam of &H00011011 the low word is &H1011, which is
            ' 4113.
            If m.Msg = &H111 Then
                Commands.Add(CInt(m.WParam.ToInt64() And &HFFFF))
                ' The address is read while the command is being handled, not later.
                If Commands.Last() = 4113 Then Address = Macro.ToolbarAddress
            End If
            ' Every message, recorded or not, still goes to the base form.
            MyBase.WndProc(m)
        End Sub
    End Class

    Private Editor As EditorStandIn
    Private Toolbar As dalrelio.ToolbarWin
    ''' <summary>
    ''' These are set by LoadToolbar and used by every test; TBHwnd is the toolbar's handle, passed
    ''' to each MainCls toolbar call.
    ''' </summary>
    Private TBHwnd As Integer

    ''' <summary>The editor's window, and the toolbar made as LoadToolbar(hwnd, 3, 0, 0) makes it.</summary>
    Private Function LoadToolbar() As dalrelio.MainCls
        ' Both values are written before MainCls is constructed, so its start reads them.
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\Evdeza\DalreLio\Config", "CheckRSSDLL", "False")
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\Evdeza\DalreLio\Config", "FavViewFlg", -1)
        ' A Manual start position makes SetBounds place the editor exactly at 200,200.
        Editor = New EditorStandIn With {.Macro = New dalrelio.MainCls(), .StartPosition = FormStartPosition.Manual}
        Editor.SetBounds(200, 200, 800, 500)
        Editor.Show()
        MainCode.GetField("HMT_HWnd").SetValue(Nothing, Editor.Handle.ToInt32())
        Toolbar = New dalrelio.ToolbarWin()
        MainCode.GetField("pfrmToolbarWin").SetValue(Nothing, Toolbar)
        ' The toolbar ends hidden but with its handle created, so ShowToolbar is the step that
        ' makes it visible.
        Toolbar.Show() : Toolbar.Visible = False : Toolbar.Visible = True : Toolbar.Visible = False
        Toolbar.SetBounds(0, 0, Toolbar.Controls("TBPanel").Width, Toolbar.Controls("TBPanel").Height)
        TBHwnd = Toolbar.Handle.ToInt32()
        Assert.True(Editor.Macro.ShowToolbar(TBHwnd))
        ' Pending messages are pumped and the list cleared, so each test sees only the commands
        ' its own actions cause.
        Application.DoEvents()
        Editor.Commands.Clear()
        Return Editor.Macro
    End Function

    Private Sub Unload()
        ' The toolbar is unloaded before the editor window that holds it closes.
        Editor.Macro.UnloadToolbar(TBHwnd)
        Editor.Close()
    End Sub

    Private Sub PressEnter(box As String, text As String)
        Dim ctl As Control = Toolbar.Controls("TBPanel").Controls(box)
        ctl.Text = text
        ' OnKeyDown is protected, so it is invoked by reflection to deliver Enter without needing
        ' focus; DoEvents then lets the posted command arrive before the assertions.
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ctl, {New KeyEventArgs(Keys.Enter)})
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub ShowToolbarPlacesItInTheEditorsWindowAndHideUnloadUndoIt()
        Dim mc As dalrelio.MainCls = LoadToolbar()
        Try
            ' Inside the editor: its top left corner is the editor's client corner.
            Assert.Equal(Editor.PointToScreen(Point.Empty), Toolbar.PointToScreen(Point.Empty))
            Assert.True(Toolbar.Visible)
            ' The reported height matches the window's own height.
            Assert.Equal(Toolbar.Height, mc.ToolbarHeight(TBHwnd))
            Assert.True(mc.HideToolbar(TBHwnd))
            Assert.False(Toolbar.Visible)
            Assert.True(mc.UnloadToolbar(TBHwnd))
            Assert.True(Toolbar.IsDisposed)
            ' Once unloaded, the reported width is 0.
            Assert.Equal(0, mc.ToolbarWidth(TBHwnd))
        Finally
            ' Only the editor is closed here because the test already unloaded the toolbar.
            Editor.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AddressBarAndSearchBoxSendTheEditorToTheirAddress()
        LoadToolbar()
        Try
            PressEnter("AddressBar", "example.com")
            Assert.Equal({4113}, Editor.Commands)
            ' The scheme is added to the bare host; history entry "0" holds that address.
            Assert.Equal("http://example.com", Editor.Address)
            Assert.Equal("http://example.com", Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Evdeza\DalreLio\HTTP\_History", "0", ""))

            ' Bing (7) is one of the engines the setup offers.
            Dim env As ValueType = CType(G("EnvValue"), ValueType)
            ' EnvValue is a structure: the value from G is a boxed copy, SetValue changes that
            ' box, and the box must be written back to the shared field for the change to count.
            env.GetType().GetField("SearchSite").SetValue(env, 7)
            ' SettingsTests stores 1 when the direct-URL box is checked; 0 here means the engine
            ' number is used instead.
            env.GetType().GetField("SearchSiteOpt").SetValue(env, 0)
            MainCode.GetField("EnvValue").SetValue(Nothing, env)
            PressEnter("SearchBox", "abc")
            ' The search words follow "q=" in the engine's address.
            Assert.Equal("https://www.bing.com/search?q=abc", Editor.Address)
        Finally
            Unload()
        End Try
    End Sub

    ' Enter on a favourite of the side pane (a folder of .url files) sends the editor to its address.
    <Fact>
    Public Sub EnterOnAFavouriteSendsTheEditorToIt()
        LoadToolbar()
        Dim folder As String = TempDir()
        ' The favourites folder holds one shortcut, whose node shows its file name without ".url".
        IO.File.WriteAllText(IO.Path.Combine(folder, "Alpha.url"), "[InternetShortcut]" & vbCrLf & "URL=http://alpha.example/" & vbCrLf)
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\Evdeza\DalreLio\HTTP\Fav", "FavPath", folder)
        SetEnv("FavType", 0) : SetEnv("FavSubType", 0)
        Dim tree As TreeView = Open(0)
        Try
            tree.SelectedNode = tree.Nodes.Cast(Of TreeNode).First(Function(n) n.Text = "Alpha")
            Call_("MainCode", "MainKeyEvent", tree, CShort(Keys.Enter), CShort(0))
            Application.DoEvents()
            Assert.Equal({4113}, Editor.Commands)
            Assert.Equal("http://alpha.example/", Editor.Address)
        Finally
            Close()
            Unload()
        End Try
    End Sub

    <Fact>
    Public Sub ToolbarKeyEventAnswersOnlyTheKeysThatAreOn()
        Dim mc As dalrelio.MainCls = LoadToolbar()
        ' The array inside the structure is a reference, so changing its elements changes the live
        ' setting even though EnvValue was copied.
        Dim keys As Boolean() = CType(G("EnvValue").HTTPKeyValue, Boolean())
        Try
            keys(5) = True
            ' 116 is the F5 key code, with modifier 0; entry 5 is switched on first.
            Assert.True(mc.ToolbarKeyEvent(116, 0)) ' F5: reload
            keys(0) = False
            ' 37 is the Left key code; 4 is the same modifier that RSSTests passes for Alt. With
            ' entry 0 off, the key is refused.
            Assert.False(mc.ToolbarKeyEvent(37, 4)) ' Alt+Left (back) is off
            Application.DoEvents()
            ' Only command 13 is posted; the refused key posted nothing.
            Assert.Equal({13}, Editor.Commands)
        Finally
            keys(0) = True
            Unload()
        End Try
    End Sub

    <Fact>
    Public Sub SetupToolbarWinCustomisesTheButtonsAndResetUndoesIt()
        LoadToolbar()
        Dim bar As ToolStrip = CType(Toolbar.Controls("TBPanel").Controls("TB"), ToolStrip)
        ' Clicking TBM_Setup blocks inside a modal dialog; this timer ticks within that dialog's
        ' message loop, stops itself once it finds the window, and drives it exactly once.
        Dim drive As New Timer With {.Interval = 200}
        AddHandler drive.Tick, Sub()
                                   Dim w As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Name = "SetupToolbarWin")
                                   If w Is Nothing Then Return
                                   drive.Stop()
                                   Dim tree As TreeView = CType(w.Controls("BTree1"), TreeView)
                                   ' The nodes keyed STOP and HELP are removed, then OK saves the
                                   ' remaining order to WinSize\TBO2.
                                   For Each key As String In {"STOP", "HELP"}
                                       tree.SelectedNode = tree.Nodes(key)
                                       CType(w.Controls("DeleteKey"), Button).PerformClick()
                                   Next
                                   CType(w.Controls("OkKey"), Button).PerformClick()
                               End Sub
        Try
            drive.Start()
            Dim menu As ToolStripItemCollection = Toolbar.Controls("TBPanel").Controls("TB").ContextMenuStrip.Items
            menu("TBM_Setup").PerformClick()
            ' This runs only after the click returns, that is, after the dialog has closed and
            ' saved.
            Dim saved As String = CStr(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Evdeza\DalreLio\WinSize", "TBO2", ""))
            Assert.DoesNotContain("STOP", saved)
            Assert.Contains("RELOAD", saved)
            Assert.False(bar.Items.ContainsKey("TB_HTTP_STOP"))
            Assert.False(bar.Items.ContainsKey("TB_PUBLIC_HELP"))

            menu("TBM_Reset").PerformClick()
            ' Reset deletes the saved order and brings back the removed buttons.
            Assert.Null(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Evdeza\DalreLio\WinSize", "TBO2", Nothing))
            Assert.True(bar.Items.ContainsKey("TB_HTTP_STOP"))

            ' Unregistered, the help button's menu offers the registration dialog.
            Dim help As ToolStripSplitButton = CType(bar.Items("TB_PUBLIC_HELP"), ToolStripSplitButton)
            help.ShowDropDown()
            Assert.True(help.DropDownItems("TB_MENU_SWDLG").Visible)
            help.HideDropDown()
        Finally
            ' The timer is disposed even if the dialog never appeared.
            drive.Dispose()
            Unload()
        End Try
    End Sub
End Class
