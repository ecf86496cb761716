Imports System.IO
Imports System.Text
Imports Xunit

' MainCls as the editor stand-in hidemaru.exe creates and calls it.
Public Class EditorTests
    <Fact>
    Public Sub LoadFileCopiesAFileUrlInItsEncoding()
        Dim source As String = Path.GetTempFileName()
        Dim target As String = Path.GetTempFileName()
        File.WriteAllText(source, "日本語のテキスト", Encoding.GetEncoding(932))
        Dim output As String = RunProgram("hidemaru.exe", "LoadFile file://" & source & " " & target)
        Assert.Contains("result: file://" & source, output)
        Assert.Equal("日本語のテキスト", File.ReadAllText(target, Encoding.GetEncoding(932)))
        ' A control character leaves no encoding to detect: the text is copied as Shift_JIS.
        File.WriteAllText(source, "abc" & ChrW(1) & "def")
        Assert.Contains("result: file://" & source, RunProgram("hidemaru.exe", "LoadFile file://" & source & " " & target))
        Assert.Equal("abc" & ChrW(1) & "def", File.ReadAllText(target))
    End Sub

    <Fact>
    Public Sub LoadFileOfAMalformedUrlSaysSoAndReturnsNothing()
        Dim messages As New List(Of String)
        Dim output As String = RunProgram("hidemaru.exe", "LoadFile htp:/bad " & Path.GetTempFileName(), messages)
        Assert.Equal({"URLがおかしいです。"}, messages)
        Assert.Contains("result: " & Environment.NewLine, output)
    End Sub

    <Fact>
    Public Sub VersionAndCapabilityComeFromTheAssemblyVersion()
        Dim ver As Version = Reflection.AssemblyName.GetAssemblyName(Path.Combine(OutDir, "pelnevex.dll")).Version
        ' The parts are joined without separators; this build's version 0.0.0 is no 1.x or 2.x.
        Assert.Contains("result: " & ver.Major & ver.Minor & ver.Build & Environment.NewLine, RunProgram("hidemaru.exe", "Version"))
        Assert.Contains("result: 7" & Environment.NewLine, RunProgram("hidemaru.exe", "Capability"))
    End Sub

    <Fact>
    Public Sub ShowSetupAnswersTrueOnceItsWindowWasShown()
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\Evdeza\DalreLio\Config", "CheckRSSDLL", "False")
        Dim run As Task(Of String) = Task.Run(Function() RunProgram("hidemaru.exe", "ShowSetup"))
        Dim win As String = Nothing
        Do While win Is Nothing AndAlso Not run.IsCompleted
            Threading.Thread.Sleep(500)
            win = RunTool("xdotool", "search --onlyvisible --name .").Split(ControlChars.Lf).FirstOrDefault(Function(w) RunTool("xdotool", "getwindowname " & w).EndsWith("の設定"))
        Loop
        ' Enter is the window's OK.
        RunTool("xdotool", "key --window " & win & " Return")
        Assert.Contains("result: True" & Environment.NewLine, run.Result)
    End Sub

    <Fact>
    Public Sub CheckCallHwndRefusesAWindowOfAnotherProgram()
        ' The check for the RSS module, which asks the user where it fails, is the user's to turn off.
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\Evdeza\DalreLio\Config", "CheckRSSDLL", "False")
        Using other As New Form()
            Assert.False(New dalrelio.MainCls().CheckCallHwnd(other.Handle.ToInt32()))
        End Using
    End Sub
End Class
