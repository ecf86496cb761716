Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helper: runs the programs of the output folder under Mono on the test display
''' (xvfb-run), reads each message box they show with xdotool and xclip (Ctrl+C copies the text
''' of a message box) and closes it with Enter.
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

    ''' <summary>Runs exe to its end; returns what it printed, and adds each message it showed to messages.</summary>
    Public Function RunProgram(exe As String, args As String, Optional messages As List(Of String) = Nothing) As String
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(OutDir, exe) & """ " & args) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim output As New StringBuilder()
        ' Windows that were on the display before the program started are not its message boxes.
        Dim before As New HashSet(Of String)(FindButtons())
        Using p As Process = Process.Start(psi)
            AddHandler p.OutputDataReceived, Sub(s, e) If e.Data IsNot Nothing Then SyncLock output : output.AppendLine(e.Data) : End SyncLock
            p.BeginOutputReadLine()
            p.BeginErrorReadLine()
            Dim watch As Stopwatch = Stopwatch.StartNew()
            Do Until p.HasExited OrElse watch.ElapsedMilliseconds > 60000
                Dim text As String = ReadMessageBox(p, before)
                If text IsNot Nothing AndAlso messages IsNot Nothing Then messages.Add(text)
            Loop
            If Not p.WaitForExit(20000) Then p.Kill()
            p.WaitForExit()
        End Using
        Return output.ToString()
    End Function

    Private Function FindButtons() As String()
        Return RunTool("xdotool", "search --onlyvisible --name ""^(OK|Yes)$""").Split(New Char() {ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ''' <summary>The message text of the next message box on the display, or Nothing once p ends.</summary>
    Private Function ReadMessageBox(p As Process, before As HashSet(Of String)) As String
        Dim win As String = ""
        Do Until p.HasExited
            win = FindButtons().FirstOrDefault(Function(w) Not before.Contains(w))
            If win <> "" Then Exit Do
            Thread.Sleep(250)
        Loop
        If win = "" Then Return Nothing
        Thread.Sleep(300)
        RunTool("xdotool", "key --window " & win & " ctrl+c")
        Thread.Sleep(300)
        Dim text As String = RunTool("xclip", "-o -selection clipboard")
        RunTool("xdotool", "key --window " & win & " Return")
        Thread.Sleep(300)
        ' Copied as: rule, caption, rule, message lines, rule, buttons, rule.
        Dim body As New List(Of String)
        Dim rules As Integer = 0
        For Each line As String In text.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.None)
            If line.StartsWith("-----") Then
                rules += 1
            ElseIf rules = 2 Then
                body.Add(line)
            End If
        Next
        Return String.Join(vbLf, body).Trim()
    End Function

    ''' <summary>
    ''' Runs action; each modal window that opens meanwhile is handed once to handle, and each
    ''' message box is answered with answer, its text added to messages.
    ''' </summary>
    Public Sub DriveModal(handle As Action(Of Form), action As Action, Optional answer As DialogResult = DialogResult.No, Optional messages As List(Of String) = Nothing)
        Dim done As New HashSet(Of Form)
        Using t As New System.Windows.Forms.Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.GetType().Name = "MessageBoxForm" Then
                                           If done.Add(f) AndAlso messages IsNot Nothing Then messages.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(f)))
                                           f.DialogResult = answer
                                       ElseIf f.Modal AndAlso f.Visible AndAlso done.Add(f) Then
                                           handle(f)
                                       End If
                                   Next
                               End Sub
            t.Start()
            action()
        End Using
    End Sub

    ''' <summary>A port of 127.0.0.1 that nothing listens on.</summary>
    Public Function FreePort() As Integer
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start() : FreePort = CType(l.LocalEndpoint, Net.IPEndPoint).Port : l.Stop()
    End Function

    ''' <summary>Waits up to 10 seconds for server, started on port of 127.0.0.1, to take connections.</summary>
    Public Sub WaitForPort(port As Integer, server As String)
        For i As Integer = 1 To 100
            Try
                Using c As New Net.Sockets.TcpClient("127.0.0.1", port)
                    Return
                End Using
            Catch ex As Net.Sockets.SocketException
                Thread.Sleep(100)
            End Try
        Next
        Throw New Exception(server & " did not start on port " & port)
    End Sub

    ''' <summary>A window's Friend control (or other property) by name.</summary>
    Public Function C(Of T)(f As Object, name As String) As T
        Return CType(f.GetType().GetProperty(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).GetValue(f), T)
    End Function

    ''' <summary>Answers Mono's file dialog f as a user: file typed into its file name box, then Save
    ''' or Open pressed. Returns the name the dialog offered.</summary>
    Public Function AnswerFileDialog(f As Form, file As String) As String
        Dim box As ComboBox = FindAll(f).OfType(Of ComboBox).Last(Function(x) x.GetType() Is GetType(ComboBox))
        AnswerFileDialog = box.Text
        box.Text = file
        Dim ok As Button = FindAll(f).OfType(Of Button).First(Function(b) b.Text = "Save" Or b.Text = "Open")
        f.BeginInvoke(Sub() ok.PerformClick())
    End Function

    Private Function FindAll(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(FindAll(x)))
    End Function
End Module
