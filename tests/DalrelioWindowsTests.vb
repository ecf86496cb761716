Imports Xunit
Imports System.IO
Imports System.Reflection

' 005's FTPInfoWin and FavWin. Their inputs and results are the module globals of MainCode
' (a Friend module), reached here by reflection as the program's callers set them.
Public Class DalrelioWindowsTests
    Implements IClassFixture(Of FtpServers)
    Private ReadOnly S As FtpServers

    Public Sub New(servers As FtpServers)
        S = servers
    End Sub

    Private Shared Function TempFolder() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "h9-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>Sets the globals as LoadFile/SaveFile do and runs the transfer dialog.</summary>
    Private Sub Transfer(mode As Integer, url As String, localFile As String)
        Dim tk As TKFP.clsTKFP = CType(G("pclsTKFP"), TKFP.clsTKFP)
        tk.Clear()
        tk.Title = "h9test" : tk.Domain = "127.0.0.1" : tk.PortNo = S.UserPort
        tk.UserName = "tkuser" : tk.Password = "tkpass" : tk.ListCode = 2
        SetG("pstrHostTitle", "h9test")
        SetG("pintFTPIWMode", mode)
        SetG("pstrFTPIWUrl", url)
        SetG("pstrFTPIWFileName", localFile)
        SetG("pbolFTPIWNFFlg", False)
        Using w As New dalrelio.FTPInfoWin()
            w.ShowDialog()
        End Using
    End Sub

    <Fact>
    Public Sub FTPInfoWinDownloadsAndUploads()
        Directory.CreateDirectory(Path.Combine(S.UserRoot, "h9"))
        File.WriteAllText(Path.Combine(S.UserRoot, "h9", "dl.txt"), "downloaded")
        Dim local As String = Path.Combine(TempFolder(), "dl.txt")

        Transfer(2, "ftp://127.0.0.1/h9/dl.txt", local)
        Assert.True(CBool(G("pbolFTPIWResult")))
        Assert.Equal("downloaded", File.ReadAllText(local))
        Assert.Equal("/h9/", CType(G("pclsTKFP"), TKFP.clsTKFP).RemoteDir.TrimEnd("/"c) & "/")

        File.WriteAllText(local, "uploaded")
        Transfer(1, "ftp://127.0.0.1/h9/up.txt", local)
        Assert.True(CBool(G("pbolFTPIWResult")))
        Assert.Equal("uploaded", File.ReadAllText(Path.Combine(S.UserRoot, "h9", "up.txt")))
    End Sub

    ' Mode 0 reports a file missing from the listing as not found, which makes LoadFile try
    ' again in mode 2.
    <Fact>
    Public Sub FTPInfoWinReportsMissingFileAsNotFound()
        Transfer(0, "ftp://127.0.0.1/no-such.txt", Path.Combine(TempFolder(), "x.txt"))
        Assert.False(CBool(G("pbolFTPIWResult")))
        Assert.True(CBool(G("pbolFTPIWNFFlg")))
    End Sub

    <Fact>
    Public Sub FavWinFillsItsTreeFromUrlFiles()
        Dim fav As String = TempFolder()
        File.WriteAllText(Path.Combine(fav, "Alpha.url"), "[InternetShortcut]" & vbCrLf & "URL=http://alpha.example/" & vbCrLf)
        Directory.CreateDirectory(Path.Combine(fav, "Sub"))
        File.WriteAllText(Path.Combine(fav, "Sub", "Beta.url"), "[InternetShortcut]" & vbCrLf & "URL=http://beta.example/" & vbCrLf)

        SetG("pstrTempDir", TempFolder())
        ' Where the system names no favourites folder, the pane takes the one the user set.
        Using k = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Evdeza\DalreLio\HTTP\Fav")
            k.SetValue("FavPath", fav)
        End Using
        Dim env As ValueType = CType(G("EnvValue"), ValueType)
        ' FavType 3 with sub type 0 reads the folder of .url files named by FavFilePath.
        For Each f In {"FavType", "FavSubType", "FavFilePath"}
            Dim fi As FieldInfo = env.GetType().GetField(f)
            fi.SetValue(env, If(f = "FavType", CObj(3), If(f = "FavSubType", CObj(0), CObj(fav))))
        Next
        SetG("EnvValue", env)
        SetG("pintFavViewMode", 0)

        Dim w As New dalrelio.FavWin()
        SetG("pfrmFavWin", w)
        w.Show()
        Try
            Dim tree As TreeView = CType(w.Controls("FavTree"), TreeView)
            Dim texts = tree.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToList()
            Assert.Contains("Alpha", texts)
            Assert.Contains("Sub", texts)
            Dim subNode As TreeNode = tree.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "Sub")
            subNode.Expand()
            Assert.Equal({"Beta"}, subNode.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray())
        Finally
            w.Close()
        End Try
    End Sub
End Class
