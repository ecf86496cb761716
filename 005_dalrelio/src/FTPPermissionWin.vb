''' <summary>
''' Edits a permission code such as "755" as nine check boxes or as digits. The caller sets
''' TargetName and PermissionCode before ShowDialog and, when Result is True, applies the new
''' PermissionCode.
''' </summary>
Public Class FTPPermissionWin
    Public TargetName As String = ""
    Public PermissionCode As String = ""
    Public Result As Boolean = False

    Private mintHMWindowMode As Integer = 0
    ''' <summary>
    ''' Breaks the loop between the two handlers. Setting CodeText.Text fires TextChanged, and
    ''' setting Checked fires CheckedChanged, so each handler exits while the other is writing.
    ''' </summary>
    Private mbolUpdating As Boolean = False

    ''' <summary>
    ''' Box order is owner, group, other, and each group is read, write, execute. Index i therefore
    ''' reads digit i \ 3 + 1 and bit 4 &gt;&gt; (i Mod 3).
    ''' </summary>
    Private Function Boxes() As CheckBox()
        Return New CheckBox() {OwnerROpt, OwnerWOpt, OwnerXOpt, GroupROpt, GroupWOpt, GroupXOpt, OtherROpt, OtherWOpt, OtherXOpt}
    End Function

    Private Sub FTPPermissionWin_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If Me.ScaleLabel.Width <> 60 Then
            pclsCONTROL.SIZEPARAM = Me.ScaleLabel.Width / 60
        End If

        If pclsOF.IsTopMost(HM_HWnd) Then Me.TopMost = True

        mintHMWindowMode = -1
        mintHMWindowMode = pclsHM.SetDialogShowMode(HM_HWnd, CInt(Me.Handle), True)

        With pclsCONTROL
            OkKey.Height = .BUTTONHEIGHT
            OkKey.Width = .BUTTONWIDTH
            CancelKey.Height = .BUTTONHEIGHT
            CancelKey.Width = .BUTTONWIDTH
            .Move(CancelKey, Me.ClientRectangle.Width - (CancelKey.Width + .FORMMARGIN), CodeText.Top + CodeText.Height + .FORMMARGIN_H, -1, -1)
            .Move(OkKey, CancelKey.Left - (OkKey.Width + .FORMMARGIN_H), CancelKey.Top, -1, -1)
        End With

        TargetLabel.Text = TargetName
        CodeText.Text = PermissionCode
        ' TextChanged does not fire if the assigned text equals the current text, so it is called
        ' directly. This way the boxes reflect PermissionCode on open. An invalid code leaves the
        ' boxes untouched.
        Call CodeText_TextChanged(CodeText, EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' Digits to boxes: each of the three digits holds read 4, write 2 and execute 1.
    ''' </summary>
    Private Sub CodeText_TextChanged(sender As Object, e As EventArgs) Handles CodeText.TextChanged
        If mbolUpdating Then Exit Sub
        ' Partial input such as "7" or "75", or a digit 8 or 9, leaves the boxes as they are until
        ' three digits 0-7 are present.
        If Not CodeText.Text Like "[0-7][0-7][0-7]" Then Exit Sub
        mbolUpdating = True
        Dim arrBox() As CheckBox = Boxes()
        For i As Integer = 0 To 8
            ' For "754", box 4 (group write) takes the second digit, 5, and bit 4 >> 1 = 2. Since
            ' 5 And 2 = 0, it is cleared. Box 3 (group read) gets 5 And 4 = 4, so it is checked.
            arrBox(i).Checked = (CInt(Mid(CodeText.Text, (i \ 3) + 1, 1)) And (4 >> (i Mod 3))) <> 0
        Next
        mbolUpdating = False
    End Sub

    ''' <summary>
    ''' Boxes to digits.
    ''' </summary>
    Private Sub Opt_CheckedChanged(sender As Object, e As EventArgs) Handles OwnerROpt.CheckedChanged, OwnerWOpt.CheckedChanged, OwnerXOpt.CheckedChanged,
            GroupROpt.CheckedChanged, GroupWOpt.CheckedChanged, GroupXOpt.CheckedChanged,
            OtherROpt.CheckedChanged, OtherWOpt.CheckedChanged, OtherXOpt.CheckedChanged
        If mbolUpdating Then Exit Sub
        mbolUpdating = True
        Dim arrBox() As CheckBox = Boxes()
        Dim strCode As String = ""
        ' One digit per group is built by OR-ing 4, 2 and 1 for checked read, write and execute.
        ' For example, owner read, write and execute, group read and execute, and other read give
        ' "754".
        For j As Integer = 0 To 2
            Dim intDigit As Integer = 0
            For k As Integer = 0 To 2
                If arrBox(j * 3 + k).Checked Then intDigit = intDigit Or (4 >> k)
            Next
            strCode = strCode & CStr(intDigit)
        Next
        ' The result is always three digits 0-7, so it passes the OK check. The guard keeps
        ' TextChanged from rewriting the boxes.
        CodeText.Text = strCode
        mbolUpdating = False
    End Sub

    Private Sub OkKey_Click(sender As Object, e As EventArgs) Handles OkKey.Click
        ' Only exactly three digits 0-7 are accepted. On rejection, PermissionCode and Result stay
        ' unchanged and the dialog stays open.
        If Not CodeText.Text Like "[0-7][0-7][0-7]" Then
            MsgBox("パーミッションは 3 桁の数値 (000～777) で指定してください。", MsgBoxStyle.Exclamation, pstrMyName)
            CodeText.Focus()
            Exit Sub
        End If
        PermissionCode = CodeText.Text
        Result = True
        Close()
    End Sub

    Private Sub CancelKey_Click(sender As Object, e As EventArgs) Handles CancelKey.Click
        Close()
    End Sub

    Private Sub FTPPermissionWin_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If mintHMWindowMode = 1 Then
            Call pclsHM.SetDialogShowMode(HM_HWnd, CInt(Me.Handle), False)
        End If
    End Sub
End Class
