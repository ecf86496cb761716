' Runs a one-pass refresh of the RSS feeds in the favorites tree while showing a progress dialog
' that the user can cancel. Load lays out the form, puts Hidemaru into its dialog-show mode and
' starts a one-shot timer. The timer tick walks the top-level tree nodes, downloads each feed into
' a temp file through MainCls.LoadFile, and advances the bar. Clicking Cancel only sets a flag
' that the loop reads between feeds. Closing the form restores Hidemaru's mode, and FormClosed
' then clears the shared pfrmRSSInfoWin reference.
Option Strict Off
Option Explicit On
Public Class RSSInfoWin
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set by CancelKey_Click and read by Timer1_Tick after each node; the DoEvents calls in the
    ''' tick are what let the click get through.
    ''' </summary>
    Dim mbolCancelFlg As Boolean = False

    ''' <summary>
    ''' Holds SetDialogShowMode's return value. FormClosing restores the mode only when this is 1,
    ''' and Load sets it to -1 first.
    ''' </summary>
    Private mintHMWindowMode As Integer = 0

    Private Sub RSSInfoWin_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        pfrmRSSInfoWin = Nothing
    End Sub


    Private Sub RSSInfoWin_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        If mintHMWindowMode = 1 Then
            'Hidemaru起動モードを元に戻す
            pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle, False)
        End If

    End Sub

    Private Sub RSSInfoWin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' A label that is 75 px wide at design size 60 gives a scale factor of 1.25, which
        ' pclsCONTROL then applies to its margin and button sizes.
        If Me.ScaleLabel.Width <> 60 Then
            pclsCONTROL.SIZEPARAM = ScaleLabel.Width / 60
        End If

        mbolCancelFlg = False

        '最前面に表示する場合
        If pclsOF.IsTopMost(HM_HWnd) Then
            Me.TopMost = True
        End If

        mintHMWindowMode = -1
        'Hidemaru起動モードを待機モードに変更
        mintHMWindowMode = pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle, True)

        pintTopWindowHwnd = Me.Handle.ToInt32

        With pclsCONTROL
            .Move(Label1, .FORMMARGIN, .FORMMARGIN, -1, -1)
            ' Width is the client width minus the horizontal margin, so the bar fits below Label1.
            .Move(RBar, Label1.Left, Label1.Top + Label1.Height + .FORMMARGIN_H, Me.ClientRectangle.Width - .FORMMARGIN_W, 18)
            .Move(CancelKey, (Me.ClientRectangle.Width - .BUTTONWIDTH) / 2, RBar.Top + RBar.Height + .FORMMARGIN_H, .BUTTONWIDTH, .BUTTONHEIGHT)
            Me.CancelButton = CancelKey
            ' The form's outer height is the Cancel button's bottom edge plus the margin, the
            ' title bar and two border heights.
            Me.Height = CancelKey.Top + CancelKey.Height + .FORMMARGIN + pclsSYS.GetFormTitleHeight + pclsSYS.GetFormBorderSize(clsSystem.GFBSM.HEIGHT) * 2
        End With

        pclsHM.ShowCenter(Me)

        ' Load only arms the timer, so the feed work begins once the form is shown and the message
        ' loop is running.
        Timer1.Interval = 100
        Timer1.Enabled = True

    End Sub

    Private Sub CancelKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelKey.Click

        mbolCancelFlg = True
        Return

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim ptvn As TreeNode = Nothing
        Dim bolExpanded As Boolean = False
        Dim pmnX As TreeNode = Nothing
        Dim i As Integer
        Dim lngNodeCount As Integer = 0
        Dim strUrl As String
        Dim strTitle As String
        Dim strDummy As String
        Dim strTempFileName As String
        Dim objMainCls As MainCls

        'タイマ動作を停止
        Timer1.Enabled = False

        '起動されたノードを選択し
        '処理終了後に戻す
        ptvn = pfrmFavWin.FavTree.SelectedNode

        Do While ptvn IsNot Nothing
            ' Climbs from the selected node to the first ancestor (or itself) whose image is the
            ' list's fourth key, so that node's selection and expansion can be restored later.
            If ptvn.ImageKey = pfrmFavWin.FavTree.ImageList.Images.Keys(3) Then
                Exit Do
            End If
            ptvn = ptvn.Parent
            If ptvn Is Nothing Then
                Exit Do
            End If
        Loop

        If ptvn IsNot Nothing Then bolExpanded = ptvn.IsExpanded

        ' Only top-level nodes with the "ICON:RSS" image are counted, and that count becomes the
        ' progress bar's maximum.
        For i = 0 To pfrmFavWin.FavTree.Nodes.Count - 1
            If "ICON:RSS" = pfrmFavWin.FavTree.Nodes(i).ImageKey Then
                lngNodeCount = lngNodeCount + 1
            End If
        Next

        strUrl = ""
        strTitle = ""
        strDummy = ""
        strTempFileName = ""
        objMainCls = New MainCls

        'Rangeオブジェクトのパラメータ設定
        RBar.Minimum = 0
        RBar.Maximum = lngNodeCount

        For i = 0 To pfrmFavWin.FavTree.Nodes.Count - 1
            'Treeview上の追加場所に移動

            pmnX = Nothing
            pmnX = pfrmFavWin.FavTree.Nodes(i)

            If pmnX Is Nothing Then
                Exit For
            End If

            InfoErrorLog("RIW:TT:" & pmnX.Text)

            strUrl = GetRSSURL(pmnX.Name)

            If strUrl <> "" Then
                pfrmFavWin.FavTree.SelectedNode = pmnX
                strTitle = pmnX.Text
                ' Keeps the text before the first "(", so "News (12)" becomes "News "; a feed not yet
                ' cached has no "(" and keeps its whole title.
                If InStr(1, strTitle, "(", 1) > 0 Then strTitle = Mid(strTitle, 1, InStr(1, strTitle, "(", 1) - 1)

                strDummy = ""
                ' Shortens the title one character at a time and adds "..." until the caption fits
                ' within the bar's width. Label1 then shows the result.
                Do While 2 = 2
                    Label2.Text = "『 " & strTitle & strDummy & " 』更新中..."
                    If Label2.Width < RBar.Width Then
                        Exit Do
                    End If
                    strDummy = "..."
                    strTitle = Mid(strTitle, 1, Len(strTitle) - 1)
                Loop
                Label1.Text = Label2.Text

                Application.DoEvents()

                'RegistryからTempファイル名を取得
                pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                pclsREG.SubKey = "Software\Evdeza\DalreLio\RSS"
                ' Each feed URL is a value name under this key, and its data is the temp file
                ' name. When the value is missing, a new name is built from the current time
                ' (after a two-second pause) plus ".hrt" and saved.
                pclsREG.GetValue(strUrl, "", strTempFileName)
                If strTempFileName = "" Then
                    Sleep(2000)
                    Application.DoEvents()

                    strTempFileName = pclsOF.UnixTime(Now, clsOldFunction.UTM.DECODE) & ".hrt"
                    Call pclsREG.SetValue(strUrl, strTempFileName)
                End If
                strTempFileName = pstrTempDir & "\" & strTempFileName

                If pclsFS.CheckFile(strTempFileName) = True Then
                    ' Clears attributes such as read-only before the delete, so that an old copy
                    ' does not block the new download.
                    Call SetAttr(strTempFileName, vbNormal)
                    Call pclsFS.DeleteFile(strTempFileName, clsFileSystem.FILEDELETEMODE.NoMessage)
                End If

                pbolRSSLoad = True
                ' If the Hidemaru window handle is not yet known, the parent of HMT_HWnd is used
                ' instead.
                If (HM_HWnd = 0) Then
                    HM_HWnd = GetParent(HMT_HWnd)
                End If
                strUrl = objMainCls.LoadFile(HM_HWnd, strUrl, strTempFileName)
                RBar.Value = RBar.Value + 1
                RBar.Refresh()
                Application.DoEvents()
            End If
            ' Cancel is checked only here, so the feed currently loading always finishes first.
            If mbolCancelFlg = True Then
                Exit For
            End If
        Next
        ' Restores the node selected at the start and reloads its URL, because the loop changed
        ' SelectedNode for each feed.
        pfrmFavWin.FavTree.SelectedNode = ptvn
        pfrmToolbarWin.AddressBar.Text = "http://"
        If ptvn IsNot Nothing Then pfrmFavWin.URL = FavTree_NodeClick(ptvn)
        If (bolExpanded = True) Then
            ptvn.Expand()
        End If
        Me.Close()

    End Sub

End Class
