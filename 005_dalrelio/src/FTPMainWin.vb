''' <summary>
''' FTP client window. ShowFTPClient opens nothing yet, so this holds only what InfoWin and
''' basFTPClient use: the remote and local lists, their icon list and the info panel.
''' </summary>
Public Class FTPMainWin

    ''' <summary>
    ''' Shows the host, the remote folder and how many entries each list holds.
    ''' </summary>
    Public Sub RefreshClientInfoPanel()
        InfoPanel.Text = pclsTKFP.Title & " : " & pclsTKFP.CurrentFolder & _
                         "  (リモート " & RemoteList.Items.Count & " / ローカル " & LocalList.Items.Count & ")"
    End Sub

    Private Sub FTPMainWin_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        pfrmFTPMainWin = Nothing
    End Sub
End Class
