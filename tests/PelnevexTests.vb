Imports Xunit

Public Class PelnevexTests
    ' IsAccess refuses offline: first for missing sign-in parameters, then, with them set
    ' (ClientID derives the account key), for a token that was never stored.
    <Fact>
    Public Sub IsAccessRefusesWithoutParametersThenWithoutToken()
        Dim sd As New pelnevex.SkyDrive()
        Assert.False(sd.IsAccess(False))
        Assert.Equal("認証用の基本パラメータの指定が不足しています。", sd.ErrorMessage)

        sd.ClientSecret = "secret"
        sd.RedirectURL = "http://127.0.0.1/redirect"
        sd.Scope = "files.readwrite"
        sd.MailAddress = "nobody-" & Guid.NewGuid().ToString("N") & "@example.invalid"
        sd.ClientID = "client"
        Assert.False(sd.IsAccess(False))
        Assert.Equal("OAuth認証用のパラメータが取得できていません。", sd.ErrorMessage)
    End Sub
End Class
