''' <summary>
''' Shows the whole FTP response log that DialogWin's one-line LogLine can only show the end of.
''' </summary>
Public Class FTPLogViewerWin

    Private mintHMWindowMode As Integer = 0

    Private Sub FTPLogViewerWin_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Receives each stored size value before it is applied to the form.
        Dim intWork As Integer = 0

        If Me.ScaleLabel.Width <> 60 Then
            pclsCONTROL.SIZEPARAM = Me.ScaleLabel.Width / 60
        End If

        If pclsOF.IsTopMost(HM_HWnd) Then Me.TopMost = True

        mintHMWindowMode = -1
        mintHMWindowMode = pclsHM.SetDialogShowMode(HM_HWnd, CInt(Me.Handle), True)

        ' Reads the size from the same subkey that FormClosing writes. Each value read into
        ' intWork becomes the new Width or Height. The current size is passed alongside it.
        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\DalreLio\WinSize\FTPLogViewerWin"
            Call .GetValue("Width", Me.Width, intWork)
            Me.Width = intWork
            Call .GetValue("Height", Me.Height, intWork)
            Me.Height = intWork
        End With

        ' The log is copied only while DialogWin is open; otherwise the box stays empty. The caret
        ' is moved to the end and scrolled into view, so the latest responses are visible.
        If GetFormObject(0, "DialogWin") IsNot Nothing Then
            LogText.Text = pfrmDialogWin.LogLine.Text
        End If
        LogText.SelectionStart = LogText.Text.Length
        LogText.ScrollToCaret()

    End Sub

    ''' <summary>
    ''' Runs on every resize, including the size applied on load. This keeps Close at the
    ''' bottom-right and lets the log fill the space above it.
    ''' </summary>
    Private Sub FTPLogViewerWin_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        With pclsCONTROL
            CloseKey.Height = .BUTTONHEIGHT
            CloseKey.Width = .BUTTONWIDTH
            .Move(CloseKey, Me.ClientRectangle.Width - (CloseKey.Width + .FORMMARGIN), Me.ClientRectangle.Height - (CloseKey.Height + .FORMMARGIN), -1, -1)
            .Move(LogText, .FORMMARGIN, .FORMMARGIN, Me.ClientRectangle.Width - .FORMMARGIN_W, CloseKey.Top - (.FORMMARGIN + .FORMMARGIN_H))
        End With
    End Sub

    Private Sub CloseKey_Click(sender As Object, e As EventArgs) Handles CloseKey.Click
        Close()
    End Sub

    Private Sub FTPLogViewerWin_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' The size is saved on every close, whichever way the window is closed. The next load
        ' restores it.
        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\DalreLio\WinSize\FTPLogViewerWin"
            .SetValue("Width", Me.Width)
            .SetValue("Height", Me.Height)
        End With

        ' Dialog mode is released only if the load call reported 1.
        If mintHMWindowMode = 1 Then
            Call pclsHM.SetDialogShowMode(HM_HWnd, CInt(Me.Handle), False)
        End If

    End Sub

    Private Sub FTPLogViewerWin_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        pfrmFTPLogViewerWin = Nothing
    End Sub
End Class
