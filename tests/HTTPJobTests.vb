Imports System.IO
Imports System.Threading
Imports Microsoft.Win32
Imports Xunit

' The HTTP jobs as the editor stand-in hidemaru.exe calls them, against PageServer (HTTPTests.vb).
Public Class HTTPJobTests
    Implements IClassFixture(Of PageServer)
    Private Const Config As String = "Software\Evdeza\DalreLio\Config"
    Private Const Body As String = "<html><title>page</title>page body</html>"
    Private ReadOnly S As PageServer
    Private ReadOnly mDir As String = Path.Combine(Path.GetTempPath(), "httpjob-" & Guid.NewGuid().ToString("N"))

    Public Sub New(server As PageServer)
        S = server
        Directory.CreateDirectory(mDir)
        ' The user's own setting: no RSS module check at start.
        SetConfig("CheckRSSDLL", "False")
    End Sub

    ' Flushed, so that the programs started next read it.
    Private Shared Sub SetConfig(name As String, value As String)
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(Config)
            k.SetValue(name, value)
            k.Flush()
        End Using
    End Sub

    Private Function Url(page As String) As String
        Return "http://127.0.0.1:" & S.Port & "/" & page
    End Function

    Private Shared Function WaitFor(file As String) As Boolean
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Do Until IO.File.Exists(file) OrElse watch.ElapsedMilliseconds > 20000
            Thread.Sleep(200)
        Loop
        Thread.Sleep(500)
        Return IO.File.Exists(file)
    End Function

    <Fact>
    Public Sub LoadFileWritesPageAndAddsItToHistory()
        Dim f As String = Path.Combine(mDir, "load.htm")
        Assert.Contains("result: " & Url("page") & Environment.NewLine, RunProgram("hidemaru.exe", "LoadFile " & Url("page") & " " & f))
        Assert.Equal(Body, File.ReadAllText(f))
        ' The day's history holds "count,title".
        Using k As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Evdeza\DalreLio\HTTP\_History\" & Now.ToString("yyyyMMdd"))
            Assert.EndsWith(",page", CStr(k.GetValue(Url("page"))))
        End Using
    End Sub

    <Fact>
    Public Sub HTTPPostSendsTheDataAndRefusesAnEmptyBody()
        Dim f As String = Path.Combine(mDir, "post.htm")
        Assert.Contains("result: " & Url("post") & Environment.NewLine, RunProgram("hidemaru.exe", "HTTPPost " & Url("post") & " a=1&b=2 " & f))
        Assert.Equal("POST:a=1&b=2", File.ReadAllText(f))
        Assert.Contains("result: " & Environment.NewLine, RunProgram("hidemaru.exe", "HTTPPost " & Url("post") & " """" " & f))
        Assert.Contains("ポストすべきデータが指定されていません", File.ReadAllText(f))
    End Sub

    ' The save folder is the user's SaveDir; a file already there is kept and the new one numbered.
    <Fact>
    Public Sub SaveLinkFileSavesWithoutOverwriting()
        Dim old As Object = Registry.GetValue("HKEY_CURRENT_USER\" & Config, "SaveDir", "")
        SetConfig("SaveDir", mDir)
        Try
            Assert.Contains("result: True", RunProgram("hidemaru.exe", "SaveLinkFile " & Url("page")))
            Assert.True(WaitFor(Path.Combine(mDir, "page")))
            RunProgram("hidemaru.exe", "SaveLinkFile " & Url("page"))
            Assert.True(WaitFor(Path.Combine(mDir, "page[0]")))
            Assert.Equal(Body, File.ReadAllText(Path.Combine(mDir, "page[0]")))
        Finally
            SetConfig("SaveDir", CStr(old))
        End Try
    End Sub

    ' BreakLoadFile, called while LoadFile's request waits (here from a timer), ends it once
    ' syrozo.exe has answered the stop: GetFile gives no page.
    <Fact>
    Public Sub BreakLoadFileStopsARunningLoad()
        Dim mc As New dalrelio.MainCls()
        Dim m As Type = GetType(dalrelio.clsHTTP).Assembly.GetType("dalrelio.MainCode")
        m.GetField("pstrMyPath").SetValue(Nothing, Desktop.OutDir)
        Dim h As New dalrelio.clsHTTP()
        h.InitHTTPCls()
        h.URL = Url("slow")
        h.SaveFileName = Path.Combine(mDir, "slow.htm")
        Dim stopped As Boolean = False
        Dim result As String
        Using t As New Windows.Forms.Timer With {.Interval = 1000}
            AddHandler t.Tick, Sub()
                                   t.Stop()
                                   stopped = mc.BreakLoadFile(0)
                               End Sub
            t.Start()
            result = h.GetFile()
        End Using
        Assert.True(stopped)
        Assert.NotEqual(Url("slow"), result)
    End Sub

    ' 001's RequestURL fetches through syrozo.exe and returns the URL the page came from.
    <Fact>
    Public Sub RequestURLReturnsFinalURL()
        Dim f As String = Path.Combine(mDir, "request.htm")
        Dim output As String = RunProgram("hidemaru.exe", "hmnetast.dalrelio.RequestURL " & Url("redir") & " """" agent " & f & " 0")
        Assert.Contains("result: " & Url("page") & Environment.NewLine, output)
        Assert.Equal(Body, File.ReadAllText(f))
        ' A server that takes the connection and never answers: after its wait, no URL.
        Dim silent As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        silent.Start()
        Try
            output = RunProgram("hidemaru.exe", "hmnetast.dalrelio.RequestURL http://127.0.0.1:" & CType(silent.LocalEndpoint, Net.IPEndPoint).Port & "/ """" agent " & f & " 0")
        Finally
            silent.Stop()
        End Try
        Assert.Contains("result: " & Environment.NewLine, output)
    End Sub
End Class
