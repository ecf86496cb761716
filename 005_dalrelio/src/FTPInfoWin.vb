''' <summary>
''' FTP transfer dialog. LoadFile, SaveFile and the share-link upload set pintFTPIWMode
''' (0 download, 1 upload, 2 download without cache), pstrFTPIWUrl and pstrFTPIWFileName before
''' ShowDialog; the outcome comes back in pbolFTPIWResult, pbolFTPIWNFFlg and pstrFTPIWUrl.
''' </summary>
Public Class FTPInfoWin

    Dim mintHMWindowMode As Integer = 0

    Private Sub FTPInfoWin_Load(sender As Object, e As EventArgs) Handles Me.Load

        If (Not ScaleLabel.Width = 60) Then
            pclsCONTROL.SIZEPARAM = CDbl(ScaleLabel.Width / 60)
        End If
        If (pclsOF.IsTopMost(HM_HWnd)) Then
            Me.TopMost = True
        End If

        'メインウィンドウにモーダルウィンドウが開いている状態にする
        mintHMWindowMode = -1
        mintHMWindowMode = pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle, True)

        With pclsCONTROL
            .Move(InfoLabel, .FORMMARGIN, .FORMMARGIN, Me.ClientRectangle.Width - .FORMMARGIN_W, Me.ClientRectangle.Height - .FORMMARGIN_W)
        End With

        pbolFTPIWResult = False
        If pintFTPIWMode = 1 Then
            InfoLabel.Text = pstrHostTitle & " へ転送中..."
        Else
            InfoLabel.Text = pstrHostTitle & " から転送中..."
        End If

        '転送処理はウィンドウの表示後に行う
        Timer1.Interval = 10
        Timer1.Enabled = True

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Dim sParam As URLParam = New URLParam

        Timer1.Enabled = False
        Application.DoEvents()

        CheckURL(pstrFTPIWUrl, sParam)
        pclsTKFP.RemoteDir = sParam.RemoteDir

        Select Case pintFTPIWMode
            Case 1
                pbolFTPIWResult = basFTP.PutFTPFile(pstrFTPIWUrl, pstrFTPIWFileName)
            Case 0
                ' With the cache, a file missing from the folder listing is reported as not found
                ' so LoadFile clears the cache and retries in mode 2.
                If FileInList(sParam.RemoteDir, sParam.Filename) = False Then
                    pbolFTPIWNFFlg = True
                Else
                    pbolFTPIWResult = basFTP.GetFTPFile(pstrFTPIWUrl, pstrFTPIWFileName)
                End If
            Case Else
                pbolFTPIWResult = basFTP.GetFTPFile(pstrFTPIWUrl, pstrFTPIWFileName)
        End Select
        ' A failed transfer is reported with the engine's reason, as the code's other transfers do;
        ' a file missing from a cached listing is retried by LoadFile first.
        If pbolFTPIWResult = False And pbolFTPIWNFFlg = False Then MsgBox(pclsTKFP.ErrorMessage, MsgBoxStyle.Critical, pstrMyName)

        Close()

    End Sub

    ''' <summary>
    ''' Looks the file up in the folder listing, read from the cache when the cache option is on.
    ''' </summary>
    Private Function FileInList(ByVal RemoteDir As String, ByVal FileName As String) As Boolean
        Dim arrList() As FTPFileItem = Nothing

        ' A failed connection is left to GetFTPFile, which reports it.
        If pclsTKFP.Connect = False Then Return True
        pclsTKFP.CurrentFolder = RemoteDir
        arrList = GetFTPFileList(EnvValue.CACHE_Flg, "")
        pclsTKFP.Close()
        For Each itmFile As FTPFileItem In arrList
            If itmFile.Name = FileName Then Return True
        Next
        Return False
    End Function

    Private Sub FTPInfoWin_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        If (mintHMWindowMode = 1) Then
            Call pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle, False)
        End If

    End Sub

    Private Sub FTPInfoWin_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

        '変数開放
        pfrmFTPInfoWin = Nothing

    End Sub
End Class
