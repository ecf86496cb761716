' Builds the FTP open/save dialog in its Load handler, then fills the server list for
' LoadServerList to use. Load sizes the buttons from a measured scale, restores window geometry
' and column widths from per-user registry values, reads the configuration into EnvValue, and
' picks the folder view and captions from pintFTPDWMode. The two modes are 0 (open) and 1 (save).
' Afterwards it preselects a server, attaches help text and may start AutoLoginTimer so that
' connecting begins once the form is running. FPM_DeleteShare_Click opens FTPRefWin modally and
' then selects the file-list item it started from again.
Partial Public Class DialogWin
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Used both as the file-list timer interval in milliseconds and as the default dialog height
    ''' when no Height value is stored.
    ''' </summary>
    Private Const SFT_INTERVALTIME As Integer = 300

    Private Sub DialogWin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A ScaleLabel width other than 60 means the display is scaled, and the ratio becomes
        ' SIZEPARAM. For example, a width of 90 gives 1.5. At 60 the existing SIZEPARAM is left
        ' unchanged.
        If (Me.ScaleLabel.Width <> 60) Then pclsCONTROL.SIZEPARAM = Me.ScaleLabel.Width / 60.0
        ' Errors from here on jump to L0. Error numbers 0 and 453 resume at the next statement,
        ' and any other error shows a message and ends Load.
        On Error GoTo L0

        ' Stays True for the whole load and is cleared only at the end of the normal path.
        mbolloadFlg = True
        mbolDCancelFlg = False

        mstrRootDir = "/"

        pintFTPDWKeyCode = -1

        Dim strBuff As String = ""
        If pclsOF.IsTopMost(HM_HWnd) Then
            Me.TopMost = True
        End If

        ' Preset to -1 so the field keeps that value if SetDialogShowMode fails and execution
        ' resumes past it.
        mintHMWindowMode = -1
        mintHMWindowMode = pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle, True)

        Call SetSystemMenu()

        ConnectKey.Width = pclsCONTROL.BUTTONWIDTH
        ' DMLabel is given the caption of ShowProKey so that its width can measure the text. The
        ' button is widened to that width plus FORMMARGIN when this exceeds BUTTONWIDTH. For
        ' example, with a label width of 80, a margin of 10 and a button width of 75, the result
        ' is 90.
        DMLabel.Text = Me.ShowProKey.Text
        If (Me.DMLabel.Width + pclsCONTROL.FORMMARGIN) > pclsCONTROL.BUTTONWIDTH Then
            Me.ShowProKey.Width = Me.DMLabel.Width + pclsCONTROL.FORMMARGIN
        Else
            Me.ShowProKey.Width = pclsCONTROL.BUTTONWIDTH
        End If
        OKKey.Width = pclsCONTROL.BUTTONWIDTH
        CancelKey.Width = pclsCONTROL.BUTTONWIDTH
        HelpKey.Width = pclsCONTROL.BUTTONWIDTH
        ConnectKey.Height = pclsCONTROL.BUTTONHEIGHT
        ShowProKey.Height = pclsCONTROL.BUTTONHEIGHT
        OKKey.Height = pclsCONTROL.BUTTONHEIGHT
        CancelKey.Height = pclsCONTROL.BUTTONHEIGHT
        HelpKey.Height = pclsCONTROL.BUTTONHEIGHT

        Dim intData As Integer = 0
        Dim tmpIcon As Icon
        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER

            .SubKey = "Software\Evdeza\DalreLio\WinSize\DialogWin"

            .GetValue("Height", SFT_INTERVALTIME, intData)
            Me.Height = intData
            .GetValue("Width", 500, intData)
            Me.Width = intData
            ' A stored position is used only when both Left and Top exist. If either is missing,
            ' the dialog is centered instead.
            .GetValue("Left", -1, intData)
            If intData = -1 Then
                pclsHM.ShowCenter(Me)
            Else
                Me.Left = intData
                .GetValue("Top", -1, intData)
                If intData = -1 Then
                    pclsHM.ShowCenter(Me)
                Else
                    Me.Top = intData
                End If
            End If

            .GetValue("SplitterDistance", Me.Width / 2, intData)
            SCPanel.SplitterDistance = intData
            ' Column widths are stored by column index, with a default of 100. Adding or
            ' reordering columns therefore changes which stored width each column receives.
            For ii As Integer = 0 To FileView.Columns.Count - 1
                .GetValue("FTP_CH" & CStr(ii), 100, intData)
                FileView.Columns(ii).Width = intData
            Next
            For ii As Integer = 0 To DirView.Columns.Count - 1
                .GetValue("FTP_DIR_CH" & CStr(ii), 100, intData)
                DirView.Columns(ii).Width = intData
            Next
        End With

        SLabel.Text = ""
        SImage.Visible = False
        DLabel.Text = ""
        DImage.Visible = False
        Select Case pintFTPDWMode
            Case Is = 0
                Me.OpenTypeOpt1.Visible = True
                OpenTypeOpt2.Visible = True
                If pbolShowOpenType = True Then
                    OpenTypeOpt1.Enabled = True
                    OpenTypeOpt2.Enabled = True
                Else
                    OpenTypeOpt1.Enabled = False
                    OpenTypeOpt2.Enabled = False
                End If
            Case Is = 1
                OpenTypeOpt1.Visible = False
                OpenTypeOpt2.Visible = False
        End Select

        For Each objCtl As Control In pclsCONTROL.GetAllControls(Me)
            If TypeOf objCtl Is Label Then
                Dim objWkLabel As Label = CType(objCtl, Label)
                objWkLabel.TextAlign = ContentAlignment.MiddleLeft
            End If
        Next

        ' Runs the resize layout once now that the size, splitter and columns are set.
        DialogWin_Resize(Me, New System.EventArgs())

        pclsREG.SubKey = "Software\Evdeza\DalreLio\Config"
        With pclsREG
            .GetValue("FVType", View.Details, intData)
            FileView.View = CType(intData, View)

            ' These shortcut strings are fixed defaults and are not read from the registry.
            pstrKey_Connect = "65:2"
            pstrKey_DisConnect = "75:2"
            pstrKey_AddFolder = "77:2"
            pstrKey_Delete = "46:0"
            pstrKey_Setup = "83:2"
            pstrKey_View = "86:2"
            pstrKey_Reload = "82:2"
            pstrKey_Help = "112:0"

            pstrKey_Rename = "113:0"
            pstrKey_HostProp = "70:2"
            pstrKey_Permission = "80:2"
            pstrKey_Revlist = "73:2"

            .GetValue("MailAddress", "", EnvValue.MailAddress)
            .GetValue("FolderViewOpt", 0, EnvValue.FolderViewOpt)
            .GetValue("ConnectOpt", 1, EnvValue.ConnectOpt)

            .GetValue("TransferBufferSizeOpt", 1024, EnvValue.TransferBufferSize)
            ' Clamps the buffer size to the range 32 to 5120. A stored 10 becomes 32, and 8000
            ' becomes 5120.
            If EnvValue.TransferBufferSize < 32 Then
                EnvValue.TransferBufferSize = 32
            ElseIf EnvValue.TransferBufferSize > 5120 Then
                EnvValue.TransferBufferSize = 5120
            End If

            .GetValue("DBProxyOpt", False, EnvValue.DBProxyOpt)
            .GetValue("SDProxyOpt", False, EnvValue.SDProxyOpt)
            .GetValue("CasheOpt", True, EnvValue.CACHE_Flg)
            .GetValue("COpt", False, EnvValue.CACHEKill_Flg)

            .GetValue("ProxyUserName", "", EnvValue.ProxyUserName)
            .GetValue("ProxyPassword", "", strBuff)
            ' A value under the old ProxyPassword name is decoded, re-encoded with ConvPassword2,
            ' written to ProxyHostKey, and the old value is deleted. After that, ProxyHostKey is
            ' the only source.
            If strBuff <> "" Then
                strBuff = ConvPassword(strBuff, CPCM.DECODE)
                strBuff = pclsSYS.ConvPassword2(strBuff, clsSystem.CPCM.ENCODE)
                pclsREG.SetValue("ProxyHostKey", strBuff)
                pclsREG.DeleteKey("ProxyPassword")
            End If
            .GetValue("ProxyHostKey", "", EnvValue.ProxyPassword)
            EnvValue.ProxyPassword = pclsSYS.ConvPassword2(EnvValue.ProxyPassword, clsSystem.CPCM.DECODE)

            EnvValue.SeaURLOpt = 1

            .GetValue("ImgShowOpt", 0, EnvValue.ImgShowOpt)
            .GetValue("FirstFocusOpt", 0, EnvValue.FirstFocusOpt)

            .GetValue("HttpTimeOutTime", 15, EnvValue.HttpTimeOutTime)
            ' Clamps the timeout to the range 10 to 300, so a stored 5 becomes 10.
            If EnvValue.HttpTimeOutTime < 10 Then
                EnvValue.HttpTimeOutTime = 10
            ElseIf EnvValue.HttpTimeOutTime > 300 Then
                EnvValue.HttpTimeOutTime = 300
            End If

            .GetValue("LogOpt", 0, EnvValue.LogOpt)
            .GetValue("ErrorLogOpt", 0, EnvValue.ErrorLogOpt)
            .GetValue("LogDir", pstrMyPath, EnvValue.LogDir)
        End With

        Select Case pintFTPDWMode
            Case Is = 0
                Me.OKKey.Text = "開く(&O)"
            Case Is = 1
                Me.OKKey.Text = "保存(&S)"
        End Select
        Me.CancelButton = CancelKey
        Me.AcceptButton = OKKey

        mstrProtcol = "ftp://"

        tmpIcon = Nothing
        tmpIcon = pclsSYS.GetIcon(pstrMyPath & "\", clsSystem.SHGFI.SHGFI_ICON Or clsSystem.SHGFI.SHGFI_SMALLICON)
        ' The key is built from the icon handle, so the closed-folder and open-folder icons get
        ' separate keys in DirImage.
        mstrCloseIconKey = "ICON:" & tmpIcon.Handle.ToString
        AddImage(DirImage, mstrCloseIconKey, tmpIcon)
        tmpIcon = pclsSYS.GetIcon(pstrMyPath & "\", clsSystem.SHGFI.SHGFI_ICON Or clsSystem.SHGFI.SHGFI_SMALLICON Or clsSystem.SHGFI.SHGFI_OPENICON)
        mstrOpenIconKey = "ICON:" & tmpIcon.Handle.ToString
        AddImage(DirImage, mstrOpenIconKey, tmpIcon)

        ' An option value of 1 selects the tree, and any other value selects the flat folder list.
        ' The list or tree not chosen is hidden.
        If EnvValue.FolderViewOpt = 1 Then
            DirView.Visible = False
            With DirTree
                .Visible = True
                .ShowPlusMinus = True
                .ShowRootLines = True
                .LabelEdit = False
                .FullRowSelect = False
                .ImageList = DirImage
            End With
        Else
            DirTree.Visible = False
            With DirView
                .Visible = True
                .SmallImageList = DirImage
            End With
        End If

        ShowFileListTimer.Interval = SFT_INTERVALTIME
        ShowFileListTimer.Enabled = False

        basFTP.AddFileIcon(FileImage, "index.html")
        FileView.SmallImageList = FileImage

        DImage.Image = DirImage.Images(2)

        Select Case pintFTPDWMode
            Case Is = 0
                mstrBaseCaption = "FTPで開く [未接続]"
            Case Is = 1
                mstrBaseCaption = "FTPで名前を付けて保存 [未接続]"
                FileName.Text = pstrFTPDWFileName
        End Select

        Me.Text = mstrBaseCaption

        Call LoadServerList()

        ' A host title passed in takes priority over the last used domain saved in the registry.
        If pstrHostTitle <> "" Then
            strBuff = pstrHostTitle
        Else
            With pclsREG
                .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                .SubKey = "Software\Evdeza\DalreLio\Config"
                .GetValue("FTPLastDomain", "", strBuff)
            End With
        End If

        If strBuff = "" Then
            If Me.SList.Items.Count <> 0 Then
                Me.SList.SelectedIndex = 0
            End If
        Else
            For ii As Integer = 0 To Me.SList.Items.Count - 1
                ' Matching ignores case, and the first matching entry wins.
                If LCase(Me.SList.Items(ii).ToString) = LCase(strBuff) Then
                    Me.SList.SelectedIndex = ii
                    Exit For
                End If
            Next
        End If
        ' If nothing was matched, the first server is selected. ConnectKey is enabled only when
        ' the list has at least one entry.
        If Me.SList.SelectedIndex = -1 Then
            If Me.SList.Items.Count <> 0 Then
                Me.SList.SelectedIndex = 0
                Me.ConnectKey.Enabled = True
            Else
                Me.ConnectKey.Enabled = False
            End If
        Else
            Me.ConnectKey.Enabled = True
        End If

        With HelpCtl
            strBuff = "登録されているサーバーが一覧表示されます。"
            .SetHelpString(SList, strBuff)
            strBuff = "選択されているサーバーへの接続/切断処理を行います。　「接続」と表示されている場合は接続処理を行い「切断」と表示されている場合は切断処理を行います。"
            .SetHelpString(ConnectKey, strBuff)
            strBuff = "登録されているサーバーの一覧ダイアログが表示されます。"
            .SetHelpString(ShowProKey, strBuff)

            strBuff = "接続されたサーバーのフォルダツリーが表示されます。"
            .SetHelpString(DirTree, strBuff)
            strBuff = "接続されたサーバーのカレントフォルダのフォルダ一覧が表示されます。"
            .SetHelpString(DirView, strBuff)
            strBuff = "ファイルリストが表示されます。"
            .SetHelpString(FileView, strBuff)
            strBuff = "ファイル名を入力します。"
            .SetHelpString(FileName, strBuff)
            strBuff = "FTPサーバー接続時に、サーバーとのやり取りが通信ログとして表示されます。マウスでWクリックするとFTPログダイアログが表示されます。　キャッシュファイルを利用している場合は、サーバーとの通信が発生せずログが表示されない場合もあります。"
            .SetHelpString(LogLine, strBuff)

            strBuff = "実際に指定されたファイルについての処理を開始します。"
            .SetHelpString(OKKey, strBuff)
            strBuff = "ファイル操作をやめてダイアログを閉じます。"
            .SetHelpString(CancelKey, strBuff)
            strBuff = "ヘルプを表示します。"
            .SetHelpString(HelpKey, strBuff)

            strBuff = "秀丸エディタで読み取り専用のファイルとして開きます。"
            .SetHelpString(OpenTypeOpt1, strBuff)
            strBuff = "秀丸エディタでバイナリファイルとして開きます。"
            .SetHelpString(OpenTypeOpt2, strBuff)

            Dim WkCt As Control = Nothing
            ' Each control's built-in help is turned off, and its help request is routed to
            ' Control_HelpRequested.
            For Each WkCt In pclsCONTROL.GetAllControls(Me)
                .SetShowHelp(WkCt, False)
                AddHandler WkCt.HelpRequested, New HelpEventHandler(AddressOf Control_HelpRequested)
            Next
        End With

        mbolloadFlg = False

        ' The timer fires only after Load has returned. This starts the automatic login once the
        ' form is running, and only when the access mode is 1 and the login option is set.
        If pintAccessMode = 1 Then
            If pbolFTPDWLoginOpt = True Then
                Me.AutoLoginTimer.Interval = 100
                Me.AutoLoginTimer.Enabled = True
            End If
        End If
        Exit Sub

L0:
        ' The error is logged before it is classified.
        InfoErrorLog("DialogWin:Form_Load() ErrNo=" & Err.Number & " ErrMes=" & Err.Description)

        Select Case Err.Number
            Case 0, 453
                Err.Clear()
                Resume Next
        End Select

        strBuff = "ERROR:" & Err.Number & ":" & Err.Description

        MsgBox("予期しないエラーが発生しました。" & vbCrLf & vbCrLf &
             strBuff, MsgBoxStyle.Critical, pstrMyName)
    End Sub

    ' Lists the registered servers in SList and their hosts in marrstrFTPServerList.
    Private Sub LoadServerList()
        Dim strBuff As String = ""
        Dim intData As Integer = 0
        Dim aryEntryList() As String = Nothing
        ' Each subkey under the FTP key is one server entry. The entry name is the list text, and
        ' its HostAddress value is the host.
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = "Software\Evdeza\DalreLio\FTP"
        aryEntryList = pclsREG.GetKeyNames
        If aryEntryList.Length > 0 Then
            For intData = 0 To aryEntryList.Length - 1
                ' The scan stops at the first Nothing or empty name, so later entries are not
                ' read.
                If aryEntryList(intData) Is Nothing Then Exit For
                If aryEntryList(intData) = "" Then Exit For
                ' Names that begin with an underscore are skipped and never listed.
                If "_" <> Mid(aryEntryList(intData), 1, 1) Then
                    SList.Items.Add(aryEntryList(intData))
                End If
            Next
        End If

        ' The array gets one more element than there are servers, so index i lines up with SList
        ' item i.
        ReDim marrstrFTPServerList(Me.SList.Items.Count)
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        For intData = 0 To Me.SList.Items.Count - 1
            pclsREG.SubKey = "Software\Evdeza\DalreLio\FTP\" & Me.SList.Items(intData).ToString
            Call pclsREG.GetValue("HostAddress", "", strBuff)
            ' When HostAddress is missing, the entry name is used as the host and saved back. The
            ' next load then finds a stored value.
            If strBuff = "" Then
                strBuff = Me.SList.Items(intData).ToString
                pclsREG.SetValue("HostAddress", strBuff)
            End If
            Me.marrstrFTPServerList(intData) = strBuff
        Next
    End Sub

    Private Sub FPM_DeleteShare_Click(sender As Object, e As EventArgs) Handles FPM_DeleteShare.Click
        ' Returns without action when there is no connection, the list is empty or no item is
        ' selected.
        If pclsTKFP.IsConnected = False Then Exit Sub
        If Me.FileView.Items.Count = 0 Then Exit Sub
        Dim ListIndex As Integer = -1

        Dim objFeItem As ListViewItem = Nothing
        ListIndex = pclsCONTROL.GetListViewSelectIndex(FileView)
        If ListIndex < 0 Then Exit Sub

        objFeItem = Me.FileView.Items(ListIndex)
        If objFeItem Is Nothing Then Exit Sub

        Dim strName As String = ""

        ' The item's Name is kept so the same entry can be looked up again after the dialog
        ' closes.
        strName = objFeItem.Name

        Using frmRef As New FTPRefWin
            ' The dialog is published through pfrmFTPRefWin while it is shown modally in FLDS
            ' mode. The Using block disposes it afterwards.
            pfrmFTPRefWin = frmRef
            frmRef.Mode = FTPRefWin.REFMODE.FLDS
            frmRef.ShowDialog()
        End Using
        If strName <> "" Then
            objFeItem = Nothing
            ' The lookup by key returns Nothing if no item with that name remains. In that case
            ' the selection is left as it is.
            objFeItem = Me.FileView.Items(strName)
            If objFeItem IsNot Nothing Then
                objFeItem.Selected = True
                Me.FileView.FocusedItem = objFeItem
                Me.FileView.EnsureVisible(objFeItem.Index)
            End If
        End If

    End Sub
End Class
