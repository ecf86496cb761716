Imports Xunit
Imports System.IO
Imports System.Text.RegularExpressions

' The Dropbox stand-in (out/DropboxStub.exe) on 127.0.0.1 (free port, temp folder), with the
' Dropbox address settings of clsDropbox pointed at it while the tests run.
Public Class DropboxServer
    Implements IDisposable
    Public Const Email As String = "tester@example.com"
    Private Const ConfKey As String = "HKEY_CURRENT_USER\Software\Evdeza\DalreLio\Config"
    ''' <summary>
    ''' Each host name gets its own value pointing at the one local port; Dispose deletes the same
    ''' list, so the two stay in step.
    ''' </summary>
    Private ReadOnly Hosts As String() = {"api.dropbox.com", "api.dropboxapi.com", "content.dropboxapi.com", "www.dropbox.com"}
    ''' <summary>
    ''' A fresh temp folder for each fixture, passed to the server and deleted in Dispose.
    ''' </summary>
    Public Data As String = Path.Combine(Path.GetTempPath(), "dbx-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Proc As Process

    Public Sub New()
        Dim port As Integer = FreePort()
        Proc = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(OutDir, "DropboxStub.exe") & """ " & port & " """ & Data & """ " & Email) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Reading the redirected output keeps it drained while the server runs.
        Proc.BeginOutputReadLine()
        For Each h As String In Hosts
            Microsoft.Win32.Registry.SetValue(ConfKey, h, "http://127.0.0.1:" & port)
        Next
        ' Throws if the server takes no connection within 10 seconds, which fails every test of
        ' the class.
        WaitForPort(port, "DropboxStub")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The key is opened writable (True); DeleteValue with False does not throw for a value
        ' that is already gone.
        Using k As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Evdeza\DalreLio\Config", True)
            For Each h As String In Hosts
                k.DeleteValue(h, False)
            Next
        End Using
        ' Cleanup errors are swallowed so a server that already exited or a locked folder does not
        ' fail teardown.
        Try : Proc.Kill() : Proc.WaitForExit(5000) : Catch : End Try
        Try : Directory.Delete(Data, True) : Catch : End Try
    End Sub
End Class

Public Class DropboxTests
    Implements IClassFixture(Of DropboxServer), IDisposable
    Private ReadOnly S As DropboxServer
    ''' <summary>
    ''' Counts OAuthManual windows answered; a new test instance starts it at 0.
    ''' </summary>
    Private Shown As Integer = 0
    ''' <summary>
    ''' Paster ticks every 200 ms once started, and Paste answers the sign-in window while IsAccess
    ''' waits on it.
    ''' </summary>
    Private WithEvents Paster As New Timer With {.Interval = 200}

    Public Sub New(server As DropboxServer)
        S = server
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' SignedIn starts the timer and nothing else stops it, so it is disposed with the test.
        Paster.Dispose()
    End Sub

    ' Signs in as a new user does: clsDropbox shows OAuthManual; the user opens its address, reads
    ' the code from the page and pastes it (Paste).
    Private Function SignedIn() As dalrelio.clsDropbox
        Dim db As New dalrelio.clsDropbox With {.UserAddress = DropboxServer.Email, .SaveTokenKey = "Software\Evdeza\DalreLio\DropboxTest"}
        Paster.Start()
        ' IsAccess returns only after Paste has filled in and closed the sign-in window;
        ' ErrorMessage explains a failure.
        Assert.True(db.IsAccess(), db.ErrorMessage)
        Return db
    End Function

    Private Sub Paste() Handles Paster.Tick
        For Each f As Form In Application.OpenForms
            If TypeOf f Is pelbeza.live.OAuthManual Then
                Shown += 1
                ' The page at the window's address shows the code in bold: "<b>abc123</b>" gives
                ' "abc123"; no match leaves the box empty.
                Dim page As String = New Net.WebClient().DownloadString(f.Controls.Find("textboxUrl", True)(0).Text)
                f.Controls.Find("textboxCode", True)(0).Text = Regex.Match(page, "<b>(\w+)</b>").Groups(1).Value
                CType(f.Controls.Find("OK_Button", True)(0), Button).PerformClick()
                ' One window per tick; clicking OK closes the form, so the loop stops here.
                Exit For
            End If
        Next
    End Sub

    Private Function Upload(db As dalrelio.clsDropbox, name As String, content As String) As Boolean
        Dim local As String = Path.GetTempFileName()
        File.WriteAllText(local, content)
        Upload = db.PutFile(name, local, "")
        File.Delete(local)
    End Function

    Private Function Download(db As dalrelio.clsDropbox, name As String) As String
        Dim local As String = Path.GetTempFileName()
        ' Asserting here fails with ErrorMessage instead of reading an empty temp file.
        Assert.True(db.GetFile(name, local), db.ErrorMessage)
        Download = File.ReadAllText(local)
        File.Delete(local)
    End Function

    Private Function Names(db As dalrelio.clsDropbox, folder As String) As String()
        db.CurrentFolder = folder
        db.RefreshMetaList()
        ' With no FileList, an empty array is returned so Assert.Empty holds.
        If db.FileList Is Nothing Then Return New String() {}
        ' Each entry is "name:size"; five Japanese characters written as UTF-8 take 3 bytes each,
        ' hence 15.
        Return db.FileList.Select(Function(i) i.Name & ":" & i.Size).ToArray()
    End Function

    <Fact>
    Public Sub SignInTakesThePastedCodeAndChecksTheAccount()
        Dim db As dalrelio.clsDropbox = SignedIn()
        Assert.Equal(1, Shown)
        Assert.True(db.IsAccess(), db.ErrorMessage)
        ' The second IsAccess shows no window: Shown stays 1, as the signed-in state is kept.
        Assert.Equal(1, Shown)

        ' Signed in, but not as the account of the site's settings: refused.
        Dim other As dalrelio.clsDropbox = SignedIn()
        other.UserAddress = "someone.else@example.com"
        Assert.False(other.IsAccess())
        Assert.Contains("someone.else@example.com", other.ErrorMessage)
    End Sub

    <Fact>
    Public Sub UploadListDownloadRenameDelete()
        Dim db As dalrelio.clsDropbox = SignedIn()
        Assert.True(Upload(db, "/メモ/日記.txt", "今日は晴れ"), db.ErrorMessage)
        Assert.Equal({"日記.txt:15"}, Names(db, "/メモ"))
        Assert.Equal("今日は晴れ", Download(db, "/メモ/日記.txt"))

        Assert.True(db.Move("/メモ/日記.txt", "/メモ/2024.txt", ""), db.ErrorMessage)
        Assert.Equal({"2024.txt:15"}, Names(db, "/メモ"))
        Assert.True(db.Delete("/メモ/2024.txt", ""), db.ErrorMessage)
        Assert.Empty(Names(db, "/メモ"))
    End Sub

    <Fact>
    Public Sub RevisionsOfAFileSavedTwiceAndRestoreTheFirst()
        Dim db As dalrelio.clsDropbox = SignedIn()
        Assert.True(Upload(db, "/rev.txt", "first"), db.ErrorMessage)
        Assert.True(Upload(db, "/rev.txt", "second!"), db.ErrorMessage)
        Dim revs As dalrelio.clsDropbox.DropBoxFileItem() = db.GetRevisions("/rev.txt")
        ' Newest first: "second!" is 7 bytes and "first" is 5.
        Assert.Equal({7L, 5L}, revs.Select(Function(r) r.Size).ToArray())
        Assert.All(revs, Sub(r) Assert.Equal("/rev.txt", r.FullName))

        ' revs(1) is the older revision, the one holding "first".
        Assert.True(db.Restore("/rev.txt", revs(1).Rev), db.ErrorMessage)
        Assert.Equal("first", Download(db, "/rev.txt"))
        ' Restoring adds a revision, so two become three; an unknown revision then gives False.
        Assert.Equal(3, db.GetRevisions("/rev.txt").Length)
        Assert.False(db.Restore("/rev.txt", "0123456789abcdef"))
    End Sub
End Class
