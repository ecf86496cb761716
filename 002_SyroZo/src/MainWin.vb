' Runs a windowless helper that starts from its command line and stays alive only while the editor
' window HM_HWnd exists and is shown. Load joins the arguments into pstrCommandLine and starts
' MainTimer. Its single tick decides whether to give the focus back to the window that was in
' front, then calls Main. Timer1 then polls and re-arms itself at 100 ms. It ends the process when
' the editor is gone, or hidden with no method running, and otherwise hands commands found in the
' registry under the editor's handle to Main through pstrRegCommand.
Option Explicit On 
Imports VB = Microsoft.VisualBasic
Imports System.Security.Cryptography
Imports System.Web.HttpUtility
Public Class MainWin

    Public Sub New()
        MyBase.New()

        ' この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' GetClassName fills the preallocated buffer and returns the number of characters copied, or 0
    ''' when the handle names no window, which is why callers read 0 as "editor gone".
    ''' </summary>
    Private Declare Function GetClassName Lib "user32" Alias "GetClassNameA" (ByVal hWnd As Integer, ByVal lpClassName As String, ByVal nMaxCount As Integer) As Integer
    Private Declare Function IsWindowVisible Lib "user32" (ByVal hWnd As Integer) As Integer


    ''' <summary>
    ''' Holds the window that was in front at load; MainTimer uses it at most once and then sets it
    ''' back to 0.
    ''' </summary>
    Private intPrevActiveWindowHandle As Integer = 0

    ''' <summary>
    ''' GetClassName and IsWindowVisible of the editor's window. Where user32 is missing, that window
    ''' cannot be seen from this process: it counts as there and visible while a window of this
    ''' process other than MainWin is shown (the image viewer), so the helper ends after its job.
    ''' </summary>
    Private Function EditorClassName(ByVal hWnd As Integer, ByVal lpClassName As String, ByVal nMaxCount As Integer) As Integer
        Try
            Return GetClassName(hWnd, lpClassName, nMaxCount)
        Catch ex As Exception When TypeOf ex Is DllNotFoundException Or TypeOf ex Is EntryPointNotFoundException
            Return OwnWindowShown()
        End Try
    End Function

    Private Function EditorWindowVisible(ByVal hWnd As Integer) As Integer
        Try
            Return IsWindowVisible(hWnd)
        Catch ex As Exception When TypeOf ex Is DllNotFoundException Or TypeOf ex Is EntryPointNotFoundException
            Return OwnWindowShown()
        End Try
    End Function

    ''' <summary>
    ''' Returns 1 at the first visible form other than MainWin, else 0, so with no other form open
    ''' the editor counts as gone and Timer1 ends the process.
    ''' </summary>
    Private Function OwnWindowShown() As Integer
        For Each frm As Form In Application.OpenForms
            If frm IsNot Me AndAlso frm.Visible Then Return 1
        Next
        Return 0
    End Function

    '******************************************************
    '  CreateParams をオーバーライド
    ' 　起動時に、最初からウィンドウを持たないモードで起動
    '******************************************************
    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            ' Zero width and height give the form no visible area, and the fixed style values
            ' replace the ones the base class set.
            cp.ExStyle = &H80
            cp.Style = &H90010000
            cp.Height = 0
            cp.Width = 0
            Return cp
        End Get
    End Property

    Private Sub MainWin_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' FileClose with no arguments closes every file opened through the VB file functions.
        FileClose()
    End Sub

    Private Sub MainWin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim wstrCommand As String = ""
        'ウィンドウの前面移動
        Try
            intPrevActiveWindowHandle = GetForegroundWindow()
        Catch ex As Exception When TypeOf ex Is DllNotFoundException Or TypeOf ex Is EntryPointNotFoundException
            ' No user32: no previous window to hand the focus back to.
        End Try
        pstrCommandLine = ""
        ' Arguments are joined with spaces, so "/gethttp,a" and "b" become "/gethttp,a b"; commas,
        ' not spaces, later separate the fields.
        For Each wstrCommand In My.Application.CommandLineArgs
            pstrCommandLine = pstrCommandLine & " " & wstrCommand
        Next
        pstrCommandLine = Trim(pstrCommandLine)
        MainTimer.Interval = 10
        'タイマー活性化
        MainTimer.Enabled = True
    End Sub

    Private Sub MainTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MainTimer.Tick
        Dim strCommand() As String = Nothing
        Dim bolFocusReset As Boolean = True
        If pstrCommandLine <> "" Then
            strCommand = Split(pstrCommandLine, ",")
            Select Case strCommand(0)
                Case "/gethttp"
                    ' UBound above 5 means at least seven fields, so index 6 exists;
                    ' "/gethttp,1,2,3,4,5,1" leaves the focus with this process.
                    If UBound(strCommand) > 5 Then
                        If strCommand(6) = "1" Then bolFocusReset = False
                    End If
                Case "/sdsharelinks"
                    bolFocusReset = False
            End Select
        End If
        If bolFocusReset Then
            If intPrevActiveWindowHandle <> 0 Then
                SetForegroundWindow(intPrevActiveWindowHandle)
            End If
        End If
        intPrevActiveWindowHandle = 0
        ' The timer is disabled before Main runs, so startup happens once.
        MainTimer.Enabled = False
        Main()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Dim intRet As Integer
        Dim lpClassName As String = ""

        intRet = 0
        On Error GoTo ErrorHandle
        '一度、タイマーはオフにしておく
        Timer1.Enabled = False

        If pbolDebugFlg = False Then
            'デバッグモード時は、自動終了しない。
            '親ウィンドウの有無をチェック
            lpClassName = Space(256)
            intRet = EditorClassName(HM_HWnd, lpClassName, 255)
            'ウィンドウが存在しない場合、本体を終了
            If intRet = 0 Then
                ' Close raises FormClosing, which closes open files, and End then stops the
                ' process.
                Me.Close()
                End
            End If
            '親ウィンドウが不可視のなら、強制終了（ダイアログが表示されたままであっても、同じ）
            If EditorWindowVisible(HM_HWnd) = 0 Then
                If pbolRunMethodFlg = False Then
                    Me.Close()
                    End
                End If
            End If
        End If

        lpClassName = ""
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = REGSUBKEY_TEMP
        ' Reads the entry stored under the editor's handle in the temp subkey of
        ' HKEY_CURRENT_USER, then deletes the key so each command is taken only once.
        pclsREG.GetValue(HM_HWnd, "", lpClassName)
        pclsREG.DeleteKey(HM_HWnd)
        If lpClassName <> "" Then
            'レジストリからコマンドが検出できれば、ピリオドクリック実行
            pstrRegCommand = lpClassName
            ' This path returns without re-enabling Timer1.
            Main()
            Exit Sub
        End If
        Timer1.Interval = 100
        Timer1.Enabled = True
        Exit Sub
' Any error resumes at the following statement; a failed registry read, for example, leaves
' lpClassName empty, and polling goes on.
ErrorHandle:
        VB.Err.Clear()
        Resume Next
    End Sub
End Class
