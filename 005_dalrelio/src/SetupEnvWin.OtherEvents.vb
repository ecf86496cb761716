' Event handlers for the setup form: opening help, showing modal sub-dialogs, and managing the
' list of HTML export modules. Choosing a row in HTMLDLLList creates a late-bound COM object from
' that row's file name and stores it in the shared pobjHTMLExpDll. That object's success or
' failure decides which module buttons are enabled, and the module help button builds it again
' before reading its HelpFile property. The FTP server list handler changes the shared
' pbolFTPClientMode flag only while its modal dialog is open.
Option Strict Off
Option Explicit On



Partial Public Class SetupEnvWin
	Inherits System.Windows.Forms.Form

    Private Sub HelpKey_Click(sender As Object, e As EventArgs) Handles HelpKey.Click
        Dim ctlPd As New Control
        Help.ShowHelp(ctlPd, pstrHTMLHelpPath, HelpNavigator.Topic, "/html/HELPC_0017.html")
    End Sub
    Private Sub RegKey_Click(eventSender As System.Object, eventArgs As System.EventArgs)
        ' The dialog is kept in pfrmSWInfoWin while it is shown, and the Using block disposes it
        ' once ShowDialog returns.
        Using frmSWInfo As New SWInfoWin
            pfrmSWInfoWin = frmSWInfo
            frmSWInfo.ShowDialog()
        End Using
    End Sub
    Private Sub RssItemViewOpt_GotFocus(sender As Object, e As EventArgs) Handles RssItemViewOpt.GotFocus
    End Sub
    Private Sub HTMLDLLList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles HTMLDLLList.SelectedIndexChanged
        ' If CreateObject fails, Resume Next skips the assignment, so pobjHTMLExpDll stays Nothing
        ' and the module buttons below get disabled.
        On Error Resume Next
        Dim intI As Integer
        Dim itemX As ListViewItem = Nothing
        Dim Buf As String = ""
        Dim strPathName As String = ""

        ' A value of -1 means no row is selected.
        intI = pclsCONTROL.GetListViewSelectIndex(HTMLDLLList)
        If HTMLDLLList.Items.Count = 0 Then
            EditHTMLDLLKey.Enabled = False
            EraseHTMLDLLKey.Enabled = False
            SetupHTMLDLLKey.Enabled = False
            HelpHTMLDLLKey.Enabled = False
            UpKey.Enabled = False
            DownKey.Enabled = False
        Else

            If intI = -1 Then
                EditHTMLDLLKey.Enabled = False
                EraseHTMLDLLKey.Enabled = False
                SetupHTMLDLLKey.Enabled = False
                HelpHTMLDLLKey.Enabled = False
                UpKey.Enabled = False
                DownKey.Enabled = False
            Else
                itemX = HTMLDLLList.Items.Item(intI)
                ' HTMLDLLPathList is addressed by the same index, so both lists must hold their
                ' rows in the same order.
                HTMLDLLPathList.Items(itemX.Index).Selected = True
                HTMLDLLPathList.Items(itemX.Index).Focused = True
                Buf = itemX.SubItems.Item(1).Text
                ' Subitem 1 holds a file name whose last four characters are dropped, so "Foo.dll"
                ' gives the ProgID "Foo.extend".
                strPathName = Mid$(Buf, 1, Len(Buf) - 4)

                If pobjHTMLExpDll IsNot Nothing Then
                    pobjHTMLExpDll = Nothing
                End If

                'CreateObject　を使うようにしないと、TF.dllがロードされない
                pobjHTMLExpDll = CreateObject(strPathName & ".extend")

                If pobjHTMLExpDll Is Nothing Then
                    EditHTMLDLLKey.Enabled = False
                    EraseHTMLDLLKey.Enabled = False
                    SetupHTMLDLLKey.Enabled = False
                    HelpHTMLDLLKey.Enabled = False
                Else
                    EditHTMLDLLKey.Enabled = True
                    EraseHTMLDLLKey.Enabled = True
                    SetupHTMLDLLKey.Enabled = True
                    HelpHTMLDLLKey.Enabled = True
                End If

                ' The Up and Down buttons follow the row's position: with 3 rows, index 0 enables
                ' only Down, index 2 only Up, and index 1 both.
                If HTMLDLLList.Items.Count = 1 Then
                    UpKey.Enabled = False
                    DownKey.Enabled = False
                Else
                    If itemX.Index = 0 Then
                        UpKey.Enabled = False
                        DownKey.Enabled = True
                    ElseIf itemX.Index = HTMLDLLList.Items.Count - 1 Then
                        UpKey.Enabled = True
                        DownKey.Enabled = False
                    Else
                        UpKey.Enabled = True
                        DownKey.Enabled = True
                    End If
                End If
            End If
        End If

    End Sub
    Private Sub HelpHTMLDLLKey_Click(sender As Object, e As EventArgs) Handles HelpHTMLDLLKey.Click
        Dim strHelpFile As String = ""

        On Error GoTo ERR_

        Dim strPathName As String = ""
        Dim intI As Integer

        InfoErrorLog("SEW:HHDKC=Check1")

        ' The object is built again from the current selection instead of reusing the one made
        ' when the row was selected.
        pobjHTMLExpDll = Nothing

        intI = pclsCONTROL.GetListViewSelectIndex(HTMLDLLList)
        strPathName = HTMLDLLList.Items.Item(intI).SubItems.Item(1).Text
        pobjHTMLExpDll = CreateObject(Mid$(strPathName, 1, Len(strPathName) - 4) & ".extend")

        InfoErrorLog("SEW:HHDKC=Check2")

        '未サポートのオブジェクトの場合は、結果としてErrオブジェクトの#番号には438
        If HelpHTMLDLLKey.Enabled = True Then
            InfoErrorLog("SEW:HHDKC=Check3")

            ' This is a late-bound property read; a module without HelpFile raises error 438,
            ' which sends control to ERR_.
            strHelpFile = pobjHTMLExpDll.HelpFile

            If strHelpFile = "" Then
                InfoErrorLog("SEW:HHDKC=Check4")
                MsgBox("WEB整形モジュールのヘルプファイルはありません。", MsgBoxStyle.Information, pstrMyName)
                Exit Sub
            Else
                If Not pclsFS.CheckFile(strHelpFile) Then
                    InfoErrorLog("SEW:HHDKC=Check5")
                    MsgBox("WEB整形モジュールのヘルプファイルが見つかりません。", MsgBoxStyle.Critical, pstrMyName)
                    Exit Sub
                End If
                Help.ShowHelp(New Control, strHelpFile)
            End If
        End If

        InfoErrorLog("SEW:HHDKC=Check6")

        Exit Sub

ERR_:
        ' Only error 438 shows a message; any other error ends the handler without a message.
        Select Case Err.Number
            Case 438
                MsgBox("WEB整形モジュールの HelpFile プロパティが参照できませんでした。", MsgBoxStyle.Critical, pstrMyName)
        End Select
    End Sub
    Private Sub TransferBufferSizeOpt_GotFocus(sender As Object, e As EventArgs) Handles TransferBufferSizeOpt.GotFocus
        ' Selecting the whole value on focus lets typed input replace it.
        TransferBufferSizeOpt.Select(0, Len(TransferBufferSizeOpt.Value))
    End Sub
    Private Sub ShowFTPServerListKey_Click(sender As Object, e As EventArgs) Handles ShowFTPServerListKey.Click
        Dim bolX As Boolean

        ' The original client-mode flag is saved, forced to True while the dialog runs, and
        ' restored after ShowDialog returns.
        bolX = pbolFTPClientMode

        If bolX = False Then
            pbolFTPClientMode = True
        End If

        pfrmFTPSetupWin = Nothing
        pfrmFTPSetupWin = New FTPSetupWin
        pfrmFTPSetupWin.OpenMode = 1
        pfrmFTPSetupWin.ShowDialog()

        pbolFTPClientMode = bolX
    End Sub
End Class
