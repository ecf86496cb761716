Imports Xunit
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Win32

' DialogWin, the FTP open/save dialog of LoadDialog and SaveDialog, opened the way LoadDialog
' opens it right behind the trial check, against a pyftpdlib server (FtpServers of TKFPTests).
' Module globals and the dialog's Friend controls are reached by reflection.
Public Class DialogWinTests
    Implements IClassFixture(Of FtpServers), IDisposable
    ''' <summary>
    ''' S is the shared FTP server fixture: files placed under S.UserRoot are the files the dialog
    ''' sees on the server, and S.UserPort is the port the site connects to.
    ''' </summary>
    Private ReadOnly S As FtpServers
    Private Const Site As String = "dwtest"
    ''' <summary>
    ''' Open sets pstrHostTitle to Site, so the dialog looks up this key; the constructor writes it
    ''' and Dispose removes it.
    ''' </summary>
    Private Const SiteKey As String = "Software\Evdeza\DalreLio\FTP\" & Site

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts with the password saved,
    ''' even after LoginWin's test sets SaveOpt to 0.
    ''' </summary>
    Public Sub New(servers As FtpServers)
        S = servers
        ' The site as FTPProWin writes it, with its password saved.
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(SiteKey)
            k.SetValue("HostAddress", "127.0.0.1") : k.SetValue("UserName", "tkuser")
            k.SetValue("SaveOpt", 1) : k.SetValue("PortNo", S.UserPort) : k.SetValue("CCode", 2)
            ' The password is stored as ConvPassword2 encodes it, not as plain text.
            k.SetValue("HostKey", New pelbeza.live.clsSystem().ConvPassword2("tkpass", pelbeza.live.clsSystem.CPCM.ENCODE))
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' With False, DeleteSubKeyTree does not throw when the key is already gone.
        Registry.CurrentUser.DeleteSubKeyTree(SiteKey, False)
    End Sub

    ' The code FTPPermissionWin offered.
    Private Shared Offered As String

    ' Runs a dialog action, answering its modal windows: InputWin and FTPPermissionWin get Text and
    ' OK, a message box Yes.
    Private Shared Sub Drive(text As String, action As Action)
        ' DriveModal answers every message box with Yes, so the delete actions below, passed empty
        ' text, have any confirmation box they show accepted.
        DriveModal(Sub(f)
                       If TypeOf f Is dalrelio.InputWin Then
                           C(Of TextBox)(f, "FolderName").Text = text
                           C(Of Button)(f, "OkKey").PerformClick()
                       ElseIf TypeOf f Is dalrelio.FTPPermissionWin Then
                           ' The offered code is read before the text is overwritten, so the test
                           ' can check what the window proposed.
                           Offered = C(Of TextBox)(f, "CodeText").Text
                           C(Of TextBox)(f, "CodeText").Text = text
                           C(Of Button)(f, "OkKey").PerformClick()
                       End If
                   End Sub, action, DialogResult.Yes)
    End Sub

    ' What LoadDialog (mode 0) or SaveDialog (mode 1) sets up before showing the dialog.
    Private Function Open(mode As Integer, Optional treeView As Boolean = False) As dalrelio.DialogWin
        ' FolderViewOpt is written before the dialog is created: 1 gives the DirTree view used in
        ' the tree test, 0 the DirView and FileView lists.
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Evdeza\DalreLio\Config")
            k.SetValue("FolderViewOpt", If(treeView, 1, 0))
        End Using
        ' The TKFP client is shared across tests; clearing it makes the IsConnected check below
        ' prove that this Open connected.
        CType(G("pclsTKFP"), TKFP.clsTKFP).Clear()
        ' pstrOpenURL starts empty, so a test that expects "" after a refused open sees only this
        ' dialog's result.
        SetG("pstrOpenURL", "") : SetG("pbolFTPDWLoginOpt", False) : SetG("pintFTPDWMode", mode)
        SetG("pstrHostTitle", Site) : SetG("pintAccessMode", 1) : SetG("pstrFTPDWFileName", "")
        Dim w As New dalrelio.DialogWin()
        SetG("pfrmDialogWin", w)
        w.Show()
        ' In the LoginWin test, the password window opens during this click and is answered by
        ' that test's DriveModal.
        C(Of Button)(w, "ConnectKey").PerformClick()
        Assert.True(CType(G("pclsTKFP"), TKFP.clsTKFP).IsConnected)
        Return w
    End Function

    ''' <summary>
    ''' Texts are returned in the view's order, so the array equality checks below also check the
    ''' order of the listing.
    ''' </summary>
    Private Shared Function Names(v As ListView) As String()
        Return v.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray()
    End Function

    ''' <summary>
    ''' The earlier selection is cleared so only one item is selected; First throws if no item has
    ''' the text, failing the test.
    ''' </summary>
    Private Shared Sub Pick(v As ListView, text As String)
        v.SelectedItems.Clear()
        v.Items.Cast(Of ListViewItem).First(Function(i) i.Text = text).Selected = True
    End Sub

    Private Shared Sub Click(w As Form, name As String)
        C(Of ToolStripMenuItem)(w, name).PerformClick()
    End Sub

    <Fact>
    Public Sub BrowsesChangesFoldersAndFilesAndOpensAFile()
        Directory.CreateDirectory(Path.Combine(S.UserRoot, "dw", "old"))
        File.WriteAllText(Path.Combine(S.UserRoot, "dw", "a.txt"), "a")
        File.WriteAllText(Path.Combine(S.UserRoot, "dw", "b.txt"), "b")
        Dim w = Open(0)
        Dim dirs = C(Of ListView)(w, "DirView"), files = C(Of ListView)(w, "FileView")
        Pick(dirs, "dw")
        ' The double click is raised by calling the handler by reflection, with dirs as sender; it
        ' opens dw and fills FileView.
        w.GetType().GetMethod("DirView_DoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(w, {dirs, EventArgs.Empty})
        Assert.Equal({"a.txt", "b.txt"}, Names(files))

        ' Each folder action is checked twice: on disk under UserRoot and in the refreshed
        ' DirView.
        Drive("new", Sub() Click(w, "DPM_MakeNewFolder"))
        Assert.True(Directory.Exists(Path.Combine(S.UserRoot, "dw", "new")))
        Assert.Contains("new", Names(dirs))
        Pick(dirs, "old")
        Drive("renamed", Sub() Click(w, "DPM_RenameFolder"))
        Assert.True(Directory.Exists(Path.Combine(S.UserRoot, "dw", "renamed")))
        Assert.Contains("renamed", Names(dirs))
        Pick(dirs, "new")
        Drive("", Sub() Click(w, "DPM_DeleteFolder"))
        Assert.False(Directory.Exists(Path.Combine(S.UserRoot, "dw", "new")))
        Assert.DoesNotContain("new", Names(dirs))

        Pick(files, "a.txt")
        ' a.txt becomes c.txt, so the listing changes from {"a.txt","b.txt"} to {"b.txt","c.txt"}.
        Drive("c.txt", Sub() Click(w, "FPM_Rename"))
        Assert.Equal({"b.txt", "c.txt"}, Names(files))
        Pick(files, "b.txt")
        Drive("", Sub() Click(w, "FPM_Delete"))
        Assert.Equal({"c.txt"}, Names(files))
        Assert.False(File.Exists(Path.Combine(S.UserRoot, "dw", "b.txt")))

        Pick(files, "c.txt")
        C(Of Button)(w, "OKKey").PerformClick()
        Assert.Equal(0, CInt(G("pintFTPDWKeyCode")))
        Assert.Equal("ftp://127.0.0.1/dw/c.txt", CStr(G("pstrOpenURL")))
    End Sub

    ' SITE CHMOD through FTPPermissionWin, which offers the file's code from the listing.
    <Fact>
    Public Sub PermissionOfAFileIsChanged()
        Dim file As String = Path.Combine(S.UserRoot, "perm.txt")
        IO.File.WriteAllText(file, "p")
        ' The mode is set to 644 so the code the window offers is known; after 640 is entered,
        ' stat -c %a prints the octal mode, "640".
        Process.Start("chmod", "644 " & file).WaitForExit()
        Dim w = Open(0)
        Pick(C(Of ListView)(w, "FileView"), "perm.txt")
        Drive("640", Sub() Click(w, "FPM_ChangePermission"))
        Assert.Equal("644", Offered)
        Dim psi As New ProcessStartInfo("stat", "-c %a " & file) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(psi)
            Assert.Equal("640", p.StandardOutput.ReadToEnd().Trim())
        End Using
    End Sub

    ' A site whose password is not saved: connecting asks for it in LoginWin, which shows the
    ' site's user name.
    <Fact>
    Public Sub LoginWinShowsTheSiteUserNameAndConnects()
        ' This value is written over the constructor's SaveOpt 1 for this test only.
        Registry.SetValue("HKEY_CURRENT_USER\" & SiteKey, "SaveOpt", 0)
        Dim shown As String = Nothing
        ' Open runs inside DriveModal because LoginWin is modal and would block ConnectKey's
        ' click; the user name is read before the password is typed.
        DriveModal(Sub(f)
                       If TypeOf f Is dalrelio.LoginWin Then
                           shown = C(Of TextBox)(f, "UserName").Text
                           C(Of TextBox)(f, "Password").Text = "tkpass"
                           C(Of Button)(f, "OkKey").PerformClick()
                       End If
                   End Sub, Sub() Open(0))
        Assert.Equal("tkuser", shown)
    End Sub

    ' Opening a name that is not on the server keeps the dialog open; Cancel gives no file.
    <Fact>
    Public Sub MissingFileIsRefusedAndCancelGivesNone()
        Dim w = Open(0)
        ' The name is typed, not picked, and is not on the server; the message box this gives is
        ' answered Yes.
        C(Of ComboBox)(w, "FileName").Text = "no-such.txt"
        Drive("", Sub() C(Of Button)(w, "OKKey").PerformClick())
        Assert.True(w.Visible)
        Assert.Equal("", CStr(G("pstrOpenURL")))
        C(Of Button)(w, "CancelKey").PerformClick()
        ' Cancel sets the key code to -1, where OK set 0.
        Assert.Equal(-1, CInt(G("pintFTPDWKeyCode")))
    End Sub

    <Fact>
    Public Sub TreeViewExpandsFoldersAndSavesAsNewName()
        Directory.CreateDirectory(Path.Combine(S.UserRoot, "tw", "inner"))
        ' Mode 1 sets up the dialog as SaveDialog does.
        Dim w = Open(1, treeView:=True)
        Dim tree = C(Of TreeView)(w, "DirTree")
        Dim root As TreeNode = tree.Nodes(0)
        root.Expand()
        ' Child nodes are found by their key, the folder's path with both slashes; a missing key
        ' gives Nothing and tw.Expand throws.
        Dim tw As TreeNode = root.Nodes("/tw/")
        tw.Expand()
        Assert.Equal({"inner"}, tw.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
        tree.SelectedNode = tw
        C(Of ComboBox)(w, "FileName").Text = "saved.txt"
        C(Of Button)(w, "OKKey").PerformClick()
        Assert.Equal("ftp://127.0.0.1/tw/saved.txt", CStr(G("pstrOpenURL")))
    End Sub
End Class
