Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Xunit

' syrozo.exe's image viewer in-process: the window as /showimage shows it, over the picture file
' and URL that Main takes from the command line.
Public Class ImageViewTests
    Implements IDisposable
    Private Const ConfigKey As String = "HKEY_CURRENT_USER\Software\Evdeza\DalreLio\Config"
    Private Shared ReadOnly MainCode As Type = GetType(SyroZo.ImageViewWin).Assembly.GetType("SyroZo.basMainCode")
    Private ReadOnly Dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "view-" & Guid.NewGuid().ToString("N"))).FullName

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Dir, True)
    End Sub

    ' A mouse click on a toolbar button as the toolbar takes it (Mono's PerformClick raises no ItemClicked).
    Private Shared Sub Click(w As Form, button As String)
        Dim bar As ToolStrip = C(Of ToolStrip)(w, "ToolBar")
        Dim r As Rectangle = bar.Items(button).Bounds
        Dim at As New MouseEventArgs(MouseButtons.Left, 1, r.X + r.Width \ 2, r.Y + r.Height \ 2, 0)
        For Each name As String In {"OnMouseMove", "OnMouseDown", "OnMouseUp"}
            GetType(ToolStrip).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(bar, {at})
        Next
    End Sub

    ' A 3x2 PNG as syrozo downloaded it from url, shown in the viewer.
    Private Function Show(file As String, url As String) As SyroZo.ImageViewWin
        Using b As New Bitmap(3, 2)
            b.Save(file, Imaging.ImageFormat.Png)
        End Using
        MainCode.GetField("pstrURL").SetValue(Nothing, url)
        MainCode.GetField("pstrFileName").SetValue(Nothing, file)
        Dim w As New SyroZo.ImageViewWin()
        w.Show()
        Return w
    End Function

    <Fact>
    Public Sub SaveAsWritesTheTypedFormatAndTheClosedViewerDeletesItsFile()
        Dim file As String = Path.Combine(Dir, "download.tmp")
        Dim w As SyroZo.ImageViewWin = Show(file, "http://127.0.0.1/img/photo.png")
        Dim target As String = Path.Combine(Dir, "copy.jpg")
        ' The dialog opens in the folder of the last save.
        Registry.SetValue(ConfigKey, "SaveFolder", Directory.CreateDirectory(Path.Combine(Dir, "last")).FullName)
        Dim offered As String = Nothing
        DriveModal(Sub(f) If f.GetType().Name = "DialogForm" Then offered = AnswerFileDialog(f, target),
                   Sub() Click(w, "TB_SaveAs"))
        ' The offered name is the URL's last part without its extension.
        Assert.Equal("photo", offered)
        Dim bytes() As Byte = IO.File.ReadAllBytes(target)
        Assert.Equal({&HFF, &HD8}, bytes.Take(2).Select(Function(x) CInt(x)))
        Assert.Equal(Dir, CStr(Registry.GetValue(ConfigKey, "SaveFolder", "")))
        ' A name without an extension writes nothing, but its folder is kept.
        Dim bare As String = Path.Combine(Directory.CreateDirectory(Path.Combine(Dir, "bare")).FullName, "copy")
        DriveModal(Sub(f) If f.GetType().Name = "DialogForm" Then AnswerFileDialog(f, bare),
                   Sub() Click(w, "TB_SaveAs"))
        Assert.False(IO.File.Exists(bare))
        Assert.Equal(Path.GetDirectoryName(bare), CStr(Registry.GetValue(ConfigKey, "SaveFolder", "")))
        w.Close()
        Assert.False(IO.File.Exists(file))
    End Sub

    <Fact>
    Public Sub KeepOnTopIsKeptForTheNextViewer()
        Registry.SetValue(ConfigKey, "ImgShowTop", 0)
        Dim w As SyroZo.ImageViewWin = Show(Path.Combine(Dir, "a.tmp"), "http://127.0.0.1/a.png")
        Assert.False(w.TopMost)
        ' The separator before the buttons does nothing.
        Click(w, "Sep1")
        Click(w, "TB_ShowTop")
        Assert.True(w.TopMost)
        w.Close()
        Assert.Equal(1, Registry.GetValue(ConfigKey, "ImgShowTop", 0))

        w = Show(Path.Combine(Dir, "b.tmp"), "http://127.0.0.1/b.png")
        Assert.True(w.TopMost)
        Assert.Equal(CheckState.Checked, C(Of ToolStripMenuItem)(w, "mvShowTop").CheckState)
        Click(w, "TB_ShowTop")
        Assert.False(w.TopMost)
        w.Close()
        Assert.Equal(0, Registry.GetValue(ConfigKey, "ImgShowTop", 1))
    End Sub
End Class
