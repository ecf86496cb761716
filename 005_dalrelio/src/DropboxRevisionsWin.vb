''' <summary>
''' Lists the revisions of the file selected in DialogWin and restores the chosen one. CancelFlg
''' stays True unless a restore was tried; Result tells whether it succeeded. pfrmDBRevWin is
''' left set on closing because DialogWin reads these fields after ShowDialog.
''' </summary>
Public Class DropboxRevisionsWin
    ''' <summary>
    ''' CancelFlg becomes False only in RestoreKey_Click, after a row other than the first has been
    ''' chosen. Closing through Cancel, the close box or an empty list leaves it True and leaves
    ''' Result False.
    ''' </summary>
    Public CancelFlg As Boolean = True
    Public Result As Boolean = False

    ''' <summary>
    ''' FormClosing ends the dialog mode only when this is 1. The -1 assigned before the call keeps
    ''' it from being 1 if SetDialogShowMode throws.
    ''' </summary>
    Private mintHMWindowMode As Integer = 0
    Private mstrFileName As String = ""

    Private Sub DropboxRevisionsWin_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' ScaleLabel measures 60 pixels at the base scale, so its actual width gives the factor.
        ' For example, a width of 90 sets SIZEPARAM to 1.5. At exactly 60, the existing SIZEPARAM
        ' is kept.
        If Me.ScaleLabel.Width <> 60 Then
            pclsCONTROL.SIZEPARAM = Me.ScaleLabel.Width / 60
        End If

        If pclsOF.IsTopMost(HM_HWnd) Then Me.TopMost = True

        mintHMWindowMode = -1
        mintHMWindowMode = pclsHM.SetDialogShowMode(HM_HWnd, CInt(Me.Handle), True)

        With pclsCONTROL
            RestoreKey.Height = .BUTTONHEIGHT
            RestoreKey.Width = .BUTTONWIDTH
            CancelKey.Height = .BUTTONHEIGHT
            CancelKey.Width = .BUTTONWIDTH

            .Move(Label1, .FORMMARGIN, .FORMMARGIN, -1, -1)
            ' Cancel goes to the bottom-right corner first, because Restore is placed from
            ' Cancel's Left and Top. The list then fills the height between Label1 and that button
            ' row.
            .Move(CancelKey, Me.ClientRectangle.Width - (CancelKey.Width + .FORMMARGIN), Me.ClientRectangle.Height - (CancelKey.Height + .FORMMARGIN), -1, -1)
            .Move(RestoreKey, CancelKey.Left - (RestoreKey.Width + .FORMMARGIN_H), CancelKey.Top, -1, -1)
            .Move(RevList, .FORMMARGIN, Label1.Top + Label1.Height + .FORMMARGIN_H, Me.ClientRectangle.Width - .FORMMARGIN_W, CancelKey.Top - (Label1.Top + Label1.Height + .FORMMARGIN_H * 2))
        End With

        ' Both lines read the row of DialogWin's FileView at the index that GetListViewSelectIndex
        ' returns. The item's Name is the file key later passed to pclsDB.Restore, and its Text is
        ' used only for the caption.
        mstrFileName = pfrmDialogWin.FileView.Items(pclsCONTROL.GetListViewSelectIndex(pfrmDialogWin.FileView)).Name
        Me.Text = "以前のバージョン - " & pfrmDialogWin.FileView.Items(pclsCONTROL.GetListViewSelectIndex(pfrmDialogWin.FileView)).Text

        'リビジョン一覧はウィンドウの表示後に取得する
        Timer1.Interval = 10
        Timer1.Enabled = True

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        ' The timer is disabled first, so the revision lookup runs once per opening.
        Timer1.Enabled = False

        pfrmFTPRefWin = Nothing
        pfrmFTPRefWin = New FTPRefWin
        pfrmFTPRefWin.Mode = FTPRefWin.REFMODE.FLSR
        pfrmFTPRefWin.ShowDialog()

        ' FTPRefWin in FLSR mode has returned by this point. An empty RevList means there is
        ' nothing to restore, so the window closes with CancelFlg True.
        If RevList.Items.Count = 0 Then
            MsgBox("以前のバージョンを取得できませんでした。", MsgBoxStyle.Critical, pstrMyName)
            Close()
            Exit Sub
        End If
        RevList.Items(0).Selected = True
        RevList.FocusedItem = RevList.Items(0)
        RevList.Focus()

    End Sub

    Private Sub RestoreKey_Click(sender As Object, e As EventArgs) Handles RestoreKey.Click

        If RevList.SelectedItems.Count = 0 Then Exit Sub
        ' The first row is the current version; restoring it changes nothing.
        If RevList.SelectedItems(0).Index = 0 Then Exit Sub

        CancelFlg = False
        Cursor.Current = Cursors.WaitCursor
        ' The selected row's Name is passed as the revision key, together with the file key read
        ' on load. The wait cursor covers this blocking call.
        Result = pclsDB.Restore(mstrFileName, RevList.SelectedItems(0).Name)
        Cursor.Current = Cursors.Default
        If Result = False Then
            MsgBox("復元できませんでした。" & vbCrLf & pclsDB.mstrErrorMessage, MsgBoxStyle.Critical, pstrMyName)
        End If
        ' The window closes after any restore attempt, successful or not. DialogWin then reads
        ' Result.
        Close()

    End Sub

    Private Sub RevList_DoubleClick(sender As Object, e As EventArgs) Handles RevList.DoubleClick
        ' A double-click goes through the same checks, so double-clicking the first row also does
        ' nothing.
        Call RestoreKey_Click(sender, e)
    End Sub

    Private Sub CancelKey_Click(sender As Object, e As EventArgs) Handles CancelKey.Click
        Close()
    End Sub

    Private Sub DropboxRevisionsWin_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        If mintHMWindowMode = 1 Then
            Call pclsHM.SetDialogShowMode(HM_HWnd, CInt(Me.Handle), False)
        End If

    End Sub
End Class
