Imports Xunit
Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Win32

' 005's FTP jobs through MainCls as the editor stand-in hidemaru.exe calls them, and the site
' settings (FTPSetupWin, FTPProWin) in-process, against the pyftpdlib servers of TKFPTests.
Public Class FTPJobTests
    Implements IClassFixture(Of FtpServers), IDisposable
    Private ReadOnly S As FtpServers
    Private Shared ReadOnly MainCode As Type = GetType(dalrelio.MainCls).Assembly.GetType("dalrelio.MainCode")
    Private Const FTPKey As String = "Software\Evdeza\DalreLio\FTP"
    Private Const Site As String = FTPKey & "\jobsite"

    Public Sub New(servers As FtpServers)
        S = servers
        Directory.CreateDirectory(Path.Combine(S.UserRoot, "job"))
        ' The site as FTPProWin writes it, with its password saved.
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(Site)
            k.SetValue("ServerType", 0) : k.SetValue("HostAddress", "127.0.0.1") : k.SetValue("UserName", "tkuser")
            k.SetValue("SaveOpt", 1) : k.SetValue("LoginOpt", 0) : k.SetValue("PortNo", S.UserPort) : k.SetValue("Passive", 1)
            k.SetValue("HostKey", Encode("tkpass"))
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Registry.CurrentUser.DeleteSubKeyTree(Site, False)
        Registry.CurrentUser.DeleteSubKeyTree(FTPKey & "\prosite", False)
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Evdeza\DalreLio\Config")
            k.DeleteValue("ConnectTestOpt", False)
        End Using
        Registry.CurrentUser.DeleteSubKeyTree("Software\Evdeza\DalreLio\FTPA", False)
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(FTPKey)
            k.DeleteValue("LastURL", False)
        End Using
    End Sub

    Private Shared Function Encode(text As String) As String
        Return New pelbeza.live.clsSystem().ConvPassword2(text, pelbeza.live.clsSystem.CPCM.ENCODE)
    End Function

    ' Written and closed at once, so that hidemaru.exe reads it (Mono keeps Registry.SetValue's keys open).
    Private Shared Sub SetSite(name As String, value As Object)
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(Site)
            k.SetValue(name, value)
        End Using
    End Sub

    Private Function Url(name As String) As String
        Return "ftp://127.0.0.1:" & S.UserPort & "/job/" & name
    End Function

    Private Function Remote(name As String) As String
        Return Path.Combine(S.UserRoot, "job", name)
    End Function

    <Fact>
    Public Sub LoadFileGetsTheFileOfARegisteredSite()
        File.WriteAllText(Remote("a.txt"), "remote text")
        Dim target As String = Path.GetTempFileName()
        Dim messages As New List(Of String)
        Dim output As String = RunProgram("hidemaru.exe", "LoadFile " & Url("a.txt") & " " & target, messages)
        Assert.Empty(messages)
        Assert.Contains("result: " & Url("a.txt"), output)
        Assert.Equal("remote text", File.ReadAllText(target))
    End Sub

    <Fact>
    Public Sub LoadFileOfAnUnregisteredHostLogsInAnonymouslyAndReusesItsCopyForTenSeconds()
        ' localhost is no registered address: the anonymous server on the URL's port is probed.
        Dim u As String = "ftp://localhost:" & S.AnonPort & "/p.txt"
        File.WriteAllText(Path.Combine(S.AnonRoot, "p.txt"), "public text")
        Dim target As String = Path.GetTempFileName()
        Assert.Contains("result: " & u, RunProgram("hidemaru.exe", "LoadFile " & u & " " & target))
        Assert.Equal("public text", File.ReadAllText(target))
        Assert.False(Registry.CurrentUser.OpenSubKey(FTPKey).GetSubKeyNames().Contains("一時設定"))
        ' Loaded again at once, the copy kept from the first load is handed back.
        File.WriteAllText(Path.Combine(S.AnonRoot, "p.txt"), "changed")
        Assert.Contains("result: " & u, RunProgram("hidemaru.exe", "LoadFile " & u & " " & target))
        Assert.Equal("public text", File.ReadAllText(target))
    End Sub

    <Fact>
    Public Sub LoadFileOfAMissingFileSaysWhyAndReturnsNothing()
        Dim messages As New List(Of String)
        Dim output As String = RunProgram("hidemaru.exe", "LoadFile " & Url("none.txt") & " " & Path.GetTempFileName(), messages)
        Assert.Contains("result: " & Environment.NewLine, output)
        Assert.Contains("none.txt", Assert.Single(messages))
    End Sub

    <Fact>
    Public Sub LoadFileWithAWrongPasswordSaysWhyAndReturnsNothing()
        SetSite("HostKey", Encode("wrong"))
        File.WriteAllText(Remote("w.txt"), "remote text")
        Dim messages As New List(Of String)
        Dim output As String = RunProgram("hidemaru.exe", "LoadFile " & Url("w.txt") & " " & Path.GetTempFileName(), messages)
        Assert.Contains("result: " & Environment.NewLine, output)
        Assert.Contains("530", Assert.Single(messages))
    End Sub

    <Fact>
    Public Sub SaveFileUploadsTheDocumentAndDeleteFileRemovesIt()
        Dim doc As String = Path.GetTempFileName()
        File.WriteAllText(doc, "editor document")
        Dim messages As New List(Of String)
        Dim output As String = RunProgram("hidemaru.exe", doc & " SaveFile " & Url("b.txt") & " " & Path.GetTempFileName(), messages)
        Assert.Empty(messages)
        Assert.Contains("result: " & Url("b.txt"), output)
        Assert.Equal("editor document", File.ReadAllText(Remote("b.txt")))

        Assert.Contains("result: True", RunProgram("hidemaru.exe", "DeleteFile " & Url("b.txt"), messages))
        Assert.False(File.Exists(Remote("b.txt")))
        Assert.Empty(messages)
    End Sub

    <Fact>
    Public Sub SaveFileToAnAnonymousSiteIsRefused()
        SetSite("LoginOpt", 1)
        Dim messages As New List(Of String)
        Dim output As String = RunProgram("hidemaru.exe", "SaveFile " & Url("c.txt") & " " & Path.GetTempFileName(), messages)
        Assert.Equal({"匿名アクセスのサーバーにはファイルを保存することはできません。"}, messages)
        Assert.False(File.Exists(Remote("c.txt")))
    End Sub

    ' Runs action while a timer answers its modal windows: FTPProWin gets the new site, the file
    ' dialog the file name, each message box Yes (its text goes to messages).
    Private Sub Drive(file As String, messages As List(Of String), action As Action)
        DriveModal(Sub(f)
                       If TypeOf f Is dalrelio.FTPProWin Then
                           C(Of TextBox)(f, "Title").Text = "prosite"
                           C(Of TextBox)(f, "HostName").Text = "127.0.0.1"
                           C(Of TextBox)(f, "UserName").Text = "tkuser"
                           C(Of TextBox)(f, "Password").Text = "tkpass"
                           C(Of TextBox)(f, "PortNo").Text = ""
                           C(Of CheckBox)(f, "SaveOpt").Checked = True
                           ' OK with no port number first.
                           f.BeginInvoke(Sub()
                                             C(Of Button)(f, "OkKey").PerformClick()
                                             C(Of TextBox)(f, "PortNo").Text = CStr(S.UserPort)
                                             C(Of Button)(f, "OkKey").PerformClick()
                                         End Sub)
                       ElseIf f.GetType().Name = "DialogForm" Then
                           AnswerFileDialog(f, file)
                       End If
                   End Sub, action, DialogResult.Yes, messages)
    End Sub

    <Fact>
    Public Sub ASiteSavedByFTPProWinComesBackThroughBackupAndRestore()
        Registry.SetValue("HKEY_CURRENT_USER\Software\Evdeza\DalreLio\Config", "CheckRSSDLL", "False")
        ' The setup window's option, kept in Config: FTPProWin tests the connection before saving.
        Registry.SetValue("HKEY_CURRENT_USER\Software\Evdeza\DalreLio\Config", "ConnectTestOpt", 1)
        Registry.CurrentUser.DeleteSubKeyTree(FTPKey & "\prosite", False)
        Dim main As New dalrelio.MainCls()
        Dim messages As New List(Of String)
        Dim key As String = "HKEY_CURRENT_USER\" & FTPKey & "\prosite"
        ' A folder of its own: Mono's file dialog fails to draw a folder as full as the shared temp folder.
        Dim backup As String = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "ftpjob-" & Guid.NewGuid().ToString("N"))).FullName, "sites.heflini")
        ' The file dialogs open in the folder of the last backup or restore.
        Registry.SetValue("HKEY_CURRENT_USER\Software\Evdeza\DalreLio\Config", "FSWInitFolder", Path.GetDirectoryName(backup))
        ' FTPProWin as SaveFile and DeleteFile open it for an unregistered host: no setup window.
        ' (Its connection test uses the shared engine, cleared of other tests' sites.)
        Dim engine As TKFP.clsTKFP = CType(MainCode.GetField("pclsTKFP").GetValue(Nothing), TKFP.clsTKFP)
        engine.Clear()
        MainCode.GetField("pfrmFTPSetupWin").SetValue(Nothing, Nothing)
        MainCode.GetField("pintFPWShowMode").SetValue(Nothing, 1)
        Drive(backup, messages, Sub() Call New dalrelio.FTPProWin().ShowDialog())
        Assert.Equal("ポート番号が正しくありません。", messages(0))
        Assert.Equal(0, MainCode.GetField("pintFPWKeyCode").GetValue(Nothing))
        Assert.Equal("tkpass", New pelbeza.live.clsSystem().ConvPassword2(CStr(Registry.GetValue(key, "HostKey", "")), pelbeza.live.clsSystem.CPCM.DECODE))
        Assert.Equal(S.UserPort, Registry.GetValue(key, "PortNo", 0))

        ' FTPSetupWin as DialogWin and the settings open it.
        MainCode.GetField("pbolFTPClientMode").SetValue(Nothing, True)
        Dim w As New dalrelio.FTPSetupWin()
        MainCode.GetField("pfrmFTPSetupWin").SetValue(Nothing, w)
        w.Show()
        Dim list As ListBox = C(Of ListBox)(w, "FTPList")
        Drive(backup, messages, Sub() C(Of Button)(w, "BackupKey").PerformClick())
        Assert.Contains("[prosite]", File.ReadAllText(backup))
        list.SelectedItem = "prosite"
        Drive(backup, messages, Sub() C(Of Button)(w, "DeleteKey").PerformClick())
        Assert.Null(Registry.GetValue(key, "HostAddress", Nothing))
        Assert.DoesNotContain("prosite", list.Items.Cast(Of String))

        Drive(backup, messages, Sub() C(Of Button)(w, "RecoveryKey").PerformClick())
        w.Close()
        Directory.Delete(Path.GetDirectoryName(backup), True)
        Assert.Contains("prosite", list.Items.Cast(Of String))
        Assert.Equal({"保存しました", "復元しました"}, messages.Where(Function(m) m.EndsWith("しました")))
        ' The restored site connects with its password.
        engine.Clear()
        MainCode.GetMethod("SetFTPValue").Invoke(Nothing, {"prosite", "", Nothing})
        Assert.True(engine.Connect(), engine.ErrorMessage)
        engine.Close()
    End Sub
End Class
