Imports Xunit
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

' The side pane as LoadToolbar type 1 makes it (right behind the trial check), 005's module
' globals set by reflection as the program's callers set them.
Public Module Pane
    Private ReadOnly Asm As Assembly = GetType(dalrelio.MainCls).Assembly
    ''' <summary>
    ''' Finds the type by its full name in the program's assembly and the method by name alone,
    ''' whether public or not, and invokes it as a Shared member with no instance. The method's
    ''' return value is passed back as Object. A name shared by overloads throws
    ''' AmbiguousMatchException. A misspelt module name makes Assembly.GetType return Nothing, so
    ''' the call fails with a NullReferenceException.
    ''' </summary>
    Public Function Call_(modName As String, fn As String, ParamArray args() As Object) As Object
        Return Asm.GetType("dalrelio." & modName).GetMethod(fn, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, args)
    End Function
    ''' <summary>
    ''' GetField with no binding flags finds only public fields, so the globals read or written here
    ''' must be public Shared fields of MainCode.
    ''' </summary>
    Public Function G(name As String) As Object
        Return Asm.GetType("dalrelio.MainCode").GetField(name).GetValue(Nothing)
    End Function
    Public Sub SetG(name As String, value As Object)
        Asm.GetType("dalrelio.MainCode").GetField(name).SetValue(Nothing, value)
    End Sub
    ''' <summary>
    ''' EnvValue is a structure, so G hands back a boxed copy of it. SetValue changes the field
    ''' inside that box, and SetG then stores the box back into MainCode. Without that write-back
    ''' the program would keep the old value.
    ''' </summary>
    Public Sub SetEnv(name As String, value As Object)
        Dim env As ValueType = CType(G("EnvValue"), ValueType)
        env.GetType().GetField(name).SetValue(env, value)
        SetG("EnvValue", env)
    End Sub
    ''' <summary>
    ''' Assigns the function's own name as its return value. Every call makes a fresh folder under
    ''' the temp path, created before it is returned, so tests never share files.
    ''' </summary>
    Public Function TempDir() As String
        TempDir = Path.Combine(Path.GetTempPath(), "fav-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(TempDir)
    End Function
    ''' <summary>Opens the pane in a view mode (0 favourites, 1 history, 2 RSS) and returns its tree.</summary>
    Public Function Open(mode As Integer) As TreeView
        ' These globals are set before FavWin is constructed, so the window starts with this temp
        ' folder and view mode already in place.
        SetG("pstrTempDir", TempDir())
        SetG("pintFavViewMode", mode)
        Dim w As New dalrelio.FavWin()
        ' Registering the window lets Close, and tests that look the pane up through G, reach it
        ' later.
        SetG("pfrmFavWin", w)
        w.Show()
        ' Controls(name) searches only the form's direct children. The cast yields Nothing if the
        ' tree sits deeper.
        Return CType(w.Controls("FavTree"), TreeView)
    End Function
    Public Sub Close()
        ' The null-conditional call makes Close do nothing when no pane has been registered yet.
        CType(G("pfrmFavWin"), Form)?.Close()
    End Sub
    ''' <summary>Runs act on the named form once a modal dialog has opened it.</summary>
    Public Sub Drive(formName As String, act As Action(Of Form))
        ' A Windows Forms timer ticks on the UI thread only while a message loop runs. It
        ' therefore fires inside the modal loop of the dialog that the following call opens, so
        ' Drive must be armed before that call, which blocks. It keeps polling every 200 ms until
        ' a form with that name appears.
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               Dim f As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Name = formName)
                               If f Is Nothing Then Return
                               ' The timer is stopped before act runs because act often opens a
                               ' further modal dialog. Ticks keep arriving inside that nested
                               ' loop, and without the stop act would run a second time on the
                               ' same form.
                               t.Stop() : act(f)
                           End Sub
        t.Start()
    End Sub
    ''' <summary>Answers the next message box with result.</summary>
    Public Sub AnswerMessageBox(result As DialogResult)
        ' Works like Drive but matches on the runtime's message-box form type instead of a form
        ' name, and must likewise be armed before the click that asks the question. Setting
        ' DialogResult on a modal form closes it, and ShowDialog returns that value to the
        ' program.
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               ' ToList takes a snapshot, so forms closing during the loop do not
                               ' disturb the enumeration of OpenForms. Every message box open at
                               ' that tick gets the same answer.
                               For Each m As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.GetType().Name = "MessageBoxForm").ToList()
                                   t.Stop() : m.DialogResult = result
                               Next
                           End Sub
        t.Start()
    End Sub
    Public Function Ctl(f As Form, name As String) As Control
        ' Searches nested controls as well. Index 0 throws if no control has that name.
        Return f.Controls.Find(name, True)(0)
    End Function
    Public Function Texts(nodes As TreeNodeCollection) As String()
        ' Returns only the direct children, in the tree's order.
        Return nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray()
    End Function
End Module

Public Class FavouritesTests
    ''' <summary>
    ''' xUnit creates a new instance of the class for each test, so each test works in its own
    ''' favourites folder.
    ''' </summary>
    Private ReadOnly mDir As String = TempDir()

    ''' <summary>
    ''' Writes the favourites file, points the registry's FavPath at the test folder, and sets the
    ''' file type in EnvValue before opening the favourites view. The type values these tests use
    ''' are 0 for a folder of shortcuts, 1 for an HTML bookmark file, 2 for a #FOLDER/#URL file and
    ''' 3 for AUTO.
    ''' </summary>
    Private Function Fav(favType As Integer, name As String, text As String) As TreeView
        Dim p As String = Path.Combine(mDir, name)
        File.WriteAllText(p, text)
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\Evdeza\DalreLio\HTTP\Fav", "FavPath", mDir)
        SetEnv("FavType", favType) : SetEnv("FavSubType", 0) : SetEnv("FavFilePath", p)
        Return Open(0)
    End Function

    ' Alt+X on the pane: FavAddWin adds the open page at the root.
    Private Sub Add()
        ' The open page that FavAddWin adds comes from these two globals. The title Added becomes
        ' the entry's name, for example Added.url in a shortcut folder.
        SetG("pstrTrueURL", "http://added.example/") : SetG("pstrPageTitle", "Added")
        Drive("FavAddWin", Sub(f) CType(Ctl(f, "OkKey"), Button).PerformClick())
        ' The modifier argument 4 is the Alt used throughout these tests. MainKeyEvent returns
        ' only after FavAddWin closes, which is why Drive was armed first.
        Call_("MainCode", "MainKeyEvent", CType(G("pfrmFavWin"), Form).Controls("FavTree"), CShort(Keys.X), CShort(4))
    End Sub

    <Fact>
    Public Sub FolderOfUrlFilesIsReadAddedToMovedInAndDeletedFrom()
        File.WriteAllText(Path.Combine(mDir, "Alpha.url"), "[InternetShortcut]" & vbCrLf & "URL=http://alpha.example/" & vbCrLf)
        Directory.CreateDirectory(Path.Combine(mDir, "Sub"))
        Dim tree As TreeView = Fav(0, "Beta.url", "[InternetShortcut]" & vbCrLf & "URL=http://beta.example/" & vbCrLf)
        Try
            ' Folders first, then the shortcuts, in the folder's own order.
            Assert.Equal("Sub", tree.Nodes(0).Text)
            ' Skip(1) drops the folder Sub. The shortcuts are sorted before comparing, so only
            ' their presence is checked, not their order.
            Assert.Equal({"Alpha", "Beta"}, Texts(tree.Nodes).Skip(1).OrderBy(Function(x) x))
            Add()
            Assert.Contains("URL=http://added.example/", File.ReadAllText(Path.Combine(mDir, "Added.url")))

            ' Alt+Q: FavEditWin moves Alpha into Sub through FavMoveWin.
            Drive("FavEditWin", Sub(f)
                                    Dim t As TreeView = CType(Ctl(f, "FavTree"), TreeView)
                                    ' The organiser's tree has one root node, and the entries sit
                                    ' under it, hence Nodes(0).Nodes.
                                    t.SelectedNode = t.Nodes(0).Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "Alpha")
                                    ' Armed before MoveKey, because that click opens FavMoveWin
                                    ' modally and does not return until it closes.
                                    Drive("FavMoveWin", Sub(m)
                                                            Dim mt As TreeView = CType(Ctl(m, "FavTree"), TreeView)
                                                            mt.SelectedNode = mt.Nodes(0).Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "Sub")
                                                            CType(Ctl(m, "OkKey"), Button).PerformClick()
                                                        End Sub)
                                    CType(Ctl(f, "MoveKey"), Button).PerformClick()
                                    ' Then deletes Beta, answering OK to the question.
                                    t.SelectedNode = t.Nodes(0).Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "Beta")
                                    ' Armed before DeleteKey so that the question asked during the
                                    ' delete is answered.
                                    AnswerMessageBox(DialogResult.OK)
                                    CType(Ctl(f, "DeleteKey"), Button).PerformClick()
                                    ' Closing FavEditWin ends its modal loop, which lets the
                                    ' MainKeyEvent call below return.
                                    f.Close()
                                End Sub)
            Call_("MainCode", "MainKeyEvent", tree, CShort(Keys.Q), CShort(4))
            Assert.True(File.Exists(Path.Combine(mDir, "Sub", "Alpha.url")))
            Assert.False(File.Exists(Path.Combine(mDir, "Alpha.url")))
            Assert.False(File.Exists(Path.Combine(mDir, "Beta.url")))
            ' The pane's own tree no longer lists Beta once the organiser has closed.
            Assert.DoesNotContain("Beta", Texts(tree.Nodes))

            ' AUTO with sub type 0 on the same folder: the pane's 削除 opens the 整理 window, which
            ' deletes Added, answering OK.
            Close()
            ' FavSubType stays 0 from Fav. The file path now names the folder itself rather than a
            ' file.
            SetEnv("FavType", 3) : SetEnv("FavFilePath", mDir)
            tree = Open(0)
            tree.SelectedNode = tree.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "Added")
            ' Armed before the menu click, this timer keeps waiting and answers the question that
            ' FavEditWin asks during its DeleteKey click.
            AnswerMessageBox(DialogResult.OK)
            Drive("FavEditWin", Sub(f)
                                    Dim t As TreeView = CType(Ctl(f, "FavTree"), TreeView)
                                    t.SelectedNode = t.Nodes(0).Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "Added")
                                    CType(Ctl(f, "DeleteKey"), Button).PerformClick()
                                    f.Close()
                                End Sub)
            Desktop.C(Of ToolStripMenuItem)(G("pfrmFavWin"), "PFM_Delete").PerformClick()
            Assert.False(File.Exists(Path.Combine(mDir, "Added.url")))
            Assert.DoesNotContain("Added", Texts(tree.Nodes))
        Finally
            Close()
        End Try
    End Sub

    ' Alt+Q: FavEditWin moves the folder Other into Sub through FavMoveWin; Dup, a name that Sub
    ' already holds, is refused there with a message and stays.
    <Fact>
    Public Sub FolderIsMovedIntoAnotherUnlessItHoldsTheName()
        ' Sub\Dup is made so that moving Dup into Sub collides with a name Sub already holds.
        For Each d As String In {"Other", "Dup", "Sub", Path.Combine("Sub", "Dup")}
            Directory.CreateDirectory(Path.Combine(mDir, d))
        Next
        File.WriteAllText(Path.Combine(mDir, "Other", "In.url"), "[InternetShortcut]" & vbCrLf & "URL=http://in.example/" & vbCrLf)
        Dim tree As TreeView = Fav(0, "Beta.url", "[InternetShortcut]" & vbCrLf & "URL=http://beta.example/" & vbCrLf)
        Try
            Drive("FavEditWin", Sub(f)
                                    Dim t As TreeView = CType(Ctl(f, "FavTree"), TreeView)
                                    ' Both moves run in one FavEditWin session, one FavMoveWin per
                                    ' name.
                                    For Each name As String In {"Other", "Dup"}
                                        t.SelectedNode = t.Nodes(0).Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = name)
                                        Drive("FavMoveWin", Sub(m)
                                                                Dim mt As TreeView = CType(Ctl(m, "FavTree"), TreeView)
                                                                mt.SelectedNode = mt.Nodes(0).Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "Sub")
                                                                ' The refusal's message box is answered first. The
                                                                ' refused move leaves FavMoveWin open, so Cancel
                                                                ' closes it and MoveKey returns.
                                                                If name = "Dup" Then AnswerMessageBox(DialogResult.OK)
                                                                CType(Ctl(m, "OkKey"), Button).PerformClick()
                                                                If name = "Dup" Then CType(Ctl(m, "CancelKey"), Button).PerformClick()
                                                            End Sub)
                                        CType(Ctl(f, "MoveKey"), Button).PerformClick()
                                    Next
                                    f.Close()
                                End Sub)
            Call_("MainCode", "MainKeyEvent", tree, CShort(Keys.Q), CShort(4))
            Assert.True(File.Exists(Path.Combine(mDir, "Sub", "Other", "In.url")))
            Assert.False(Directory.Exists(Path.Combine(mDir, "Other")))
            Assert.True(Directory.Exists(Path.Combine(mDir, "Dup")))
            ' Sub ends up with its own Dup and the moved Other. The root's Dup stays where it was.
            Assert.Equal({"Dup", "Other"}, Directory.GetDirectories(Path.Combine(mDir, "Sub")).Select(Function(x) Path.GetFileName(x)).OrderBy(Function(x) x))
        Finally
            Close()
        End Try
    End Sub

    ' .lnk shortcuts in the saved order of the pane's top level, new on disk, and in a folder.
    <Fact>
    Public Sub LnkShortcutsAreListedInTheSavedOrderAndInFolders()
        Const Order As String = "HKEY_CURRENT_USER\Software\Evdeza\DalreLio\HTTP\Fav"
        Dim gamma As String = Path.Combine(mDir, "Gamma.lnk"), delta As String = Path.Combine(mDir, "Delta.lnk")
        Dim folder As String = Directory.CreateDirectory(Path.Combine(mDir, "Sub")).FullName
        For Each f As String In {gamma, delta, Path.Combine(folder, "Eps.lnk")}
            File.WriteAllText(f, "")
        Next
        ' The saved order holds Gamma and Beta; Sub and Delta come after them.
        Microsoft.Win32.Registry.SetValue(Order, "FavRoot", gamma & ChrW(1) & Path.Combine(mDir, "Beta.url"))
        Dim tree As TreeView = Fav(0, "Beta.url", "[InternetShortcut]" & vbCrLf & "URL=http://beta.example/" & vbCrLf)
        Try
            ' Node names are full paths. The order shown is the saved entries Gamma and Beta
            ' first, then what is only on disk: the folder Sub, then Delta.
            Assert.Equal({gamma, Path.Combine(mDir, "Beta.url"), folder, delta}, tree.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Name))
            ' The folder is expanded before its children are read, as a user would open it.
            tree.Nodes(2).Expand()
            Assert.Equal({"Eps"}, Texts(tree.Nodes(2).Nodes))
        Finally
            Close()
            ' Clearing FavRoot keeps this saved order from reaching later tests.
            Microsoft.Win32.Registry.SetValue(Order, "FavRoot", "")
        End Try
    End Sub

    ' The pane's add button: OK in FavAddWin, and in RSSAddWin, lists the new entry at once;
    ' Cancel leaves the tree as it was.
    <Fact>
    Public Sub PaneListsWhatItsAddButtonAddedAtOnce()
        Dim tree As TreeView = Fav(0, "Beta.url", "[InternetShortcut]" & vbCrLf & "URL=http://beta.example/" & vbCrLf)
        Try
            SetG("pstrTrueURL", "http://added.example/") : SetG("pstrPageTitle", "Added")
            Dim first As TreeNode = tree.Nodes(0)
            Drive("FavAddWin", Sub(f) CType(Ctl(f, "CancelKey"), Button).PerformClick())
            CType(Ctl(tree.FindForm(), "AddKey"), Button).PerformClick()
            ' Assert.Same checks that the very same node object is still first, so a cancelled add
            ' did not rebuild the tree.
            Assert.Same(first, tree.Nodes(0))
            Drive("FavAddWin", Sub(f) CType(Ctl(f, "OkKey"), Button).PerformClick())
            CType(Ctl(tree.FindForm(), "AddKey"), Button).PerformClick()
            Assert.Equal({"Added", "Beta"}, Texts(tree.Nodes).OrderBy(Function(x) x))
        Finally
            Close()
        End Try
        ' A new, empty data folder makes the RSS view start with no feeds, so Feed is the only
        ' entry afterwards.
        SetG("pstrDataFolder", TempDir())
        tree = Open(2)
        Try
            Drive("RSSAddWin", Sub(f)
                                   Ctl(f, "RSSTitle").Text = "Feed" : Ctl(f, "RSSURL").Text = "http://feed.example/rss"
                                   CType(Ctl(f, "OkKey"), Button).PerformClick()
                               End Sub)
            CType(Ctl(tree.FindForm(), "AddKey"), Button).PerformClick()
            Assert.Equal({"Feed"}, Texts(tree.Nodes))
        Finally
            Close()
        End Try
    End Sub

    <Fact>
    Public Sub BookmarkHtmlFileIsReadAndAddedToKeepingBak()
        Dim html As String = "<H1 LAST_MODIFIED=""1"">Bookmarks</H1>" & vbCrLf & "<DL><p>" & vbCrLf &
            "    <DT><H3 ADD_DATE=""1"">Folder</H3>" & vbCrLf & "    <DL><p>" & vbCrLf &
            "        <DT><A HREF=""http://in.example/"" ADD_DATE=""1"">Inner</A>" & vbCrLf & "    </DL><p>" & vbCrLf &
            "    <DT><A HREF=""http://top.example/"" ADD_DATE=""1"">Top</A>" & vbCrLf & "</DL><p>" & vbCrLf
        Dim tree As TreeView = Fav(1, "bookmark.htm", html)
        Try
            Assert.Equal({"Folder", "Top"}, Texts(tree.Nodes))
            Assert.Equal({"Inner"}, Texts(tree.Nodes(0).Nodes))
            ' GetFavURL takes a node's Name, not its Text, and returns the link behind it.
            Assert.Equal("http://in.example/", Call_("basFavCode", "GetFavURL", tree.Nodes(0).Nodes(0).Name))
            Add()
            ' The .bak copy holds the file exactly as it was before the add rewrote it.
            Assert.Equal(html, File.ReadAllText(Path.Combine(mDir, "bookmark.htm.bak")))
            Assert.Contains("<DT><A HREF=""http://added.example/""", File.ReadAllText(Path.Combine(mDir, "bookmark.htm")))

            ' A folder made in FavAddWin takes the page.
            SetG("pstrTrueURL", "http://infolder.example/") : SetG("pstrPageTitle", "InFolder")
            ' Both timers are armed before the key event. InputWin opens from FavAddWin's
            ' NewFolderKey, so its timer has to exist before that click.
            Drive("InputWin", Sub(f)
                                  Ctl(f, "FolderName").Text = "New"
                                  CType(Ctl(f, "OkKey"), Button).PerformClick()
                              End Sub)
            Drive("FavAddWin", Sub(f)
                                   CType(Ctl(f, "NewFolderKey"), Button).PerformClick()
                                   CType(Ctl(f, "OkKey"), Button).PerformClick()
                               End Sub)
            Call_("MainCode", "MainKeyEvent", tree, CShort(Keys.X), CShort(4))
            ' The new folder's H3 must be followed by its own DL that holds the added link, so the
            ' page went into the folder and not the root.
            Assert.Matches(">New</H3>\s*<DL><p>\s*<DT><A HREF=""http://infolder.example/""", File.ReadAllText(Path.Combine(mDir, "bookmark.htm")))
        Finally
            Close()
        End Try
    End Sub

    ' A #URL record of a #FOLDER/#URL bookmark file, linking to http://<name>.example/.
    Private Shared Function AdrLink(id As Integer, name As String) As String
        Return "#URL" & vbCrLf & vbTab & "ID=" & id & vbCrLf & vbTab & "NAME=" & name & vbCrLf & vbTab & "URL=http://" & name.ToLower() & ".example/" & vbCrLf & vbCrLf
    End Function

    ' Every node of a tree, depth first.
    Private Function AllTexts(nodes As TreeNodeCollection) As String()
        ' Preorder traversal: each node's text comes before the texts of its whole subtree.
        Return nodes.Cast(Of TreeNode)().SelectMany(Function(n) {n.Text}.Concat(AllTexts(n.Nodes))).ToArray()
    End Function

    ' The same nested bookmarks as an HTML file and as a #FOLDER/#URL file ("-" leaves a folder).
    <Fact>
    Public Sub NestedBookmarkLinksOpenTheirOwnPagesAndAreAllOrganised()
        Dim html As String = "<DL><p>" & vbCrLf &
            "    <DT><H3>Folder</H3>" & vbCrLf & "    <DL><p>" & vbCrLf & "        <DT><A HREF=""http://inner.example/"">Inner</A>" & vbCrLf &
            "        <DT><H3>Sub</H3>" & vbCrLf & "        <DL><p>" & vbCrLf & "            <DT><A HREF=""http://deep.example/"">Deep</A>" & vbCrLf &
            "        </DL><p>" & vbCrLf & "    </DL><p>" & vbCrLf & "    <DT><A HREF=""http://top.example/"">Top</A>" & vbCrLf & "</DL><p>" & vbCrLf
        Dim folder As Func(Of Integer, String, String) = Function(id, name) "#FOLDER" & vbCrLf & vbTab & "ID=" & id & vbCrLf & vbTab & "NAME=" & name & vbCrLf & vbCrLf
        ' The first "-" leaves Sub and the second leaves Folder, so Top lands at the top level,
        ' matching the HTML version.
        Dim adr As String = "Opera Hotlist version 2.0" & vbCrLf & vbCrLf & folder(11, "Folder") & AdrLink(12, "Inner") & folder(13, "Sub") & AdrLink(14, "Deep") &
            "-" & vbCrLf & vbCrLf & "-" & vbCrLf & vbCrLf & AdrLink(15, "Top")
        For Each bookmarks As Tuple(Of Integer, String, String) In {Tuple.Create(1, "bookmarks.html", html), Tuple.Create(2, "opera6.adr", adr)}
            Dim tree As TreeView = Fav(bookmarks.Item1, bookmarks.Item2, bookmarks.Item3)
            Dim listed As String() = Nothing
            Try
                Assert.Equal({"Folder", "Inner", "Sub", "Deep", "Top"}, AllTexts(tree.Nodes))
                ' These are Top, Inner and Deep: one link at each depth.
                For Each n As TreeNode In {tree.Nodes(1), tree.Nodes(0).Nodes(0), tree.Nodes(0).Nodes(1).Nodes(0)}
                    Assert.Equal("http://" & n.Text.ToLower() & ".example/", Call_("basFavCode", "GetFavURL", n.Name))
                Next
                ' Alt+Q: the 整理 window lists every entry under its root.
                Drive("FavEditWin", Sub(f)
                                        listed = AllTexts(CType(Ctl(f, "FavTree"), TreeView).Nodes)
                                        f.Close()
                                    End Sub)
                Call_("MainCode", "MainKeyEvent", tree, CShort(Keys.Q), CShort(4))
                ' Unlike the pane, the organiser lists everything under a root node with this
                ' label.
                Assert.Equal({"お気に入り", "Folder", "Inner", "Sub", "Deep", "Top"}, listed)
            Finally
                Close()
            End Try
        Next
    End Sub

    <Fact>
    Public Sub AdrFileIsReadAndAddedTo()
        Dim adr As String = "Opera Hotlist version 2.0" & vbCrLf & vbCrLf & "#FOLDER" & vbCrLf & vbTab & "ID=11" & vbCrLf & vbTab & "NAME=Folder" & vbCrLf & vbCrLf &
            "#URL" & vbCrLf & vbTab & "ID=12" & vbCrLf & vbTab & "NAME=Inner" & vbCrLf & vbTab & "URL=http://in.example/" & vbCrLf & vbCrLf & "-" & vbCrLf & vbCrLf &
            "#URL" & vbCrLf & vbTab & "ID=13" & vbCrLf & vbTab & "NAME=Top" & vbCrLf & vbTab & "URL=http://top.example/" & vbCrLf
        Dim tree As TreeView = Fav(2, "opera.adr", adr)
        Try
            Assert.Equal({"Folder", "Top"}, Texts(tree.Nodes))
            Assert.Equal("http://in.example/", Call_("basFavCode", "GetFavURL", tree.Nodes(0).Nodes(0).Name))
            Add()
            Assert.Contains(vbTab & "NAME=Added" & vbCrLf & vbTab & "URL=http://added.example/", File.ReadAllText(Path.Combine(mDir, "opera.adr")))
        Finally
            Close()
        End Try
    End Sub

    ' Deletes first through the pane's menu, then second through the 整理 window (Alt+Q),
    ' answering OK to whatever is asked.
    Private Sub DeleteTwice(tree As TreeView, first As String, second As String)
        tree.SelectedNode = tree.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = first)
        AnswerMessageBox(DialogResult.OK)
        Desktop.C(Of ToolStripMenuItem)(G("pfrmFavWin"), "PFM_Delete").PerformClick()
        Drive("FavEditWin", Sub(f)
                                Dim t As TreeView = CType(Ctl(f, "FavTree"), TreeView)
                                ' FirstOrDefault leaves nothing selected when no entry has that
                                ' name.
                                t.SelectedNode = t.Nodes(0).Nodes.Cast(Of TreeNode)().FirstOrDefault(Function(n) n.Text = second)
                                AnswerMessageBox(DialogResult.OK)
                                CType(Ctl(f, "DeleteKey"), Button).PerformClick()
                                f.Close()
                            End Sub)
        Call_("MainCode", "MainKeyEvent", tree, CShort(Keys.Q), CShort(4))
    End Sub

    <Fact>
    Public Sub DeletingFromAnHtmlBookmarkFileLeavesItAsItWas()
        Dim html As String = "<DL><p>" & vbCrLf & "    <DT><A HREF=""http://one.example/"">One</A>" & vbCrLf &
            "    <DT><A HREF=""http://two.example/"">Two</A>" & vbCrLf & "</DL><p>" & vbCrLf
        Dim tree As TreeView = Fav(1, "bookmarks.html", html)
        Try
            DeleteTwice(tree, "One", "Two")
            ' Neither delete changes the HTML file, and the tree keeps both entries.
            Assert.Equal(html, File.ReadAllText(Path.Combine(mDir, "bookmarks.html")))
            Assert.Equal({"One", "Two"}, Texts(tree.Nodes))
        Finally
            Close()
        End Try
    End Sub

    <Fact>
    Public Sub DeletingFromAnAdrFileRewritesItWithoutTheEntry()
        Dim tree As TreeView = Fav(2, "opera.adr", "Opera Hotlist version 2.0" & vbCrLf & vbCrLf & AdrLink(11, "One") & AdrLink(12, "Two") & AdrLink(13, "Three"))
        Try
            DeleteTwice(tree, "One", "Three")
            ' The rewritten file holds only Two, numbered ID=11 as the expected text shows.
            ' TrimEnd makes trailing blank lines irrelevant.
            Assert.Equal(("Opera Hotlist version 2.0" & vbCrLf & vbCrLf & AdrLink(11, "Two")).TrimEnd(), File.ReadAllText(Path.Combine(mDir, "opera.adr")).TrimEnd())
            Assert.Equal({"Two"}, Texts(tree.Nodes))
        Finally
            Close()
        End Try
    End Sub

    <Fact>
    Public Sub OrganiserDeletesAFeedOnOkOnlyKeepingBak()
        Dim rss As String = Path.Combine(mDir, "dalrelio.rss")
        Dim feed As Func(Of String, String) = Function(name) vbCrLf & "    <DT><A HREF=""http://" & name & ".example/feed"" ADD_DATE=""1"">" & name & "</A>"
        File.WriteAllText(rss, "<DL><p>" & feed("One") & feed("Two") & vbCrLf & "</DL><p>")
        SetG("pstrDataFolder", mDir)
        Dim tree As TreeView = Open(2)
        Dim before As String = File.ReadAllText(rss), afterCancel As String = Nothing, listed As String() = Nothing
        Try
            ' Alt+Q: 削除 on One, first cancelled, then answered OK.
            Drive("FavEditWin", Sub(f)
                                    Dim t As TreeView = CType(Ctl(f, "FavTree"), TreeView)
                                    ' In the RSS view the organiser's feeds sit at the top level
                                    ' of its tree, with no root node, so Nodes(0) is One.
                                    t.SelectedNode = t.Nodes(0)
                                    AnswerMessageBox(DialogResult.Cancel)
                                    CType(Ctl(f, "DeleteKey"), Button).PerformClick()
                                    ' Read while the organiser is still open, to show that the
                                    ' cancelled delete left the file untouched.
                                    afterCancel = File.ReadAllText(rss)
                                    AnswerMessageBox(DialogResult.OK)
                                    CType(Ctl(f, "DeleteKey"), Button).PerformClick()
                                    listed = Texts(t.Nodes)
                                    f.Close()
                                End Sub)
            Call_("MainCode", "MainKeyEvent", tree, CShort(Keys.Q), CShort(4))
            Assert.Equal(before, afterCancel)
            Assert.Equal("<DL><p>" & feed("Two") & vbCrLf & "</DL><p>", File.ReadAllText(rss))
            ' The .bak copy is the file as it was before the confirmed delete.
            Assert.Equal(before, File.ReadAllText(rss & ".bak"))
            Assert.Equal({"Two"}, listed)
            Assert.Equal({"Two"}, Texts(tree.Nodes))
        Finally
            Close()
        End Try
    End Sub

    <Fact>
    Public Sub HistoryKeepsTodayDropsDaysOverFourteenAndDeletesAPage()
        Dim key As String = "HKEY_CURRENT_USER\Software\Evdeza\DalreLio\HTTP\_History\"
        ' Fifteen days back is one day beyond the fourteen that history keeps.
        Dim old As String = Now.AddDays(-15).ToString("yyyyMMdd")
        Microsoft.Win32.Registry.SetValue(key & old, "http://old.example/", "1,Old")
        ' A GUID in the URL keeps today's entry distinct from entries left by earlier runs.
        Dim url As String = "http://today.example/" & Guid.NewGuid().ToString("N")
        Call_("basFavCode", "AddRireki", url, "Today")
        Dim tree As TreeView = Open(1)
        Try
            ' Substring(18) strips "HKEY_CURRENT_USER\" (17 letters and a backslash), since
            ' OpenSubKey takes a path relative to the hive. Opening the history view removed the
            ' old day's key.
            Assert.Null(Microsoft.Win32.Registry.CurrentUser.OpenSubKey(key.Substring(18) & old))
            Assert.Equal("1,Today", Microsoft.Win32.Registry.GetValue(key & Now.ToString("yyyyMMdd"), url, ""))
            ' Day nodes are keyed "H:" plus the date, and page nodes under them are keyed by URL.
            Dim day As TreeNode = tree.Nodes("H:" & Now.ToString("yyyyMMdd"))
            Assert.Contains("Today", Texts(day.Nodes))

            ' Alt+X in the history view deletes the selected page, once the question is answered Yes.
            tree.SelectedNode = day.Nodes(url)
            ' In the history view Alt+X deletes instead of adding. The Yes answer is armed first
            ' because the question blocks the key event.
            AnswerMessageBox(DialogResult.Yes)
            Call_("MainCode", "MainKeyEvent", tree, CShort(Keys.X), CShort(4))
            Assert.Null(Microsoft.Win32.Registry.GetValue(key & Now.ToString("yyyyMMdd"), url, Nothing))
            Assert.False(day.Nodes.ContainsKey(url))
        Finally
            Close()
        End Try
    End Sub
End Class
