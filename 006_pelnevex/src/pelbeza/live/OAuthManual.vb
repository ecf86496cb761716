' Dialog for a manual authorization step: it shows AuthorizationURL, can open it in a browser, and
' hands back the code the user types through AccessCode and DialogResult. Set AuthorizationURL
' before showing the dialog, and read AccessCode only after it closes.
Namespace pelbeza.live
Public Class OAuthManual
    ''' <summary>
    ''' The Load handler calls ToString on this field, so it must be set before the form loads or
    ''' Load throws.
    ''' </summary>
    Public AuthorizationURL As Uri
    Public AccessCode As String = ""

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' The code is kept exactly as typed, with no trimming.
        AccessCode = textboxCode.Text
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' After a cancel, a caller that reads AccessCode gets the empty string rather than a
        ' half-typed code.
        AccessCode = ""
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmOAuthManual_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        textboxUrl.Text = AuthorizationURL.ToString()
    End Sub

    Private Sub buttonOpenUrl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonOpenUrl.Click
        ' The text box is read here, not AuthorizationURL, so any edit the user made in the box is
        ' what gets opened.
        Dim url As String = textboxUrl.Text
        'http/https のURLのみ開く
        Dim target As Uri = Nothing
        If Uri.TryCreate(url, UriKind.Absolute, target) AndAlso (target.Scheme = Uri.UriSchemeHttp OrElse target.Scheme = Uri.UriSchemeHttps) Then
            System.Diagnostics.Process.Start(url)
        End If
    End Sub
End Class
End Namespace
