Imports System.IO
Imports System.Threading
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helper: starts the programs of the output folder under Mono on the test display
''' (xvfb-run), and reads a message box they show with xdotool and xclip (Ctrl+C copies the
''' text of a message box), then closes it with Enter.
''' </summary>
Public Module Desktop
    Public ReadOnly OutDir As String = FindOutDir()

    Private Function FindOutDir() As String
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(folder, "Directory.Build.props"))
            folder = Path.GetDirectoryName(folder.TrimEnd("/"c))
        Loop
        Return Path.Combine(folder, "out")
    End Function

    Public Function RunTool(name As String, args As String) As String
        Dim psi As New ProcessStartInfo(name, args) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(psi)
            Dim text As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit(10000)
            Return text.Trim()
        End Using
    End Function

    Public Function StartProgram(exe As String, args As String) As Process
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(OutDir, exe) & """ " & args) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim p As Process = Process.Start(psi)
        p.BeginOutputReadLine()
        p.BeginErrorReadLine()
        Return p
    End Function

    ''' <summary>The message text of the next message box on the display, or Nothing.</summary>
    Public Function ReadMessageBox(p As Process, Optional timeoutMs As Integer = 30000) As String
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Dim win As String = ""
        Do While watch.ElapsedMilliseconds < timeoutMs AndAlso Not p.HasExited
            win = RunTool("xdotool", "search --onlyvisible --name ""^(OK|Yes)$""").Split(ControlChars.Lf)(0)
            If win <> "" Then Exit Do
            Thread.Sleep(250)
        Loop
        If win = "" Then Return Nothing
        Thread.Sleep(300)
        RunTool("xdotool", "key --window " & win & " ctrl+c")
        Thread.Sleep(300)
        Dim text As String = RunTool("xclip", "-o -selection clipboard")
        RunTool("xdotool", "key --window " & win & " Return")
        Dim lines As String() = text.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.None)
        ' Copied as: rule, caption, rule, message lines, rule, buttons, rule.
        Dim body As New List(Of String)
        Dim rules As Integer = 0
        For Each line As String In lines
            If line.StartsWith("-----") Then
                rules += 1
            ElseIf rules = 2 Then
                body.Add(line)
            End If
        Next
        Return String.Join(vbLf, body)
    End Function
End Module
