Imports System.IO
Imports System.Text
Imports Microsoft.Win32
Imports Xunit

' Shares the hmnetast registry helper with HmnetrssTests, so the two classes never run at once.
<Collection("hmnetast")>
Public Class HmnetastTests
    Implements IDisposable

    ''' <summary>
    ''' Other settings share this key, so ClearConf removes only the values these tests read rather
    ''' than the whole key.
    ''' </summary>
    Private Const CONF As String = "Software\Evdeza\DalreLio\Config"
    ''' <summary>
    ''' Deleted whole in both the constructor and Dispose, so every test starts with no editor
    ''' settings; the defaults checked below depend on that.
    ''' </summary>
    Private Const HM_ENV As String = "Software\Evdeza\Hidemaru\Env"
    Private ReadOnly mstrDir As String = Path.Combine(Path.GetTempPath(), "hmnetast-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The reference encoding that the EUC conversion tests compare bytes and text against; it is
    ''' built once and shared by every test.
    ''' </summary>
    Private Shared ReadOnly EUC As Encoding = Encoding.GetEncoding(51932)

    Public Sub New()
        Directory.CreateDirectory(mstrDir)
        ' Clearing before each test also covers values left behind by a run that stopped before
        ' its Dispose.
        ClearConf()
        Registry.CurrentUser.DeleteSubKeyTree(HM_ENV, False)
    End Sub

    ' 005's settings share the key: only the values these tests read go.
    Private Shared Sub ClearConf()
        Using k = Registry.CurrentUser.CreateSubKey(CONF)
            For Each v In {"DataFolder", "LogDir", "RSSGetItemCount", "ProxyHostKey", "CasheOpt"}
                ' With False, a value that is already missing is skipped without an exception, so
                ' clearing an empty key works.
                k.DeleteValue(v, False)
            Next
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ClearConf()
        Registry.CurrentUser.DeleteSubKeyTree(HM_ENV, False)
        Directory.Delete(mstrDir, True)
    End Sub

    <Fact>
    Public Sub SJisToEUCWritesEucJp()
        Dim f = Path.Combine(mstrDir, "out.euc")
        ' An empty return string is what the conversion gives on success.
        Assert.Equal("", New hmnetast.dalrelio().SJisToEUC("漢字かなABC", f))
        ' The whole text, kanji, kana and ASCII alike, must come out byte for byte as the
        ' reference encoding gives it.
        Assert.Equal(EUC.GetBytes("漢字かなABC"), File.ReadAllBytes(f))
    End Sub

    <Fact>
    Public Sub EucToSJisReadsEucJp()
        Dim f = Path.Combine(mstrDir, "in.euc")
        File.WriteAllBytes(f, EUC.GetBytes("漢字かなABC"))
        Assert.Equal("漢字かなABC", New hmnetast.dalrelio().EucToSJis(f))
    End Sub

    ' The file is saved as UTF-8 (with BOM) and the size in bytes comes back.
    <Fact>
    Public Sub Utf8EncodeSavesUtf8AndReturnsSize()
        Dim f = Path.Combine(mstrDir, "out.txt")
        Dim n = New hmnetast.dalrelio().Utf8Encode("漢字é", f)
        ' The returned size is the length of the whole file, BOM bytes included.
        Assert.Equal(File.ReadAllBytes(f).Length, n)
        Assert.Equal("漢字é", File.ReadAllText(f, Encoding.UTF8))
    End Sub

    <Fact>
    Public Sub Utf8DecodeReadsUtf8()
        Dim f = Path.Combine(mstrDir, "in.txt")
        ' Written without a BOM, so Utf8Decode has to read plain UTF-8 with no marker.
        File.WriteAllText(f, "漢字かなABC", New UTF8Encoding(False))
        Assert.Equal("漢字かなABC", New hmnetast.dalrelio().Utf8Decode(f))
    End Sub

    <Fact>
    Public Sub URLEncodeShiftJisAndUtf8()
        Dim de As New hmnetast.dalrelio()
        ' Mode 1 encodes the Shift_JIS bytes and mode 3 the UTF-8 bytes: あ becomes 82 A0 in one
        ' and E3 81 82 in the other. In both modes the space becomes "+", "_" stays, and "/"
        ' becomes %2F.
        Assert.Equal("%82%A0+a_%2F", de.URLEncode("あ a_/", 1))
        Assert.Equal("%E3%81%82+a_%2F", de.URLEncode("あ a_/", 3))
    End Sub

    <Fact>
    Public Sub GetEnvValueDefaultsOnEmptyRegistry()
        Dim de As New hmnetast.dalrelio()
        ' With no stored values, each index falls back to its default. An index GetEnvValue does
        ' not know, such as 99, gives -1.
        Assert.Equal(30, de.GetEnvValue(19))
        Assert.Equal(True, de.GetEnvValue(3))
        Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Hidemaruo\DalreLio", de.GetEnvValue(7))
        Assert.Equal(-1, de.GetEnvValue(99))
    End Sub

    ' The proxy password is stored Base64 over UTF-16 with letter case swapped.
    <Fact>
    Public Sub GetEnvValueReadsSetValues()
        Using k = Registry.CurrentUser.CreateSubKey(CONF)
            ' Stored as a DWord, so GetEnvValue(19) reads back the integer 12.
            k.SetValue("RSSGetItemCount", 12, RegistryValueKind.DWord)
            ' Where and as the settings windows write the proxy password.
            k.SetValue("ProxyHostKey", New pelbeza.live.clsSystem().ConvPassword2("Pass9", pelbeza.live.clsSystem.CPCM.ENCODE))
        End Using
        Dim de As New hmnetast.dalrelio()
        Assert.Equal(12, de.GetEnvValue(19))
        ' This holds only if the decoding behind GetEnvValue(9) undoes ConvPassword2's ENCODE.
        Assert.Equal("Pass9", de.GetEnvValue(9))
    End Sub

    <Fact>
    Public Sub HidemaruSettingsFromEditorRegistry()
        ' One instance is read both before and after the registry is written, so the properties
        ' read the registry on each access instead of at construction.
        Dim hm As New hmnetast.hidemaru()
        ' With HM_ENV gone these are the defaults: browse mode on, image mode -1, smart link off.
        Assert.True(hm.DalrelioBrowseMode)
        Assert.Equal(-1, hm.DalrelioDetail_ImageMode)
        Assert.False(hm.DalrelioDetail_SmartLink)

        Using k = Registry.CurrentUser.CreateSubKey(HM_ENV)
            k.SetValue("DalrelioBrowseMode", 0, RegistryValueKind.DWord)
            k.SetValue("DalrelioDetail", &H2005, RegistryValueKind.DWord)
        End Using
        Assert.False(hm.DalrelioBrowseMode)
        Assert.Equal(3, hm.DalrelioDetail_ImageMode)
        Assert.True(hm.DalrelioDetail_SmartLink)

        Using k = Registry.CurrentUser.CreateSubKey(HM_ENV)
            k.SetValue("DalrelioDetail", &H3105, RegistryValueKind.DWord)
        End Using
        Assert.Equal(1, hm.DalrelioDetail_ImageMode)
        Assert.False(hm.DalrelioDetail_SmartLink)
    End Sub
End Class
