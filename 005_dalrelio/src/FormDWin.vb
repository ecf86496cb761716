''' <summary>
''' Shows a small dialog with a label and progress bar while pfrmFormWin rebuilds itself, then
''' closes itself. Load scales and lays out the controls, registers the dialog through pclsHM,
''' centers it and starts Timer1. The single tick hides pfrmFormWin, calls MakeForm(False) with
''' timing logs, shows it again and closes this form. Closing undoes the dialog registration, and
''' the closed handler clears pfrmFormDWin and restarts pfrmFormWin.Timer3.
''' </summary>
Public Class FormDWin
    ''' <summary>
    ''' Holds the SetDialogShowMode result; closing resets the mode only when it is 1.
    ''' </summary>
    Private mintHMWindowMode As Integer = 0
    
    Private Sub FormDWin_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        pfrmFormDWin = Nothing
        pfrmFormWin.Timer3.Interval = 5

        pfrmFormWin.Timer3.Enabled = True '###Version 2.0対策

    End Sub

    Private Sub FormDWin_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If mintHMWindowMode = 1 Then
            pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle.ToInt32, False)
        End If
    End Sub

    Private Sub FormDWin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next

        ' Example: a width of 90 gives SIZEPARAM 1.5.
        If ScaleLabel.Width <> 60 Then
            pclsCONTROL.SIZEPARAM = ScaleLabel.Width / 60
        End If

        If pclsOF.IsTopMost(HM_HWnd) = True Then
            Me.TopMost = True
        End If

        ' Preset to -1 so that, if the call raises under On Error Resume Next, closing skips the
        ' reset.
        mintHMWindowMode = -1
        mintHMWindowMode = pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle.ToInt32, True)

        With pclsCONTROL
            ' Centers Label1 vertically on PBar: PBar 20 and Label1 12 give an offset of 4 plus
            ' the margin.
            .Move(Label1, .FORMMARGIN, CInt(((PBar.Height - Label1.Height) / 2) + .FORMMARGIN), -1, -1)
            .Move(PBar, Label1.Left + Label1.Width + .FORMMARGIN_H, .FORMMARGIN, Me.ClientRectangle.Width - (Label1.Width + .FORMMARGIN_W + .FORMMARGIN_H), -1)
            Me.Height = PBar.Top + PBar.Height + .FORMMARGIN + pclsSYS.GetFormTitleHeight + (pclsSYS.GetFormBorderSize(clsSystem.GFBSM.HEIGHT) * 2)
        End With

        Label1.Text = "0"
        pclsHM.ShowCenter(Me)

        Timer1.Interval = 10 '0.01
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Disabled first so the work runs only once.
        Timer1.Enabled = False
        pfrmFormWin.Visible = False
        Application.DoEvents()

        pintTickCount = GetTickCount() '###0814
        ' The log values are milliseconds elapsed since pintTickCount.
        InfoErrorLog("FDW:T1T(CALL FW:MF(" & GetTickCount() - pintTickCount & "))") '###0810y
        pfrmFormWin.MakeForm(False)

        InfoErrorLog("FDW:T1T(END FW:MF(" & GetTickCount() - pintTickCount & "))") '###0810y
        pfrmFormWin.Visible = True
        Application.DoEvents()

        Me.Close()
    End Sub

End Class
