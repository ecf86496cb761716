Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Xunit

' Web page modules: hmnetrss.dll added on SetupEnvWin's module page through
' AddHTMLDllWin, stored by OK, read back by the next MainCls start, and run on a matching page
' that hidemaru.exe loads from PageServer (HTTPTests).
Public Class ModuleTests
    Implements IClassFixture(Of PageServer)
    Private ReadOnly S As PageServer

    Public Sub New(server As PageServer)
        S = server
    End Sub

    <Fact>
    Public Sub AddedModuleIsStoredReadBackAndConvertsAMatchingPage()
        ' Deleted before and after, so the list starts empty and Items(0) is the row added here.
        Registry.CurrentUser.DeleteSubKeyTree("Software\Evdeza\DalreLio\HTMLExpDll", False)
        ' The trailing * lets the pattern match any path of this server, /feed included.
        Dim pattern As String = "http://127.0.0.1:" & S.Port & "/*"
        Dim dll As String = Path.Combine(OutDir, "hmnetrss.dll")
        Dim w = OpenSetup(6)
        Assert.True(C(Of GroupBox)(w, "ExpHTMLDLL").Visible)
        ' The add dialog is filled in the first lambda: file, URL pattern, then its OK; the second
        ' opens it from the setup window.
        DriveModal(Sub(f)
                  C(Of TextBox)(f, "DLLPath").Text = dll
                  C(Of ComboBox)(f, "URLText").Text = pattern
                  C(Of Button)(f, "OkKey").PerformClick()
              End Sub, Sub() C(Of Button)(w, "AddHTMLDLLKey").PerformClick())
        Dim row As ListViewItem = C(Of ListView)(w, "HTMLDLLList").Items(0)
        Assert.Equal(pattern & " hmnetrss.dll", row.Text & " " & row.SubItems(1).Text)
        ' The only row can go neither up nor down.
        row.Selected = True
        C(Of Button)(w, "UpKey").PerformClick()
        C(Of Button)(w, "DownKey").PerformClick()
        Assert.Equal({pattern}, C(Of ListView)(w, "HTMLDLLList").Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))
        C(Of Button)(w, "OkKey").PerformClick()

        ' A new MainCls reads the stored modules into HEDLL; the added one is read from index 1.
        Dim started As New dalrelio.MainCls()
        Dim entry As Object = CType(MainCode.GetField("HEDLL").GetValue(Nothing), Array).GetValue(1)
        Assert.Equal(pattern, Field(entry, "UrlType"))
        Assert.Equal(dll, Field(entry, "DLLPath"))

        Dim target As String = Path.GetTempFileName()
        ' /feed matches the pattern, so the module turns the page into the HTML list in target;
        ' its time, 23:42 GMT, is shown as written.
        RunProgram("hidemaru.exe", "LoadFile http://127.0.0.1:" & S.Port & "/feed " & target)
        Dim html As String = File.ReadAllText(target)
        Assert.Contains("<TITLE>feed</TITLE>", html)
        Assert.Contains("<LI>[2006/01/05 23:42] <A HREF=""http://example.com/one"">one</A>", html)
        File.Delete(target)
        Registry.CurrentUser.DeleteSubKeyTree("Software\Evdeza\DalreLio\HTMLExpDll", False)
    End Sub
End Class
