' Shows a small progress window that saves the resource at a link URL to a local file. Load lays
' out the controls, restores the saved window position and starts Timer1, whose single tick does
' the rest: it derives a default file name from the URL, settles the target path through the save
' dialog and an overwrite prompt, starts the download and closes the form. Cancelling writes "END"
' under the registry value named by pstrSLWExeKey, the same name given to GetHTTPFile, and then
' ends the process. Closing always saves the window position, and ends the application when
' pbolSLWSaveLinkFlg is set.
Imports System.ComponentModel

Public Class SaveLinkWin

    Private Sub SaveLinkWin_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Call InfoErrorLog("CALL HNS:SLW:FormCloseing(CHECK1)")

        ' Saving the position may fail without blocking the close.
        On Error Resume Next

        Call pclsCONTROL.SaveFormRect("Software\Evdeza\DalreLio\WinSize", Me, clsControl.SFRMODE.LTPOINT)
        Me.TopMost = False

        ' With the flag set, the whole application ends once this form closes.
        If pbolSLWSaveLinkFlg Then
            End
        End If

    End Sub

    Private Sub SaveLinkWin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Call InfoErrorLog("CALL HNS:SLW:Load(CHECK1)")

        ' On any failing layout step, the handler clears the error and resumes at the next
        ' statement, so the rest of the form still gets laid out.
        On Error GoTo ERROR_EXIT

        Timer2.Interval = 100
        Timer2.Enabled = True

        Me.Text = "リンク先を名前を付けて保存"

        Call InfoErrorLog("HNS:SLW:Load(CHECK2)")

        With pclsCONTROL

            Me.Width = 400
            CancelKey.Width = .BUTTONWIDTH
            CancelKey.Height = .BUTTONHEIGHT
            URLInfo.BorderStyle = BorderStyle.None
            FileInfo.BorderStyle = BorderStyle.None
            SizeInfo.BorderStyle = BorderStyle.None

            '左上の情報ラベルを移動
            Call .Move(Label1, .FORMMARGIN, _
            CInt(((URLInfo.Height - Label1.Height) / 2) + .FORMMARGIN))

            'URLトラベルを移動
            Call .Move(URLInfo, _
            (Label1.Left + Label2.Width + .FORMMARGIN_H), _
            .FORMMARGIN, (Me.ClientRectangle.Width - (.FORMMARGIN_W + .FORMMARGIN_H + Label2.Width)))

            'FILEラベルを移動
            Call .Move(Label2, Label1.Left, _
            CInt((FileInfo.Height - Label2.Height) / 2 + (URLInfo.Top + URLInfo.Height + .FORMMARGIN_H)))

            'FIOLEトラベルを移動
            Call .Move(FileInfo, URLInfo.Left, _
            URLInfo.Top + URLInfo.Height + .FORMMARGIN_H, URLInfo.Width)

            'サイズラベルを移動
            Call .Move(SizeInfo, Label2.Left, _
            CInt((PB.Height - SizeInfo.Height) / 2 + (FileInfo.Top + FileInfo.Height + .FORMMARGIN_H)), Label2.Width)

            'プログレスバーを移動
            Call .Move(PB, FileInfo.Left, _
            FileInfo.Top + FileInfo.Height + .FORMMARGIN_H, FileInfo.Width)

            '状態表示テキストボックスを移動
            Call .Move(TextPB, PB.Left, PB.Top, PB.Width)

            '区切り線を移動
            Call .Move(Label3, .FORMMARGIN, _
            PB.Top + PB.Height + .FORMMARGIN_H, Me.ClientRectangle.Width - .FORMMARGIN_W, 2)

            '中止ボタンを移動
            Call .Move(CancelKey, (Me.ClientRectangle.Width - CancelKey.Width) / 2, _
            Label3.Top + Label3.Height + .FORMMARGIN_H)

            ' The form's outer height is the button's bottom edge plus a margin, the title bar and
            ' both horizontal borders, so the client area ends just below the Cancel button.
            Me.Height = CancelKey.Top + CancelKey.Height + .FORMMARGIN + pclsSYS.GetFormTitleHeight + pclsSYS.GetFormBorderSize(clsSystem.GFBSM.HEIGHT) * 2

            ' The position is restored only after the size is fixed.
            Call pclsCONTROL.SetFormRect("Software\Evdeza\DalreLio\WinSize", Me, clsControl.SFRMODE.LTPOINT)

        End With

        Call InfoErrorLog("HNS:SLW:Load(CHECK3)")

        Timer1.Interval = 10
        ' The real work runs in Timer1's first tick, after Load has returned.
        Timer1.Enabled = True

        Call InfoErrorLog("HNS:SLW:Load(CHECK4)")

        Exit Sub

ERROR_EXIT:

        Err.Clear()
        Resume Next

    End Sub

    Private Sub CancelKey_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelKey.Click

        On Error GoTo ERROR_EXIT

        ' pstrSLWExeKey is the same value name passed to GetHTTPFile, so the "END" written here is
        ' visible to that call.
        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\DalreLio\Temp"
            .SetValue(pstrSLWExeKey, "END")
        End With

        If pstrFileName <> "" Then

            On Error Resume Next

            ' Only when CheckFile reports False are all files opened through FileOpen closed and
            ' the target deleted without a message.
            If pclsFS.CheckFile(pstrSLWFileName) = False Then
                FileClose()
                Call pclsFS.DeleteFile(pstrSLWFileName, clsFileSystem.FILEDELETEMODE.NoMessage)
            End If

        End If

        ' Close raises FormClosing, which saves the window position before End stops the process.
        Me.Close()
        End

        Exit Sub

ERROR_EXIT:

        Err.Clear()
        Resume Next

    End Sub

    Private Sub SaveLinkWin_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Dim strFILE As String = ""
        Dim strSLWFILE As String = ""
        Dim strUNTITLE As String = ""
        Dim strSAVEDIR As String = ""
        Dim strSAVEFILE As String = ""
        Dim strMSG As String = ""
        Dim intCNT As Integer = 0
        Dim intCNT2 As Integer = 0
        Dim strFNAME As String = ""


        Call InfoErrorLog("CALL HNS:SLW:Timer1_Tick(CHECK1)")

        On Error GoTo ERROR_EXIT

        ' The timer is switched off at once, so this handler runs only on its first tick.
        Timer1.Enabled = False

        'ファイル、ディレクトリ情報を解析

        With CrackURL(pstrSLWURL)

            'ファイル、ディレクトリ情報を解析
            strSLWFILE = .PathAndQuery

            Call InfoErrorLog("HNS:SLW:Timer1_Tick(CHECK2)")

            'ファイル名を設定
            strUNTITLE = "Untitled"

            ' The default name is the text after the last "/" in PathAndQuery. For
            ' "/dir/file.zip", InStrRev gives 5 and Mid from 6 gives "file.zip". For "/dir/", the
            ' length 5 equals the slash position, so the name is "Untitled". A query string stays
            ' in the name, so "/a/b.cgi?x=1" gives "b.cgi?x=1".
            If strSLWFILE = "/" Or strSLWFILE = "" Then
                'ディレクトリが「/」か「No Name」の場合..
                strUNTITLE = "Untitled"
            Else
                'ディレクトリが「/」か「No Name」でない場合..

                'フォルダの区切りの位置を検索
                intCNT = InStrRev(strSLWFILE, "/")

                'ディレクトリの長さと「/」の位置が一致するか？
                If Len(strSLWFILE) = intCNT Or intCNT = 0 Then
                    'ディレクトリの長さと「/」の位置が一致する場合..
                    strUNTITLE = "Untitled"
                Else
                    'ディレクトリの長さと「/」の位置が一致していない場合..
                    strUNTITLE = Mid(strSLWFILE, (intCNT + 1))                          'ディレクトリ名を取得
                End If

            End If

            Call InfoErrorLog("HNS:SLW:Timer1_Tick(CHECK3)")

            'URL/ファイル名状況をテキストボックスに表示
            URLInfo.Text = .Host & " - " & strUNTITLE
            ToolTip.SetToolTip(URLInfo, URLInfo.Text)

            'フォーム上でも閲覧状況を表示
            Me.Text = Me.Text & " ( " & URLInfo.Text & " )"

            PB.Value = 0

            Call InfoErrorLog("HNS:SLW:Timer1_Tick(CHECK4)")

            '保存先を決定
            Do

                ' With no preset path, the dialog is shown. A path picked there leaves the loop at
                ' once, so the existence prompt below is reached only for a preset path or on a
                ' later pass.
                If pstrSLWFileName = "" Then

                    Call InfoErrorLog("HNS:SLW:Timer1_Tick(CHECK5)")

                    'ダイアログの初期設定
                    With SFD

                        '保存先情報を取得
                        If strSAVEDIR = "" Then
                            ' The registry is read only when strSAVEDIR is empty. After a refused
                            ' overwrite, strSAVEDIR already holds the folder of the refused path.
                            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                            pclsREG.SubKey = "Software\Evdeza\DalreLio\Config"
                            pclsREG.GetValue("SaveDir", "", strSAVEDIR)
                        End If

                        .AddExtension = False
                        .FileName = strUNTITLE                                          'ダイアログに表示中のURLのファイル名を渡す

                        If strSAVEDIR = "" Then
                            .InitialDirectory = My.Application.Info.DirectoryPath
                        Else
                            .InitialDirectory = strSAVEDIR          'ダイアログに前回使用したディレクトリを渡す
                        End If

                        .RestoreDirectory = True
                        .Title = "リンク先を名前を付けて保存"

                        Select Case .ShowDialog(Me)

                            Case DialogResult.OK
                                strSAVEFILE = .FileName
                                strFILE = pclsFS.GetFileInfo(strSAVEFILE, clsFileSystem.GFIII.Name)

                            Case DialogResult.Cancel
                                ' Cancelling the dialog goes through the Cancel button's handler,
                                ' which ends the process.
                                Call CancelKey_Click(Me, Nothing)

                        End Select

                    End With

                    ' The name returned by GetFileInfo is cut at its first null character, if it
                    ' has one.
                    intCNT2 = InStr(1, strFILE, Chr(0))

                    If intCNT2 <> 0 Then
                        strFNAME = Mid(strFILE, 1, intCNT2 - 1)
                    Else
                        strFNAME = strFILE
                    End If

                    ' The folder is the text before the first case-insensitive match of the name.
                    ' For "C:\d\f.txt" and "f.txt", InStr gives 6, so "C:\d\" is stored as
                    ' SaveDir, keeping its trailing separator.
                    intCNT = InStr(1, strSAVEFILE, strFNAME, CompareMethod.Text)

                    'IEのダウンロード時の保存先ディレクトリを記憶
                    With pclsREG
                        .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                        .SubKey = "Software\Evdeza\DalreLio\Config"
                        .SetValue("SaveDir", Mid(strSAVEFILE, 1, intCNT - 1))
                    End With

                    pstrFileName = strSAVEFILE
                    ' The form becomes topmost only when the main window HM_HWnd is topmost.
                    If pclsOF.IsTopMost(HM_HWnd) Then Me.TopMost = True
                    pstrSLWFileName = strSAVEFILE

                    Exit Do

                End If

                Call InfoErrorLog("HNS:SLW:Timer1_Tick(CHECK6)")

                '保存するファイル名が存在してるかチェック
                If pclsFS.CheckFile(pstrSLWFileName) Then

                    strMSG = pstrSLWFileName & " は既に存在します。" & vbCrLf
                    strMSG = strMSG & "上書きしますか？"

                    '上書き時の確認
                    If vbNo = MsgBox(strMSG, vbYesNo + vbQuestion + vbDefaultButton2, pstrMyName) Then
                        ' When the user refuses to overwrite, the path is split at its last
                        ' separator into folder and name. Clearing pstrSLWFileName sends the next
                        ' pass back to the dialog, with those two values as its starting point.
                        intCNT = InStrRev(pstrSLWFileName, IO.Path.DirectorySeparatorChar)
                        If intCNT <> 0 Then
                            strSAVEDIR = Mid$(pstrSLWFileName, 1, intCNT - 1)       'ダイアログに前回使用したディレクトリを渡す
                            strUNTITLE = Mid$(pstrSLWFileName, intCNT + 1)
                        End If

                        pstrSLWFileName = ""

                    Else
                        Exit Do
                    End If

                Else
                    Exit Do
                End If

            Loop Until False

            Call InfoErrorLog("HNS:SLW:Timer1_Tick(CHECK7)")

            'フォルダ、ファイル名をテキストボックスに表示
            FileInfo.Text = pstrSLWFileName
            ToolTip.SetToolTip(FileInfo, FileInfo.Text)

            ' The URL, referrer, target path, agent, registry value name and save-link flag all
            ' come from shared fields set before this form runs.
            Call pclsINET.GetHTTPFile(pstrSLWURL, pstrSLWRefURL, pstrSLWFileName, pstrSLWAgent, pstrSLWExeKey, pbolSLWSaveLinkFlg, False)

            ' DoEvents handles any pending window messages before the form closes itself.
            Application.DoEvents()

            Call InfoErrorLog("HNS:SLW:Timer1_Tick(CHECK8)")

        End With

        Me.Close()

        Exit Sub

ERROR_EXIT:

        Err.Clear()
        Resume Next

    End Sub

    Private Sub SFD_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SFD.FileOk

        Dim strMSG As String = ""

        ' If the chosen file's folder cannot be written, the user is told, and setting e.Cancel
        ' keeps the dialog open so another location can be picked.
        If pclsFS.CheckFileIO(pclsFS.GetFileInfo(SFD.FileName, clsFileSystem.GFIII.FolderName)) = False Then
            strMSG = strMSG & "指定されたフォルダは、現在ログインしているユーザ権限"
            strMSG = strMSG & "ではファイルを保存することができません。"
            MsgBox(strMSG, MsgBoxStyle.Critical, pstrMyName)
            e.Cancel = True
        End If

    End Sub

End Class
