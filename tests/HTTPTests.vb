Imports System.IO
Imports System.Net
Imports Xunit

' A page server on 127.0.0.1 (free port): /page, /redir (302 to /page), /post (echoes the query and body),
' /slow (/page after 3 seconds).
Public Class PageServer
    Implements IDisposable
    ''' <summary>
    ''' Picked once per server; the listener prefix and the /redir target both use it, so a redirect
    ''' always leads back to this same server.
    ''' </summary>
    Public ReadOnly Port As Integer = FreePort()
    Private ReadOnly mListener As New HttpListener()

    ''' <summary>
    ''' The listener is started and its first accept posted before the constructor returns, so a
    ''' test can send requests at once; as an xUnit class fixture, one server serves every test of a
    ''' class.
    ''' </summary>
    Public Sub New()
        mListener.Prefixes.Add("http://127.0.0.1:" & Port & "/")
        mListener.Start()
        mListener.BeginGetContext(AddressOf Answer, Nothing)
    End Sub

    Private Sub Answer(ar As IAsyncResult)
        Dim c As HttpListenerContext
        Try
            ' The next accept is posted before this request is handled, so a request waiting on
            ' /slow does not hold up others. Once Dispose has closed the listener, EndGetContext
            ' throws, and Return ends the chain without posting again.
            c = mListener.EndGetContext(ar)
            mListener.BeginGetContext(AddressOf Answer, Nothing)
        Catch ex As Exception
            Return
        End Try
        ' The reply for /page and for any path not named below, /slow included once its pause is
        ' over.
        Dim body As String = "<html><title>page</title>page body</html>"
        If c.Request.Url.AbsolutePath = "/redir" Then
            ' Redirect sets the 302 and its Location; the body is emptied, so the client has to
            ' follow it to /page to get the page.
            c.Response.Redirect("http://127.0.0.1:" & Port & "/page")
            body = ""
        ElseIf c.Request.Url.AbsolutePath = "/post" Then
            ' Echoes as METHOD:query then body. A GET of /post?q=1 gives "GET:?q=1", and a POST of
            ' a=1 gives "POST:a=1" because its query is empty.
            body = c.Request.HttpMethod & ":" & c.Request.Url.Query & New StreamReader(c.Request.InputStream).ReadToEnd()
        ElseIf c.Request.Url.AbsolutePath = "/feed" Then
            body = "<?xml version=""1.0""?><rss><channel><title>feed</title><item><title>one</title><link>http://example.com/one</link><pubDate>Thu, 05 Jan 2006 23:42:03 GMT</pubDate></item></channel></rss>"
        ElseIf c.Request.Url.AbsolutePath = "/slow" Then
            ' Blocks only this callback's thread for 3 seconds, then falls through to the default
            ' page.
            Threading.Thread.Sleep(3000)
        End If
        Try
            c.Response.ContentType = "text/html"
            ' Every fixed body here is ASCII, and the form data posted by the tests arrives
            ' percent-encoded.
            Dim b() As Byte = Text.Encoding.ASCII.GetBytes(body)
            c.Response.OutputStream.Write(b, 0, b.Length)
            c.Response.Close()
        Catch ex As Exception
            ' The caller has gone.
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The pending accept then completes with an error, which Answer catches, so the server
        ' stops taking requests.
        mListener.Close()
    End Sub
End Class

' clsHTTP.GetFile through the built syrozo.exe of the output folder, as LoadFile calls it: a redirect
' and a refused connection (HTTPJobTests loads and posts through the whole program).
Public Class HTTPTests
    Implements IClassFixture(Of PageServer), IDisposable
    Private ReadOnly S As PageServer
    ''' <summary>
    ''' A new name for each test instance; Dispose deletes it.
    ''' </summary>
    Private ReadOnly mFile As String = Path.Combine(Path.GetTempPath(), "httptest-" & Guid.NewGuid().ToString("N") & ".htm")
    Private mResult As String

    Public Sub New(server As PageServer)
        S = server
        ' What MainCode.Main sets: syrozo.exe beside dalrelio.dll, and the temp folder.
        Dim m As Type = GetType(dalrelio.clsHTTP).Assembly.GetType("dalrelio.MainCode")
        m.GetField("pstrMyPath").SetValue(Nothing, Desktop.OutDir)
        ' GetTempPath ends in a separator; the trim turns /tmp/ into /tmp.
        m.GetField("pstrTempDir").SetValue(Nothing, Path.GetTempPath().TrimEnd("/"c))
    End Sub

    ''' <summary>
    ''' Builds a fresh client in the steps each test uses: InitHTTPCls, then URL and save file, then
    ''' GetFile. The client is returned so that tests can read ContentType and Analysis after the
    ''' fetch.
    ''' </summary>
    Private Function Fetch(url As String) As dalrelio.clsHTTP
        Dim h As New dalrelio.clsHTTP()
        h.InitHTTPCls()
        h.URL = url
        h.SaveFileName = mFile
        mResult = h.GetFile()
        Return h
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(mFile)
    End Sub

    <Fact>
    Public Sub RedirectReturnsFinalURL()
        Fetch("http://127.0.0.1:" & S.Port & "/redir")
        ' The result is the URL the page finally came from, /page, not the /redir that was asked
        ' for.
        Assert.Equal("http://127.0.0.1:" & S.Port & "/page", mResult)
        Assert.Contains("page body", File.ReadAllText(mFile))
    End Sub

    <Fact>
    Public Sub RefusedConnectionGivesErrorPage()
        ' Not S.Port: the test expects the connection on this port to be refused.
        Dim url As String = "http://127.0.0.1:" & FreePort() & "/page"
        Dim h As dalrelio.clsHTTP = Fetch(url)
        ' When the connection fails, GetFile still returns the requested URL and writes an HTML
        ' error page that names it, with Analysis false.
        Assert.Equal(url, mResult)
        Assert.Contains(url, File.ReadAllText(mFile))
        Assert.Equal("text/html", h.ContentType)
        Assert.False(h.Analysis)
    End Sub
End Class
