Imports System.IO
Imports System.Net
Imports Microsoft.Win32
Imports Xunit

' A page server on 127.0.0.1 (free port): answers "<method>:<body>" to every request.
Public Class SyroZoServer
    Implements IDisposable
    Public ReadOnly Port As Integer = FreePort()
    Private ReadOnly mListener As New HttpListener()

    Public Shared Function FreePort() As Integer
        Dim l As New Sockets.TcpListener(IPAddress.Loopback, 0)
        l.Start() : FreePort = CType(l.LocalEndpoint, IPEndPoint).Port : l.Stop()
    End Function

    Public Sub New()
        mListener.Prefixes.Add("http://127.0.0.1:" & Port & "/")
        mListener.Start()
        mListener.BeginGetContext(AddressOf Answer, Nothing)
    End Sub

    Private Sub Answer(ar As IAsyncResult)
        Dim c As HttpListenerContext
        Try
            c = mListener.EndGetContext(ar)
            mListener.BeginGetContext(AddressOf Answer, Nothing)
        Catch ex As Exception
            Return
        End Try
        Dim b() As Byte = Text.Encoding.ASCII.GetBytes(c.Request.HttpMethod & ":" & New StreamReader(c.Request.InputStream).ReadToEnd())
        c.Response.ContentType = "text/html"
        c.Response.OutputStream.Write(b, 0, b.Length)
        c.Response.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mListener.Close()
    End Sub
End Class

' syrozo.exe of the output folder, started with a command line as 005 builds it; the result line
' "url,ctype,IsLM,ok,SaveFlg,cachefile" is read from the registry value named by the key.
Public Class SyroZoTests
    Implements IClassFixture(Of SyroZoServer), IDisposable
    Private Const TempKey As String = "Software\Evdeza\DalreLio\Temp"
    Private ReadOnly S As SyroZoServer
    Private ReadOnly mKey As String = "syrozotest" & Guid.NewGuid().ToString("N")
    Private ReadOnly mFile As String = Path.Combine(Path.GetTempPath(), mKey & ".htm")
    Private ReadOnly mSdf As String = Path.Combine(Path.GetTempPath(), mKey & ".sdf")

    Public Sub New(server As SyroZoServer)
        S = server
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(mFile)
        File.Delete(mSdf)
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(TempKey)
            k.DeleteValue(mKey, False)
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
        Dim url As String = "http://127.0.0.1:" & S.Port & "/page"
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
        Dim url As String = "http://127.0.0.1:" & SyroZoServer.FreePort() & "/page"
        Dim result As String() = Run("/gethttp", url, "0")
        Assert.Contains("<A HREF=""" & url & """>", File.ReadAllText(mFile))
        Assert.Equal({url, "text/html", "-1"}, {result(0), result(1), result(3)})
    End Sub

    ' The data is the temp folder's <key>.sdf, as HTTPPost leaves it there.
    <Fact>
    Public Sub PostHttpSendsSdfData()
        File.WriteAllText(mSdf, "a=1&b=%E3%81%82")
        Run("/posthttp", "http://127.0.0.1:" & S.Port & "/post", "post")
        Assert.Equal("POST:a=1&b=%E3%81%82", File.ReadAllText(mFile))
    End Sub
End Class
