Imports System.IO
Imports System.Net
Imports Microsoft.Win32
Imports Xunit

''' <summary>Starts stubs/GraphStub on a free port with a temp drive folder and points pelnevex's address settings at it.</summary>
Public Class GraphStubServer
    Implements IDisposable
    ''' <summary>
    ''' Url is the stub's base address with no trailing slash, so each setting below appends its own
    ''' path; Drive is the folder the stub serves as the drive, and tests check uploads by reading
    ''' files under it directly.
    ''' </summary>
    Public ReadOnly Url As String, Drive As String
    Private ReadOnly mProc As Process
    ''' <summary>
    ''' The constructor writes three address values under this key and Dispose removes only those
    ''' three values, leaving the key itself in place.
    ''' </summary>
    Private Const SettingsKey As String = "Software\Evdeza\PelneVex"

    Public Sub New()
        Dim port As Integer = FreePort()
        Url = "http://127.0.0.1:" & port
        Drive = Path.Combine(Path.GetTempPath(), "h20-" & Guid.NewGuid().ToString("N"))
        ' For port 50123 the command line is mono "<OutDir>/GraphStub.exe" 50123 "<Drive>". The
        ' paths are quoted because the temp path may contain spaces.
        mProc = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(OutDir, "GraphStub.exe") & """ " & port & " """ & Drive & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Redirected output that nobody reads can fill the pipe and stall the stub, so it is
        ' drained asynchronously.
        mProc.BeginOutputReadLine()
        ' The constructor returns only once the port accepts connections, so the first sign-in
        ' cannot race the stub's start-up.
        WaitForPort(port, "GraphStub")
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(SettingsKey)
            k.SetValue("LiveAPIURL", Url & "/v1.0/")
            k.SetValue("OAuthURL", Url & "/common/oauth2/v2.0/")
            k.SetValue("OAuthLogoutURL", Url & "/oauth20_logout.srf")
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(SettingsKey)
            For Each name As String In {"LiveAPIURL", "OAuthURL", "OAuthLogoutURL"}
                ' Passing False skips values that are already absent instead of throwing.
                k.DeleteValue(name, False)
            Next
        End Using
        ' The process is killed and waited for (up to 5 seconds) before its folder is deleted.
        mProc.Kill() : mProc.WaitForExit(5000)
        Directory.Delete(Drive, True)
    End Sub
End Class

' pelnevex.SkyDrive's OneDrive jobs against the Graph stand-in, signing in as a user does:
' yes to the registration question, the sign-in window closed (no browser under Mono), and the
' code from the authorization URL typed into the manual sign-in window.
Public Class OneDriveTests
    Implements IClassFixture(Of GraphStubServer), IDisposable
    Private ReadOnly S As GraphStubServer
    ''' <summary>
    ''' xUnit makes a new test-class instance per test, so each test gets a fresh SkyDrive while S
    ''' is shared across the class.
    ''' </summary>
    Private ReadOnly SD As New pelnevex.SkyDrive()

    Public Sub New(server As GraphStubServer)
        S = server
        SD.ClearAccountInfo(False)
        SD.ClientSecret = "secret"
        SD.RedirectURL = S.Url & "/common/oauth2/nativeclient"
        SD.Scope = "files.readwrite offline_access"
        ' The mail address is unique per test, so each test's account subtree, which Dispose
        ' deletes, holds no tokens from another test.
        SD.MailAddress = "h20-" & Guid.NewGuid().ToString("N") & "@example.invalid"
        SD.ClientID = "client"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Passing False means no exception when the test stored nothing under the account.
        Registry.CurrentUser.DeleteSubKeyTree("Software\Evdeza\PelneVex\Account\" & SD.MailAddress, False)
        SD.ClearAccountInfo(False)
    End Sub

    ''' <summary>Signs in through IsAccess(True), answering its windows as a user would.</summary>
    Private Sub SignIn()
        ' Records the type name of every window the timer answered; the check after sign-in proves
        ' the manual-code path was reached.
        Dim seen As New List(Of String)
        ' A Windows Forms timer ticks through the message loop of the thread that made it, and
        ' that loop keeps running inside IsAccess's modal windows, so the handler acts on them
        ' from the same thread.
        Dim t As New System.Windows.Forms.Timer With {.Interval = 200}
        AddHandler t.Tick,
            Sub()
                ' The list is snapshotted with ToList because answering a window can close it and
                ' change OpenForms mid-loop.
                For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(w) w.Visible).ToList()
                    Select Case f.GetType().Name
                        Case "MessageBoxForm"
                            ' Setting DialogResult on a modal form closes it with that answer.
                            f.DialogResult = DialogResult.Yes
                        Case "OAuthWin"
                            CType(f.Controls.Find("CloseKey", True)(0), Button).PerformClick()
                        Case "OAuthManual"
                            Dim req As HttpWebRequest = CType(WebRequest.Create(f.Controls.Find("textboxUrl", True)(0).Text), HttpWebRequest)
                            ' With redirects off, the stub's redirect comes back as the response
                            ' itself, and its Location header carries the code.
                            req.AllowAutoRedirect = False
                            Using res As WebResponse = req.GetResponse()
                                ' The code is the text after the first "code="; for a Location
                                ' ending "?code=abc" it is "abc", plus anything that follows.
                                f.Controls.Find("textboxCode", True)(0).Text = res.Headers("Location").Split({"code="}, StringSplitOptions.None)(1)
                            End Using
                            CType(f.Controls.Find("OK_Button", True)(0), Button).PerformClick()
                        Case Else
                            ' Any other window is neither answered nor recorded.
                            Continue For
                    End Select
                    seen.Add(f.GetType().Name)
                Next
            End Sub
        t.Start()
        ' The assertion sits inside Try so the timer stops even when sign-in fails, and cannot act
        ' on windows opened later.
        Try
            Assert.True(SD.IsAccess(True), SD.ErrorMessage)
        Finally
            t.Stop()
        End Try
        Assert.Contains("OAuthManual", seen)
    End Sub

    <Fact>
    Public Sub SignInPutListGetRenameDelete()
        SignIn()
        Dim local As String = Path.GetTempFileName()
        File.WriteAllText(local, "本文 one")

        ' The stub's drive starts empty, so success here shows that the folders of the upload path
        ' were created.
        Assert.True(SD.PutFile("/h20/sub/a.txt", local), SD.ErrorMessage)
        Assert.Equal("本文 one", File.ReadAllText(Path.Combine(S.Drive, "h20", "sub", "a.txt")))

        SD.CurrentFolder = "/h20/sub/"
        Assert.Equal({"a.txt"}, SD.FileList.Select(Function(f) f.Name))
        Assert.Equal(CLng(New FileInfo(local).Length), SD.FileList()(0).Size)
        SD.CurrentFolder = "/h20/"
        Assert.Equal({"/h20/sub/"}, SD.FolderList.Select(Function(f) f.FullName))
        ' /h20/ holds no files directly, and a filtered listing that matches nothing gives Nothing
        ' rather than an empty array.
        Assert.Null(SD.FileList("*.txt"))
        ' More files than one page of the listing holds: a.txt comes on the second page.
        For i As Integer = 0 To 199
            ' This writes 000.txt through 199.txt straight into the served folder, bypassing the
            ' client.
            File.WriteAllText(Path.Combine(S.Drive, "h20", "sub", i.ToString("000") & ".txt"), "")
        Next
        SD.CurrentFolder = "/h20/sub/"
        ' 201 is the 200 numbered files plus a.txt, gathered across all pages.
        Assert.Equal(201, SD.FileList("*.txt").Length)
        ' "a*" matches only a.txt among the 201 names.
        Assert.Equal({"a.txt"}, SD.FileList("a*").Select(Function(f) f.Name))

        File.Delete(local)
        ' The local copy was deleted first, so the text compared next can only come from the
        ' download.
        Assert.True(SD.GetFile("/h20/sub/a.txt", local), SD.ErrorMessage)
        Assert.Equal("本文 one", File.ReadAllText(local))

        Assert.True(SD.RenameFile("/h20/sub/a.txt", "/h20/sub/b.txt"), SD.ErrorMessage)
        Assert.True(SD.GetFile("/h20/sub/b.txt", local), SD.ErrorMessage)
        ' Renaming the folder carries its contents, which is why b.txt is checked under sub2.
        Assert.True(SD.RenameFolder("/h20/sub/", "/h20/sub2/"), SD.ErrorMessage)
        Assert.True(File.Exists(Path.Combine(S.Drive, "h20", "sub2", "b.txt")))

        Assert.True(SD.DeleteFile("/h20/sub2/b.txt"), SD.ErrorMessage)
        Assert.False(File.Exists(Path.Combine(S.Drive, "h20", "sub2", "b.txt")))
        ' /h20/ still holds sub2, so this also checks that deletion removes a non-empty folder.
        Assert.True(SD.DeleteFolder("/h20/"), SD.ErrorMessage)
        Assert.False(Directory.Exists(Path.Combine(S.Drive, "h20")))
        File.Delete(local)
        SD.LogOut()
    End Sub

    <Fact>
    Public Sub ShareLinkMadeAndDeleted()
        SignIn()
        Dim local As String = Path.GetTempFileName()
        File.WriteAllText(local, "shared")
        Assert.True(SD.PutFile("/h20s/s.txt", local), SD.ErrorMessage)
        File.Delete(local)

        Dim link As String = SD.GetLinkURL("/h20s/s.txt")
        Assert.StartsWith(S.Url & "/s/", link)
        ' The share link is served by the stub under /s/ and returns the file's content.
        Assert.Equal("shared", New WebClient().DownloadString(link))

        Assert.True(SD.DeleteShare("/h20s/s.txt"), SD.ErrorMessage)
        ' After DeleteShare the same link answers 404; WebClient raises that as a WebException
        ' whose Response holds the status.
        Dim ex As WebException = Assert.Throws(Of WebException)(Function() New WebClient().DownloadString(link))
        Assert.Equal(HttpStatusCode.NotFound, CType(ex.Response, HttpWebResponse).StatusCode)
    End Sub
End Class
