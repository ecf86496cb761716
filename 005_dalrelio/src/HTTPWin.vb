''' <summary>
''' A URL entry dialog that lets the caller read the entered address from Result and TrueURL after
''' the form hides. Load restores width and position from the current user's registry key and fixes
''' the height, and Resize keeps that height while laying out the controls. OK adds a scheme prefix
''' when none is typed, records the address in the toolbar history, then hides the form. Cancel
''' clears the fields and closes. Closing saves width, left and top, then undoes the dialog show
''' mode when Load turned it on.
''' </summary>
Public Class HTTPWin
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds what SetDialogShowMode returned in Load; FormClosing undoes the mode only when this is
    ''' 1.
    ''' </summary>
    Private mintHMWindowMode As Integer = 0
    ''' <summary>
    ''' Height computed in Load from margins, control heights and window frame sizes; Resize forces
    ''' the form back to it so only the width can change.
    ''' </summary>
    Private mintDefHeight As Integer = 0

    ''' <summary>
    ''' Copied into the address bar at the end of Load, so it must be set before the form loads.
    ''' </summary>
    Public DefaultURL As String = "http://"
    ''' <summary>
    ''' Set True only by OK; stays False when the form is closed by Cancel or by the window frame.
    ''' </summary>
    Public Result As Boolean = False
    ''' <summary>
    ''' Filled by OK with the prefixed address bar text and emptied by Cancel.
    ''' </summary>
    Public TrueURL As String = ""

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    Private Sub HTTPWin_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        pfrmHTTPWin = Nothing

    End Sub

    Private Sub HTTPWin_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Height is not saved because Load always recomputes it.
        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\DalreLio\WinSize\HTTPWin"
            .SetValue("Width", Me.Width)
            .SetValue("Left", Me.Left)
            .SetValue("Top", Me.Top)
        End With

        If mintHMWindowMode = 1 Then
            Call pclsHM.SetDialogShowMode(HM_HWnd, CInt(Me.Handle), False)
        End If

        Call ApiSetFocus(HM_HWnd)

    End Sub

    Private Sub HTTPWin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' ScaleLabel is compared with 60 to get a scale ratio, for example a width of 75 gives
        ' SIZEPARAM 1.25.
        If Me.ScaleLabel.Width <> 60 Then
            pclsCONTROL.SIZEPARAM = Me.ScaleLabel.Width / 60
        End If

        If pclsOF.IsTopMost(HM_HWnd) Then Me.TopMost = True

        ' Preset to -1 so that, if the call below fails, FormClosing does not undo a mode that was
        ' never set.
        mintHMWindowMode = -1
        mintHMWindowMode = pclsHM.SetDialogShowMode(HM_HWnd, CInt(Me.Handle), True)

        With pclsCONTROL

            Me.OkKey.Height = .BUTTONHEIGHT
            Me.CancelKey.Height = .BUTTONHEIGHT
            Me.OkKey.Width = .BUTTONWIDTH
            Me.CancelKey.Width = .BUTTONWIDTH

            ' Five vertical margins plus the address bar, a button, the title bar and top and
            ' bottom borders.
            mintDefHeight = (.FORMMARGIN_H * 5) + Me.AddressBar.Height + Me.OkKey.Height +
                            pclsSYS.GetFormTitleHeight + (pclsSYS.GetFormBorderSize(clsSystem.GFBSM.HEIGHT) * 2)
        End With

        Dim intWork As Integer = 0

        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\DalreLio\WinSize\HTTPWin"

            Me.Height = mintDefHeight

            Call .GetValue("Width", 300, intWork)
            Me.Width = intWork

            ' A Left of -1 means no saved position, and the form is centred. Top is read only when
            ' Left was found, so a saved Left with a missing Top also centres.
            Call .GetValue("Left", -1, intWork)
            If intWork = -1 Then
                Call pclsHM.ShowCenter(Me)
            Else
                Me.Left = intWork

                Call .GetValue("Top", -1, intWork)
                If intWork = -1 Then
                    Call pclsHM.ShowCenter(Me)
                Else
                    Me.Top = intWork
                End If
            End If

        End With

        ' Runs the layout once before showing, since the size was set before any Resize layout had
        ' happened with these values.
        Call HTTPWin_Resize(Me, New System.EventArgs)

        Me.CancelButton = Me.CancelKey
        Me.AcceptButton = Me.OkKey

        For Each objkey As Control In (pclsCONTROL.GetAllControls(Me))
            If TypeOf objkey Is Label Then
                CType(objkey, Label).TextAlign = ContentAlignment.MiddleLeft
            End If
        Next

        InfoErrorLog("HTTPWin:Load:AC")
        Me.AddressBar.Text = DefaultURL

    End Sub

    '==================================================================
    'サイズボーダ変更
    '==================================================================
    Private Sub HTTPWin_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        ' Pins the height, so vertical resizing snaps back and only width changes reach the layout
        ' below.
        If Me.Height <> mintDefHeight Then
            Me.Height = mintDefHeight
        End If

        With pclsCONTROL

            ' Centres Label1 vertically against the address bar: bar 20, label 12 and margin 8
            ' give a top of 12.
            .Move(Me.Label1, .FORMMARGIN, CInt(((Me.AddressBar.Height - Me.Label1.Height) / 2) + .FORMMARGIN), -1, -1)
            ' The address bar takes all width right of Label1 up to the right margin, so it grows
            ' and shrinks with the form.
            .Move(Me.AddressBar, Me.Label1.Left + Me.Label1.Width + .FORMMARGIN_H, .FORMMARGIN,
                  Me.ClientRectangle.Width - (Me.Label1.Left + Me.Label1.Width + .FORMMARGIN_H + .FORMMARGIN), -1)

            ' Cancel sits at the right margin under the address bar, and OK is placed to its left
            ' using Cancel's new position, so this order matters.
            .Move(Me.CancelKey, Me.ClientRectangle.Width - (Me.CancelKey.Width + .FORMMARGIN),
                  Me.AddressBar.Top + Me.AddressBar.Height + .FORMMARGIN_H, -1, -1)
            .Move(Me.OkKey, Me.CancelKey.Left - (Me.OkKey.Width + .FORMMARGIN_H), Me.CancelKey.Top, -1, -1)

        End With

    End Sub

    Private Sub CancelKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelKey.Click

        Me.Result = False
        Me.TrueURL = ""
        Me.Close()

    End Sub

    Private Sub OkKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkKey.Click

        If Mid(Me.AddressBar.Text, 1, 7) <> "http://" AndAlso
           Mid(Me.AddressBar.Text, 1, 8) <> "https://" AndAlso
           Mid(Me.AddressBar.Text, 1, 7) <> "file://" AndAlso
           Mid(Me.AddressBar.Text, 1, 6) <> "ftp://" Then
            If Mid(Me.AddressBar.Text, 2, 2) = ":\" Then
                Me.AddressBar.Text = "file://" & Me.AddressBar.Text
            ElseIf Mid(Me.AddressBar.Text, 1, 2) = "\\" Then
                Me.AddressBar.Text = "file://" & Me.AddressBar.Text
            Else
                Me.AddressBar.Text = "http://" & Me.AddressBar.Text
            End If
        End If

        ' Saves the address into the history and then reloads it, so the toolbar list reflects the
        ' new entry.
        Call SetToolbarHistory(Me.AddressBar.Text)
        Call LoadToolbarHistory()

        Me.TrueURL = Me.AddressBar.Text

        Call BreakHttpLoadFile()

        Me.Result = True
        ' Hide leaves the form open so the caller can still read Result and TrueURL, and the
        ' registry save in FormClosing waits until the form is really closed.
        Me.Hide()

    End Sub

End Class
