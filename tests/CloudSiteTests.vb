Imports Xunit
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports Microsoft.Win32

' A Dropbox site (ServerType 1) and a OneDrive site (2) as FTPProWin registers them, used through
' the engine (clsTKFP) as LoadFile/SaveFile (FTPInfoWin) and DialogWin use it, against the
' stand-ins of DropboxTests and OneDriveTests; and the OneDrive share-link dialog.
Public Class CloudSiteTests
    Implements IClassFixture(Of DropboxServer), IClassFixture(Of GraphStubServer), IDisposable
    Private ReadOnly DB As DropboxServer, SD As GraphStubServer
    ''' <summary>
    ''' The type is looked up by name on the MainCls assembly so that Transfer can invoke its shared
    ''' SetFTPValue through reflection.
    ''' </summary>
    Private Shared ReadOnly MainCode As Type = GetType(dalrelio.MainCls).Assembly.GetType("dalrelio.MainCode")
    ''' <summary>
    ''' Each test site is a subkey under this key, named by its title. The constructor writes the
    ''' subkeys and Dispose deletes them.
    ''' </summary>
    Private Const FTPKey As String = "Software\Evdeza\DalreLio\FTP\"
    ''' <summary>
    ''' xUnit creates a new instance for each test, so every test signs in to OneDrive under its own
    ''' address. The account key built from it is deleted in Dispose.
    ''' </summary>
    Private ReadOnly Mail As String = "cst-" & Guid.NewGuid().ToString("N") & "@example.invalid"
    ''' <summary>
    ''' A Windows Forms timer, so its Tick reaches the UI thread even while a modal dialog or a
    ''' PerformClick is running its own message loop. That is how Answer can reply to dialogs that
    ''' the test code is blocked on.
    ''' </summary>
    Private WithEvents Answerer As New Timer With {.Interval = 200}
    ''' <summary>
    ''' A form can stay visible over several ticks before it closes, so Seen makes each one-time
    ''' answer happen once per form. Messages keeps each message box text in the order the boxes
    ''' appeared.
    ''' </summary>
    Private ReadOnly Messages As New List(Of String), Seen As New HashSet(Of Form)
    ' The local file the file dialog is answered with.
    Private Upload As String

    Public Sub New(dropbox As DropboxServer, graph As GraphStubServer)
        DB = dropbox : SD = graph
        ' Each entry is title, ServerType, host and user name. The host names match the hosts in
        ' the URLs the tests pass. The Dropbox site signs in as the fixture's account and the
        ' OneDrive site as this instance's Mail.
        For Each site In {({"cst-db", "1", "www.dropbox.com", DropboxServer.Email}), ({"cst-sd", "2", "skydrive.live.com", Mail})}
            Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(FTPKey & site(0))
                k.SetValue("ServerType", CInt(site(1))) : k.SetValue("HostAddress", site(2)) : k.SetValue("UserName", site(3))
                ' PortNo and Passive are stored, but a nonzero ServerType makes clsTKFP.Connect go
                ' straight to ConnectCloud, which reads neither of them.
                k.SetValue("SaveOpt", 1) : k.SetValue("LoginOpt", 0) : k.SetValue("PortNo", 443) : k.SetValue("Passive", 0)
            End Using
        Next
        ' Started before any test body runs, so a dialog opened by a test's first step is already
        ' answered.
        Answerer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Answerer.Dispose()
        ' With False, a key that was never created raises no error. This matters because no single
        ' test writes all four keys.
        Registry.CurrentUser.DeleteSubKeyTree(FTPKey & "cst-db", False)
        Registry.CurrentUser.DeleteSubKeyTree(FTPKey & "cst-sd", False)
        Registry.CurrentUser.DeleteSubKeyTree("Software\Evdeza\PelneVex\Account\" & Mail, False)
        Registry.CurrentUser.DeleteSubKeyTree("Software\Evdeza\TuruKame", False)
    End Sub

    ' Answers as a user: yes to questions, the sign-in code of the stand-in pasted into OAuthManual
    ' (Graph: from the redirect; Dropbox: from the page), the older revision restored, OK to a
    ' share link, the upload file in a file dialog, "made" as a new folder's name.
    Private Sub Answer() Handles Answerer.Tick
        ' The visible forms are copied to a list first, because answering a form can close it or
        ' open another, which changes Application.OpenForms during the loop.
        For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(w) w.Visible).ToList()
            Select Case f.GetType().Name
                Case "MessageBoxForm"
                    If Seen.Add(f) Then Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f)))
                    ' Setting DialogResult on a modal form closes it, so this answers boxes that
                    ' only have OK as well as Yes/No questions.
                    f.DialogResult = DialogResult.Yes
                Case "DialogForm"
                    If Seen.Add(f) Then AnswerFileDialog(f, Upload)
                Case "InputWin"
                    If Seen.Add(f) Then
                        C(Of TextBox)(f, "FolderName").Text = "made"
                        ' The click is deferred in the same way as the SDLinkWin click below.
                        f.BeginInvoke(Sub() C(Of Button)(f, "OkKey").PerformClick())
                    End If
                Case "SDLinkWin"
                    ' After this tick: the timer does not tick inside its own handler's message box.
                    If Seen.Add(f) Then f.BeginInvoke(Sub() C(Of Button)(f, "OkKey").PerformClick())
                Case "OAuthWin"
                    ' OAuthWin is not kept in Seen, so one that is still visible is closed again
                    ' on the next tick.
                    C(Of Button)(f, "CloseKey").PerformClick()
                Case "OAuthManual"
                    Dim req As HttpWebRequest = CType(WebRequest.Create(f.Controls.Find("textboxUrl", True)(0).Text), HttpWebRequest)
                    req.AllowAutoRedirect = False
                    Using res As WebResponse = req.GetResponse()
                        Dim loc As String = res.Headers("Location")
                        f.Controls.Find("textboxCode", True)(0).Text = If(loc Is Nothing, Regex.Match(New StreamReader(res.GetResponseStream()).ReadToEnd(), "<b>(\w+)</b>").Groups(1).Value, loc.Split({"code="}, StringSplitOptions.None)(1))
                    End Using
                    CType(f.Controls.Find("OK_Button", True)(0), Button).PerformClick()
                Case "DropboxRevisionsWin"
                    Dim revs As ListView = C(Of ListView)(f, "RevList")
                    ' While fewer than two revisions are listed, the form is skipped and tried
                    ' again on a later tick.
                    If revs.Items.Count < 2 Then Continue For
                    ' The test expects this restore to bring back "first", the earlier of its two
                    ' saves, so the second row is taken as the older revision.
                    revs.Items(1).Selected = True
                    C(Of Button)(f, "RestoreKey").PerformClick()
            End Select
        Next
    End Sub

    ''' <summary>LoadFile (mode 0) / SaveFile (mode 1): the site's settings, then the transfer dialog.</summary>
    Private Function Transfer(site As String, mode As Integer, url As String, local As String) As Boolean
        ' Closes the shared engine and resets its settings, so the previous site's ServerType and
        ' connection don't carry into this transfer.
        CType(G("pclsTKFP"), TKFP.clsTKFP).Clear()
        MainCode.GetMethod("SetFTPValue").Invoke(Nothing, {site, url, Nothing})
        SetG("pstrHostTitle", site) : SetG("pintFTPIWMode", mode) : SetG("pstrFTPIWUrl", url)
        SetG("pstrFTPIWFileName", local) : SetG("pbolFTPIWNFFlg", False)
        Using w As New dalrelio.FTPInfoWin()
            ' The whole transfer runs inside this modal call, and Answer handles any prompt it
            ' raises. The outcome is only read from pbolFTPIWResult after the dialog has closed.
            w.ShowDialog()
        End Using
        Return CBool(G("pbolFTPIWResult"))
    End Function

    Private Function Save(site As String, url As String, text As String) As Boolean
        Dim local As String = Path.GetTempFileName()
        File.WriteAllText(local, text)
        ' The result is assigned to the function's name, so the temporary file is deleted before
        ' the result is returned.
        Save = Transfer(site, 1, url, local)
        File.Delete(local)
    End Function

    Private Function Load(site As String, url As String) As String
        Dim local As String = Path.GetTempFileName()
        ' GetTempFileName creates an empty file, so a failed load would otherwise let Load return
        ' "". Asserting here makes the failure name the URL instead.
        Assert.True(Transfer(site, 0, url, local), "load " & url)
        Load = File.ReadAllText(local)
        File.Delete(local)
    End Function

    ''' <summary>DialogWin as LoadDialog opens it at folder of site, connected, with file picked.</summary>
    Private Function OpenDialog(site As String, folder As String, file As String) As dalrelio.DialogWin
        CType(G("pclsTKFP"), TKFP.clsTKFP).Clear()
        SetG("pstrOpenURL", folder) : SetG("pbolFTPDWLoginOpt", False) : SetG("pintFTPDWMode", 0)
        SetG("pstrHostTitle", site) : SetG("pintAccessMode", 1) : SetG("pstrFTPDWFileName", "")
        Dim w As New dalrelio.DialogWin()
        SetG("pfrmDialogWin", w)
        ' Shown without ShowDialog, so the test keeps control and can drive the dialog.
        w.Show()
        C(Of Button)(w, "ConnectKey").PerformClick()
        ' First throws if the file is not listed, which fails the test right away. This works only
        ' if the ConnectKey click has already filled FileView.
        C(Of ListView)(w, "FileView").Items.Cast(Of ListViewItem).First(Function(i) i.Text = file).Selected = True
        Return w
    End Function

    <Fact>
    Public Sub DropboxSiteSavesLoadsAndRestoresARevision()
        Const Url As String = "ftp://www.dropbox.com/cst/rev.txt"
        Assert.True(Save("cst-db", Url, "first"))
        Assert.True(Save("cst-db", Url, "second!"))
        Assert.Equal("second!", Load("cst-db", Url))

        ' DialogWin (LoadDialog) opened at the folder, the file picked, its revisions listed.
        Using w As dalrelio.DialogWin = OpenDialog("cst-db", "ftp://www.dropbox.com/cst/", "rev.txt")
            ' The private menu handler is invoked directly, and Answer's DropboxRevisionsWin
            ' branch restores the older revision.
            w.GetType().GetMethod("FPM_ShowRevisions_Click", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(w, {Nothing, EventArgs.Empty})
        End Using
        Assert.Equal("first", Load("cst-db", Url))
    End Sub

    <Fact>
    Public Sub OneDriveSiteSavesAndLoads()
        Assert.True(Save("cst-sd", "ftp://skydrive.live.com/cst/a.txt", "本文"))
        Assert.Equal("本文", File.ReadAllText(Path.Combine(SD.Drive, "cst", "a.txt")))
        Assert.Equal("本文", Load("cst-sd", "ftp://skydrive.live.com/cst/a.txt"))
    End Sub

    ' DialogWin's share link of a OneDrive file (SDLinkWin): made, and copied to the clipboard.
    <Fact>
    Public Sub OneDriveShareLinkFromTheOpenDialogIsCopied()
        ' Saved first so that dl.txt is there for OpenDialog to pick.
        Assert.True(Save("cst-sd", "ftp://skydrive.live.com/cst/dl.txt", "linked"))
        Using w As dalrelio.DialogWin = OpenDialog("cst-sd", "ftp://skydrive.live.com/cst/", "dl.txt")
            C(Of ToolStripMenuItem)(w, "FPM_GetShareLink").PerformClick()
        End Using
        ' Answer records each message box's text, so this checks that the message box this text
        ' belongs to was shown.
        Assert.Contains("共有リンクを取得してクリップボードにコピーしました。", Messages)
        Dim link As String = Clipboard.GetText()
        Assert.StartsWith(SD.Url & "/s/", link)
        Assert.Equal("linked", New WebClient().DownloadString(link))
    End Sub

    ' ShowSDLinkDlg's dialog, started right behind its trial check, its tree's root open.
    Private Function OpenShareDialog(home As String) As dalrelio.SDShareLinkDlgWin
        ' The TuruKame key written here is removed in Dispose.
        Registry.SetValue("HKEY_CURRENT_USER\Software\Evdeza\TuruKame\Config", "HomeDir", home)
        Registry.SetValue("HKEY_CURRENT_USER\Software\Evdeza\DalreLio\Config", "SDShareLinkSelectHost", "cst-sd")
        SetG("pbolSDShareLinkMode", True) : SetG("pstrSDShareLinkResult", "") : SetG("pstrOpenURL", "")
        Dim w As New dalrelio.SDShareLinkDlgWin()
        SetG("pfrmSDShareLinkWin", w)
        w.Show()
        ' STimer is stopped before it can tick and StartDialog is called directly, so the dialog
        ' is started by the time this returns.
        C(Of Timer)(w, "STimer").Stop()
        w.GetType().GetMethod("StartDialog", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(w, Nothing)
        ' Expanded so that the tests can pick the root's children, such as link.txt and up.txt.
        C(Of TreeView)(w, "FileTree").Nodes(0).Expand()
        Return w
    End Function

    ' The file picked and OK.
    <Fact>
    Public Sub ShareLinkDialogOkWritesTheLinkFile()
        ' Saved at the root so that link.txt appears as a child of the tree's first node.
        Assert.True(Save("cst-sd", "ftp://skydrive.live.com/link.txt", "shared"))
        ' A fresh folder for each test, so the sd_sharelink.txt that is read is the one this
        ' test's OK wrote.
        Dim home As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "cst-" & Guid.NewGuid().ToString("N"))).FullName
        Dim w As dalrelio.SDShareLinkDlgWin = OpenShareDialog(home)
        Dim tree As TreeView = C(Of TreeView)(w, "FileTree")
        tree.SelectedNode = tree.Nodes(0).Nodes.Cast(Of TreeNode).First(Function(n) n.Text = "link.txt")
        C(Of Button)(w, "OkKey").PerformClick()
        SetG("pbolSDShareLinkMode", False)
        Dim link As String = CStr(G("pstrSDShareLinkResult"))
        Assert.StartsWith(SD.Url & "/s/", link)
        ' Trimmed, so a line break after the link in the file does not affect the comparison.
        Assert.Equal(link, File.ReadAllText(Path.Combine(home, "sd_sharelink.txt")).Trim())
        Assert.Equal("shared", New WebClient().DownloadString(link))
    End Sub

    ' Its buttons: a local file uploaded into the root (the file dialog opens in the folder of the
    ' last upload), a folder made there, the uploaded file deleted.
    <Fact>
    Public Sub ShareLinkDialogUploadsMakesAFolderAndDeletes()
        Dim home As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "cst-" & Guid.NewGuid().ToString("N"))).FullName
        ' Answer's file-dialog branch answers with this file.
        Upload = Path.Combine(home, "up.txt")
        File.WriteAllText(Upload, "uploaded")
        Registry.SetValue("HKEY_CURRENT_USER\Software\Evdeza\DalreLio\Config", "SDShareLinkUploadFolder", home)
        ' The upload runs once MainCls has started (MainCode.Main).
        Registry.SetValue("HKEY_CURRENT_USER\Software\Evdeza\DalreLio\Config", "CheckRSSDLL", "False")
        Dim main As New dalrelio.MainCls()
        Dim w As dalrelio.SDShareLinkDlgWin = OpenShareDialog(home)
        Try
            Dim tree As TreeView = C(Of TreeView)(w, "FileTree")
            ' The root is selected so the upload goes into the drive's root.
            tree.SelectedNode = tree.Nodes(0)
            C(Of Button)(w, "UploadKey").PerformClick()
            Assert.Equal("uploaded", File.ReadAllText(Path.Combine(SD.Drive, "up.txt")))
            ' After the upload, the new file's node is selected, and the node's Name holds its
            ' path.
            Assert.Equal("/up.txt", tree.SelectedNode.Name)

            ' The root is selected again because the upload left the new file selected, and the
            ' folder must be made at the root.
            tree.SelectedNode = tree.Nodes(0)
            C(Of Button)(w, "NewFolderKey").PerformClick()
            ' "made" is the name Answer types into InputWin.
            Assert.True(Directory.Exists(Path.Combine(SD.Drive, "made")))

            tree.SelectedNode = tree.Nodes(0).Nodes.Cast(Of TreeNode).First(Function(n) n.Text = "up.txt")
            C(Of Button)(w, "DeleteKey").PerformClick()
            Assert.False(File.Exists(Path.Combine(SD.Drive, "up.txt")))
            Assert.DoesNotContain("up.txt", tree.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        Finally
            ' The dialog was shown without ShowDialog, so it is closed here even when an assertion
            ' fails.
            w.Close()
            SetG("pbolSDShareLinkMode", False)
        End Try
    End Sub
End Class
