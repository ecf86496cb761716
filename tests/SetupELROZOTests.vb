Imports Xunit

Public Class SetupELROZOTests
    ' The command-line checks of SetupELROZO.exe stop at the message that each one chooses.
    <Theory>
    <InlineData("", "コマンドラインにWEB整形モジュールのファイル名をフルパスで指定してください。")>
    <InlineData("/uninstall", "コマンドラインの指定方法がおかしいです。")>
    <InlineData("/tmp/no-such-module.dll", "/tmp/no-such-module.dll" & vbLf & "指定されたWEB整形モジュールを見つけることが出来ませんでした。")>
    Public Sub CommandLineChecksChooseTheirMessage(args As String, expected As String)
        Dim messages As New List(Of String)
        RunProgram("SetupELROZO.exe", args, messages)
        Assert.Equal({expected}, messages)
    End Sub
End Class
