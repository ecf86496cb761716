' Runs one HTTP GET or POST through the helper process syrozo.exe and waits for its answer in a
' registry value named by a per-request key. GetFile starts the helper and polls that value every
' 10 ms, and between polls it checks for Esc, Alt+F4 or a stop flag. It ends in one of two ways.
' Either it parses the answer into the public fields and copies the page to HET/HEU temp files, or
' it hands off to DestroyCode. DestroyCode marks the key DESTROY, stops the helper and may write
' an error page. Callers should run InitHTTPCls before each request, because the stop flag left
' set by DestroyCode makes the next poll cancel at once.
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Public Class clsHTTP
    Public ContentType As String = ""
    Public HostName As String = ""
    Public UserName As String = ""
    Public PassWord As String = ""
    Public PortNo As Integer = -1
    Public RemoteDir As String = ""
    Public FileName As String = ""
    Public Query As String = ""
    Public Fragment As String = ""
    Public QueryString As String = ""
    Public URL As String = ""
    Public ActiveFlg As Boolean = False
    Public CancelFlg As Boolean = False
    ''' <summary>
    ''' A value of 4 makes GetFile post QueryString as the request body; any other value fetches URL
    ''' with GET.
    ''' </summary>
    Public AccessMode As Integer = 0
    ''' <summary>
    ''' This path receives the fetched page from the helper. DestroyCode writes its timeout or
    ''' launch-failure page here, and TempFileFunction copies it from here to the HET file.
    ''' </summary>
    Public SaveFileName As String = ""
    ''' <summary>
    ''' This stays Nothing until a request ends. GetFile then stores True or False from the answer's
    ''' fourth field, and DestroyCode always stores False.
    ''' </summary>
    Public ResultCode = Nothing
    ''' <summary>
    ''' This is True when the answer's third field is a nonzero number. Every failure path in
    ''' DestroyCode resets it to False.
    ''' </summary>
    Public Analysis As Boolean = False

    '------------------------------------------------------------------
    Public Sub InitHTTPCls()
        '------------------------------------------------------------------
        ContentType = ""
        ' Every public field goes back to its declared default, so a reused instance carries over
        ' no URL, answer or flags. The shared cancel flag must also be cleared, because while it
        ' is set IsCancelAction reports a stop and GetFile returns at its first poll.
        HostName = ""
        UserName = ""
        PassWord = ""
        PortNo = -1
        RemoteDir = ""
        FileName = ""
        Query = ""
        Fragment = ""
        QueryString = ""
        URL = ""
        ActiveFlg = False
        CancelFlg = False
        AccessMode = 0
        SaveFileName = ""
        ResultCode = Nothing
        Analysis = False
        'ユーザーキャンセルフラグのクリアは最後に行う
        pbolCancelFlg = False
    End Sub

    '------------------------------------------------------------------
    Public Function GetFile() As String
        '------------------------------------------------------------------
        ' syrozo.exe fetches URL into SaveFileName (AccessMode 4 posts QueryString, read from
        ' <temp>\<key>.sdf) and answers "url,ctype,IsLM,ok,SaveFlg,cachefile" in the registry value
        ' <key>. Returns the final URL, "END" when BreakLoadFile stopped the request.
        '------------------------------------------------------------------
        Dim strKey As String = Format(Now, "yyyyMMddHHmmss") & Environment.TickCount
        ' strKey is a 14-digit timestamp followed by Environment.TickCount. It names both the POST
        ' body file and the registry value the helper answers in.
        Dim strCmd As String = ""
        Dim strBuf As String = ""
        Dim strVal() As String
        Dim intCode As Integer = 0
        Dim intWait As Integer = 0
        Dim intPID As Integer = 0
        Dim prcSyroZo As Process = Nothing

        pstrHMSKey = strKey
        ' The POST body is written in ASCII before the command line is built, so the file already
        ' exists when the helper starts. GET requests pass pbolRSSLoad and an empty body instead.
        If AccessMode = 4 Then
            pclsFS.TextFileWrite(pstrTempDir & "\" & strKey & ".sdf", QueryString, False, clsFileSystem.FILEENCODETYPE.ASCII)
            strCmd = MakeSYROZOCommandLine(MSCC.HTTP_POST, URL, SaveFileName, pstrUserAgentName, pstrReferer, strKey, HM_HWnd, False, QueryString)
        Else
            strCmd = MakeSYROZOCommandLine(MSCC.HTTP_GET, URL, SaveFileName, pstrUserAgentName, pstrReferer, strKey, HM_HWnd, pbolRSSLoad, "")
        End If
        Try
            ' ShellEx starts the helper with a hidden window and returns its process id.
            ' GetProcessById throws if that process has already ended, which leaves prcSyroZo
            ' Nothing, and the loop below treats Nothing as an ended process.
            intPID = pclsSYS.ShellEx(pstrMyPath & "\syrozo.exe", strCmd, clsSystem.SHEX.shexWSHidden, False, 0)
            prcSyroZo = Process.GetProcessById(intPID)
        Catch ex As Exception
            ' A failed start leaves intPID 0; a syrozo.exe that already ended is judged by its answer.
        End Try
        ' pstrHMSKey names the running request for BreakLoadFile until syrozo.exe has answered.
        Try
            ' A Return inside this Try still runs the Finally, so pstrHMSKey is cleared on every
            ' exit.
            If intPID <= 0 Then Return DestroyCode(strKey, 4, SaveFileName)

            ' Each pass reads the value again. An empty value or DESTROY means there is no answer
            ' yet, END or CUT means stopped, and anything else is taken as the answer.
            Do
                strBuf = ""
                pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                pclsREG.SubKey = "Software\Evdeza\DalreLio\Temp"
                pclsREG.GetValue(strKey, "", strBuf)
                If strBuf = "END" Or strBuf = "CUT" Then
                    ' BreakLoadFile wrote END (syrozo answers it with CUT): DESTROY acknowledges it.
                    DestroyCode(strKey, 0, SaveFileName)
                    Return "END"
                End If
                If strBuf <> "" And strBuf <> "DESTROY" Then Exit Do
                ' intCode is set by IsCancelAction to 0 for the stop flag, 1 for Alt+F4 or 2 for
                ' Esc, and DestroyCode uses it to choose its result.
                If IsCancelAction(intCode) Then Return DestroyCode(strKey, intCode, SaveFileName)
                ' syrozo.exe has ended without an answer: a second for it to arrive, then a timeout.
                If prcSyroZo Is Nothing OrElse prcSyroZo.HasExited Then
                    intWait = intWait + 1
                    ' The count only grows after the helper has exited. On the 101st such pass the
                    ' request is treated as a timeout (code 3), which writes the timeout page to
                    ' SaveFileName.
                    If intWait > 100 Then Return DestroyCode(strKey, 3, SaveFileName)
                End If
                System.Threading.Thread.Sleep(10)
            Loop
        Finally
            pstrHMSKey = ""
        End Try

        ' The answer value is deleted once it has been read into strBuf, and all parsing below
        ' works on that local copy.
        pclsREG.DeleteKey(strKey)
        ' The answer must have at least four fields, since index 3 is read. For example,
        ' "u,text/html,1,1,0,c" gives ContentType text/html, Analysis True and ResultCode True. An
        ' empty third or fourth field gives Val 0, and so False.
        strVal = Split(strBuf, ",")
        strBuf = ConvMacro(strVal(0), Chr(1), ",")
        ContentType = strVal(1)
        Analysis = (Val(strVal(2)) <> 0)
        ResultCode = (Val(strVal(3)) <> 0)
        ' The page and its URL are kept for ShowForm (HET/HEU files).
        TempFileFunction(SaveFileName, strBuf)
        Return strBuf
    End Function

    '------------------------------------------------------------------
    Private Function DestroyCode(ByVal Key As String, ByVal DestroyCodeFlg As Integer, ByVal Filename As String) As String
        '------------------------------------------------------------------
        Dim strURL As String = ""
        ' The request is ended by code: 0 is a stop request, 1 is Alt+F4, 2 is Esc, 3 is a timeout
        ' and 4 is a failed launch. Codes 0 to 2 return an empty URL and clear ContentType; codes
        ' 3 and 4 return the requested URL with ContentType text/html and an error page written to
        ' Filename. GetFile returns this result, except on the END/CUT path, where it returns
        ' "END" instead.
        Dim strCode As String = ""
        Dim intLoopCount As Integer = 0

        'HTMレジストリへ「停止」を通知
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = "Software\Evdeza\DalreLio\Temp"
        ' The DESTROY value is the signal the helper itself responds to. GetFile's loop also reads
        ' it as "no answer yet", so it cannot be mistaken for a result.
        pclsREG.SetValue(Key, "DESTROY")
        System.Windows.Forms.Application.DoEvents()

        '停止フラグ設定
        pbolCancelFlg = True
        'SyroZo.exeを停止
        If DestroyCodeFlg <> 0 Then
            ' Code 0 posts no WM_QUIT; the helper is left to end on the DESTROY value alone.
            QuitSyroZo(HM_HWnd)
        End If
        InfoErrorLog("CLSHTTP:DC(CHECK1)")

        Select Case DestroyCodeFlg
            Case 0
                strURL = ""
                ContentType = ""
                Analysis = False
            Case 1
                InfoErrorLog("DW:T1T(リクエスト処理中にALT+F4が押されました)")
                ' On Alt+F4 the quit message goes to the editor window HM_HWnd itself, not to the
                ' helper.
                PostMessage(HM_HWnd, &H12, 0, 0)   'WM_QUIT
                strURL = ""
                ContentType = ""
                Analysis = False
            Case 2
                InfoErrorLog("DW:T1T(リクエスト処理中にESCキーが押されました)")
                strURL = ""
                ContentType = ""
                Analysis = False
            Case 3
                InfoErrorLog("DW:T1T(リクエスト処理中にタイムアウトしました)")
                ' URL and referer are HTML-encoded before they go into the markup, so characters
                ' such as & or a double quote in them cannot break the attributes or the text.
                strURL = URL
                ContentType = "text/html"
                Analysis = False
                strCode = ""
                strCode = "<HTML><BODY BGCOLOR=#FFFFFF TEXT=#FFFFFF>" & vbCrLf
                strCode = strCode & "<P>" & pstrMyName & " Ver" & pintVer & "." & pintVer2 & pintVer3 & "</P><BR><BR>" & vbCrLf
                strCode = strCode & ChrW(&H3000) & "指定されたURL"
                strCode = strCode & "<A HREF=""" & System.Net.WebUtility.HtmlEncode(URL) & """>" & System.Net.WebUtility.HtmlEncode(URL) & "</A>"
                strCode = strCode & ChrW(&H3092) & "開くことができませんでした。<BR>" & vbCrLf
                strCode = strCode & "<P>リクエスト処理がタイムアウトしました。</P>" & vbCrLf
                If pstrReferer <> "" Then
                    strCode = strCode & "<P><A HREF=""" & System.Net.WebUtility.HtmlEncode(pstrReferer) & """>戻る</A></P>" & vbCrLf
                End If
                strCode = strCode & "</BODY></HTML>"
                '書き込み
                intLoopCount = 0
                InfoErrorLog("CLSHTTP:DC(CHECK2A)")
                ' The write is tried at most 20 times, with a 100 ms pause after each failure,
                ' which is about 2 seconds in all. The CHECK2B log lines are written for retries 1
                ' to 19 only.
                Do
                    If pclsFS.TextFileWrite(Filename, strCode, False, clsFileSystem.FILEENCODETYPE.UTF8) Then
                        Exit Do
                    End If
                    System.Windows.Forms.Application.DoEvents()
                    Sleep(100)
                    intLoopCount = intLoopCount + 1
                    If intLoopCount = 20 Then Exit Do
                    InfoErrorLog("CLSHTTP:DC(CHECK2B(" & intLoopCount & "))")
                Loop
                InfoErrorLog("CLSHTTP:DC(CHECK2C)")
            Case 4
                InfoErrorLog("DW:T1T(SyroZo.exeの起動に失敗しました)")
                strURL = URL
                ContentType = "text/html"
                Analysis = False
                strCode = ""
                strCode = "<HTML><BODY BGCOLOR=#FFFFFF TEXT=#FFFFFF>" & vbCrLf
                ' The version comes from the assembly and the minor part is padded to two digits,
                ' so version 1.5.0 prints "1.05.0".
                strCode = strCode & "<P>" & pstrMyName & " Ver" & My.Application.Info.Version.Major & "." & VB6.Format(My.Application.Info.Version.Minor, "00") & "." & My.Application.Info.Version.Revision & "</P><BR><BR>" & vbCrLf
                strCode = strCode & ChrW(&H3000) & "指定されたURL"
                strCode = strCode & "<A HREF=""" & System.Net.WebUtility.HtmlEncode(URL) & """>" & System.Net.WebUtility.HtmlEncode(URL) & "</A>"
                strCode = strCode & ChrW(&H3092) & "開くことができませんでした。<BR>" & vbCrLf
                strCode = strCode & "<P>SyroZo.exeの起動に失敗しました。</P>" & vbCrLf
                If pstrReferer <> "" Then
                    strCode = strCode & "<P><A HREF=""" & System.Net.WebUtility.HtmlEncode(pstrReferer) & """>戻る</A></P>" & vbCrLf
                End If
                ' Unlike the timeout page, this page is written only once, with no retry.
                strCode = strCode & "</BODY></HTML>"
                '書き込み
                pclsFS.TextFileWrite(Filename, strCode, False, clsFileSystem.FILEENCODETYPE.UTF8)
        End Select
        ' This holds for every code, so a caller can test ResultCode alone to tell a stopped or
        ' failed request from a completed one.
        ResultCode = False
        DestroyCode = strURL
    End Function
    '------------------------------------------------------------------
    Private Sub QuitSyroZo(ByVal AHwnd As Integer)
        '------------------------------------------------------------------
        ' SyroZo.exeを停止
        '------------------------------------------------------------------
        Dim strCaption As String = ""
        Dim AHwndSub As Integer = 0

        ' The helper window is found by its title, "DALRELIO" plus the editor handle, e.g. 1234
        ' gives "DALRELIO1234". Retitling it before WM_QUIT keeps the next search from finding the
        ' same window. The loop ends when no match remains or after 50 tries, about 5 seconds.
        strCaption = "DALRELIO" & AHwnd
        ' Each pass handles one window: after the retitle it no longer matches, so several helpers
        ' sharing the title are stopped one after another, up to 50.
        Try
        For intLoopCnt As Integer = 0 To 49
            AHwndSub = pclsSYS.IsOpenWindow("", strCaption, "")
            If AHwndSub <> 0 Then
                pclsSYS.SetWindowTitle(AHwndSub, "DALRELIOQUIT")
                System.Windows.Forms.Application.DoEvents()
                PostMessage(AHwndSub, &H12, 0, 0)   'WM_QUIT
                System.Windows.Forms.Application.DoEvents()
                Sleep(100)
            Else
                ' The logged count shows how many windows were closed before none matched.
                InfoErrorLog("CLSHTTP:QHS(" & intLoopCnt & ")")
                Exit For
            End If
        Next
        Catch ex As Exception When TypeOf ex Is DllNotFoundException Or TypeOf ex Is EntryPointNotFoundException
            ' No user32/kernel32: syrozo.exe stops by itself on the DESTROY written before this.
        End Try
    End Sub
    '------------------------------------------------------------------
    Private Function IsCancelAction(ByRef ResultCode As Integer) As Boolean
        '------------------------------------------------------------------
        ' ユーザーキャンセル処理
        ' 戻り値 True:ユーザーキャンセル False:継続
        ' ResultCode 0:停止要求 1:ALT+F4受信 2:ESC受信
        '------------------------------------------------------------------
        Dim typMsg As New MSG
        ' The ByRef parameter ResultCode hides the class field of the same name, so assignments
        ' here reach GetFile's intCode and leave the field unchanged.
        Dim blnCancel As Boolean = False
        Dim blnRet As Integer = 0
        Dim HMWnd As Integer = 0
        Dim ParentHWND As Integer = 0

        ' Focus is moved to the toolbar's box on every poll, that is every 10 ms while GetFile
        ' waits.
        If Not (pfrmToolbarWin Is Nothing) Then
            '定期的にフォーカスを奪うようにする
            pfrmToolbarWin.FBox.Focus()
        End If
        'メッセージキューにメッセージがあるか調べる
        System.Windows.Forms.Application.DoEvents()
        '停止フラグが立っている？
        If pbolCancelFlg = True Then
            ResultCode = 0
            Return True
        End If
        ' The stop flag is checked after DoEvents, so a handler run by DoEvents that sets the flag
        ' takes effect on this same poll.
        Try
        HMWnd = HM_HWnd
        ' Walks GetParent up from HM_HWnd until it reaches a window with no parent, and the
        ' keyboard queue of that top-level window is read.
        Do
            ParentHWND = GetParent(HMWnd)
            If ParentHWND = 0 Then Exit Do
            HMWnd = ParentHWND
        Loop
        ' Only the first pending WM_KEYDOWN is taken, and it is removed from the queue whatever
        ' key it is; only wParam 27 (Esc) counts as cancel.
        blnRet = (PeekMessage(typMsg, HMWnd, &H100, &H100, PeekMsgOption.PM_REMOVE))   'WM_KEYDOWN
        If blnRet <> 0 Then
            If typMsg.WParam = 27 Then
                blnCancel = True
                ResultCode = 2
            End If
        End If
        'IEのフレームウィンドウ上でAlt+F4が入力されたときにはメッセージが配送されない
        'GetKeyStateでAltとF4が同時に入力されたかを調べる
        If CheckAltF4() = True Then
            ' The Alt+F4 check runs after the Esc check, so when both are seen code 1 wins over
            ' code 2.
            blnCancel = True
            ResultCode = 1
        End If
        If blnCancel = True Then
            'キーボードメッセージをクリア
            blnRet = (PeekMessage(typMsg, HMWnd, &H104, &H104, PeekMsgOption.PM_REMOVE))   'WM_SYSKEYDOWN
            blnRet = (PeekMessage(typMsg, HMWnd, &H100, &H100, PeekMsgOption.PM_REMOVE))   'WM_KEYDOWN
            IsCancelAction = True
        Else
            IsCancelAction = False
        End If
        Catch ex As Exception When TypeOf ex Is DllNotFoundException Or TypeOf ex Is EntryPointNotFoundException
            ' No user32: the editor's keys cannot be read, only the stop flag above counts.
            IsCancelAction = False
        End Try
    End Function
    '------------------------------------------------------------------
    Private Function CheckAltF4() As Boolean
        '------------------------------------------------------------------
        ' フォアグラウンドウィンドウがAlt+F4で終了するかどうか
        '------------------------------------------------------------------
        If (HM_HWnd = GetForegroundWindow()) _
                AndAlso (GetKeyState(Keys.Menu) < 0) _
                AndAlso (GetKeyState(Keys.F4) < 0) Then
            ' GetKeyState returns a negative value while a key is held, so this is True only when
            ' Alt (Keys.Menu) and F4 are both down at this poll and HM_HWnd itself is the
            ' foreground window.
            Return True
        End If
        Return False
    End Function

    '------------------------------------------------------------------
    Private Sub TempFileFunction(ByVal TempFileName As String, ByVal URL As String)
        '------------------------------------------------------------------
        Dim strHETFilename As String = ""
        ' Any failure here, whether a delete, copy, write or attribute change, is cleared by the
        ' L0 handler and the next statement runs, so the method never throws.
        Dim strHEUFilename As String = ""

        On Error GoTo L0
        ' The handle is fixed on the first call, and later calls keep using the same file names
        ' even if HM_HWnd changes.
        If HM_HWnd_Tempfile = 0 Then
            HM_HWnd_Tempfile = HM_HWnd
            InfoErrorLog("clsHTTP.vb TempFileFunction HM_HWnd_Tempfile=" & HM_HWnd_Tempfile)
        End If
        ' With a handle of 1234 the files are HET1234.tmp (the page) and HEU1234.tmp (its URL) in
        ' pstrTempDir.
        strHETFilename = pstrTempDir & "\HET" & HM_HWnd_Tempfile & ".tmp"
        strHEUFilename = pstrTempDir & "\HEU" & HM_HWnd_Tempfile & ".tmp"

        InfoErrorLog("clsHTTP.vb TempFileFunction strHETFilename=" & strHETFilename)

        ' The hidden attribute set by the previous call is removed before the file is deleted.
        If pclsFS.CheckFile(strHETFilename) Then
            SetAttr(strHETFilename, vbNormal)
            pclsFS.DeleteFile(strHETFilename, clsFileSystem.FILEDELETEMODE.NoMessage)
        End If
        If pclsFS.CheckFile(strHEUFilename) Then
            SetAttr(strHEUFilename, vbNormal)
            pclsFS.DeleteFile(strHEUFilename, clsFileSystem.FILEDELETEMODE.NoMessage)
        End If

        ' The page is copied only when the saved file exists, but the URL file is written every
        ' time.
        If pclsFS.CheckFile(TempFileName) Then
            My.Computer.FileSystem.CopyFile(TempFileName, strHETFilename, True)
            SetAttr(strHETFilename, vbHidden)
        End If
        pclsFS.TextFileWrite(strHEUFilename, URL, False, clsFileSystem.FILEENCODETYPE.UTF8)
        SetAttr(strHEUFilename, vbHidden)

        Exit Sub
L0:
        Err.Clear()
        Resume Next

    End Sub

End Class
