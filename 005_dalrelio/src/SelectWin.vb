' A dialog that asks which of several registered entries, all naming a server address, should be
' used to connect. On load it scales its layout, registers itself with pclsHM as a dialog, fills
' HostList from parrstrSWHostList and selects the first entry. OK or a double-click puts the
' chosen text in pstrHostTitle, and Cancel sets it to an empty string. On closing, the dialog mode
' is undone only if registration returned 1, and pfrmSelectWin is cleared.
Option Strict Off
Option Explicit On

Public Class SelectWin
  ''' <summary>
  ''' Holds the result of SetDialogShowMode; FormClosing undoes the dialog mode only when this is 1.
  ''' </summary>
  Dim mintHMWindowMode As Integer = 0

  Private Sub SelectWin_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
    pfrmSelectWin = Nothing
  End Sub

  Private Sub SelectWin_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    If Me.mintHMWindowMode = 1 Then
      pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle.ToInt32, False)
    End If
  End Sub

  Private Sub SelectWin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    Dim i As Integer
    Dim strBody As String


    With Me.ScaleLabel
      ' Derives the scale from the label's width: for example, a width of 90 gives SIZEPARAM 1.5,
      ' and a width of 60 leaves SIZEPARAM unchanged.
      If .Width <> 60 Then
        pclsCONTROL.SIZEPARAM = .Width / 60
      End If
    End With

    If pclsOF.IsTopMost(HM_HWnd) Then
      Me.TopMost = True
    End If

    Me.mintHMWindowMode = -1
    Me.mintHMWindowMode = pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle.ToInt32, True)

    'ウィンドウサイズ決定
    With pclsCONTROL

      Me.OkKey.Height = .BUTTONHEIGHT
      Me.CancelKey.Height = .BUTTONHEIGHT
      Me.HelpKey.Height = .BUTTONHEIGHT

      .Move(Me.Label1, .FORMMARGIN, .FORMMARGIN, Me.ClientRectangle.Width - .FORMMARGIN_W, -1)

      ' The buttons are placed right to left from the bottom-right corner (Help, Cancel, OK), each
      ' FORMMARGIN_H to the left of the one before.
      .Move(Me.HelpKey, Me.ClientRectangle.Width - (Me.HelpKey.Width + .FORMMARGIN), Me.ClientRectangle.Height - (Me.HelpKey.Height + .FORMMARGIN), -1, -1)

      .Move(Me.CancelKey, Me.HelpKey.Left - (Me.CancelKey.Width + .FORMMARGIN_H), Me.HelpKey.Top, -1, -1)

      .Move(Me.OkKey, Me.CancelKey.Left - (Me.OkKey.Width + .FORMMARGIN_H), Me.CancelKey.Top, -1, -1)

      ' The list fills the height between the bottom of Label1 and the top of the buttons.
      .Move(Me.HostList, .FORMMARGIN, Me.Label1.Top + Me.Label1.Height + .FORMMARGIN_H, Me.Label1.Width, Me.OkKey.Top - (Me.Label1.Top + Me.Label1.Height + .FORMMARGIN))

    End With

    i = 0
    strBody = ""

    For i = 0 To parrstrSWHostList.Length - 1
      Me.HostList.Items.Add(parrstrSWHostList(i))
    Next
    ' An empty list gets no selection.
    If Me.HostList.Items.Count <> 0 Then
      Me.HostList.SelectedIndex = 0
    End If

    'フォーム文字列設定
    Me.Text = "使用する登録情報の選択"

    strBody = "　接続先サーバーアドレスが指定されている登録情報が複数あります。"
    strBody = strBody & "　どの登録情報を使用して接続しますか？"
    Me.Label1.Text = strBody

    pclsHM.ShowCenter(Me)

  End Sub

  Private Sub CancelKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelKey.Click
    ' An empty pstrHostTitle tells the caller that no entry was chosen.
    pstrHostTitle = ""
    Me.Close()
  End Sub

  Private Sub HelpKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpKey.Click
    Help.ShowHelp(New Control, pstrHTMLHelpPath, HelpNavigator.Topic, "/html/HELPC_00000.html")
  End Sub

  Private Sub OkKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkKey.Click
    pstrHostTitle = Me.HostList.Text
    Me.Close()
  End Sub


  Private Sub HostList_DoubleClick(sender As Object, e As EventArgs) Handles HostList.DoubleClick
    ' A double-click goes through the same path as OK.
    OkKey_Click(OkKey, New System.EventArgs())
  End Sub


End Class
