' Implements a hidden, zero-size tool window that is present while a request runs. On load it
' copies the host window's topmost state and enters a dialog show mode through pclsHM. On closing
' it leaves that mode again if entering it returned 1. DestroyCode is the shutdown path: it marks
' the request key as destroyed in the registry, sets the shared cancel flag, asks the SyroZo
' window to quit, and per reason code logs, sets the true URL and content type and may write an
' HTML error page. It then resets shared state and closes the form. TempFileFunction keeps hidden
' per-window copies of a temp file and its URL.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class DWin
    ''' <summary>
    ''' Set to -1 by DWin_Load; no other value is assigned in this class.
    ''' </summary>
    Public Mode As Integer = 0
    Public URL As String = ""
    Public TempFile As String = ""
    Public QueryString As String = ""
    ''' <summary>
    ''' Holds the result of SetDialogShowMode; only the value 1 makes FormClosing turn the mode off
    ''' again.
    ''' </summary>
    Private mintHMWindowMode As Integer = 0
    Private mbolLoadFlg As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides ReadOnly Property CreateParams() As _
           System.Windows.Forms.CreateParams
        Get
            Dim cp As System.Windows.Forms.CreateParams = _
                MyBase.CreateParams
            ' ExStyleにWS_EX_TOOLWINDOWを指定して、 
            ' タスクバーにフォームのアイコンを表示しない。 
            cp.ExStyle = 128 'WS_EX_TOOLWINDOW
            ' Styleに0x80000000を指定して、標準のタイトルバーを 
            ' 表示しないようにする。 
            cp.Style = CType(&H90090000, Integer)
            ' ウィンドウの大きさを[0, 0]として、何も表示されない 
            ' ようにする。 
            cp.Height = 0
            cp.Width = 0
            Return cp
        End Get
    End Property

    Private Sub DWin_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Clears the shared form reference so other code sees no live DWin after it closes.
        pfrmDWin = Nothing

    End Sub

    Private Sub DWin_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If (mintHMWindowMode = 1) Then
            pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle, False)
        End If
    End Sub

    Private Sub DWin_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Errors in the load steps are skipped, so a failed scale or mode call cannot stop the
        ' form from loading.
        On Error Resume Next
        ' Any label width other than 60 sets the ratio; for example, a width of 75 gives SIZEPARAM
        ' 1.25.
        If ScaleLabel.Width <> 60 Then pclsCONTROL.SIZEPARAM = ScaleLabel.Width / 60
        If pclsOF.IsTopMost(HM_HWnd) Then Me.TopMost = True
        ' -1 is stored first so that if the call below fails and is skipped, the value stays -1
        ' and FormClosing leaves the mode alone.
        mintHMWindowMode = -1
        mintHMWindowMode = pclsHM.SetDialogShowMode(HM_HWnd, Me.Handle, True)

        CancelKey.Height = pclsCONTROL.BUTTONHEIGHT
        mbolLoadFlg = True
        ' The request starts uncancelled; DestroyCode sets this flag back to True.
        pbolCancelFlg = False
        Mode = -1
        mbolLoadFlg = False
    End Sub
    ''' <summary>
    ''' Key is the registry value name marked DESTROY. DestroyCodeFlg picks the reason: 1 Alt+F4, 2
    ''' Esc, 3 timeout, 4 SyroZo launch failure, 0 common cleanup only. Filename receives the error
    ''' page for 3 and 4.
    ''' </summary>
    Private Sub DestroyCode(ByVal Key As String, ByVal DestroyCodeFlg As Integer, ByVal Filename As String)
        Dim strBuf As String = ""
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = "Software\Evdeza\DalreLio\Temp"
        pclsREG.SetValue(Key, "DESTROY")
        ' Lets pending messages run after the registry mark and before the cancel and quit steps.
        Application.DoEvents()
        pbolCancelFlg = True
        Call QuitSyroZo(HM_HWnd)
        Select Case DestroyCodeFlg
            Case 1
                Call InfoErrorLog("DW:T1T(リクエスト処理中にALT+F4が押されました)")
                ' For Alt+F4, the message used to quit SyroZo is also posted to the host window
                ' itself.
                PostMessage(HM_HWnd, 18, 0, 0)
                ' An empty true URL and content type leave no page to show.
                pstrDWTrueURL = ""
                pclsFTP.ContentType = ""
            Case 2
                Call InfoErrorLog("DW:T1T(リクエスト処理中にESCキーが押されました)")
                pstrDWTrueURL = ""
                pclsFTP.ContentType = ""
            Case 3
                Call InfoErrorLog("DW:T1T(リクエスト処理中にタイムアウトしました)")
                ' On timeout, the requested URL stays the true URL, and the page written below is
                ' marked text/html.
                pstrDWTrueURL = URL
                pclsFTP.ContentType = "text/html"
                strBuf = ""
                strBuf = "<HTML><BODY BGCOLOR=#FFFFFF TEXT=#FFFFFF>" & vbCrLf
                strBuf = strBuf & "<P>" & pstrMyName & _
                         " Ver" & My.Application.Info.Version.Major & "." & VB6.Format(My.Application.Info.Version.Minor, "00") & "." & My.Application.Info.Version.Revision & "</P><BR><BR>" & vbCrLf
                strBuf = strBuf & "　指定されたURL"
                ' URL and referer are HTML-encoded so quotes or angle brackets cannot break out of
                ' the attribute or link text.
                strBuf = strBuf & "<A HREF=""" & System.Net.WebUtility.HtmlEncode(URL) & """>" & System.Net.WebUtility.HtmlEncode(URL) & "</A>"
                strBuf = strBuf & "を開くことができませんでした。<BR>" & vbCrLf
                strBuf = strBuf & "<P>リクエスト処理がタイムアウトしました。</P>" & vbCrLf

                ' The back link is added only when a referer was recorded.
                If pstrReferer <> "" Then
                    strBuf = strBuf & "<P><A HREF=""" & System.Net.WebUtility.HtmlEncode(pstrReferer) & """>戻る</A></P>" & vbCrLf
                End If
                strBuf = strBuf & "</BODY></HTML>"
                ' Writes the page to the file passed in, encoded as UTF-8.
                Call pclsFS.TextFileWrite(Filename, strBuf, False, clsFileSystem.FILEENCODETYPE.UTF8)
            Case 4
                Call InfoErrorLog("DW:T1T(SyroZo.exeの起動に失敗しました)")
                pstrDWTrueURL = URL
                pclsFTP.ContentType = "text/html"
                strBuf = ""
                strBuf = "<HTML><BODY BGCOLOR=#FFFFFF TEXT=#FFFFFF>" & vbCrLf
                strBuf = strBuf & "<P>" & pstrMyName & _
                         " Ver" & My.Application.Info.Version.Major & "." & VB6.Format(My.Application.Info.Version.Minor, "00") & "." & My.Application.Info.Version.Revision & "</P><BR><BR>" & vbCrLf
                strBuf = strBuf & "　指定されたURL"
                strBuf = strBuf & "<A HREF=""" & System.Net.WebUtility.HtmlEncode(URL) & """>" & System.Net.WebUtility.HtmlEncode(URL) & "</A>"
                strBuf = strBuf & "を開くことができませんでした。<BR>" & vbCrLf
                strBuf = strBuf & "<P>SyroZo.exeの起動に失敗しました。</P>" & vbCrLf

                If pstrReferer <> "" Then
                    strBuf = strBuf & "<P><A HREF=""" & System.Net.WebUtility.HtmlEncode(pstrReferer) & """>戻る</A></P>" & vbCrLf
                End If
                strBuf = strBuf & "</BODY></HTML>"
                Call pclsFS.TextFileWrite(Filename, strBuf, False, clsFileSystem.FILEENCODETYPE.UTF8)
            Case 0

        End Select
        ' This shared request state is reset for every reason before Close, which then runs
        ' FormClosing and FormClosed.
        pobjDWRC = False
        pstrUserAgentName = EnvValue.AgentName
        pstrHMSKey = ""
        Cursor.Current = Cursors.Default
        Me.Close()
    End Sub
    Private Sub QuitSyroZo(ByVal AHwnd As Integer)
        Dim strBuf As String = ""
        Dim intTrueHwnd As Integer = 0
        ' Handle 1234 gives the title DALRELIO1234; the window is renamed before the message, and
        ' DoEvents lets that take effect.
        strBuf = "DALRELIO" & AHwnd
        ' A result of 0 means no window has that title, and nothing is sent.
        intTrueHwnd = pclsSYS.IsOpenWindow("", strBuf, "")
        If (intTrueHwnd <> 0) Then
            Call pclsSYS.SetWindowTitle(intTrueHwnd, "DALRELIOQUIT")
            Application.DoEvents()
            Call PostMessage(intTrueHwnd, 18, 0, 0)
        End If
    End Sub
    ''' <summary>
    ''' True only when the host window is in the foreground and both Alt (Keys.Menu) and F4 are
    ''' held; GetKeyState is negative while a key is down.
    ''' </summary>
    Private Function CheckAltF4() As Boolean
        If (HM_HWnd = GetForegroundWindow) Then
            If (GetKeyState(Keys.Menu) < 0) Then
                If (GetKeyState(Keys.F4) < 0) Then
                    CheckAltF4 = True
                Else
                    CheckAltF4 = False
                End If
            Else
                CheckAltF4 = False
            End If
        Else
            CheckAltF4 = False
        End If
    End Function
    ''' <summary>
    ''' Saves a hidden copy of the temp file as HET&lt;handle&gt;.tmp and the URL as
    ''' HEU&lt;handle&gt;.tmp in the temp folder.
    ''' </summary>
    Private Sub TempFileFunction(ByVal TempFileName As String, ByVal URL As String)
        Dim strBuf As String = ""
        Dim strURLName As String = ""
        On Error GoTo L0
        ' The handle is fixed on first use, so later calls keep writing the same pair of files
        ' even if HM_HWnd changes.
        If (HM_HWnd_Tempfile = 0) Then
            HM_HWnd_Tempfile = HM_HWnd
            Call InfoErrorLog("frmDWin.vb TempFileFunction HM_HWnd_Tempfile=" & HM_HWnd_Tempfile)
        End If
        strBuf = pstrTempDir & "\HET" & HM_HWnd_Tempfile & ".tmp"
        strURLName = pstrTempDir & "\HEU" & HM_HWnd_Tempfile & ".tmp"
        Call InfoErrorLog("frmDWin.vb TempFileFunction strHETFilename=" & strBuf)
        If (pclsFS.CheckFile(strBuf)) Then
            ' Attributes are reset to normal before deleting, because the previous call left these
            ' files hidden.
            SetAttr(strBuf, vbNormal)
            pclsFS.DeleteFile(strBuf, clsFileSystem.FILEDELETEMODE.NoMessage)
        End If
        If (pclsFS.CheckFile(strURLName)) Then
            SetAttr(strURLName, vbNormal)
            pclsFS.DeleteFile(strURLName, clsFileSystem.FILEDELETEMODE.NoMessage)
        End If
        ' If the source temp file is missing, no HET copy is made, but the URL file is still
        ' written.
        If (pclsFS.CheckFile(TempFileName)) Then
            My.Computer.FileSystem.CopyFile(TempFileName, strBuf, True)
            SetAttr(strBuf, vbHidden)
        End If
        Call pclsFS.TextFileWrite(strURLName, URL, False, clsFileSystem.FILEENCODETYPE.UTF8)
        SetAttr(strURLName, vbHidden)
        Exit Sub
' Any error is cleared and the next statement runs, so one failed step does not stop the rest.
L0:
        Call Err.Clear()
        Resume Next
    End Sub
End Class
