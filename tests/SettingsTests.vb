Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Xunit

' Shared by SettingsTests and ModuleTests: MainCode's globals and the windows' Friend controls by
' reflection, and SetupEnvWin opened as ShowSetup opens it.
Friend Module SetupWindows
    Friend ReadOnly MainCode As Type = GetType(dalrelio.MainCls).Assembly.GetType("dalrelio.MainCode")
    Friend Const CONF As String = "HKEY_CURRENT_USER\Software\Evdeza\DalreLio\Config"

    Friend Function Field(o As Object, name As String) As Object
        Return o.GetType().GetField(name).GetValue(o)
    End Function

    ' What ShowSetup does once the caller is accepted, after a MainCls start.
    Friend Function OpenSetup(page As Integer) As dalrelio.SetupEnvWin
        Registry.SetValue(CONF, "CheckRSSDLL", "False")
        Dim started As New dalrelio.MainCls()
        MainCode.GetField("pintSetupDialogPageNo").SetValue(Nothing, page)
        Dim w As New dalrelio.SetupEnvWin()
        MainCode.GetField("pfrmSetupEnvWin").SetValue(Nothing, w)
        w.Show()
        Return w
    End Function
End Module

' ShowSetup's SetupEnvWin: OK stores the pages and the next MainCls start reads them;
' OK's validation; About's licence state.
Public Class SettingsTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Evdeza\DalreLio\Config")
            For Each v As String In {"MailAddress", "HttpTimeOutTime", "SearchSiteOpt", "SearchSiteURL"}
                k.DeleteValue(v, False)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub OkStoresFTPHTTPAndSearchPagesForTheNextStart()
        Dim w = OpenSetup(1)
        Assert.True(C(Of GroupBox)(w, "FTPConfig").Visible)
        C(Of TextBox)(w, "MailAddress").Text = "user@example.com"
        C(Of NumericUpDown)(w, "HttpTimeOutTime").Value = 120
        C(Of CheckBox)(w, "SeaSiteOpt").Checked = True
        C(Of TextBox)(w, "SeaSiteURL").Text = "http://127.0.0.1/s?q=%1"
        C(Of Button)(w, "OkKey").PerformClick()
        Assert.False(w.Visible)

        Dim env As FieldInfo = MainCode.GetField("EnvValue")
        env.SetValue(Nothing, Activator.CreateInstance(env.FieldType))
        Dim started As New dalrelio.MainCls()
        Dim v As Object = env.GetValue(Nothing)
        Assert.Equal("user@example.com", Field(v, "MailAddress"))
        Assert.Equal(120, Field(v, "HttpTimeOutTime"))
        Assert.Equal(1, Field(v, "SearchSiteOpt"))
        Assert.Equal("http://127.0.0.1/s?q=%1", Field(v, "SearchSiteURL"))
    End Sub

    ' A search site given directly needs its URL: OK then stores nothing and shows the search page.
    <Fact>
    Public Sub OkWithoutTheDirectSearchURLStoresNothing()
        Dim w = OpenSetup(1)
        C(Of TextBox)(w, "MailAddress").Text = "not-stored@example.com"
        C(Of CheckBox)(w, "SeaSiteOpt").Checked = True
        C(Of TextBox)(w, "SeaSiteURL").Text = ""
        DriveModal(Nothing, Sub() C(Of Button)(w, "OkKey").PerformClick())
        Assert.True(w.Visible)
        Assert.True(C(Of GroupBox)(w, "SearchBox").Visible)
        Assert.NotEqual("not-stored@example.com", Registry.GetValue(CONF, "MailAddress", ""))
        w.Close()
    End Sub

    <Fact>
    Public Sub AboutShowsUnregisteredOnACleanRegistry()
        Registry.SetValue(CONF, "CheckRSSDLL", "False")
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Evdeza\DalreLio\Config")
            k.DeleteValue("InstallWindowsHandle", False)
        End Using
        Dim m As New dalrelio.MainCls()
        Dim seen As String = ""
        DriveModal(Sub(f)
                  seen = f.Text & "|" & C(Of Label)(f, "AppVer").Text & "|" & C(Of RadioButton)(f, "RegOpt2").Checked & C(Of RadioButton)(f, "RegOpt1").Enabled & C(Of Button)(f, "RegKey").Visible
                  C(Of Button)(f, "OkKey").PerformClick()
              End Sub, Sub() Assert.True(m.About(0)))
        Dim ver As Version = AssemblyName.GetAssemblyName(IO.Path.Combine(OutDir, "pelnevex.dll")).Version
        ' Titled with the program's name, the file description that MainCls reads.
        Assert.Equal("Hidemarnet Explorer with FTPSについて|Version " & ver.Major & "." & ver.Minor & ver.Build & "|TrueFalseTrue", seen)
    End Sub
End Class
