Imports System.IO
Imports Microsoft.Win32
Imports Xunit

' extend.New creates hmnetast.hidemaru and hmnetast.dalrelio with CreateObject; Convert reads the
' item count (30) and order (date first) from an empty DalreLio\Config key.
<Collection("hmnetast")>
Public Class HmnetrssTests
    Implements IDisposable

    ''' <summary>
    ''' A different key from HmnetastTests' CONF; the constructor deletes it whole, and False means
    ''' no error when it is missing.
    ''' </summary>
    Private Const CONF As String = "Software\Hidemaruo\DalreLio\Config"
    ''' <summary>
    ''' The feed is converted in place: Convert writes the input to this file, and the tests read
    ''' the HTML back from the same path.
    ''' </summary>
    Private ReadOnly mstrFile As String = Path.Combine(Path.GetTempPath(), "hmnetrss-" & Guid.NewGuid().ToString("N") & ".xml")

    Public Sub New()
        Registry.CurrentUser.DeleteSubKeyTree(CONF, False)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(mstrFile)
    End Sub

    ''' <summary>
    ''' Returns what extend.Convert returns: 1 when the file was a feed and was rewritten, 0 when it
    ''' was left alone.
    ''' </summary>
    Private Function Convert(ByVal Text As String) As Integer
        File.WriteAllText(mstrFile, Text)
        Return New hmnetrss.extend().Convert(0, mstrFile, "", "", "", "")
    End Function

    <Fact>
    Public Sub RssBecomesHtmlList()
        ' Covers a 12-hour time (08:30 PM gives 20:30), JST and GMT times shown as written (23:42
        ' and 08:05, neither shifted to one zone), and an item with no pubDate.
        Assert.Equal(1, Convert("<?xml version=""1.0""?><rss version=""2.0""><channel><title>Sample Feed</title>" & vbLf &
            "<item><title>Evening</title><link>http://example.com/pm</link><pubDate>Tue, 09 Nov 2004 08:30 PM</pubDate></item>" & vbLf &
            "<item><title>First</title><link>http://example.com/a</link><pubDate>Thu, 05 Jan 2006 23:42:03 JST</pubDate></item>" & vbLf &
            "<item><title>Second</title><link>http://example.com/b?x=1</link><pubDate>Fri, 06 Jan 2006 08:05:00 GMT</pubDate></item>" & vbLf &
            "<item><title>Undated</title><link>http://example.com/c</link></item>" & vbLf &
            "</channel></rss>"))
        ' The result is compared whole: CRLF line ends although the feed used LF, a UTF-8 charset
        ' line, "[]" for a missing date, and the link's "?x=1" kept as it was.
        Assert.Equal("<HTML>" & vbCrLf & "<HEAD>" & vbCrLf & "<TITLE>Sample Feed</TITLE>" & vbCrLf &
            "<META HTTP-EQUIV=""Content-type"" CONTENT=""text/html;charset=UTF-8"">" & vbCrLf & "</HEAD>" & vbCrLf &
            "<BODY BGCOLOR=#FFFFFF TEXT=#000000 TOPMARGIN=0 LEFTMARGIN=0 MARGINHEIGHT=0 MARGINWIDTH=0>" & vbCrLf & "<UL>" & vbCrLf &
            "<LI>[2004/11/09 20:30] <A HREF=""http://example.com/pm"">Evening</A>" & vbCrLf &
            "<LI>[2006/01/05 23:42] <A HREF=""http://example.com/a"">First</A>" & vbCrLf &
            "<LI>[2006/01/06 08:05] <A HREF=""http://example.com/b?x=1"">Second</A>" & vbCrLf &
            "<LI>[] <A HREF=""http://example.com/c"">Undated</A>" & vbCrLf &
            "</UL>" & vbCrLf & "</BODY>" & vbCrLf & "</HTML>" & vbCrLf, File.ReadAllText(mstrFile))
    End Sub

    <Fact>
    Public Sub AtomBecomesHtmlList()
        ' An entry with no title takes its summary as the text, and a link href in either quote
        ' style is read. The date comes from updated or published, and the +09:00 and Z offsets
        ' are not applied, so 20:00 and 07:30 are shown as written.
        Assert.Equal(1, Convert("<feed xmlns=""http://www.w3.org/2005/Atom""><title>Atom Feed</title>" & vbLf &
            "<entry><title>One</title><link href=""http://example.com/1""/><updated>2011-09-18T20:00:00+09:00</updated></entry>" & vbLf &
            "<entry><summary>Two summary</summary><link href='http://example.com/2'/><published>2011-09-19T07:30:00Z</published></entry>" & vbLf &
            "<entry><title>Three</title><link href=""http://example.com/3""/></entry>" & vbLf &
            "</feed>"))
        Dim html = File.ReadAllText(mstrFile)
        Assert.Contains("<TITLE>Atom Feed</TITLE>", html)
        Assert.Contains("<UL>" & vbCrLf &
            "<LI>[2011/09/18 20:00] <A HREF=""http://example.com/1"">One</A>" & vbCrLf &
            "<LI>[2011/09/19 07:30] <A HREF=""http://example.com/2"">Two summary</A>" & vbCrLf &
            "<LI>[] <A HREF=""http://example.com/3"">Three</A>" & vbCrLf & "</UL>", html)
    End Sub

    <Fact>
    Public Sub NeitherFeedIsLeftAsItWas()
        ' An <item> tag alone does not make a page a feed: Convert returns 0 and the file stays
        ' byte for byte the same.
        Assert.Equal(0, Convert("<html><body><item>not a feed</item></body></html>"))
        Assert.Equal("<html><body><item>not a feed</item></body></html>", File.ReadAllText(mstrFile))
    End Sub
End Class
