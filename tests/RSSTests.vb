Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Xunit

' The RSS reader of the side pane (FavouritesTests.vb's Pane) against PageServer's /feed
' (HTTPTests.vb): add the feed of the last loaded page (Alt+X), refresh all (Alt+L).
Public Class RSSTests
    Implements IClassFixture(Of PageServer)
    Private Const CONF As String = "HKEY_CURRENT_USER\Software\Evdeza\DalreLio\Config"
    Private ReadOnly S As PageServer

    Public Sub New(server As PageServer)
        S = server
    End Sub

    <Fact>
    Public Sub AddedFeedIsRefreshedIntoTheItemCache()
        Dim oldData As Object = Registry.GetValue(CONF, "DataFolder", Nothing)
        Dim page As String = "http://127.0.0.1:" & S.Port & "/page", feed As String = "http://127.0.0.1:" & S.Port & "/feed"
        Registry.SetValue(CONF, "CheckRSSDLL", "False")
        Registry.SetValue(CONF, "DataFolder", TempDir())
        Dim mc As New dalrelio.MainCls()
        ' Each MainCls.New sets pstrMyPath to pelnevex.dll's (shadow-copied) folder: the parts go
        ' beside it, as the product ships, so that LoadFile finds syrozo.exe.
        For Each f As String In Directory.GetFiles(Desktop.OutDir)
            Dim dest As String = Path.Combine(CStr(G("pstrMyPath")), Path.GetFileName(f))
            If Not File.Exists(dest) Then File.Copy(f, dest)
        Next
        Dim oldToolbar As Object = G("pfrmToolbarWin")
        Dim tb As New dalrelio.ToolbarWin()
        SetG("pfrmToolbarWin", tb)
        ' The test host is none of the editor's programs: MainCode's own debug switch lets the
        ' pane's LoadFile past CheckCallHwnd.
        SetG("pbolDebugFlg", True)
        Dim tree As TreeView = Open(2)
        Try
            ' The last load: HEU holds its URL, HET the page that names its feed.
            SetG("HM_HWnd_Tempfile", 16)
            File.WriteAllText(G("pstrTempDir") & "\HEU16.tmp", page & vbCrLf)
            File.WriteAllText(G("pstrTempDir") & "\HET16.tmp", "<html><head><link rel=""alternate"" type=""application/rss+xml"" title=""Feed"" href=""/feed""></head></html>")
            tb.Controls.Find("AddressBar", True)(0).Text = page
            Drive("RSSAddWin", Sub(f)
                                   Assert.Equal(feed, Ctl(f, "RSSURL").Text)
                                   CType(Ctl(f, "OkKey"), Button).PerformClick()
                               End Sub)
            Call_("MainCode", "MainKeyEvent", tree, CShort(Keys.X), CShort(4))
            Assert.Contains("<DT><A HREF=""" & feed & """", File.ReadAllText(G("pstrDataFolder") & "\dalrelio.rss"))

            ' The pane lists the feed when it shows the RSS view again.
            Call_("basFavCode", "SetFavWinViewMode")
            tree.SelectedNode = tree.Nodes(0)
            Call_("MainCode", "MainKeyEvent", tree, CShort(Keys.L), CShort(4))
            Assert.Equal("2006/01/05 23:42=one", Registry.GetValue("HKEY_CURRENT_USER\Software\Evdeza\DalreLio\RSS\" & feed, "http://example.com/one", ""))
            Assert.Equal("[2006/01/05 23:42] one", tree.Nodes(0).Nodes(0).Text)
        Finally
            SetG("pbolDebugFlg", False)
            Close()
            SetG("pfrmToolbarWin", oldToolbar)
            tb.Dispose()
            If oldData IsNot Nothing Then Registry.SetValue(CONF, "DataFolder", oldData)
        End Try
    End Sub
End Class
