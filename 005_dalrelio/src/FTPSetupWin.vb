' Shows the servers registered under the current user's FTP registry key and lets the user open a
' host's properties, add or delete a host, connect to one, and back up or restore the whole list
' as an INI file. Load sizes and places the controls by a scale factor, then fills the list from
' the registry (client mode) or copies it from pfrmDialogWin.SList. When OpenMode is 2, only hosts
' whose ServerType is 2 are listed. Backup and restore both go through MakeFTPList, and restore
' first checks the file with CheckFLINIFile. Every method shares the global pclsREG object, so
' HKEY and SubKey are set again before each group of reads or writes.
Imports dalrelio.basSWCode 'UPD 2020/08/08

Public Class FTPSetupWin

    ''' <summary>
    ''' Load reads this, so the caller sets it before the form is shown. 0 shows and enables the
    ''' Connect button. Any other value hides it in the layout and keeps it disabled. 2 also limits
    ''' the list to ServerType 2 hosts, makes a double-click open properties, and makes closing ask
    ''' for confirmation when no such host exists.
    ''' </summary>
    Public OpenMode As Integer = 0  'MOD 2016/11/14 今は複数必要OK 'UPD 2019/04/03

    ''' <summary>
    ''' Holds the value returned by pclsHM.SetDialogShowMode in Load. Closing undoes that mode only
    ''' when the value is 1.
    ''' </summary>
    Private mintHMWindowMode As Integer = 0

    ''' <summary>
    ''' Used as the default extension in both the save and the open file dialogs.
    ''' </summary>
    Private Const INIFILEEXT As String = "heflini"
    ''' <summary>
    ''' Written as "Ver" into the header section on backup, and passed to CheckFLINIFile on restore.
    ''' </summary>
    Private Const INIFILEVER As String = "1.0"
    ''' <summary>
    ''' Name of the header section that holds Date and Ver. Restore skips this section when copying
    ''' hosts, and CheckFLINIFile reads Date from it.
    ''' </summary>
    Private Const SAVEFILEHEADER As String = "DALRELIO_FTPLIST_SAVEFORMAT"

    '***************************************************************
    '*機  能 : 終了処理をする。                                   *
    '*-------------------------------------------------------------*
    '*曜  日 : 05/10/8                                            *
    '***************************************************************
    Private Sub FTPSetupWin_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        ' Stores the checkbox state as an integer, and Load reads the same value back, so the
        ' option survives between openings.
        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\DalreLio\Config"
            .SetValue("ConnectTestOpt", CInt(Me.ConnectTestOpt.CheckState))
        End With

        ' The selected name is what Load reselects outside OpenMode 2. With no selection the value
        ' is removed, so no stale name is restored next time.
        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\DalreLio\FTPC"
            If Me.FTPList.SelectedIndex = -1 Then
                .DeleteKey("SelectItem")
            Else
                .SetValue("SelectItem", Me.FTPList.Items(Me.FTPList.SelectedIndex))
            End If
        End With

        Dim strKey() As String
        Dim i As Integer = 0
        Dim strMsg As String

        strMsg = ""

        'ServerTypeが2(OneDrive Server)のホストの存在有無をチェックする
        Dim bolServerTypeExists As Boolean = False

        ' Scans every host subkey and stops at the first one whose ServerType is 2. The result
        ' decides whether SkyDriveHostFlg is set to 1 or removed under Config.
        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\DalreLio\FTP"
            strKey = .GetKeyNames
            If Not strKey Is Nothing Then
                Dim lngServer As Integer = 0
                For i = 0 To strKey.Length - 1
                    ' The inner With uses the same pclsREG object, so this assignment changes the
                    ' outer SubKey too. That is why Config is assigned again after the loop,
                    ' before the flag is written.
                    .SubKey = "Software\Evdeza\DalreLio\FTP\" & strKey(i)
                    lngServer = 0
                    With pclsREG
                        .GetValue("ServerType", 0, lngServer)
                        If lngServer = 2 Then
                            bolServerTypeExists = True
                            Exit For
                        End If
                    End With
                Next i
                If bolServerTypeExists Then
                    .SubKey = "Software\Evdeza\DalreLio\Config"
                    .SetValue("SkyDriveHostFlg", 1)
                Else
                    .SubKey = "Software\Evdeza\DalreLio\Config"
                    .DeleteKey("SkyDriveHostFlg")
                    ' With hosts present but none of type 2, only OpenMode 2 asks before closing.
                    ' Answering No sets e.Cancel, which keeps the form open and skips the cleanup
                    ' below.
                    If Me.OpenMode = 2 Then
                        strMsg = "OneDriveアクセス用のホストが登録されていませんが、ダイアログを閉じてよろしいですか?"
                        If MsgBoxResult.No = MsgBox(strMsg, _
                                    MsgBoxStyle.Question Or MsgBoxStyle.YesNo, _
                                    pstrMyName) Then
                            e.Cancel = True
                        End If
                    End If
                End If
            Else
                ' GetKeyNames returned Nothing, so there is no host at all. The flag is removed
                ' and confirmation is asked whatever OpenMode is.
                .SubKey = "Software\Evdeza\DalreLio\Config"
                .DeleteKey("SkyDriveHostFlg")
                strMsg = "OneDriveアクセス用のホストが登録されていませんが、ダイアログを閉じてよろしいですか?"
                If MsgBoxResult.No = MsgBox(strMsg, _
                                MsgBoxStyle.Question Or MsgBoxStyle.YesNo, _
                                pstrMyName) Then
                    e.Cancel = True
                End If
            End If
        End With

        ' Cleanup runs only when closing goes ahead. It clears the top-window handle that Load
        ' stored, and it reverts the dialog mode only when Load got 1 back.
        If Not e.Cancel Then
            pintTopWindowHwnd = 0
            If Me.mintHMWindowMode = 1 Then
                pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle, False)
            End If
        End If

    End Sub

    '***************************************************************
    '*機  能 : フォーム上の初期化を行う                           *
    '*-------------------------------------------------------------*
    '*曜  日 : 05/10/8                                            *
    '***************************************************************
    Private Sub FTPSetupWin_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim lngCount As Integer = 0
        Dim i As Integer = 0
        Dim strBuf As String = ""
        Dim lngLen As Integer = 0

        '25% UP Scale対応
        If Me.ScaleLabel.Width <> 60 Then
            pclsCONTROL.SIZEPARAM = Me.ScaleLabel.Width / 60  'MOD 2020/09/02 #447
        End If

        If pclsOF.IsTopMost(HM_HWnd) Then
            Me.TopMost = True
        End If

        Me.mintHMWindowMode = -1
        Me.mintHMWindowMode = pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle, True)
        ' Recorded as the current top window. FormClosing sets it back to 0.
        pintTopWindowHwnd = Me.Handle

        With pclsCONTROL

            Me.Height = CType((340 * pclsCONTROL.SIZEPARAM), Integer)  'MOD 2020/09/02 #447
            Me.Width = CType((300 * pclsCONTROL.SIZEPARAM), Integer)

            ' Label2 serves as a measuring label: it takes each of the two longest button captions
            ' in turn, which relies on it resizing to its text. The button width is the wider
            ' caption plus FORMMARGIN, but never less than BUTTONWIDTH. For example, captions 70
            ' and 90, margin 10 and BUTTONWIDTH 80 give 90 + 10 = 100.
            lngLen = 0
            Me.Label2.Text = Me.BackupKey.Text
            lngCount = Me.Label2.Width
            Me.Label2.Text = Me.RecoveryKey.Text
            If lngCount > Me.Label2.Width Or lngCount = Me.Label2.Width Then
                If (lngCount + .FORMMARGIN) > .BUTTONWIDTH Then
                    lngLen = lngCount + .FORMMARGIN
                Else
                    lngLen = .BUTTONWIDTH
                End If
            Else
                If (Me.Label2.Width + .FORMMARGIN) > .BUTTONWIDTH Then
                    lngLen = Me.Label2.Width + .FORMMARGIN
                Else
                    lngLen = .BUTTONWIDTH
                End If
            End If
            ' All eight buttons get the same height and the width computed above, so the button
            ' column lines up.
            Me.CloseKey.Height = .BUTTONHEIGHT
            Me.NewKey.Height = .BUTTONHEIGHT
            Me.DeleteKey.Height = .BUTTONHEIGHT
            Me.ProKey.Height = .BUTTONHEIGHT
            Me.HelpKey.Height = .BUTTONHEIGHT
            Me.ConnectKey.Height = .BUTTONHEIGHT
            Me.BackupKey.Height = .BUTTONHEIGHT
            Me.RecoveryKey.Height = .BUTTONHEIGHT
            Me.CloseKey.Width = lngLen
            Me.NewKey.Width = lngLen
            Me.DeleteKey.Width = lngLen
            Me.ProKey.Width = lngLen
            Me.HelpKey.Width = lngLen
            Me.ConnectKey.Width = lngLen
            Me.BackupKey.Width = lngLen
            Me.RecoveryKey.Width = lngLen

            ' Each control is placed relative to one placed before it, so these calls must stay in
            ' this order. The list takes the client area minus the button column on the right and
            ' the checkbox row below it.
            .Move(Me.Label1, .FORMMARGIN, .FORMMARGIN, -1, -1)
            .Move(Me.FTPList, Me.Label1.Left, Me.Label1.Top + Me.Label1.Height + .FORMMARGIN_H, Me.ClientRectangle.Width - (Me.CloseKey.Width + .FORMMARGIN_H * 5), Me.ClientRectangle.Height - (Me.Label1.Top + Me.Label1.Height + Me.ConnectTestOpt.Height + .FORMMARGIN_W))
            .Move(Me.ConnectTestOpt, Me.FTPList.Left, Me.FTPList.Top + Me.FTPList.Height + .FORMMARGIN_H, -1, -1)
            .Move(Me.CloseKey, Me.FTPList.Left + Me.FTPList.Width + .FORMMARGIN_H, Me.FTPList.Top, -1, -1)
            .Move(Me.ProKey, Me.CloseKey.Left, Me.CloseKey.Top + Me.CloseKey.Height + .FORMMARGIN_H, -1, -1)
            .Move(Me.NewKey, Me.ProKey.Left, Me.ProKey.Top + Me.ProKey.Height + .FORMMARGIN_H, -1, -1)
            .Move(Me.DeleteKey, Me.NewKey.Left, Me.NewKey.Top + Me.NewKey.Height + .FORMMARGIN_H, -1, -1)
            ' Only OpenMode 0 keeps Connect in the column. Otherwise it is hidden and Backup moves
            ' up into its slot below Delete.
            If OpenMode = 0 Then
                .Move(Me.ConnectKey, Me.DeleteKey.Left, Me.DeleteKey.Top + Me.DeleteKey.Height + .FORMMARGIN_H, -1, -1)
                .Move(Me.BackupKey, Me.ConnectKey.Left, Me.ConnectKey.Top + Me.ConnectKey.Height + .FORMMARGIN_H, -1, -1)
                .Move(Me.RecoveryKey, Me.BackupKey.Left, Me.BackupKey.Top + Me.BackupKey.Height + .FORMMARGIN_H, -1, -1)
            Else
                Me.ConnectKey.Visible = False
                .Move(Me.BackupKey, Me.DeleteKey.Left, Me.DeleteKey.Top + Me.DeleteKey.Height + .FORMMARGIN_H, -1, -1)
                .Move(Me.RecoveryKey, Me.BackupKey.Left, Me.BackupKey.Top + Me.BackupKey.Height + .FORMMARGIN_H, -1, -1)
            End If
            ' HelpKey's bottom edge is aligned with the bottom of the list.
            .Move(Me.HelpKey, Me.ConnectKey.Left, Me.FTPList.Top + Me.FTPList.Height - Me.HelpKey.Height, -1, -1)

        End With

        Me.Text = "サーバーの設定"

        ' Client mode builds the list from the registry. Otherwise the entries and the selection
        ' are copied from pfrmDialogWin.SList.
        If pbolFTPClientMode = True Then
            Dim strFTPKeys() As String = Nothing
            Dim strSelect As String = ""
            ' Only ServerType 2 hosts are listed. The preselection comes from the list in
            ' SDShareLinkDlgWin, if that form is open.
            If Me.OpenMode = 2 Then  'MOD 2018/08/15
                '2016/11/25
                With pclsREG
                    .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                    .SubKey = "Software\Evdeza\DalreLio\FTP"
                    strFTPKeys = .GetKeyNames
                    If GetFormObject(0, "SDShareLinkDlgWin") IsNot Nothing Then
                        If Not pfrmSDShareLinkWin.SList.SelectedIndex = -1 Then
                            strSelect = pfrmSDShareLinkWin.SList.SelectedItem
                        End If
                    End If
                    Dim lngServerType As Integer = 0
                    ' The list is filtered here, so list positions differ from array positions.
                    ' The match is therefore selected as the last item added (Count - 1).
                    For i = 0 To (strFTPKeys.Length - 1)
                        ' An empty name ends the scan. Any names after it are not listed.
                        If strFTPKeys(i) = "" Then
                            Exit For
                        End If
                        lngServerType = 0
                        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                        pclsREG.SubKey = "Software\Evdeza\DalreLio\FTP\" & strFTPKeys(i)
                        .GetValue("ServerType", 0, lngServerType)
                        If lngServerType = 2 Then
                            Me.FTPList.Items.Add(strFTPKeys(i))
                            If strFTPKeys(i) = strSelect Then
                                Me.FTPList.SelectedIndex = Me.FTPList.Items.Count - 1
                            End If
                        End If
                    Next
                End With
            Else
                ' Every key is listed, and the name saved by FormClosing under FTPC\SelectItem is
                ' reselected. The value is read through an Object variable and then copied back to
                ' the string.
                Dim v As Object
                With pclsREG
                    .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                    .SubKey = "Software\Evdeza\DalreLio\FTP"
                    strFTPKeys = .GetKeyNames
                    .SubKey = "Software\Evdeza\DalreLio\FTPC"
                    v = strSelect
                    .GetValue("SelectItem", "", v)
                    strSelect = v

                    For i = 0 To (strFTPKeys.Length - 1)
                        If strFTPKeys(i) = "" Then
                            Exit For
                        End If
                        Me.FTPList.Items.Add(strFTPKeys(i))
                        If strFTPKeys(i) = strSelect Then
                            ' Every name before the first empty one is added, so the array index i
                            ' equals the list index here.
                            Me.FTPList.SelectedIndex = i
                        End If
                    Next
                End With
            End If
            '■■■ ボタンのイネイブル／ディスエーブル処理 ■■■

            'Ｆならば
            If Me.FTPList.Items.Count = 0 Then
                Me.DeleteKey.Enabled = False
                Me.ProKey.Enabled = False
                Me.ConnectKey.Enabled = False
                Me.BackupKey.Enabled = False
                'Ｆでなければ
            Else
                '未選択ならば
                If Me.FTPList.SelectedIndex = -1 Then

                    'ListBoxの最初を選択
                    Me.FTPList.SelectedIndex = 0

                End If
                'Ｆでなければ
                Me.DeleteKey.Enabled = True
                Me.ProKey.Enabled = True
                Me.ConnectKey.Enabled = True
                Me.BackupKey.Enabled = True
            End If

            ' Pressing Enter in the dialog triggers the Connect button.
            Me.AcceptButton = Me.ConnectKey
        Else

            For i = 0 To (pfrmDialogWin.SList.Items.Count - 1)
                Me.FTPList.Items.Add(pfrmDialogWin.SList.Items.Item(i))
            Next

            'Ｆならば
            If Me.FTPList.Items.Count = 0 Then
                Me.DeleteKey.Enabled = False
                Me.ProKey.Enabled = False
                Me.ConnectKey.Enabled = False
                Me.BackupKey.Enabled = False
                'Ｆでなければ
            Else
                ' The source list may have no selection (-1). Then the host buttons stay disabled,
                ' while Backup is still enabled because the list has entries.
                Me.FTPList.SelectedIndex = pfrmDialogWin.SList.SelectedIndex

                '未選択ならば
                If Me.FTPList.SelectedIndex = -1 Then
                    Me.DeleteKey.Enabled = False
                    Me.ProKey.Enabled = False
                    Me.ConnectKey.Enabled = False
                    'Ｆでなければ
                Else
                    Me.DeleteKey.Enabled = True
                    Me.ProKey.Enabled = True
                    Me.ConnectKey.Enabled = True
                End If
                Me.BackupKey.Enabled = True

            End If

        End If

        '接続モードなのに接続不可能な場合 'ADD 2016/11/14 複数必要OK
        If OpenMode <> 0 Then
            Me.ConnectKey.Enabled = False
        End If

        'ダイアログの項目を設定する
        lngCount = 0
        ' Restores the checkbox state saved by FormClosing. It defaults to Unchecked when nothing
        ' has been saved.
        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\DalreLio\Config"
            .GetValue("ConnectTestOpt", CheckState.Unchecked, lngCount)
            Me.ConnectTestOpt.CheckState = lngCount
        End With

        strBuf = ""
        ' These popup texts are shown by Control_HelpRequested through pclsCONTROL.ShowPopupHelp.
        With Me.HelpCtl
            strBuf = pstrMyName & "に登録されているサーバーが一覧表示されます。"
            .SetHelpString(Me.FTPList, strBuf)

            strBuf = "サーバーの設定ダイアログを閉じます。"
            .SetHelpString(Me.CloseKey, strBuf)

            strBuf = "選択されているサーバーの設定用プロパティダイアログを表示します。"
            .SetHelpString(Me.ProKey, strBuf)

            strBuf = "新しいサーバーを登録するためのダイアログを表示します。"
            .SetHelpString(Me.NewKey, strBuf)

            strBuf = "選択されているサーバーを削除します。"
            .SetHelpString(Me.DeleteKey, strBuf)

            strBuf = "選択されているサーバーに接続します。"
            .SetHelpString(Me.ConnectKey, strBuf)

            strBuf = "ヘルプを表示します。"
            .SetHelpString(Me.HelpKey, strBuf)

            strBuf = "このオプションをチェックすると、サーバーの詳細設定ダイアログを閉じる際に接" & _
                    "続テストを行います。"
            .SetHelpString(Me.ConnectTestOpt, strBuf)

            strBuf = "登録されているサーバー情報をバックアップします。"
            .SetHelpString(Me.BackupKey, strBuf)

            strBuf = "バックアップされたサーバー情報を復元します。"
            .SetHelpString(Me.RecoveryKey, strBuf)

            Dim objControl As Control = Nothing

            ' コントロールのShowHelpプロパティ設定とHelpRequestedイベントハンドルで
            ' コントロールにヘルプを表示可能にする
            For Each objControl In pclsCONTROL.GetAllControls(Me)  'MOD 2019/08/17
                .SetShowHelp(objControl, False)
                AddHandler objControl.HelpRequested, AddressOf Control_HelpRequested  'MOD START 2019/08/17
            Next

        End With

    End Sub

    '***********************************************************************
    '*機  能 : データベースのバックアップ処理                              *
    '*---------------------------------------------------------------------*
    '*曜  日 : 05/10/8                                                    *
    '***********************************************************************
    Private Sub BackupKey_Click(sender As Object, e As EventArgs) Handles BackupKey.Click

        Dim strFrom As String = ""
        Dim strTo As String = ""

        ' FSWInitFolder is the starting folder shared by backup and restore. It falls back to
        ' pstrMyPath when unset.
        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\DalreLio\Config"
            .GetValue("FSWInitFolder", pstrMyPath, strFrom)
        End With

        With Me.SFD
            .Title = "登録情報保存ファイルの選択"
            .InitialDirectory = strFrom
            .DefaultExt = INIFILEEXT
            .Filter = "HMEX Server List files (*.heflini)|*.heflini|All files (*.*)|*.*"
            .FilterIndex = 1
            .FileName = ""
            .CheckFileExists = False
            .RestoreDirectory = True
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                strTo = .FileName
            Else
                Exit Sub
            End If
        End With

        ' The chosen file's folder is saved before anything is written, so it is remembered even
        ' if the save then fails.
        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\DalreLio\Config"
            .SetValue("FSWInitFolder", pclsFS.GetFileInfo(strTo, clsFileSystem.GFIII.FolderName))
        End With

        ' Keeps one previous generation. An older .bak is removed, then the existing file is
        ' renamed to name.bak. Attributes are reset to normal first, so read-only files can be
        ' deleted or renamed. For example, list.heflini becomes list.heflini.bak.
        If pclsFS.CheckFile(strTo) = True Then
            If pclsFS.CheckFile(strTo & ".bak") = True Then
                SetAttr(strTo & ".bak", vbNormal)
                pclsFS.DeleteFile(strTo & ".bak", clsFileSystem.FILEDELETEMODE.NoMessage)
            End If
            GetAttr(strTo)
            SetAttr(strTo, vbNormal)
            pclsFS.Rename(strTo, strTo & ".bak")
        End If

        ' Writes the header and one section per host into strTo.
        If MakeFTPList(strTo, True) = False Then
            MsgBox("サーバー情報の保存が最後まで正常に完了しませんでした。", _
                   MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, _
                   pstrMyName)
            Exit Sub
        End If

        MsgBox("保存しました", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, pstrMyName)

    End Sub

    '***********************************************************************
    '*機  能 : データベースの復元処理                                      *
    '*---------------------------------------------------------------------*
    '*曜  日 : 05/10/8                                                    *
    '***********************************************************************
    Private Sub RecoveryKey_Click(sender As Object, e As EventArgs) Handles RecoveryKey.Click

        Dim strFrom As String = ""
        Dim strTo As String = ""
        Dim strMsg As String = ""

        strMsg = ""
        strMsg = "　一覧の復元を実行しますと、現在登録されているサーバー情報に" & vbCrLf
        strMsg = strMsg & _
                 "追加される形で復元されます。" & vbCrLf
        strMsg = strMsg & _
                 "　同名の登録名が存在する場合は上書きされます。" & vbCrLf & vbCrLf
        strMsg = strMsg & _
                 "　一覧の復元を実行してもよろしいですか？"

        ' Restore merges into the registry. Hosts that are not in the file are left alone, and for
        ' hosts that are in the file each value is overwritten.
        If MsgBoxResult.Yes <> MsgBox(strMsg, _
                            MsgBoxStyle.Question Or MsgBoxStyle.YesNo, _
                            pstrMyName) Then
            Exit Sub
        End If

        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\DalreLio\Config"
            .GetValue("FSWInitFolder", pstrMyPath, strFrom)
        End With

        With Me.OFD
            .Title = "登録情報保存ファイルの選択"
            .InitialDirectory = strFrom
            .DefaultExt = INIFILEEXT
            .Filter = "HMEX Server List files (*.heflini)|*.heflini|All files (*.*)|*.*"
            .FilterIndex = 1
            .FileName = ""
            ' The open dialog does not require the file to exist, so the only check of the chosen
            ' file is CheckFLINIFile.
            .CheckFileExists = False
            .Multiselect = False
            .RestoreDirectory = True
            .ShowReadOnly = False
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                strTo = .FileName
            Else
                Exit Sub
            End If
        End With

        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\DalreLio\Config"
            .SetValue("FSWInitFolder", pclsFS.GetFileInfo(strTo, clsFileSystem.GFIII.FolderName))
        End With

        ' CheckFLINIFile fills strDate ByRef, and the date is shown to the user before anything is
        ' changed.
        Dim strDate As Date = Nothing
        If CheckFLINIFile(strTo, INIFILEVER, strDate) = False Then
            MsgBox("サーバー情報の保存ファイルではありません。", _
                   MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, _
                   pstrMyName)
            Exit Sub
        End If

        strMsg = ""
        strMsg = "　選択されたサーバー情報の保存ファイルは、" & vbCrLf & vbCrLf
        strMsg = strMsg & _
                 "　" & strDate.ToString & vbCrLf & vbCrLf
        strMsg = strMsg & _
                 "　に、保存されたものです。" & vbCrLf & vbCrLf
        strMsg = strMsg & _
                 "　この保存ファイルを使って一覧の復元を行いますか？"

        If MsgBoxResult.Yes <> MsgBox(strMsg, _
                            MsgBoxStyle.Question Or MsgBoxStyle.YesNo, _
                            pstrMyName) Then
            Exit Sub
        End If

        ' Writes every host section into the registry, then rebuilds the list.
        If MakeFTPList(strTo, False) = False Then
            MsgBox("サーバ一情報の復元が最後まで正常に完了しませんでした。", _
                   MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, _
                   pstrMyName)
            Exit Sub
        End If

        MsgBox("復元しました", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, pstrMyName)

    End Sub

    '***********************************************************************
    '*機  能 : データベースを処理するサブ                                  *
    '*     IN : FileName       保存／復元を行うファイルのパス              *
    '*        : SaveFlg        TRUE(保存処理) FALSE(復元処理)              *
    '*     RET: TRUE(正常終了) FALSE(異常終了)                             *
    '*---------------------------------------------------------------------*
    '*曜  日 : 05/10/8                                                    *
    '***********************************************************************
    Private Function MakeFTPList(FileName As String, ByVal SaveFlg As Boolean) As Boolean

        Dim strKey() As String = Nothing
        Dim i As Integer = 0
        Dim strSection As String = ""
        Dim strBuf As String = ""
        Dim intBuf As Integer = 0

        ' Save path: the header with the current time and the format version goes in first, then
        ' each host.
        If SaveFlg = True Then

            With pclsREG
                .SetINIValue(SAVEFILEHEADER, "Date", Now, FileName, True)
                .SetINIValue(SAVEFILEHEADER, "Ver", INIFILEVER, FileName, True)
                .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                .SubKey = "Software\Evdeza\DalreLio\FTP"
                Dim strBuffer() As String = Nothing
                strBuffer = .GetKeyNames
                ' With no hosts, the file holds only the header and the call still reports
                ' success.
                If strBuffer Is Nothing Then
                    Return True
                End If

                For i = 0 To (strBuffer.Length - 1)
                    strSection = strBuffer(i)

                    ' Each non-empty key name becomes an INI section of the same name. Every value
                    ' is copied with the same default that the restore path uses.
                    If strSection <> "" Then
                        .SubKey = "Software\Evdeza\DalreLio\FTP\" & strSection

                        .GetValue("HostAddress", "", strBuf)
                        .SetINIValue(strSection, "HostAddress", strBuf, FileName, False)

                        .GetValue("UserName", "", strBuf)
                        .SetINIValue(strSection, "UserName", strBuf, FileName, False)

                        .GetValue("SaveOpt", 0, intBuf)
                        .SetINIValue(strSection, "SaveOpt", intBuf, FileName, False)

                        .GetValue("EMailOpt", 0, intBuf)
                        .SetINIValue(strSection, "EMailOpt", intBuf, FileName, False)

                        ' HostKey is copied as stored. It is also decoded with ConvPassword2 and
                        ' re-encoded with ConvPassword into the Password entry. When HostKey is
                        ' empty, the registry Password value goes out unchanged. Restore reverses
                        ' these two conversions.
                        .GetValue("HostKey", "", strBuf)
                        .SetINIValue(strSection, "HostKey", strBuf, FileName, False)
                        If strBuf <> "" Then
                            strBuf = pclsSYS.ConvPassword2(strBuf, clsSystem.CPCM.DECODE)
                            strBuf = ConvPassword(strBuf, CPCM.ENCODE)
                        Else
                            .GetValue("Password", "", strBuf)
                        End If
                        .SetINIValue(strSection, "Password", strBuf, FileName, False)

                        .GetValue("LoginOpt", 0, intBuf)
                        .SetINIValue(strSection, "LoginOpt", intBuf, FileName, False)

                        ' Port 21 is the default both when saving and when restoring.
                        .GetValue("PortNo", 21, intBuf)
                        .SetINIValue(strSection, "PortNo", intBuf, FileName, False)

                        .GetValue("Passive", 0, intBuf)
                        .SetINIValue(strSection, "Passive", intBuf, FileName, False)

                        .GetValue("InitDir", "", strBuf)
                        .SetINIValue(strSection, "InitDir", strBuf, FileName, False)

                        .GetValue("SyncOpt", 0, intBuf)
                        .SetINIValue(strSection, "SyncOpt", intBuf, FileName, False)

                        .GetValue("SyncDir", "", strBuf)
                        .SetINIValue(strSection, "SyncDir", strBuf, FileName, False)

                        .GetValue("SyncSDir", "", strBuf)
                        .SetINIValue(strSection, "SyncSDir", strBuf, FileName, False)

                        .GetValue("LFOpt", 0, intBuf)
                        .SetINIValue(strSection, "LFOpt", intBuf, FileName, False)

                        .GetValue("CCode", 0, intBuf)
                        .SetINIValue(strSection, "CCode", intBuf, FileName, False)

                        .GetValue("ListCOpt", 0, intBuf)
                        .SetINIValue(strSection, "ListCOpt", intBuf, FileName, False)

                        .GetValue("TFDOpt", 0, intBuf)
                        .SetINIValue(strSection, "TFDOpt", intBuf, FileName, False)

                        .GetValue("SSLOpt", 0, intBuf)
                        .SetINIValue(strSection, "SSLOpt", intBuf, FileName, False)

                        .GetValue("SSLType", 0, intBuf)
                        .SetINIValue(strSection, "SSLType", intBuf, FileName, False)

                        .GetValue("ListTransferSSLopt", 0, intBuf)
                        .SetINIValue(strSection, "ListTransferSSLOpt", intBuf, FileName, False)

                        .GetValue("FileTransferSSLopt", 0, intBuf)
                        .SetINIValue(strSection, "FileTransferSSLOpt", intBuf, FileName, False)

                        .GetValue("ConvAddressOpt", 0, intBuf)
                        .SetINIValue(strSection, "ConvAddressOpt", intBuf, FileName, False)

                        .GetValue("ServerType", 0, intBuf)
                        .SetINIValue(strSection, "ServerType", intBuf, FileName, False)

                        .GetValue("ListType", 0, intBuf)    'ADD 2019/04/11
                        .SetINIValue(strSection, "ListType", intBuf, FileName, False)

                        ' OAKey follows the HostKey pattern: it is stored as-is, and also
                        ' converted from ConvPassword2 to ConvPassword encoding under TokenKey.
                        .GetValue("OAKey", "", strBuf)     'UPD 2020/09/05
                        .SetINIValue(strSection, "OAKey", strBuf, FileName, False)
                        strBuf = pclsSYS.ConvPassword2(strBuf, clsSystem.CPCM.DECODE)
                        strBuf = ConvPassword(strBuf, CPCM.ENCODE)
                        .SetINIValue(strSection, "TokenKey", strBuf, FileName, False)

                    End If
                Next

            End With

        Else

            ' A usable file needs the header plus at least one host section. Anything fewer
            ' returns False before the registry is touched, so restoring a backup of an empty list
            ' reports failure.
            If pclsREG.GetINISections(FileName, strKey) < 2 Then
                Return False
            End If

            With pclsREG
                .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER

                For i = 0 To (strKey.Length - 1)
                    If strKey(i) = "" Then Exit For

                    ' The header section is skipped. Every other section names a host subkey to
                    ' write into.
                    If strKey(i) = SAVEFILEHEADER Then
                        '何もしない
                    Else
                        strSection = strKey(i)
                        .SubKey = "Software\Evdeza\DalreLio\FTP\" & strSection

                        .GetINIValue(strSection, "HostAddress", "", strBuf, FileName)
                        .SetValue("HostAddress", strBuf)

                        .GetINIValue(strSection, "UserName", "", strBuf, FileName)
                        .SetValue("UserName", strBuf)

                        .GetINIValue(strSection, "SaveOpt", 0, intBuf, FileName)
                        .SetValue("SaveOpt", intBuf)

                        .GetINIValue(strSection, "EMailOpt", 0, intBuf, FileName)
                        .SetValue("EMailOpt", intBuf)

                        ' If Password is present, it is converted from ConvPassword to
                        ' ConvPassword2 encoding and stored as HostKey. Otherwise the file's
                        ' HostKey is copied unchanged.
                        .GetINIValue(strSection, "Password", "", strBuf, FileName)

                        If strBuf <> "" Then
                            strBuf = ConvPassword(strBuf, CPCM.DECODE)
                            strBuf = pclsSYS.ConvPassword2(strBuf, clsSystem.CPCM.ENCODE)
                            .SetValue("HostKey", strBuf)
                        Else
                            .GetINIValue(strSection, "HostKey", "", strBuf, FileName)
                            .SetValue("HostKey", strBuf)
                        End If

                        .GetINIValue(strSection, "LoginOpt", 0, intBuf, FileName)
                        .SetValue("LoginOpt", intBuf)

                        .GetINIValue(strSection, "PortNo", 21, intBuf, FileName)
                        .SetValue("PortNo", intBuf)

                        .GetINIValue(strSection, "Passive", 0, intBuf, FileName)
                        .SetValue("Passive", intBuf)

                        .GetINIValue(strSection, "InitDir", "", strBuf, FileName)
                        .SetValue("InitDir", strBuf)

                        .GetINIValue(strSection, "SyncOpt", 0, intBuf, FileName)
                        .SetValue("SyncOpt", intBuf)

                        .GetINIValue(strSection, "SyncDir", "", strBuf, FileName)
                        .SetValue("SyncDir", strBuf)

                        .GetINIValue(strSection, "SyncSDir", "", strBuf, FileName)
                        .SetValue("SyncSDir", strBuf)

                        .GetINIValue(strSection, "LFOpt", 0, intBuf, FileName)
                        .SetValue("LFOpt", intBuf)

                        .GetINIValue(strSection, "CCode", 0, intBuf, FileName)
                        .SetValue("CCode", intBuf)

                        .GetINIValue(strSection, "ListCOpt", 0, intBuf, FileName)
                        .SetValue("ListCOpt", intBuf)

                        .GetINIValue(strSection, "TFDOpt", 0, intBuf, FileName)
                        .SetValue("TFDOpt", intBuf)

                        .GetINIValue(strSection, "SSLOpt", 0, intBuf, FileName)
                        .SetValue("SSLOpt", intBuf)

                        .GetINIValue(strSection, "SSLType", 0, intBuf, FileName)
                        .SetValue("SSLType", intBuf)

                        .GetINIValue(strSection, "ListTransferSSLopt", 0, intBuf, FileName)
                        .SetValue("ListTransferSSLopt", intBuf)

                        .GetINIValue(strSection, "FileTransferSSLopt", 0, intBuf, FileName)
                        .SetValue("FileTransferSSLopt", intBuf)

                        .GetINIValue(strSection, "ConvAddressOpt", 0, intBuf, FileName)
                        .SetValue("ConvAddressOpt", intBuf)

                        .GetINIValue(strSection, "ServerType", 0, intBuf, FileName)
                        .SetValue("ServerType", intBuf)

                        .GetINIValue(strSection, "ListType", 0, intBuf, FileName)   'ADD 2019/04/11
                        .SetValue("ListType", intBuf)

                        ' TokenKey is preferred and converted back. Otherwise OAKey is copied only
                        ' when non-empty, so an existing host keeps its own OAKey when the file
                        ' has neither entry.
                        .GetINIValue(strSection, "TokenKey", "", strBuf, FileName)     'UPD 2020/09/05
                        If strBuf <> "" Then
                            strBuf = ConvPassword(strBuf, CPCM.DECODE)
                            strBuf = pclsSYS.ConvPassword2(strBuf, clsSystem.CPCM.ENCODE)
                            .SetValue("OAkey", strBuf)
                        Else
                            .GetINIValue(strSection, "OAKey", "", strBuf, FileName)     'UPD 2020/09/05
                            If strBuf <> "" Then
                                .SetValue("OAKey", strBuf)
                            End If
                        End If

                    End If

                Next

            End With

            ' After writing, the list is rebuilt with the same filter rules as Load. The
            ' previously selected name is kept if it is still listed, otherwise the first item is
            ' selected.
            Dim strSelect As String = ""
            Dim strFTPKeys() As String = Nothing

            If Me.FTPList.SelectedIndex <> -1 Then
                strSelect = Me.FTPList.SelectedItem
            End If

            FTPList.Items.Clear()    'ADD 2016/11/25

            i = 0
            With pclsREG
                .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                .SubKey = "Software\Evdeza\DalreLio\FTP"
                strFTPKeys = .GetKeyNames
                If OpenMode = 2 Then
                    Dim lngServerType As Integer = 0
                    For i = 0 To (strFTPKeys.Length - 1)
                        If strFTPKeys(i) = "" Then
                            Exit For
                        End If
                        .SubKey = "Software\Evdeza\DalreLio\FTP\" & strFTPKeys(i)
                        lngServerType = 0
                        .GetValue("ServerType", 0, lngServerType)
                        If lngServerType = 2 Then
                            Me.FTPList.Items.Add(strFTPKeys(i))
                            If strSelect = strFTPKeys(i) Then
                                Me.FTPList.SelectedIndex = Me.FTPList.Items.Count - 1
                            End If
                        End If
                    Next
                Else
                    For i = 0 To (strFTPKeys.Length - 1)
                        If strFTPKeys(i) = "" Then
                            Exit For
                        End If
                        Me.FTPList.Items.Add(strFTPKeys(i))  'MOD 2016/11/25
                        If strSelect = strFTPKeys(i) Then
                            Me.FTPList.SelectedIndex = i
                        End If
                    Next
                End If
                If Me.FTPList.Items.Count <> 0 Then
                    If Me.FTPList.SelectedIndex = -1 Then
                        Me.FTPList.SelectedIndex = 0
                    End If
                End If
                Me.FTPList.Focus()
            End With

        End If

        ' Both paths return True once finished. Only the section-count check on restore returns
        ' False.
        Return True

    End Function

    '***********************************************************************
    '*機  能 : データベース情報ファイルかどうかの判定                      *
    '*     IN : Filename       変換を行うファイルのパス                    *
    '*        : Ver            チェックするバージョン                      *
    '*     RET: TRUE(正常終了) FALSE(異常終了)                             *
    '*---------------------------------------------------------------------*
    '*曜  日 : 05/10/8                                                    *
    '***********************************************************************
    Private Function CheckFLINIFile(ByVal FileName As String, _
                                    ByVal Ver As String, _
                                    ByRef SaveDate As Date) As Boolean

        ' Only the header's Date entry is checked. If it is missing or empty, the result is False.
        Dim strBuf As String = ""

        Try
            With pclsREG
                .GetINIValue(SAVEFILEHEADER, "Date", "", strBuf, FileName)
                If strBuf = "" Then
                    Return False
                End If
                ' A date that fails to parse throws, which the Catch turns into False. SaveDate is
                ' assigned only when parsing succeeds.
                SaveDate = basSWCode.ParseDateTimeExact(strBuf)  'MOD 2020/08/08
            End With
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Clears the global reference, so it no longer points at this closed form.
    ''' </summary>
    Private Sub FTPSetupWin_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed

        pfrmFTPSetupWin = Nothing

    End Sub

    ''' <summary>
    ''' Shared handler attached to every control in Load. Setting Handled stops any further handling
    ''' of the help request.
    ''' </summary>
    Private Sub Control_HelpRequested(sender As Object, hlpevent As HelpEventArgs)

        pclsCONTROL.ShowPopupHelp(Me.HelpCtl, sender)  'MOD 2019/08/17

        hlpevent.Handled = True

    End Sub

    ''' <summary>
    ''' Closing goes through FormClosing, which can still cancel it.
    ''' </summary>
    Private Sub CloseKey_Click(sender As Object, e As EventArgs) Handles CloseKey.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Shows the property dialog modally with mode 0. NewKey uses mode 1 and clears pstrFPWTitle
    ''' first.
    ''' </summary>
    Private Sub ProKey_Click(sender As Object, e As EventArgs) Handles ProKey.Click

        pintFPWShowMode = 0
        pfrmFTPProWin = Nothing
        pfrmFTPProWin = New FTPProWin
        pfrmFTPProWin.ShowDialog()

    End Sub

    Private Sub NewKey_Click(sender As Object, e As EventArgs) Handles NewKey.Click

        pintFPWShowMode = 1
        pstrFPWTitle = ""
        pfrmFTPProWin = Nothing
        pfrmFTPProWin = New FTPProWin
        pfrmFTPProWin.ShowDialog()
        ' When pintFPWKeyCode is 0 after the dialog closes, the button states are refreshed
        ' through the selection handler.
        If pintFPWKeyCode = 0 Then
            Call FTPList_SelectedIndexChanged(Me, New EventArgs)
        End If

    End Sub

    ''' <summary>
    ''' In client mode outside OpenMode 2, a double-click connects, which also closes the form.
    ''' Every other case opens the properties dialog.
    ''' </summary>
    Private Sub FTPList_DoubleClick(sender As Object, e As EventArgs) Handles FTPList.DoubleClick

        If pbolFTPClientMode = True Then
            If OpenMode = 2 Then 'ADD 2017/11/21
                ProKey_Click(sender, New EventArgs)
            Else
                ConnectKey_Click(sender, New EventArgs)
            End If
        Else
            Call ProKey_Click(sender, New EventArgs)
        End If

    End Sub

    ''' <summary>
    ''' Keeps the button states and pstrSDSHost in line with the selection. pstrSDSHost holds the
    ''' selected name, or "" when nothing is selected.
    ''' </summary>
    Private Sub FTPList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles FTPList.SelectedIndexChanged

        pstrSDSHost = ""

        'Ｆならば
        If Me.FTPList.Items.Count = 0 Then
            Me.DeleteKey.Enabled = False
            Me.ProKey.Enabled = False
            Me.ConnectKey.Enabled = False
            Me.BackupKey.Enabled = False
            'Ｆでなければ
        Else
            '未選択ならば
            If Me.FTPList.SelectedIndex = -1 Then
                Me.DeleteKey.Enabled = False
                Me.ProKey.Enabled = False
                Me.ConnectKey.Enabled = False
                'Ｆでなければ
            Else
                pstrSDSHost = Me.FTPList.SelectedItem
                Me.DeleteKey.Enabled = True
                Me.ProKey.Enabled = True
                Me.ConnectKey.Enabled = True
            End If
            ' Backup needs only a non-empty list, not a selection.
            Me.BackupKey.Enabled = True

        End If

        '接続モードなのに接続不可能な場合 'ADD 2016/11/14 複数必要OK
        If OpenMode <> 0 Then
            ' Runs last so that Connect stays disabled outside OpenMode 0, whatever the branches
            ' above set.
            Me.ConnectKey.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Removes the selected host from the list and the registry, then selects the first remaining
    ''' item.
    ''' </summary>
    Private Sub DeleteKey_Click(sender As Object, e As EventArgs) Handles DeleteKey.Click

        Dim strName As String = ""
        Dim strMsg As String = ""
        Dim intSel As Integer = 0
        Dim intType As Integer = -1  '-1:旧タイプ 2:OneDrive
        Dim strUser As String = ""

        strName = Me.FTPList.Text
        strMsg = ""
        strMsg = strMsg & strName & " を削除してよろしいですか？"
        If MsgBoxResult.Yes = MsgBox(strMsg, _
                                     MsgBoxStyle.Question Or MsgBoxStyle.YesNo, _
                                     My.Application.Info.Title) Then
            ' The list item is removed first, and the registry is read next. ServerType and
            ' UserName are read before deleting because they are needed afterwards.
            intSel = Me.FTPList.SelectedIndex
            Me.FTPList.Items.RemoveAt(intSel)

            With pclsREG
                .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                .SubKey = "Software\Evdeza\DalreLio\FTP\" & strName
                .GetValue("ServerType", 0, intType)
                .GetValue("UserName", "", strUser)
                ' Child subkeys are deleted one by one before the host key itself is deleted from
                ' its parent.
                .DeleteSubKey("CACHE")
                .DeleteSubKey("History")
                .DeleteSubKey("Sort")
                .DeleteSubKey("FileSort")
                .DeleteSubKey("DirSort")
                .DeleteSubKey("DirCache")
                .DeleteSubKey("FileCache")
                .SubKey = "Software\Evdeza\DalreLio\FTP"
                .DeleteSubKey(strName)
            End With

            ' For a ServerType 2 host, the stored account information for that user is cleared as
            ' well.
            If intType = 2 Then
                pclsSD.ClientID = "YOUR-ONEDRIVE-CLIENT-ID"
                pclsSD.MailAddress = strUser
                Call pclsSD.ClearAccountInfo(True)
            End If

            ' The selection handler is called directly after each change, so the buttons match the
            ' new list, including the empty case.
            If Me.FTPList.Items.Count = 0 Then
                Me.FTPList.SelectedIndex = -1
                Call FTPList_SelectedIndexChanged(Me.FTPList, New EventArgs)
                Exit Sub
            End If

            Me.FTPList.SelectedIndex = 0
            Call FTPList_SelectedIndexChanged(Me.FTPList, New EventArgs)

        End If

    End Sub

    ''' <summary>
    ''' Opens the page for this dialog inside the HTML help file at pstrHTMLHelpPath.
    ''' </summary>
    Private Sub HelpKey_Click(sender As Object, e As EventArgs) Handles HelpKey.Click

        Call Help.ShowHelp(New Control, pstrHTMLHelpPath, _
                           HelpNavigator.Topic, _
                           "/html/HELPC_FTPSETUPWIN.html")

    End Sub

    ''' <summary>
    ''' The selected name is handed on through pstrFSWTitle. Closing then runs FormClosing, which
    ''' still saves the selection and may cancel.
    ''' </summary>
    Private Sub ConnectKey_Click(sender As Object, e As EventArgs) Handles ConnectKey.Click

        pstrFSWTitle = Me.FTPList.Text

        Me.Close()

    End Sub

End Class
