Imports Xunit
Imports System.IO

' Two pyftpdlib servers on 127.0.0.1 (free ports): one with a user and password, one anonymous.
Public Class FtpServers
    Implements IDisposable
    ''' <summary>
    ''' The ports are filled in by Start through its ByRef parameter; tests write and check files
    ''' under the two roots directly.
    ''' </summary>
    Public UserRoot As String, AnonRoot As String, UserPort As Integer, AnonPort As Integer
    ''' <summary>
    ''' Holds each server process started, so Dispose can kill them all.
    ''' </summary>
    Private ReadOnly mProcs As New List(Of Process)

    Public Sub New()
        UserRoot = Start(UserPort, " -u tkuser -P tkpass")
        AnonRoot = Start(AnonPort, "")
    End Sub

    ''' <summary>
    ''' The constructor passes UserPort and AnonPort by reference, so Start sets the field and
    ''' returns the served folder.
    ''' </summary>
    Private Function Start(ByRef Port As Integer, Login As String) As String
        Dim root As String = Path.Combine(Path.GetTempPath(), "tkfp-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(root)
        Port = FreePort()
        ' Debian's python3 holds python3-pyftpdlib; a python3 earlier on PATH may not.
        Dim py As String = If(File.Exists("/usr/bin/python3"), "/usr/bin/python3", "python3")
        Dim psi As New ProcessStartInfo(py, "-m pyftpdlib -i 127.0.0.1 -p " & Port & " -w -d " & root & Login) With {
            .UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True}
        Dim p As Process = Process.Start(psi)
        ' Both streams are drained so the server never blocks on a full pipe.
        p.BeginErrorReadLine() : p.BeginOutputReadLine()
        mProcs.Add(p)
        WaitForPort(Port, "pyftpdlib")
        Return root
    End Function

    ''' <summary>
    ''' Builds an engine for the user server; the Password parameter lets a test supply a wrong one.
    ''' The other settings are the same for every test.
    ''' </summary>
    Public Function Engine(Optional Password As String = "tkpass") As TKFP.clsTKFP
        Dim e As New TKFP.clsTKFP With {.Domain = "127.0.0.1", .PortNo = UserPort, .UserName = "tkuser", .Password = Password, .ListCode = 2}
        Return e
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p As Process In mProcs
            ' Empty Catch blocks let cleanup continue past a process that has already exited or a
            ' folder that is already gone.
            Try : p.Kill() : p.WaitForExit(5000) : Catch : End Try
        Next
        For Each d As String In {UserRoot, AnonRoot}
            Try : Directory.Delete(d, True) : Catch : End Try
        Next
    End Sub
End Class

Public Class TKFPTests
    Implements IClassFixture(Of FtpServers)
    Private ReadOnly S As FtpServers

    Public Sub New(servers As FtpServers)
        S = servers
    End Sub

    <Fact>
    Public Sub ConnectsWithPasswordAndAnonymously()
        Dim e = S.Engine()
        Assert.True(e.Connect(), e.ErrorMessage)
        Assert.True(e.IsConnected)
        Assert.Equal("/", e.StartDir)
        e.Close()
        Assert.False(e.IsConnected)

        ' This engine targets the anonymous server with no user name, only a mail-style password.
        Dim a As New TKFP.clsTKFP With {.Domain = "127.0.0.1", .PortNo = S.AnonPort, .LoginOpt = 1, .Password = "user@mail.example"}
        Assert.True(a.Connect(), a.ErrorMessage)
        a.Close()
    End Sub

    <Fact>
    Public Sub PutListsAndGetsBackByteForByte()
        ' A VB array bound of 70000 gives 70001 bytes, and seed 7 makes the random data the same
        ' on every run.
        Dim data As Byte() = New Byte(70000) {}
        Dim rnd As New Random(7) : rnd.NextBytes(data)
        Dim src As String = Path.GetTempFileName(), dst As String = Path.GetTempFileName()
        File.WriteAllBytes(src, data)
        Dim e = S.Engine()
        Assert.True(e.Connect(), e.ErrorMessage)
        Assert.True(e.CreateFolder("/put"), e.ErrorMessage)
        Assert.True(e.PutFile("/put/a.bin", src), e.ErrorMessage)
        e.CurrentFolder = "/put"
        ' /put was just created and holds only a.bin, so exactly one entry is expected.
        Dim f = Assert.Single(e.FileList)
        Assert.Equal("a.bin", f.Name)
        Assert.Equal("/put/a.bin", f.FullName)
        Assert.Equal(CLng(data.Length), f.Size)
        Assert.Empty(e.FolderList)
        ' The parent of /put is the root "/".
        Assert.Equal("/", e.ParentDir)
        Assert.True(e.GetFile("/put/a.bin", dst), e.ErrorMessage)
        Assert.Equal(data, File.ReadAllBytes(dst))
        e.Close()
    End Sub

    <Fact>
    Public Sub MakesRenamesAndDeletesFolder()
        Dim e = S.Engine()
        Assert.True(e.Connect(), e.ErrorMessage)
        Assert.True(e.CreateFolder("/d1"), e.ErrorMessage)
        Assert.True(e.ExistsFolder("/d1/"))
        e.CurrentFolder = "/"
        Assert.Contains(e.FolderList, Function(x) x.FullName = "/d1/")
        ' RenameFolder takes the parent folder and two bare names, unlike RenameFile, which takes
        ' full paths.
        Assert.True(e.RenameFolder("/", "d1", "d2"), e.ErrorMessage)
        Assert.False(e.ExistsFolder("/d1"))
        ' A file is written directly on the server side so that the folder is not empty when
        ' deleted.
        File.WriteAllText(Path.Combine(S.UserRoot, "d2", "in.txt"), "x")
        ' Deletes the folder with what it holds.
        Assert.True(e.DeleteFolder("/d2/"), e.ErrorMessage)
        Assert.False(Directory.Exists(Path.Combine(S.UserRoot, "d2")))
        ' The listing is refreshed before the check so it reflects the server after the delete.
        e.RefreshFolderList()
        Assert.DoesNotContain(e.FolderList, Function(x) x.Name = "d2")
        e.Close()
    End Sub

    <Fact>
    Public Sub RenamesAndDeletesFile()
        ' The file is created directly in the served root; no upload is involved.
        File.WriteAllText(Path.Combine(S.UserRoot, "r1.txt"), "r")
        Dim e = S.Engine()
        Assert.True(e.Connect(), e.ErrorMessage)
        Assert.True(e.RenameFile("/r1.txt", "/r2.txt"), e.ErrorMessage)
        Assert.True(e.ExistsFile("/r2.txt"))
        Assert.False(e.ExistsFile("/r1.txt"))
        Assert.True(e.DeleteFile("/r2.txt"), e.ErrorMessage)
        Assert.False(File.Exists(Path.Combine(S.UserRoot, "r2.txt")))
        e.Close()
    End Sub

    <Fact>
    Public Sub WrongPasswordAndMissingFileGiveTheEngineError()
        Dim e = S.Engine("wrong")
        Assert.False(e.Connect())
        ' A failed connect leaves a non-empty ErrorMessage and the engine disconnected.
        Assert.NotEqual("", e.ErrorMessage)
        Assert.False(e.IsConnected)

        e = S.Engine()
        Assert.True(e.Connect(), e.ErrorMessage)
        ' Fetching a missing file returns False; a fresh temp file serves as the target.
        Assert.False(e.GetFile("/no-such.txt", Path.GetTempFileName()))
        Assert.NotEqual("", e.ErrorMessage)
        e.Close()
    End Sub
End Class
