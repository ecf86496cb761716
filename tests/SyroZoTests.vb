Imports System.IO
Imports System.Text.RegularExpressions
Imports Microsoft.Win32
Imports Xunit

' syrozo.exe of the output folder, started with a command line as 005 builds it, against
' PageServer (HTTPTests.vb); the result line "url,ctype,IsLM,ok,SaveFlg,cachefile" is read from
' the registry value named by the key.
Public Class SyroZoTests
    Implements IClassFixture(Of PageServer), IDisposable
    Private Const TempKey As String = "Software\Evdeza\DalreLio\Temp"
    Private ReadOnly S As PageServer
    Private ReadOnly mKey As String = "syrozotest" & Guid.NewGuid().ToString("N")
    Private ReadOnly mHwnd As String = CStr(New Random().Next(100000, 999999))
    Private ReadOnly mFile As String = Path.Combine(Path.GetTempPath(), mKey & ".htm")
    Private ReadOnly mSdf As String = Path.Combine(Path.GetTempPath(), mKey & ".sdf")

    Public Sub New(server As PageServer)
        S = server
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f As String In {mFile, mSdf, mFile & ".png", mSdf & ".png"}
            File.Delete(f)
        Next
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(TempKey)
            k.DeleteValue(mKey, False)
            k.DeleteValue(mHwnd, False)
        End Using
    End Sub

    Private Function Run(command As String, url As String, last As String) As String()
        RunProgram("syrozo.exe", command & ",""" & url & """," & mFile & ",""agent"",""""," & mKey & "," & last)
        Using k As RegistryKey = Registry.CurrentUser.OpenSubKey(TempKey)
            Return CStr(k.GetValue(mKey)).Split(","c)
        End Using
    End Function

    <Fact>
    Public Sub GetHttpWritesBodyAndResultLine()
        Dim url As String = "http://127.0.0.1:" & S.Port & "/post"
        Dim result As String() = Run("/gethttp", url, "0")
        Assert.Equal("GET:", File.ReadAllText(mFile))
        Assert.Equal({url, "text/html", "-1"}, {result(0), result(1), result(3)})
    End Sub

    ' END under the key (BreakLoadFile's stop) ends the transfer: no file, reported as not done.
    <Fact>
    Public Sub StopFlagEndsTransferWithoutFile()
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(TempKey)
            k.SetValue(mKey, "END")
        End Using
        Dim result As String() = Run("/gethttp", "http://127.0.0.1:" & S.Port & "/page", "0")
        Assert.False(File.Exists(mFile))
        Assert.Equal("0", result(3))
    End Sub

    <Fact>
    Public Sub RefusedURLWritesErrorPage()
        Dim url As String = "http://127.0.0.1:" & FreePort() & "/page"
        Dim result As String() = Run("/gethttp", url, "0")
        Assert.Contains("<A HREF=""" & url & """>", File.ReadAllText(mFile))
        Assert.Equal({url, "text/html", "-1"}, {result(0), result(1), result(3)})
    End Sub

    ' The data is the temp folder's <key>.sdf, as HTTPPost leaves it there. A proxy that asks for
    ' the proxy user and password of the settings gets the data again with them.
    <Fact>
    Public Sub PostHttpSendsSdfData()
        File.WriteAllText(mSdf, "a=1&b=%E3%81%82")
        Run("/posthttp", "http://127.0.0.1:" & S.Port & "/post", "post")
        Assert.Equal("POST:a=1&b=%E3%81%82", File.ReadAllText(mFile))

        SetProxyUser("puser", New pelbeza.live.clsSystem().ConvPassword2("ppass", pelbeza.live.clsSystem.CPCM.ENCODE))
        Dim proxy As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        proxy.Start()
        Task.Run(Sub() AskForProxyUser(proxy))
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & CType(proxy.LocalEndpoint, Net.IPEndPoint).Port)
        Try
            Run("/posthttp", "http://proxied.example/post", "post")
        Finally
            Environment.SetEnvironmentVariable("http_proxy", Nothing)
            proxy.Stop()
            SetProxyUser("", "")
        End Try
        Assert.Equal("proxied:a=1&b=%E3%81%82", File.ReadAllText(mFile))
    End Sub

    ' Mono writes registry changes out seconds later unless flushed; syrozo.exe starts sooner.
    Private Shared Sub SetProxyUser(user As String, key As String)
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Evdeza\DalreLio\Config")
            k.SetValue("ProxyUserName", user)
            k.SetValue("ProxyHostKey", key)
            k.Flush()
        End Using
    End Sub

    ' A proxy that answers 407 until a request brings puser:ppass, and then "proxied:" and the data.
    Private Shared Sub AskForProxyUser(proxy As Net.Sockets.TcpListener)
        Dim user As String = "Proxy-Authorization: Basic " & Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("puser:ppass"))
        Do
            Using c As Net.Sockets.TcpClient = proxy.AcceptTcpClient(), s As Net.Sockets.NetworkStream = c.GetStream()
                Dim head As String = ""
                Do Until head.EndsWith(vbCrLf & vbCrLf)
                    head &= ChrW(s.ReadByte())
                Loop
                Dim length As Match = Regex.Match(head, "Content-Length: *(\d+)", RegexOptions.IgnoreCase)
                Dim data(If(length.Success, CInt(length.Groups(1).Value), 0) - 1) As Byte
                Dim got As Integer = 0
                Do While got < data.Length
                    got += s.Read(data, got, data.Length - got)
                Loop
                Dim answer As String = "HTTP/1.1 407 Proxy Authentication Required" & vbCrLf & "Proxy-Authenticate: Basic realm=""proxy""" & vbCrLf
                Dim page As String = ""
                If head.Contains(user) Then
                    page = "proxied:" & Text.Encoding.ASCII.GetString(data)
                    answer = "HTTP/1.1 200 OK" & vbCrLf & "Content-Type: text/html" & vbCrLf
                End If
                answer &= "Content-Length: " & page.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf & page
                Dim bytes() As Byte = Text.Encoding.ASCII.GetBytes(answer)
                s.Write(bytes, 0, bytes.Length)
            End Using
        Loop
    End Sub

    ' With the editor handle in field 7 syrozo stays while its viewer is open, and Timer1 runs a
    ' command queued under that handle: the open viewer takes the new picture and drops the old file.
    <Fact>
    Public Sub QueuedShowImageGoesToTheOpenViewer()
        Dim first As String = mFile & ".png", second As String = mSdf & ".png"
        For Each f As String In {first, second}
            Using b As New Drawing.Bitmap(3, 2)
                b.Save(f, Drawing.Imaging.ImageFormat.Png)
            End Using
        Next
        Dim before As String = RunTool("xdotool", "search --onlyvisible --name .")
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(OutDir, "syrozo.exe") & """ /showimage,""http://127.0.0.1/1.png""," & first & ",,,,," & mHwnd)
        psi.UseShellExecute = False
        Using p As Process = Process.Start(psi)
            ' The command is queued once the viewer shows, after Timer1 has found nothing queued.
            Dim shown As Stopwatch = Stopwatch.StartNew()
            Do While RunTool("xdotool", "search --onlyvisible --name .") = before AndAlso shown.ElapsedMilliseconds < 30000
                Threading.Thread.Sleep(200)
            Loop
            Threading.Thread.Sleep(1000)
            Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(TempKey)
                k.SetValue(mHwnd, "/showimage,""http://127.0.0.1/2.png""," & second & ",,,,," & mHwnd)
            End Using
            Dim watch As Stopwatch = Stopwatch.StartNew()
            Do While File.Exists(first) AndAlso watch.ElapsedMilliseconds < 30000
                Threading.Thread.Sleep(200)
            Loop
            Assert.False(File.Exists(first))
            Assert.False(p.HasExited)
            ' Esc closes the viewer; with no window left syrozo ends, and the shown file goes.
            For Each w As String In RunTool("xdotool", "search --onlyvisible --name .").Split(ControlChars.Lf).Except(before.Split(ControlChars.Lf))
                RunTool("xdotool", "key --window " & w & " Escape")
            Next
            Assert.True(p.WaitForExit(20000))
        End Using
        Assert.False(File.Exists(second))
    End Sub
End Class
