' Finds and drives the windows of an external mail application through user32 calls, reads its
' install and configuration values from the current user's registry, and lists its mail accounts
' on disk. Windows are found by walking top-level windows in z-order and matching title text,
' sometimes confirmed by a child of class TuruKameSplit. Dialogs are closed by sending WM_CLOSE.
' mstrErrorMessage is filled by CheckTK and CheckTurukameSplit and read through ErrorMessage.
' mbolDMDFlg is set by the CheckCMDErrorDlg callback while CheckErrorDlg enumerates child windows.
' The registry accessors set pclsREG's HKEY and SubKey immediately before each read or write, so
' they do not depend on what an earlier caller selected.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Public Class clsTuruKame

    ''' <summary>
    ''' Command values for GetWindow: GW_CHILD applied to the desktop yields the first top-level
    ''' window, and GW_HWNDNEXT and GW_HWNDPREV step down and up the z-order from there.
    ''' </summary>
    Const GW_HWNDFIRST As Short = 0
    Const GW_HWNDLAST As Short = 1
    Const GW_HWNDNEXT As Short = 2
    Const GW_HWNDPREV As Short = 3
    Const GW_OWNER As Short = 4
    Const GW_CHILD As Short = 5
    ''' <summary>
    ''' Sent to dialogs in CheckErrorDlg to close them as the close box would.
    ''' </summary>
    Const WM_CLOSE As Integer = &H10

    Const REGKEY_SOFTWARE As String = "Software"
    Const REGKEY_EVDEZA As String = "Software\Evdeza"
    Const REGKEY_TURUKAME As String = "Software\Evdeza\TuruKame"
    ''' <summary>
    ''' Every registry-backed property, and AppPath, reads this key below HKEY_CURRENT_USER.
    ''' </summary>
    Const REGKEY_TURUKAME_CONF As String = "Software\Evdeza\TuruKame\Config"

    Dim mstrExecFilename As String = ""
    ''' <summary>
    ''' Cleared at the start of CheckTK and CheckTurukameSplit and exposed through ErrorMessage.
    ''' </summary>
    Dim mstrErrorMessage As String = ""
    ''' <summary>
    ''' Only the CheckCMDErrorDlg callback sets this; CheckErrorDlg resets it before each
    ''' enumeration.
    ''' </summary>
    Dim mbolDMDFlg As Boolean = False

    ''' <summary>
    ''' The ANSI entry points use VBByRefStr so a VB string can be passed as the text buffer; window
    ''' handles are passed as 32-bit Integers throughout.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, ExactSpelling:=True, EntryPoint:="FindWindowExA", SetLastError:=True)> _
    Private Shared Function FindWindowEx(ByVal hWnd1 As Integer, ByVal hWnd2 As Integer, _
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef lpsz1 As String, _
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef lpsz2 As String) As Integer
    End Function
    <DllImport("user32", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
    Private Shared Function SetForegroundWindow(ByVal hwnd As Integer) As Integer
    End Function
    <System.Runtime.InteropServices.DllImport("user32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
    Private Shared Function GetWindow(ByVal hwnd As Integer, ByVal uCmd As Integer) As Integer
    End Function
    <DllImport("user32", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
    Private Shared Function GetDesktopWindow() As Integer
    End Function
    <DllImport("user32", CharSet:=CharSet.Ansi, ExactSpelling:=True, EntryPoint:="GetWindowTextA", SetLastError:=True)> _
    Private Shared Function GetWindowText(ByVal hwnd As Integer, _
     <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpString As String, ByVal cch As Integer) As Integer
    End Function
    <DllImport("user32", CharSet:=CharSet.Ansi, ExactSpelling:=True, EntryPoint:="SendMessageA", SetLastError:=True)> _
    Private Shared Function SendMessage(ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    End Function
    ''' <summary>
    ''' Sequential layout matches the Win32 RECT, so GetWindowRect can fill it by reference with
    ''' screen coordinates.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure
    ''' <summary>
    ''' Callback signature for EnumChildWindows; returning False stops the enumeration early.
    ''' </summary>
    Private Delegate Function EnumChildProc(ByVal hwnd As IntPtr, ByVal lParam As Integer) As Boolean
    <DllImport("User32.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
    Private Shared Function EnumChildWindows(ByVal hWndParent As Integer, ByVal Proc As EnumChildProc, ByVal lParam As Integer) As Boolean
    End Function
    <DllImport("user32", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
    Private Shared Function IsWindowVisible(ByVal hwnd As Integer) As Integer
    End Function
    <DllImport("user32", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
    Private Shared Function GetLastActivePopup(ByVal hwndOwnder As Integer) As Integer
    End Function
    <DllImport("user32", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
    Private Shared Function IsWindowEnabled(ByVal hwnd As Integer) As Integer
    End Function
    <DllImport("user32", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
    Private Shared Function GetWindowRect(ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer
    End Function

    ''' <summary>
    ''' Places AForm over window TargetHandle, centred horizontally and a third of the way down. The
    ''' target's size is clamped to at least 400x266 and at most 75% of the primary screen, and the
    ''' form's own size never changes. Example: a 1000x600 target at (100,50) on a 1920x1080 screen
    ''' with a 300x200 form gives X = (1000-300)\2+100 = 450 and Y = (600-200)\3+50 = 183.
    ''' </summary>
    Public Function ShowCenter(ByVal AForm As System.Windows.Forms.Form, ByVal TargetHandle As Integer) As Boolean
        Dim mTargetRect As New RECT
        Dim mTargetX As Integer = 0
        Dim mTargetY As Integer = 0
        Dim mTargetW As Integer = 0
        Dim mTargetH As Integer = 0


        ' Errors are ignored. If GetWindowRect fails, the rectangle stays zero and the form is
        ' placed against a 400x266 area at the screen origin.
        On Error Resume Next
        If AForm Is Nothing Then Return False

        Call GetWindowRect(TargetHandle, mTargetRect)
        mTargetX = mTargetRect.Left
        mTargetY = mTargetRect.Top
        mTargetW = mTargetRect.Right - mTargetRect.Left
        If mTargetW > Screen.PrimaryScreen.Bounds.Width * 75 \ 100 Then
            mTargetW = Screen.PrimaryScreen.Bounds.Width * 75 \ 100
        End If
        ' The minimum is applied after the 75% cap, so it wins on screens narrower than 534
        ' pixels.
        If mTargetW < 400 Then
            mTargetW = 400
        End If
        mTargetH = mTargetRect.Bottom - mTargetRect.Top
        If mTargetH > Screen.PrimaryScreen.Bounds.Height * 75 \ 100 Then
            mTargetH = Screen.PrimaryScreen.Bounds.Height * 75 \ 100
        End If
        If mTargetH < 266 Then
            mTargetH = 266
        End If

        ' When the form is larger than the clamped area, the offset goes negative and the form
        ' extends left of or above the target.
        AForm.SetBounds((mTargetW - AForm.Width) \ 2 + mTargetX, (mTargetH - AForm.Height) \ 3 + mTargetY, AForm.Width, AForm.Height)

        Return True

    End Function
    ''' <summary>
    ''' With SetMode True, makes DialogHwnd owned by HidemaruHwnd and disables that owner. It
    ''' returns the owner's prior nonzero enabled state, or -1 when the owner was already disabled,
    ''' in which case only the owner is set. With SetMode False, it re-enables the owner only if it
    ''' is disabled and hands focus back through pclsHM.SetClientFocus. That path, and the early
    ''' exit on pbolDebugFlg, return 0.
    ''' </summary>
    Public Function SetDialogShowMode(ByVal HidemaruHwnd As Integer, ByVal DialogHwnd As Integer, ByVal SetMode As Boolean) As Integer
        Dim mCHeck As Integer = 0
        If pbolDebugFlg = True Then Exit Function
        mCHeck = IsWindowEnabled(HidemaruHwnd)
        If SetMode = True Then
            If mCHeck <> 0 Then
                ' GWL_HWNDPARENT on a top-level window changes its owner, which keeps the dialog
                ' above the owner while the owner is disabled.
                If DialogHwnd <> 0 Then SetWindowLong(DialogHwnd, GWL_HWNDPARENT, HidemaruHwnd)
                Call EnableWindow(HidemaruHwnd, 0)
                Return mCHeck
            Else
                If DialogHwnd <> 0 Then SetWindowLong(DialogHwnd, GWL_HWNDPARENT, HidemaruHwnd)
                ' -1 lets the caller tell an owner that was already disabled apart from one this
                ' call disabled.
                Return -1
            End If
        Else
            ' Re-enabling and refocusing happen only when the owner is currently disabled.
            If mCHeck = 0 Then
                Call EnableWindow(HidemaruHwnd, 1)
                Call pclsHM.SetClientFocus(HMT_HWnd)
            End If
        End If

    End Function
    ''' <summary>
    ''' Checks, in this order, the install-folder registry value, the presence of one of the two
    ''' executables, the HomeDir registry value, and that folder's existence. The first failure
    ''' writes a Japanese message to mstrErrorMessage and returns False.
    ''' </summary>
    Public Function CheckTK() As Boolean
        Dim mstrPath As String = ""
        mstrErrorMessage = ""
        'パス取得
        If AppPath() = "" Then
            mstrErrorMessage &= "　秀丸メールがインストールされていません。" & vbCrLf & vbCrLf
            mstrErrorMessage &= "　秀丸アドレス帳シンクロナイザの動作には、Ver5.79以上の秀丸メールが必要です。"
            Return False
        End If
        '実行ファイル
        If ExecFilename = "" Then
            mstrErrorMessage &= "　秀丸メールがインストールされていません。" & vbCrLf & vbCrLf
            mstrErrorMessage &= "　秀丸アドレス帳シンクロナイザの動作には、Ver5.79以上の秀丸メールが必要です。"
            Return False
        End If
        'ホームディレクトリ確認
        mstrPath = HomeDir
        If mstrPath = "" Then
            mstrErrorMessage &= "　秀丸メールのホームディレクトリが取得できませんでした。" & vbCrLf & vbCrLf
            mstrErrorMessage &= "　秀丸アドレス帳シンクロナイザの動作には、Ver5.79以上の秀丸メールが必要です。"
            Return False
        End If
        If pclsFS.CheckFolder(mstrPath) = False Then
            mstrErrorMessage &= "　秀丸メールのホームディレクトリとして指定されている" & vbCrLf & vbCrLf
            mstrErrorMessage &= "「" & mstrPath & "」" & vbCrLf & vbCrLf
            mstrErrorMessage &= "を見つけることができませんでした。" & vbCrLf & vbCrLf
            mstrErrorMessage &= "　秀丸アドレス帳シンクロナイザの動作には、Ver5.79以上の秀丸メールが必要です。"
            Return False
        End If

        Return True

    End Function
    Public ReadOnly Property ErrorMessage() As String
        Get
            Return mstrErrorMessage
        End Get
    End Property
    ''' <summary>
    ''' Walks top-level windows in z-order from the desktop's first child. It looks for a window
    ''' whose title contains the fixed application text and that also owns a child of class
    ''' TuruKameSplit, because the title alone can match unrelated windows. It returns that window's
    ''' last active popup, so an open modal dialog is preferred, or 0 when nothing matches.
    ''' </summary>
    Public Function GetMainHandle() As Integer
        Dim mDesktopHandle As Integer
        Dim mCh As Integer
        Dim mstrTITLE As String

        On Error Resume Next
        mDesktopHandle = GetDesktopWindow()
        mCh = GetWindow(mDesktopHandle, GW_CHILD)

        Do While CBool(mCh)
            ' 256 spaces with a 255-character limit leaves room for the terminator; the leftover
            ' padding does not affect the InStr test.
            mstrTITLE = Space(256)
            GetWindowText(mCh, mstrTITLE, 255)
            If InStr(1, mstrTITLE, "秀丸メール") <> 0 Then
                Dim mchild2 As Integer
                mchild2 = FindWindowEx(mCh, 0, "TuruKameSplit", "")
                If mchild2 <> 0 Then
                    Dim mh As Integer
                    mh = GetLastActivePopup(mCh)
                    ' GetLastActivePopup returns the window itself when it has no popup, so mCh
                    ' changes only when a popup exists.
                    If mh <> 0 Then mCh = mh
                    ' The search ends at the first confirmed window: if that window is hidden the
                    ' result is 0, and later windows are not tried.
                    If IsWindowVisible(mCh) = 0 Then mCh = 0
                    Return mCh
                End If
            End If
            mCh = GetWindow(mCh, GW_HWNDNEXT)
        Loop

        Return 0

    End Function
    ''' <summary>
    ''' Scans running processes for a main window titled exactly with the address-book text. The
    ''' process's executable name, compared case-insensitively, must be one of the two program
    ''' files. Returns the first matching handle, or 0.
    ''' </summary>
    Public Function GetAddressBookHandle() As Integer
        Dim mProc As System.Diagnostics.Process
        Dim mstrFilename As String

        ' Reading MainModule can throw for processes this one cannot inspect; such errors are not
        ' raised to the caller.
        On Error Resume Next
        For Each mProc In System.Diagnostics.Process.GetProcesses()
            If mProc.MainWindowHandle.Equals(IntPtr.Zero) = False Then
                If mProc.MainWindowTitle = "アドレス帳" Then
                    mstrFilename = pclsFS.GetFileInfo(mProc.MainModule.FileName, clsFileSystem.GFIII.Name)
                    If LCase(mstrFilename) = "turukame.exe" Or _
                        LCase(mstrFilename) = "promail.exe" Then
                        Return CInt(mProc.MainWindowHandle)
                    End If
                End If
            End If
        Next
        Return 0

    End Function
    ''' <summary>
    ''' Confirms that Handle is the mail window by looking for its TuruKameSplit child. It passes
    ''' without checking when CheckFlg is False or when the running assembly is named tkcsync; on
    ''' failure, mstrErrorMessage holds the reason.
    ''' </summary>
    Public Function CheckTurukameSplit(ByVal CheckFlg As Boolean, ByVal Handle As Integer) As Boolean

        mstrErrorMessage = ""
        If CheckFlg = False Then Return True
        If My.Application.Info.AssemblyName = "tkcsync" Then Return True
        If FindWindowEx(Handle, 0, "TuruKameSplit", "") <> 0 Then
            Return True
        Else
            mstrErrorMessage = "秀丸メールからご利用ください。"
            Return False
        End If

    End Function
    ''' <summary>
    ''' Reads bookNote3Template with a default of 0; only a value of exactly 1 gives True.
    ''' </summary>
    Public ReadOnly Property IsBookNote3Template() As Boolean
        Get
            Dim mTemplateCheck As Integer = 0
            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            pclsREG.SubKey = REGKEY_TURUKAME_CONF
            Call pclsREG.GetValue("bookNote3Template", 0, mTemplateCheck)
            If mTemplateCheck = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' Each read re-probes AppPath, preferring TuruKame.exe over ProMail.exe. It returns the
    ''' lower-case name, or "" when neither file exists, and overwrites mstrExecFilename on the way.
    ''' </summary>
    Public Property ExecFilename() As String
        Get
            mstrExecFilename = ""
            If CheckFile(AppPath() & "\TuruKame.exe") = True Then
                mstrExecFilename = "turukame.exe"
            ElseIf CheckFile(AppPath() & "\ProMail.exe") = True Then
                mstrExecFilename = "promail.exe"
            End If
            Return mstrExecFilename
        End Get
        Set(ByVal Value As String)
            mstrExecFilename = Value
        End Set

    End Property
    Private Function CheckFile(ByVal Filename As String) As Boolean

        On Error Resume Next
        If My.Computer.FileSystem.FileExists(Filename) = True Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Turns the executable's comma-separated FileVersion into a number by trimming and
    ''' concatenating the parts. For example, "5, 7, 9, 0" becomes "5790", which is 5790. Returns 0
    ''' when the file is missing or the result is not positive.
    ''' </summary>
    Public Function VersionInt() As Integer
        Dim mstrStr() As String, mFlg As Integer = 0, mstrFileName As String = ""
        ' When ExecFilename is "", the path names the folder itself, and CheckFile returns False
        ' for it.
        mstrFileName = AppPath() & "\" & ExecFilename
        If CheckFile(mstrFileName) = False Then Return 0
        mstrStr = Split(FileVersionInfo.GetVersionInfo(mstrFileName).FileVersion, ",")
        For mFlg = 0 To mstrStr.Length - 1
            mstrStr(mFlg) = Trim(mstrStr(mFlg))
        Next mFlg
        ' The joined text is converted implicitly to Integer, so the digit widths decide the
        ' magnitude: "5, 79" gives 579.
        mFlg = Join(mstrStr, "")
        If mFlg > 0 Then
            Return mFlg
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Reads TuruKameDir from the configuration key and drops one trailing backslash, so
    ''' "D:\Tools\" becomes "D:\Tools" and callers can append "\name".
    ''' </summary>
    Public Function AppPath() As String

        Dim mstrKeyPath As String = "", mstrPath As String = ""
        mstrKeyPath = "HKEY_CURRENT_USER\" & REGKEY_TURUKAME_CONF

        ' Registry.GetValue yields Nothing when the key is absent and "" when only the value is
        ' absent. VB string comparison treats both as equal to "", so callers that test for ""
        ' handle either case.
        mstrPath = My.Computer.Registry.GetValue(mstrKeyPath, "TuruKameDir", "")
        If mstrPath <> "" Then
            If "\" = Microsoft.VisualBasic.Right(mstrPath, 1) Then
                mstrPath = Mid(mstrPath, 1, Len(mstrPath) - 1)
            End If
        End If
        Return mstrPath

    End Function
    ''' <summary>
    ''' Finds a top-level window whose title starts with the address-book text and does not contain
    ''' the waiting marker. It qualifies only when the window directly above it in z-order is one of
    ''' three reminder dialogs, or a window whose title starts with the five-character body-edit
    ''' text. Returns the address-book window, not the dialog, or 0.
    ''' </summary>
    Public Function GetAddbookHandle() As Integer
        Dim mDesktopHandle As Integer
        Dim mCh As Integer
        Dim mstrTITLE As String
        Dim mstrSubTitle As String = ""

        On Error Resume Next
        mDesktopHandle = GetDesktopWindow()
        mCh = GetWindow(mDesktopHandle, GW_CHILD)

        Do While CBool(mCh)
            mstrTITLE = Space(256)
            GetWindowText(mCh, mstrTITLE, 255)
            If InStr(1, mstrTITLE, "待ち") = 0 Then
                If "アドレス帳" = Microsoft.VisualBasic.Left(mstrTITLE, Len("アドレス帳")) Then
                    ' GW_HWNDPREV gives the window just above in z-order; GetWindowTitle returns
                    ' its title without padding, so exact comparison works.
                    mstrSubTitle = GetWindowTitle(GetWindow(mCh, GW_HWNDPREV))
                    If "リマインダの設定" = mstrSubTitle Then Return mCh
                    If "リマインダの作成" = mstrSubTitle Then Return mCh
                    If "リマインダの詳細" = mstrSubTitle Then Return mCh
                    ' Mid(...,1,5) makes this a prefix match, so text after the five characters is
                    ' allowed.
                    If "本文の編集" = Mid(mstrSubTitle, 1, 5) Then Return mCh

                End If
            End If
            mCh = GetWindow(mCh, GW_HWNDNEXT)
        Loop
        Return 0

    End Function
    ''' <summary>
    ''' EnumChildWindows callback used by CheckErrorDlg. When a child's text contains the
    ''' command-line failure phrase (case-insensitive), it sets mbolDMDFlg and returns False to stop
    ''' the enumeration; otherwise it returns True to continue.
    ''' </summary>
    Public Function CheckCMDErrorDlg(ByVal DlgHandle As IntPtr, ByVal Param As Integer) As Boolean
        Dim mstrTitle As String = ""
        mstrTitle = GetWindowTitle(DlgHandle)
        If mstrTitle <> "" Then
            If InStr(1, mstrTitle, "コマンドラインの処理が実行できません", CompareMethod.Text) <> 0 Then
                mbolDMDFlg = True
                Return False
            End If
        End If
        Return True

    End Function
    ''' <summary>
    ''' Repeatedly closes standard dialogs of class #32770: the send/receive error log, and dialogs
    ''' titled with the application name. It returns 1 as soon as an application dialog containing
    ''' the command-line failure text has been closed; other application dialogs are closed and
    ''' polling continues. It returns 0 once a pass finds neither dialog, so it blocks for
    ''' one-second intervals while dialogs keep appearing.
    ''' </summary>
    Public Function CheckErrorDlg() As Integer
        Dim mHwnd As Integer = 0
        Dim mHwnd2 As Integer = 0

        Do While True
            mHwnd = FindWindowEx(0, 0, "#32770", "送受信エラーの記録")
            If mHwnd <> 0 Then
                ' Brings the dialog to the front and pumps messages before closing it; SendMessage
                ' then blocks until the dialog's window procedure has handled WM_CLOSE.
                SetForegroundWindow(mHwnd)
                Application.DoEvents()
                SendMessage(mHwnd, WM_CLOSE, 0, 0)
            End If
            mHwnd2 = FindWindowEx(0, 0, "#32770", "秀丸メール")
            If mHwnd2 <> 0 Then
                ' Reset before enumerating, because a stale True from an earlier pass would make
                ' this dialog return 1.
                mbolDMDFlg = False
                ' AddressOf builds an EnumChildProc delegate that is used only for the duration of
                ' this call.
                EnumChildWindows(mHwnd2, AddressOf CheckCMDErrorDlg, 0)
                If mbolDMDFlg = True Then
                    SetForegroundWindow(mHwnd2)
                    Application.DoEvents()
                    SendMessage(mHwnd2, WM_CLOSE, 0, 0)
                    Return 1
                Else
                    SetForegroundWindow(mHwnd2)
                    Application.DoEvents()
                    SendMessage(mHwnd2, WM_CLOSE, 0, 0)
                End If
            End If
            If mHwnd = 0 And mHwnd2 = 0 Then Exit Do
            Application.DoEvents()
            System.Threading.Thread.Sleep(1000)
        Loop

        Return 0

    End Function
    ''' <summary>
    ''' Stored as the string value LastError; a failed read returns "" rather than whatever GetValue
    ''' left in mstrError.
    ''' </summary>
    Public Property LastError() As String
        Get
            Dim mstrError As String = ""
            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            pclsREG.SubKey = REGKEY_TURUKAME_CONF
            If pclsREG.GetValue("LastError", "", mstrError) = False Then
                Return ""
            Else
                Return mstrError
            End If
        End Get
        Set(ByVal Value As String)
            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            pclsREG.SubKey = REGKEY_TURUKAME_CONF
            pclsREG.SetValue("LastError", Value)
        End Set
    End Property
    ''' <summary>
    ''' Persisted as integer 1 or 0; a missing value, a failed read, or any value other than 1 reads
    ''' as False.
    ''' </summary>
    Public Property TransErrClose() As Boolean
        Get
            Dim mIntFlg As Integer = 0
            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            pclsREG.SubKey = REGKEY_TURUKAME_CONF
            If pclsREG.GetValue("TransErrClose", "", mIntFlg) = False Then
                Return False
            Else
                If mIntFlg = 1 Then
                    Return True
                Else
                    Return False
                End If
            End If
        End Get
        Set(ByVal Value As Boolean)
            Dim mstrVal As Integer = 0
            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            pclsREG.SubKey = REGKEY_TURUKAME_CONF
            If Value = True Then
                mstrVal = 1
            Else
                mstrVal = 0
            End If
            pclsREG.SetValue("TransErrClose", mstrVal)
        End Set
    End Property
    ''' <summary>
    ''' Raw HomeDir registry string, or "" when the read fails; CheckTK and GetAccountList then
    ''' check that the folder exists.
    ''' </summary>
    Public ReadOnly Property HomeDir() As String
        Get
            Dim mstrDir As String = ""
            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            pclsREG.SubKey = REGKEY_TURUKAME_CONF
            If pclsREG.GetValue("HomeDir", "", mstrDir) = False Then
                Return ""
            Else
                Return mstrDir
            End If
        End Get
    End Property
    ''' <summary>
    ''' Fills ArrAccountList with account folder names under HomeDir; a top-level subfolder counts
    ''' only if it holds account.bin and a 受信 folder. Names listed in HomeDir\subdir.bin come first,
    ''' in file order, followed by the remaining accounts in directory order. Returns the last
    ''' filled index: folders A, B and C with subdir.bin "C" CRLF "A" CRLF give C, A, B and 2. The
    ''' array is not resized, and the early exits also return 0, so check ArrAccountList(0).
    ''' </summary>
    Public Function GetAccountList(ByRef ArrAccountList() As String) As Integer

        Dim mCNT As Integer = 0, mCNT2 As Integer = 0, msCNT As Integer = 0
        ' Fixed capacity of 1001 slots; the LOOPEND sentinel written after the last name ends the
        ' scan below.
        Dim mstrSubDIR(1000) As String, mstrHomeDir As String = ""
        Dim mstrAccountPath(1000) As String, mstrSWork As String

        'グローバル用
        Dim mstrSubDIRs() As String
        Dim mstrSw As String, mCNT3 As Integer, mCNT4 As Integer

        ' Clearing stops at the first Nothing, so only a contiguous run of earlier results is
        ' cleared.
        For mCNT = 0 To ArrAccountList.Length - 1
            If ArrAccountList(mCNT) Is Nothing = True Then Exit For
            ArrAccountList(mCNT) = Nothing
        Next mCNT
        '最上位のホームポジション
        mstrHomeDir = HomeDir
        If mstrHomeDir = "" Then Return 0
        If pclsFS.CheckFolder(mstrHomeDir) = False Then Return 0
        msCNT = 0
        For Each mstrSWork In My.Computer.FileSystem.GetDirectories(mstrHomeDir, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, "*")
            mstrSubDIR(msCNT) = mstrSWork
            msCNT = msCNT + 1
        Next
        If msCNT = 0 Then Return 0
        mstrSubDIR(msCNT) = "LOOPEND"

        mCNT = 0
        mCNT2 = 0
        msCNT = 0
        '最上位の個別設定アカウントの取得
        For msCNT = 0 To 999
            If mstrSubDIR(msCNT) = "LOOPEND" Then Exit For

            If pclsFS.CheckFile(mstrSubDIR(msCNT) & "\account.bin") = True AndAlso _
                pclsFS.CheckFolder(mstrSubDIR(msCNT) & "\受信") = True Then
                ' Keeps only the last path segment, the folder name, so "...\A" becomes "A".
                mCNT2 = InStrRev(mstrSubDIR(msCNT), "\")
                If mCNT2 <> 0 Then
                    mstrAccountPath(mCNT) = Mid(mstrSubDIR(msCNT), mCNT2 + 1)
                    mCNT = mCNT + 1
                End If
            End If
        Next msCNT
        ' An unfilled slot is Nothing, which compares equal to "", so this detects that no folder
        ' qualified.
        If mstrAccountPath(0) = "" Then Return 0

        'グローバル設定アカウント取得
        mstrSw = ""
        mCNT4 = 0
        mCNT3 = 0
        mstrSw = pclsFS.TextFileReadAll(HomeDir & "\subdir.bin", clsFileSystem.FILEENCODETYPE.SHIFTJIS)
        If mstrSw <> "" Then
            mstrSubDIRs = Split(mstrSw, vbCrLf)
            ' Stops at Length - 2 because a trailing CRLF leaves an empty final element after
            ' Split.
            For msCNT = 0 To mstrSubDIRs.Length - 2
                For mCNT4 = 0 To mstrAccountPath.Length - 1
                    If mstrSubDIRs(msCNT) <> "" AndAlso mstrSubDIRs(msCNT) = mstrAccountPath(mCNT4) Then
                        ArrAccountList(mCNT3) = mstrAccountPath(mCNT4)
                        mCNT3 = mCNT3 + 1
                        ' Blanking the entry, rather than setting it to Nothing, marks the account
                        ' as used so the final pass skips it without ending early.
                        mstrAccountPath(mCNT4) = ""
                        Exit For
                    End If
                Next
                mCNT4 = 0
            Next
        End If


        For msCNT = 0 To mstrAccountPath.Length - 1
            ' The first Nothing marks the end of the found accounts; blanked entries are "" and
            ' are only skipped.
            If mstrAccountPath(msCNT) Is Nothing Then Exit For
            If mstrAccountPath(msCNT) <> "" Then
                ArrAccountList(mCNT3) = mstrAccountPath(msCNT)
                mCNT3 = mCNT3 + 1
            End If
        Next

        ' mCNT3 counts the filled entries, so subtracting 1 gives the last index.
        Return mCNT3 - 1

    End Function
    ''' <summary>
    ''' Returns the DefaultUser registry string, or the initial "" if GetValue does not set the
    ''' local.
    ''' </summary>
    Public ReadOnly Property DefalutUser() As String
        Get
            Dim mstrDefaltUSer As String = ""
            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            pclsREG.SubKey = REGKEY_TURUKAME_CONF
            pclsREG.GetValue("DefaultUser", "", mstrDefaltUSer)
            Return mstrDefaltUSer
        End Get
    End Property
    ''' <summary>
    ''' Reads a window's text into a 256-character buffer of nulls and cuts it at the first null.
    ''' "Inbox" leaves the first null at position 6, so 5 characters are returned; an empty title
    ''' returns "". The GetWindowText return value is not used for the length.
    ''' </summary>
    Public Function GetWindowTitle(ByVal WindowHandle As Integer) As String

        Dim mstrTitle As String = "", mCNT As Integer = 0

        mstrTitle = New String(CType(vbNullChar, Char), 256)
        mCNT = GetWindowText(WindowHandle, mstrTitle, Len(mstrTitle))
        mCNT = InStr(1, mstrTitle, vbNullChar, CompareMethod.Text)
        If mCNT Then
            Return Microsoft.VisualBasic.Left(mstrTitle, mCNT - 1)
        Else
            Return ""
        End If

    End Function

End Class
