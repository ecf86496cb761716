Imports Xunit

Public Class SetupELROZOTests
    ' The command-line checks of SetupELROZO.exe stop at the message that each one chooses.
    <Theory>
    <InlineData("", "コマンドラインにWEB整形モジュールのファイル名をフルパスで指定してください。")>
    <InlineData("/uninstall", "コマンドラインの指定方法がおかしいです。")>
    <InlineData("/tmp/no-such-module.dll", "/tmp/no-such-module.dll" & vbLf & "指定されたWEB整形モジュールを見つけることが出来ませんでした。")>
    Public Sub CommandLineChecksChooseTheirMessage(args As String, expected As String)
        Using p As Process = StartProgram("SetupELROZO.exe", args)
            Assert.Equal(expected, ReadMessageBox(p))
            Assert.True(p.WaitForExit(20000))
        End Using
    End Sub
End Class
