' A single text-entry dialog that serves several purposes, picked by the shared mode value
' pintIWInputMode (2001 to 2008): creating or renaming server folders and files, entering a mail
' address, and creating local folders. Load sets the title and prompt, pre-fills the box for the
' rename modes and lays out the controls from the scale factor. OK checks the entry for the
' current mode and, in some modes, carries out the operation itself. It then hands results back
' through the shared globals pintIWKeyCode (1 = OK, 0 = cancelled), pstrIWInputString and
' pbolIWReturnCode, which the caller reads after the form closes.
Imports TKFP

Public Class InputWin
    ''' <summary>
    ''' Result of registering this dialog with pclsHM on load; only a value of 1 makes FormClosing
    ''' undo the registration.
    ''' </summary>
    Private mlngHMWindowMode As Integer = 0

#Region " Form Event's "
    ''' <summary>
    ''' Blocks typing "/" in every listed mode by marking the key handled, so the character never
    ''' reaches the box, and shows a message worded for that mode. Other characters and other modes
    ''' pass through untouched.
    ''' </summary>
    Private Sub FolderName_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FolderName.KeyPress
        Select Case e.KeyChar
            Case "/"
                Select Case pintIWInputMode
                    Case 2004
                        MsgBox("名前に ""/"" を含めることはできません。", vbExclamation, pstrMyName)                   'フォルダ名に / を含めること
                        e.Handled = True
                    Case 2003
                        MsgBox("フォルダ名に ""/"" を含めることはできません。", vbExclamation, pstrMyName)                   'フォルダ名に / を含めること
                        e.Handled = True
                    Case 2001
                        MsgBox("フォルダ名に ""/"" を含めることはできません。", vbExclamation, pstrMyName)                   'フォルダ名に / を含めること
                        e.Handled = True
                    Case 2006
                        MsgBox("ファイル名に ""/"" を含めることはできません。", vbExclamation, pstrMyName)                   'フォルダ名に / を含めること
                        e.Handled = True
                    Case 2002
                        MsgBox("メールアドレスに ""/"" を使用することはできません。", vbExclamation, pstrMyName)                   'フォルダ名に / を含めること
                        e.Handled = True
                    Case 2005
                        MsgBox("フォルダ名に ""/"" を含めることはできません。", vbExclamation, pstrMyName)                   'フォルダ名に / を含めること
                        e.Handled = True
                    Case 2007
                        MsgBox("ファイル名に ""/"" を含めることはできません。", vbExclamation, pstrMyName)                   'フォルダ名に / を含めること
                        e.Handled = True
                    Case 2008
                        MsgBox("フォルダ名に ""/"" を含めることはできません。", vbExclamation, pstrMyName)                   'フォルダ名に / を含めること
                        e.Handled = True
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Clears the shared form reference so later code sees that no input dialog is open.
    ''' </summary>
    Private Sub InputWin_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        'Variable Clear
        pfrmInputWin = Nothing
    End Sub

    ''' <summary>
    ''' Undoes the dialog show mode set in Load, but only when Load's call returned 1.
    ''' </summary>
    Private Sub InputWin_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If mlngHMWindowMode = 1 Then
            Call pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle, False)
        End If
    End Sub

    ''' <summary>
    ''' Plain F1 opens the help topic for this dialog; with Alt, Ctrl or Shift held the key is left
    ''' for other handling.
    ''' </summary>
    Private Sub InputWin_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F1 And Not e.Alt And Not e.Control And Not e.Shift Then
            Call Help.ShowHelp(New Windows.Forms.Control, pstrHTMLHelpPath, HelpNavigator.Topic, "/html/HELPC_INPUTWIN.html")
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Load must run before the user sees the form, because the title, the prompt and the whole
    ''' layout come from the current mode and the current scale.
    ''' </summary>
    Private Sub frmInputWin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '****************************************************************************************************
        '*  処理概要    :フォームのロード処理 
        '*  備考        :
        '****************************************************************************************************
        Dim iclsControl As clsControl

        ' A design-time label 60 wide acts as a ruler: if display scaling changed its width, the
        ' ratio becomes the shared scale factor, e.g. width 90 gives SIZEPARAM 1.5 and a form 540
        ' wide below.
        If ScaleLabel.Width <> 60 Then
            pclsCONTROL.SIZEPARAM = ScaleLabel.Width / 60
        End If

        ' Follows the owner window's topmost state so the dialog is not hidden behind it.
        If pclsOF.IsTopMost(HM_HWnd) = True Then
            Me.TopMost = True
        End If
        ' Pre-set to -1 so the field never holds a stale 1 if the call does not return normally.
        mlngHMWindowMode = -1
        mlngHMWindowMode = pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle, True)

        Select Case pintIWInputMode
            Case 2001, 2003, 2008
                'Title Setting
                Me.Text = "新しいフォルダの作成"
                Label1.Text = "新しいフォルダ名を入力してください。"

            Case 2004
                'Title Setting
                Me.Text = "名前の変更"
                Label1.Text = "新しい名前を入力してください。"
                ' Rename mode takes the current name from the shared string, then clears it so a
                ' cancelled dialog does not hand the old name back as a result.
                Me.FolderName.Text = pstrIWInputString
                pstrIWInputString = ""

            Case 2005
                'Title Setting
                Me.Text = "フォルダ名の変更"
                Label1.Text = "新しいフォルダ名を入力してください。"
                ' Unlike 2004, the shared string keeps the old name here, because OK passes it to
                ' RenameFolder as the name being replaced.
                Me.FolderName.Text = pstrIWInputString

            Case 2007
                'Title Setting
                Me.Text = "ファイル名の変更"
                Label1.Text = "新しいファイル名を入力してください。"
                ' The old file name also stays in the shared string, where OK reads it to build
                ' the source path for RenameFile.
                Me.FolderName.Text = pstrIWInputString

            Case 2006
                'Title Setting
                Me.Text = "新しいファイルの作成"
                Label1.Text = "新しいファイル名を入力してください。"

            Case 2002
                'Title Setting
                Me.Text = "メールアドレスの入力"
                Label1.Text = "サーバーにログインする際に使用するメールアドレスを入力してください。"

        End Select

        ' The rest of Load stacks the controls from top to bottom: label, text box below it, then
        ' Help right-aligned with Cancel and OK placed leftward from it, each gap taken from the
        ' control class margins.
        iclsControl = pclsCONTROL
        'Form Size
        Me.Width = 360 * pclsCONTROL.SIZEPARAM

        'Button Size
        Me.OkKey.Width = iclsControl.BUTTONWIDTH
        ' Cancel and Help copy OK's size so the three buttons line up as one row.
        Me.OkKey.Height = iclsControl.BUTTONHEIGHT
        Me.CancelKey.Width = Me.OkKey.Width
        ' Height covers the whole window, so the title bar and two border thicknesses are added to
        ' the client bottom under the OK button.
        Me.CancelKey.Height = Me.OkKey.Height
        Me.HelpKey.Width = Me.OkKey.Width
        Me.HelpKey.Height = Me.OkKey.Height

        'Label1
        iclsControl.Move(Me.Label1, iclsControl.FORMMARGIN, iclsControl.FORMMARGIN, -1, -1)
        'FolderName
        iclsControl.Move(Me.FolderName, Me.Label1.Left, Me.Label1.Top + Me.Label1.Height + iclsControl.FORMMARGIN_H, Me.ClientRectangle.Width - iclsControl.FORMMARGIN_W, -1)
        'HelpKey
        iclsControl.Move(Me.HelpKey, Me.ClientRectangle.Width - (iclsControl.FORMMARGIN + Me.HelpKey.Width), Me.FolderName.Top + Me.FolderName.Height + iclsControl.FORMMARGIN_H, -1, -1)
        'CancelKey
        iclsControl.Move(Me.CancelKey, Me.HelpKey.Left - (Me.CancelKey.Width + iclsControl.FORMMARGIN_H), Me.HelpKey.Top, -1, -1)
        'OkKey
        iclsControl.Move(Me.OkKey, Me.CancelKey.Left - (Me.OkKey.Width + iclsControl.FORMMARGIN_H), Me.CancelKey.Top, -1, -1)

        'Form Height
        Me.Height = Me.OkKey.Top + Me.OkKey.Height + iclsControl.FORMMARGIN + pclsSYS.GetFormTitleHeight + pclsSYS.GetFormBorderSize(clsSystem.GFBSM.HEIGHT) * 2

        'InfoPanel
        iclsControl.Move(Me.InfoPanel, 0, 0, Me.ClientRectangle.Width, Me.ClientRectangle.Height)
        'InfoPanel
        Me.InfoPanel.TextAlign = ContentAlignment.MiddleCenter
        'InfoPanel
        Me.InfoPanel.Visible = False
        'Variable Clear
        iclsControl = Nothing
    End Sub

    ''' <summary>
    ''' Zero tells the caller the dialog was cancelled; the other shared results are left as they
    ''' are.
    ''' </summary>
    Private Sub CancelKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelKey.Click
        pintIWKeyCode = 0
        Me.Close()
    End Sub

    ''' <summary>
    ''' Selecting all lets a pre-filled name be replaced just by typing.
    ''' </summary>
    Private Sub FolderName_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FolderName.GotFocus
        Me.FolderName.SelectAll()
    End Sub

    ''' <summary>
    ''' The Help button opens a different topic from the one F1 opens.
    ''' </summary>
    Private Sub HelpKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpKey.Click
        'Help Call
        Call Help.ShowHelp(New Windows.Forms.Control, pstrHTMLHelpPath, HelpNavigator.Topic, "/html/HELPC_ELROZO.html")
    End Sub

    ''' <summary>
    ''' Each mode branch either leaves with Exit Sub, keeping the dialog open so the user can
    ''' correct the entry, or falls through to Close after setting the shared results.
    ''' </summary>
    Private Sub OkKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkKey.Click
        Dim istrMSG As String = ""
        Dim istrFolder As String = ""
        Dim istrElderFolder As String = ""

        Select Case pintIWInputMode
            Case 2004
                If Me.FolderName.Text = "" Then
                    MsgBox("新しい名前を入力してください。", vbCritical + MsgBoxStyle.OkOnly, pstrMyName)
                    Me.FolderName.Focus()
                    Exit Sub
                End If
                ' With no parent folder given there is nothing to check for clashes, so the name
                ' is accepted as typed.
                If pstrIWCFolder = "" Then GoTo PASS_CHECK
                Select Case pintIWCType
                    ' pintIWCType picks the clash check: 0 looks for a folder of that name, 1 for
                    ' a ".url" file.
                    Case 0
                        If pclsFS.CheckFolder(pstrIWCFolder & "\" & Me.FolderName.Text) = True Then
                            MsgBox("既に同名のフォルダが存在します。", MsgBoxStyle.Critical, pstrMyName)
                            Me.FolderName.Focus()
                            Exit Sub
                        End If
                    Case 1
                        ' The ".url" suffix is appended here, so the user types the name without
                        ' the extension.
                        If pclsFS.CheckFile(pstrIWCFolder & "\" & Me.FolderName.Text & ".url") = True Then
                            MsgBox("既に同名のファイルが存在します。", MsgBoxStyle.Critical, pstrMyName)
                            Me.FolderName.Focus()
                            Exit Sub
                        End If

                        'Exist Check OK? (Filename Invalid Check)
                        If pclsFS.TextFileWrite(pstrIWCFolder & "\" & Me.FolderName.Text & ".url", "TEST", False, clsFileSystem.FILEENCODETYPE.SHIFTJIS) = True Then
                            Call pclsFS.DeleteFile(pstrIWCFolder & "\" & Me.FolderName.Text & ".url", clsFileSystem.FILEDELETEMODE.NoMessage)
                        Else
                            ' Error 52 is set by hand so that ERROR_EXIT can pick the message
                            ' about invalid characters.
                            Err.Number = 52
                            GoTo ERROR_EXIT
                        End If
                End Select
PASS_CHECK:
                ' The result is the bare name, not a full path.
                pintIWKeyCode = 1
                pstrIWInputString = Me.FolderName.Text

            Case 2003
                'Input Check
                If Me.FolderName.Text = "" Then
                    MsgBox("フォルダ名を入力してください。", vbCritical + MsgBoxStyle.OkOnly, pstrMyName)
                    Me.FolderName.Focus()
                    Exit Sub
                End If

                ' Without a parent folder the existence check is skipped.
                If pstrIWCFolder = "" Then GoTo REENT_CREATENEWFOLDER

                'Check The Specified Folder
                If pclsFS.CheckFolder(pstrIWCFolder & "\" & Me.FolderName.Text) = True Then
                    MsgBox("既に同名のフォルダが存在します。", MsgBoxStyle.Critical, pstrMyName)
                    Me.FolderName.Focus()
                    Exit Sub
                End If

REENT_CREATENEWFOLDER:
                'Set ReturnCode
                pintIWKeyCode = 1
                'Set ReturnValue (FolderName)
                pstrIWInputString = Me.FolderName.Text

            Case 2001
                'Input Check
                If Me.FolderName.Text = "" Then
                    MsgBox("フォルダ名を入力してください。", vbCritical + MsgBoxStyle.OkOnly, pstrMyName)
                    Me.FolderName.Focus()
                    Exit Sub
                End If

                ' For server type 0 only, a name whose length differs from pclsSYS.LenB is taken
                ' to hold double-byte characters, and the user must confirm before going on.
                If pclsTKFP.ServerType = 0 Then
                    If Me.FolderName.Text.Length <> pclsSYS.LenB(Me.FolderName.Text) Then
                        istrMSG = "フォルダ名に２バイト文字が含まれていますがそのまま実行しますか？"
                        If MsgBoxResult.No = MsgBox(istrMSG, MsgBoxStyle.Question + MsgBoxStyle.YesNo, pstrMyName) Then
                            Me.FolderName.Focus()
                            Exit Sub
                        End If
                    End If
                End If

                'Set ReturnCode
                pintIWKeyCode = 1
                ' Adds "/" only when the parent lacks a trailing one: "/docs" and "new" give
                ' "/docs/new", and "/docs/" gives the same.
                If "/" = Mid(pstrIWCFolder, Len(pstrIWCFolder), 1) Then
                    'Set ReturnValue (FolderName)
                    istrFolder = pstrIWCFolder & Me.FolderName.Text
                Else
                    'Set ReturnValue (FolderName)
                    istrFolder = pstrIWCFolder & "/" & Me.FolderName.Text
                End If


                'Show Waiting Massage
                pbolIWReturnCode = True
                Me.InfoPanel.Text = "フォルダの作成処理中・・・"
                Me.InfoPanel.TextAlign = ContentAlignment.MiddleCenter
                Me.InfoPanel.Visible = True
                Me.ControlBox = False
                ' The overlay is painted before the call below, which runs on the UI thread and
                ' would otherwise leave a stale window; hiding the control box also removes the
                ' close button while it runs.
                Me.Refresh()

                If pclsTKFP.CreateFolder(istrFolder) = False Then
                    pbolIWReturnCode = False
                End If
                ' The full path is returned even when creation failed; the caller tells the two
                ' apart through pbolIWReturnCode.
                pstrIWInputString = istrFolder


            Case 2006

                'Input Check
                If Me.FolderName.Text = "" Then
                    MsgBox("ファイル名を入力してください。", vbCritical + MsgBoxStyle.OkOnly, pstrMyName)
                    Me.FolderName.Focus()
                    Exit Sub
                End If

                ' The same double-byte confirmation as in 2001, with the same folder-name wording.
                If pclsTKFP.ServerType = 0 Then
                    If Me.FolderName.Text.Length <> pclsSYS.LenB(Me.FolderName.Text) Then
                        istrMSG = "フォルダ名に２バイト文字が含まれていますがそのまま実行しますか？"
                        If MsgBoxResult.No = MsgBox(istrMSG, MsgBoxStyle.Question + MsgBoxStyle.YesNo, pstrMyName) Then
                            Me.FolderName.Focus()
                            Exit Sub
                        End If
                    End If
                End If

                'Set ReturnCode
                pintIWKeyCode = 1

            Case 2002
                'Input Check
                If Me.FolderName.Text = "" Then
                    MsgBox("メールアドレスを入力してください。", vbCritical + MsgBoxStyle.OkOnly, pstrMyName)
                    Me.FolderName.Focus()
                    Exit Sub
                End If

                'Set ReturnValue (FolderName)
                pstrIWInputString = Me.FolderName.Text

                'Set ReturnCode
                pintIWKeyCode = 1

            Case 2005
                'Input Check
                If Me.FolderName.Text = "" Then
                    MsgBox("フォルダ名を入力してください。", vbCritical + MsgBoxStyle.OkOnly, pstrMyName)
                    Me.FolderName.Focus()
                    Exit Sub
                End If

                If pclsTKFP.ServerType = 0 Then
                    If Me.FolderName.Text.Length <> pclsSYS.LenB(Me.FolderName.Text) Then
                        istrMSG = "フォルダ名に２バイト文字が含まれていますがそのまま実行しますか？"
                        If MsgBoxResult.No = MsgBox(istrMSG, MsgBoxStyle.Question + MsgBoxStyle.YesNo, pstrMyName) Then
                            Me.FolderName.Focus()
                            Exit Sub
                        End If
                    End If
                End If

                'Set ReturnCode
                pintIWKeyCode = 1
                ' istrFolder gets the same "/" joining as in 2001 and ends up as the returned
                ' path.
                If "/" = Mid(pstrIWCFolder, Len(pstrIWCFolder), 1) Then
                    'Set ReturnValue (FolderName)
                    istrFolder = pstrIWCFolder & Me.FolderName.Text
                    istrElderFolder = pstrIWCFolder & pstrIWInputString
                Else
                    'Set ReturnValue (FolderName)
                    istrFolder = pstrIWCFolder & "/" & Me.FolderName.Text
                    istrElderFolder = pstrIWCFolder & pstrIWInputString
                End If


                'Show Waiting Massage
                pbolIWReturnCode = True
                Me.InfoPanel.Text = "フォルダ名の変更処理中・・・"
                Me.InfoPanel.TextAlign = ContentAlignment.MiddleCenter
                Me.InfoPanel.Visible = True
                Me.ControlBox = False
                Me.Refresh()

                ' RenameFolder receives the parent, the old name kept from Load and the new name
                ' as separate parts.
                If pclsTKFP.RenameFolder(pstrIWCFolder, pstrIWInputString, Me.FolderName.Text) = False Then
                    pbolIWReturnCode = False
                End If
                pstrIWInputString = istrFolder


            Case 2007

                'Input Check
                If Me.FolderName.Text = "" Then
                    MsgBox("ファイル名を入力してください。", vbCritical + MsgBoxStyle.OkOnly, pstrMyName)
                    Me.FolderName.Focus()
                    Exit Sub
                End If

                If pclsTKFP.ServerType = 0 Then
                    If Me.FolderName.Text.Length <> pclsSYS.LenB(Me.FolderName.Text) Then
                        istrMSG = "ファイル名に２バイト文字が含まれていますがそのまま実行しますか？"
                        If MsgBoxResult.No = MsgBox(istrMSG, MsgBoxStyle.Question + MsgBoxStyle.YesNo, pstrMyName) Then
                            Me.FolderName.Focus()
                            Exit Sub
                        End If
                    End If
                End If

                'Set ReturnCode
                pintIWKeyCode = 1
                ' Both old and new full paths are built from the same parent, with "/" inserted
                ' only when the parent lacks a trailing slash.
                If "/" = Mid(pstrIWCFolder, Len(pstrIWCFolder), 1) Then
                    'Set ReturnValue (FolderName)
                    istrFolder = pstrIWCFolder & Me.FolderName.Text
                    istrElderFolder = pstrIWCFolder & pstrIWInputString
                Else
                    'Set ReturnValue (FolderName)
                    istrFolder = pstrIWCFolder & "/" & Me.FolderName.Text
                    istrElderFolder = pstrIWCFolder & "/" & pstrIWInputString
                End If


                'Show The Waiting Massage
                pbolIWReturnCode = True
                Me.InfoPanel.Text = "ファイル名の変更処理中・・・"
                Me.InfoPanel.TextAlign = ContentAlignment.MiddleCenter
                Me.InfoPanel.Visible = True
                Me.ControlBox = False
                Me.Refresh()

                ' RenameFile receives full paths, unlike RenameFolder above.
                If pclsTKFP.RenameFile(istrElderFolder, istrFolder) = False Then
                    pbolIWReturnCode = False
                End If
                ' The returned string becomes the new full path, replacing the old file name that
                ' Load left there.
                pstrIWInputString = istrFolder


            Case 2008

                'Input Check
                If Me.FolderName.Text = "" Then
                    MsgBox("フォルダ名を入力してください。", vbCritical + MsgBoxStyle.OkOnly, pstrMyName)
                    Me.FolderName.Focus()
                    Exit Sub
                End If
                'Set ReturnCode
                pintIWKeyCode = 1
                ' A local path, joined with "\" instead of "/": "C:\data" and "new" give
                ' "C:\data\new".
                If "\" = Mid(pstrIWCFolder, Len(pstrIWCFolder), 1) Then
                    'Set ReturnValue (FolderName)
                    istrFolder = pstrIWCFolder & Me.FolderName.Text
                Else
                    'Set ReturnValue (FolderName)
                    istrFolder = pstrIWCFolder & "\" & Me.FolderName.Text
                End If
                'Set Return Value
                pbolIWReturnCode = True
                ' The results are set before the existence check, so if the folder exists and the
                ' dialog stays open, these globals already hold the new path and success.
                pstrIWInputString = istrFolder
                'Check Exist
                If pclsFS.CheckFolder(istrFolder) = True Then
                    istrMSG = "指定のフォルダは既に存在します。"
                    MsgBox(istrMSG, vbCritical + MsgBoxStyle.OkOnly, pstrMyName)
                    Me.FolderName.Focus()
                    Exit Sub
                End If

                'Create New Folder
                If pclsFS.CreateFolder(istrFolder) = False Then
                    pbolIWReturnCode = False
                End If

        End Select

        Me.Close()

        Exit Sub

' Reached only by the GoTo in mode 2004 after a failed write probe.
ERROR_EXIT:
        ' For error 52 in mode 2004 the message is shown and the routine ends without Close, so
        ' the user can edit the name.
        Select Case Err.Number
            Case 52
                Select Case pintIWInputMode
                    Case 2004
                        istrMSG = "お気に入りの名前及びフォルダ名には次の文字は使用できません。" & vbNewLine
                        istrMSG = istrMSG & "\ / : , ; * ? "" < > |"
                        MsgBox(istrMSG, vbCritical + MsgBoxStyle.OkOnly, pstrMyName)
                End Select
            Case Else
                Resume Next
        End Select
    End Sub

#End Region
End Class
