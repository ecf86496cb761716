''' <summary>
''' Declared as pfrmDownloadWin; nothing opens it.
''' </summary>
Public Class DownloadWin

    Private Sub DownloadWin_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        pfrmDownloadWin = Nothing
    End Sub
End Class
