Imports System.IO
Imports System.Threading
Imports Xunit

' ShowForm as hidemaru.exe calls it on a page of two forms: FormWin shows the form, the test clicks
' its buttons on the test display (xdotool), and the fields reach PageServer, whose /post answers
' with what it got. The values are kept in hmexform.ini of the user's log folder, here a test folder.
Public Class FormTests
    Implements IClassFixture(Of PageServer), IDisposable
    Private Const Config As String = "HKEY_CURRENT_USER\Software\Evdeza\DalreLio\Config"
    Private ReadOnly S As PageServer
    Private ReadOnly Dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "form-" & Guid.NewGuid().ToString("N"))).FullName
    Private ReadOnly OldLogDir As Object = Microsoft.Win32.Registry.GetValue(Config, "LogDir", Nothing)
    ' Tags put into the first form before its button.
    Private Filler As String = ""

    Public Sub New(server As PageServer)
        S = server
        SetLogDir(Dir)
    End Sub

    ' Mono writes registry changes out seconds later unless flushed; hidemaru.exe starts sooner.
    Private Shared Sub SetLogDir(value As Object)
        Using k = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Evdeza\DalreLio\Config")
            If value Is Nothing Then k.DeleteValue("LogDir", False) Else k.SetValue("LogDir", value)
            k.Flush()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SetLogDir(OldLogDir)
    End Sub

    ''' <summary>Runs ShowForm on form formIndex of a page whose text field holds text; clicks the
    ''' windows named in clicks in turn ("~name": only waits for it). Returns hidemaru's output.</summary>
    Private Function ShowForm(formIndex As Integer, text As String, selected As String, ParamArray clicks As String()) As String
        Dim page As String = Path.Combine(Dir, "page.htm")
        File.WriteAllText(page, "<html><head><base href=""http://127.0.0.1:" & S.Port & "/""></head><body>" &
            "<form action=""post"" method=""get"">Q <input type=""text"" name=""q"" value=""" & text & """> <select name=""s""><option value=""a"">A</option><option value=""b""" & selected & ">B</option></select> " & Filler & "<input type=""submit"" name=""go"" value=""Go""></form>" &
            "<form action=""post"" method=""post""><textarea name=""t"">line1" & vbLf & "line2" & vbLf & "line3</textarea> <input type=""checkbox"" name=""c"" value=""yes&amp;no"" checked> <input type=""submit"" value=""Send""></form></body></html>")
        Dim clicker As Task = Task.Run(Sub()
                                           For Each name As String In clicks
                                               Click(name)
                                           Next
                                       End Sub)
        Dim output As String = RunProgram("hidemaru.exe", "ShowForm " & page & " 0 " & formIndex & " " & Path.Combine(Dir, "answer.htm"))
        clicker.Wait()
        Return output
    End Function

    Private Shared Sub Click(name As String)
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Do While watch.ElapsedMilliseconds < 30000
            Dim psi As New ProcessStartInfo("xwininfo", "-root -tree") With {.UseShellExecute = False, .RedirectStandardOutput = True, .StandardOutputEncoding = Text.Encoding.UTF8}
            psi.EnvironmentVariables("LANG") = "C.UTF-8"
            Dim line As String = Process.Start(psi).StandardOutput.ReadToEnd().Split(ControlChars.Lf).FirstOrDefault(Function(l) l.Contains("""" & name.TrimStart("~"c) & """"))
            If line IsNot Nothing Then
                ' Lets the form finish its build before the click.
                Thread.Sleep(1000)
                If Not name.StartsWith("~") Then Process.Start("xdotool", "mousemove --window " & line.Trim().Split(" "c)(0) & " 3 3 click 1").WaitForExit()
                Thread.Sleep(500)
                Return
            End If
            Thread.Sleep(300)
        Loop
    End Sub

    <Fact>
    Public Sub GetFormSendsItsFieldsAndSavedValuesComeBack()
        ' The save option on: the values go to hmexform.ini as they are sent.
        Dim output As String = ShowForm(1, "first", " selected", "フォームの情報を保存する(&S)", "Go")
        Dim url As String = "http://127.0.0.1:" & S.Port & "/post?q=first&s=b&go=Go"
        Assert.Contains("result: " & url & Environment.NewLine, output)
        Assert.Equal("GET:?q=first&s=b&go=Go", File.ReadAllText(Path.Combine(Dir, "answer.htm")))
        ' Next open: the page says otherwise, the saved values win. Its form has more than 501 rows.
        Filler = String.Concat(Enumerable.Repeat("<input type=""hidden"">", 510))
        Assert.Contains("result: " & url & Environment.NewLine, ShowForm(1, "second", "", "Go"))
    End Sub

    <Fact>
    Public Sub PostFormOfTheNextPageSendsItsFields()
        Dim output As String = ShowForm(1, "first", "", "~Go", "次のフォーム(&N)", "Send")
        Assert.Contains("result: http://127.0.0.1:" & S.Port & "/post" & Environment.NewLine, output)
        ' Lines that end in a bare LF go as CR LF, and &amp; as one &.
        Assert.Equal("POST:t=line1%0d%0aline2%0d%0aline3&c=yes%26no", File.ReadAllText(Path.Combine(Dir, "answer.htm")))
    End Sub
End Class
