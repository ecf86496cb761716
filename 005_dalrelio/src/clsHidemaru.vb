''' <summary>
''' Supports a tool that runs next to a text editor. It finds the editor's top-level and client
''' windows, sets the owner and enabled state of windows around modal dialogs, centres forms over
''' the editor and posts WM_COMMAND messages to it. It also reads the editor's settings from the
''' registry: version, tab mode, file types and backup options. Most registry reads go through the
''' shared pclsREG object, and each method sets its HKEY and SubKey just before calling GetValue,
''' because that object keeps whatever the last caller set. The install path is read directly
''' through My.Computer.Registry. Major and Revision rebuild the version string on every access.
''' </summary>
Public Class clsHidemaru

    ''' <summary>
    ''' The D suffix makes this literal Decimal; it is converted to Integer when ChangeToolbarHeight
    ''' passes it to PostMessage.
    ''' </summary>
    Const WM_REARRANGE_WINDOW = 1239D
    Const WM_USER = &H400

    Const WM_COMMAND = &H111
    Const WM_SETREDRAW = &HB

    Const ERROR_SUCCESS = 0

    ''' <summary>
    ''' Passing this index to SetWindowLong sets the owner of a top-level window; SetDialogShowMode
    ''' uses it to tie a dialog to the editor.
    ''' </summary>
    Const GWL_HWNDPARENT As Short = (-8)
    Const GWW_HINSTANCE As Short = (-6)

    Private Const REGSUBKEY_HIDEMARU = "Software\Hidemaruo\Hidemaru"
    Private Const REGSUBKEY_HIDEMARU_ENV = "Software\Hidemaruo\Hidemaru\Env"
    Private Const REGSUBKEY_HIDEMARU_CONF = "Software\Hidemaruo\Hidemaru\Config"

    Private Const REGKEY_VERSION = "RegVer"
    Private Const REGKEY_TABEDIT = "TabEdit"

    ''' <summary>
    ''' Matches the Win32 RECT layout so GetWindowRect can fill it by reference.
    ''' </summary>
    Structure RECT
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure

    Private Declare Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    Private Declare Function GetParent Lib "user32" (ByVal hwnd As Integer) As Integer
    Private Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    Private Declare Function EnableWindow Lib "user32" (ByVal hwnd As Integer, ByVal fEnable As Integer) As Integer
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    Private Declare Function ApiSetFocus Lib "user32" Alias "SetFocus" (ByVal hwnd As Integer) As Integer
    Private Declare Function IsWindowEnabled Lib "user32" (ByVal hwnd As Integer) As Integer

    Private Declare Function GetWindowRect Lib "user32" (ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer

    ''' <summary>
    ''' Chooses which field BackupEnv extracts from the packed backup value.
    ''' </summary>
    Public Enum HM_BACKUPENV
        Series
        HowTo
        MakeDir
        Intensiveflg
        Intensive
    End Enum

    ''' <summary>
    ''' Values of the predefined registry hives; GetRegValue maps only HKEY_CURRENT_USER and
    ''' HKEY_LOCAL_MACHINE to key names.
    ''' </summary>
    Private Enum REGTOPKEY
        HKEY_CLASSES_ROOT = &H80000000
        HKEY_CURRENT_USER = &H80000001
        HKEY_LOCAL_MACHINE = &H80000002
        HKEY_USERS = &H80000003
        HKEY_PERFORMANCE_DATA = &H80000004
        HKEY_CURRENT_CONFIG = &H80000005
        HKEY_DYN_DATA = &H80000006
    End Enum

    ''' <summary>
    ''' Starts from the parent of HMHandle and asks pclsOF.SearchWindow for HM32CLIENT, then for
    ''' HM64CLIENT; focus moves only when one of them is found.
    ''' </summary>
    Public Sub SetClientFocus(ByVal HMHandle As Integer)
        Dim lngHMHandle As Integer = 0
        lngHMHandle = pclsOF.SearchWindow(GetParent(HMHandle), "HM32CLIENT")

        If lngHMHandle = 0 Then
            lngHMHandle = pclsOF.SearchWindow(GetParent(HMHandle), "HM64CLIENT")
        End If

        If lngHMHandle <> 0 Then
            lngHMHandle = ApiSetFocus(lngHMHandle)
        End If
    End Sub

    ''' <summary>
    ''' Builds the version as a string of digits. It reads RegVer first; when that is 0 it falls
    ''' back to the executable's file version with the dots removed, and when that is also missing
    ''' it uses "711". The first three characters must be digits, or CInt throws.
    ''' </summary>
    Private Function GetVersion() As String

        Dim strVersion As String = ""
        Dim HidemaruPath As String = ""
        Dim lng As Integer = 0

        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = REGSUBKEY_HIDEMARU
        pclsREG.GetValue(REGKEY_VERSION, 0, lng)

        If lng = 0 Then
            '秀丸本体のバージョン情報を取得
            HidemaruPath = GetHidemaruFilePath()
            If HidemaruPath <> "" Then
                strVersion = GetFileVersionInfo(HidemaruPath)
                If strVersion <> "" Then
                    strVersion = strVersion.Replace(".", "")
                Else
                    strVersion = "711"
                End If
            Else
                strVersion = "711"
            End If
        Else
            ' The hex digits are later read as decimal digits, so &H711 becomes "711".
            strVersion = Hex(lng)
        End If

        If 650 > CInt(Mid(strVersion, 1, 3)) Then
            ' Below 650 the part after the first three characters is read as hex and written back
            ' in decimal. For example, RegVer &H649A gives "649A", and the trailing "A" becomes
            ' 10, giving "64910".
            strVersion = Mid(strVersion, 1, 3) & CStr(Val("&H" & Mid(strVersion, 4)))
        End If

        Return strVersion

    End Function

    ''' <summary>
    ''' FileVersion is Nothing when the file has no version resource; Nothing = "" is True in Visual
    ''' Basic, so GetVersion then uses its fallback.
    ''' </summary>
    Private Function GetFileVersionInfo(ByVal FileName As String) As String
        Dim FVI As System.Diagnostics.FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(FileName)
        Return FVI.FileVersion
    End Function

    Private Function CheckFile(ByVal Filename As String) As Boolean

        On Error Resume Next

        If My.Computer.FileSystem.FileExists(Filename) = True Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Reads InstallLocation from one of two uninstall entries and adds the executable name that
    ''' belongs to that entry. The second entry is consulted only when the first has no location, so
    ''' a first location whose executable is missing returns "" without trying the second. A path is
    ''' returned only when the file exists.
    ''' </summary>
    Private Function GetHidemaruFilePath() As String

        Dim HidemaruPath As String = ""
        Dim subKeyStr As String = ""

        subKeyStr = "Software\Microsoft\Windows\CurrentVersion\Uninstall\Hidemaru"

        GetRegValue(REGTOPKEY.HKEY_LOCAL_MACHINE, subKeyStr, "InstallLocation", "", HidemaruPath)

        If HidemaruPath = "" Then
            subKeyStr = "Software\Microsoft\Windows\CurrentVersion\Uninstall\Maruo"

            GetRegValue(REGTOPKEY.HKEY_LOCAL_MACHINE, subKeyStr, "InstallLocation", "", HidemaruPath)

            If HidemaruPath = "" Then
                Return ""
            Else
                HidemaruPath = HidemaruPath & "\maruo.exe"
                If CheckFile(HidemaruPath) Then
                    Return HidemaruPath
                End If
            End If
        Else
            HidemaruPath = HidemaruPath & "\hidemaru.exe"
            If CheckFile(HidemaruPath) Then
                Return HidemaruPath
            End If
        End If

        Return ""

    End Function

    ''' <summary>
    ''' Value receives DefValue first, so it is defined on every path that returns False.
    ''' Registry.GetValue returns the Nothing default when either the value or the key is absent,
    ''' and the function returns True only when data was found.
    ''' </summary>
    Private Function GetRegValue(ByVal HKEY As REGTOPKEY, ByVal SubKey As String, ByVal KeyName As String, ByVal DefValue As Object, ByRef Value As Object) As Boolean

        On Error Resume Next

        ' レジストリキーからデータを取得する

        Dim RegKey As String = ""
        Dim vName As Object = Nothing

        Value = DefValue

        If HKEY = 0 Then
            Return False
        End If

        If SubKey = "" Then
            Return False
        End If

        Select Case HKEY
            Case REGTOPKEY.HKEY_CURRENT_USER
                RegKey = "HKEY_CURRENT_USER\" & SubKey

            Case REGTOPKEY.HKEY_LOCAL_MACHINE
                RegKey = "HKEY_LOCAL_MACHINE\" & SubKey

        End Select


        vName = My.Computer.Registry.GetValue(RegKey, KeyName, Nothing)

        If vName Is Nothing Then
            Return False
        Else
            Value = vName
            Return True
        End If

    End Function

    ''' <summary>
    ''' Prefers the parent window, then the first window of the editor's main window class, and
    ''' finally the handle itself; the result is 0 only when all three are 0.
    ''' </summary>
    Public Function GetTopHidemaruHwnd(ByVal HidemaruHandle As Integer) As Integer

        Dim lngHMHandle As Integer = 0

        lngHMHandle = GetParent(HidemaruHandle)

        If lngHMHandle = 0 Then
            lngHMHandle = FindWindow("Hidemaru32Class", Nothing)
        End If

        If lngHMHandle = 0 Then
            lngHMHandle = HidemaruHandle
        End If

        Return lngHMHandle

    End Function

    ''' <summary>
    ''' In debug mode nothing changes and 0 is returned. In tab mode with major version 8 or higher
    ''' it climbs GetParent to the topmost ancestor. With SetMode it makes the dialog owned by that
    ''' window and disables it, returning the earlier enabled state, or -1 when the window was
    ''' already disabled, so the caller can tell whether this call disabled it. Without SetMode it
    ''' re-enables the window only if it is disabled and refocuses the client. Outside tab mode it
    ''' only sets the owner.
    ''' </summary>
    Public Function SetDialogShowMode(ByVal HidemaruHwnd As Integer, ByVal DialogHwnd As Integer, ByVal SetMode As Boolean) As Integer

        Dim lngRet As Integer
        Dim tmpHwnd As Integer

        If pbolDebugFlg = True Then
            Return 0
        End If

        If pclsHM.Major >= 8 And GetTabMode() Then
            Do
                tmpHwnd = GetParent(HidemaruHwnd)
                If tmpHwnd = 0 Then
                    Exit Do
                Else
                    HidemaruHwnd = tmpHwnd
                End If
            Loop

            lngRet = IsWindowEnabled(HidemaruHwnd)

            If SetMode Then
                If lngRet <> 0 Then
                    If DialogHwnd <> 0 Then
                        SetWindowLong(DialogHwnd, GWL_HWNDPARENT, HidemaruHwnd)
                    End If
                    EnableWindow(HidemaruHwnd, 0)
                    Return lngRet
                Else
                    If DialogHwnd <> 0 Then
                        SetWindowLong(DialogHwnd, GWL_HWNDPARENT, HidemaruHwnd)
                    End If
                    Return -1
                End If
            Else
                If lngRet = 0 Then
                    EnableWindow(HidemaruHwnd, 1)
                    pclsHM.SetClientFocus(HMT_HWnd)
                End If
            End If
        Else
            If DialogHwnd <> 0 Then
                ' Off Windows user32 is missing: the editor is another process, so no owner is set.
                Try
                    SetWindowLong(DialogHwnd, GWL_HWNDPARENT, HidemaruHwnd)
                Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
                End Try
            End If
        End If

        Return 0

    End Function

    ''' <summary>
    ''' Turns the window's edge coordinates into a Location and Size in the caller's Rectangle, and
    ''' returns False if an error is raised on the way.
    ''' </summary>
    Public Function WindowRect(ByVal HMHandle As Integer, ByRef HMRECT As Rectangle) As Boolean

        On Error GoTo Exit_Err

        Dim lpRect As RECT
        Dim p As Point
        Dim s As Size

        GetWindowRect(HMHandle, lpRect)

        p.X = lpRect.Left
        p.Y = lpRect.Top

        s.Width = lpRect.Right - lpRect.Left
        s.Height = lpRect.Bottom - lpRect.Top

        HMRECT.Location = p
        HMRECT.Size = s

        Return True

Exit_Err:

        Return False

    End Function

    ''' <summary>
    ''' Places the form centred horizontally and one third of the way down within the editor
    ''' window's bounds. Width is limited to 3/4 of the primary screen and height likewise, and the
    ''' minimums of 400 and 266 are applied after those caps, so they win on small screens. For
    ''' example, with the editor at (100,50) sized 1600x1000, a 1920x1080 screen and a 400x300 form,
    ''' the caps give 1440x810 and the form goes to X=(1440-400)/2+100=620, Y=(810-300)/3+50=170.
    ''' </summary>
    Public Function ShowCenter(ByVal AForm As Form) As Boolean

        Dim lpRect As RECT
        Dim RectX As Integer = 0
        Dim RectY As Integer = 0
        Dim RectW As Integer = 0
        Dim RectH As Integer = 0

        On Error Resume Next

        If AForm Is Nothing Then
            Return False
        End If

        ' The parent of HMT_HWnd is stored in the shared HM_HWnd and reused on later calls.
        If HM_HWnd = 0 Then
            HM_HWnd = GetParent(HMT_HWnd)
        End If

        If HM_HWnd = 0 Then
            Return False
        End If

        GetWindowRect(HM_HWnd, lpRect)

        RectX = lpRect.Left
        RectY = lpRect.Top

        RectW = lpRect.Right - lpRect.Left
        If RectW > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width * 3 \ 4 Then
            RectW = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width * 3 \ 4
        End If
        If RectW < 400 Then
            RectW = 400
        End If

        RectH = lpRect.Bottom - lpRect.Top
        If RectH > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height * 3 \ 4 Then
            RectH = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height * 3 \ 4
        End If
        If RectH < 266 Then
            RectH = 266
        End If


        AForm.SetBounds(CInt((RectW - AForm.Width) / 2 + RectX),
                    CInt((RectH - AForm.Height) / 3 + RectY),
                         AForm.Width, AForm.Height)

        Return True

    End Function

    ''' <summary>
    ''' Tab mode is bit 0 of TabEdit, read with 0 as the default, so for example 3 gives True and 2
    ''' gives False.
    ''' </summary>
    Public Function GetTabMode() As Boolean
        Dim lng As Integer = 0

        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = REGSUBKEY_HIDEMARU_ENV
        pclsREG.GetValue(REGKEY_TABEDIT, 0, lng)

        Return ((lng And 1) <> 0)

    End Function

    ''' <summary>
    ''' PostMessage queues the message without waiting; True means only that it was queued.
    ''' </summary>
    Public Function ChangeToolbarHeight(ByVal Hwnd As Integer) As Boolean

        If PostMessage(Hwnd, WM_REARRANGE_WINDOW, 0, 0) = 0 Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' The command code travels in wParam with lParam 0. The code 4113 is first logged along with
    ''' the toolbar address bar text.
    ''' </summary>
    Public Function SendCommand(ByVal hwnd As Integer, ByVal CommandCode As Integer, Optional ByRef lParam As Integer = 0) As Boolean

        If CommandCode = 4113 Then
            InfoErrorLog("HMCLS:SC:UA(" & pfrmToolbarWin.AddressBar.Text & ")")
        End If

        Try
            If PostMessage(hwnd, WM_COMMAND, CommandCode, 0) = 0 Then
                Return False
            End If
        Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
            ' Without user32: a window of this process gets the command from its message loop.
            Dim win As Control = Control.FromHandle(New IntPtr(hwnd))
            If win Is Nothing Then Return False
            Dim msg As Message = Message.Create(win.Handle, WM_COMMAND, New IntPtr(CommandCode), IntPtr.Zero)
            ' Control.WndProc is protected, so reflection calls it; BeginInvoke runs it later on
            ' the control's UI thread, and True is returned once it has been queued.
            win.BeginInvoke(New Action(Sub() GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(win, New Object() {msg})))
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Checks only that the handle is non-zero, not that such a window exists.
    ''' </summary>
    Public Function CheckHidemaruHwnd(ByVal Hwnd As Integer) As Boolean

        If Hwnd = 0 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Returns the characters after the first three; for versions below 650 they are returned as a number.
    ''' </summary>
    ReadOnly Property Revision()
        Get
            Dim strVersion As String = ""

            ' The registry is read again on each access. For versions at or above 650 the tail is
            ' returned as text with leading zeros kept, so "89100" gives "00"; "64910" gives the
            ' number 10.
            strVersion = GetVersion()
            If 650 > CShort(Left(strVersion, 3)) Then
                Return Val(Mid(strVersion, 4))
            Else
                Return Mid(strVersion, 4)
            End If

        End Get
    End Property

    ''' <summary>
    ''' Returns only the first character as an Object, for example "8" for "89100";
    ''' SetDialogShowMode compares it with 8.
    ''' </summary>
    ReadOnly Property Major()
        Get
            Return Left(GetVersion(), 1)
        End Get
    End Property

    ''' <summary>
    ''' The extension keeps its dot, so "a.txt" gives ".txt". The file type is the data read from
    ''' that extension's subkey with the value-name argument omitted; "Default" is returned when the
    ''' name has no dot or nothing is read.
    ''' </summary>
    Public Function GetFileType(ByVal FileName As String) As String

        Dim Pos As Integer = 0
        Dim Ext As String = ""
        Dim Typ As String = ""

        Pos = InStrRev(FileName, ".")
        If Pos = 0 Then
            Return "Default"
        Else
            Ext = Mid(FileName, Pos)
            If Ext = "" Then
                Return "Default"
            End If
        End If

        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = "Software\Hidemaruo\Hidemaru\" & Ext
        pclsREG.GetValue(, "", Typ)

        If Typ = "" Then
            Return "Default"
        Else
            Return Typ
        End If

    End Function

    ''' <summary>
    ''' The Default type is looked up under a different subkey path from named types; 0 is the
    ''' fallback.
    ''' </summary>
    Public Function FileType_Backup(ByVal FileType As String) As Integer

        Dim lng As Integer = 0

        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        If FileType = "Default" Then
            pclsREG.SubKey = "Software\Hidemaruo\Hidemaru\Default"
        Else
            pclsREG.SubKey = "Software\Hidemaruo\Hidemaru\Config\" & FileType
        End If
        pclsREG.GetValue("Backup", 0, lng)
        Return lng

    End Function

    Public Function IntensiveBackup() As Boolean

        Dim lng As Integer = 0

        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = REGSUBKEY_HIDEMARU_ENV
            .GetValue("IntensiveBackup", 0, lng)
        End With

        If lng = 0 Then
            Return False
        Else
            Return True
        End If

    End Function

    Public Function BackupPath() As String

        Dim strPath As String = ""

        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = REGSUBKEY_HIDEMARU_ENV
            .GetValue("BackupPath", "", strPath)
        End With

        Return strPath

    End Function

    ''' <summary>
    ''' Reads the packed BackupEnv value with &amp;H300 as the default and returns one field. For
    ''' Series, bits 8-15 are divided down, reduced by &amp;H100 and wrapped back by adding
    ''' &amp;H100, so &amp;H300 gives 3-256=-253, then 3, always within 0-255. The flag cases return
    ''' the masked bit itself (16, 32 or 64), not 1. Any other mode returns the whole value.
    ''' </summary>
    Public Function BackupEnv(ByVal Mode As HM_BACKUPENV) As Integer

        Dim lng As Integer = 0
        Dim sv As Integer = 0

        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = REGSUBKEY_HIDEMARU_ENV
            .GetValue("BackupEnv", &H300, lng)
        End With

        Select Case Mode
            Case HM_BACKUPENV.Series
                sv = CInt(((lng And &HFF00) / &H100) - &H100)
                If sv < 0 Then
                    sv = sv + &H100
                End If
                Return sv
            Case HM_BACKUPENV.HowTo
                Return (lng And &HF)
            Case HM_BACKUPENV.MakeDir
                Return (lng And &H10)
            Case HM_BACKUPENV.Intensiveflg
                Return (lng And &H40)
            Case HM_BACKUPENV.Intensive
                Return (lng And &H20)
            Case Else
                Return lng
        End Select

    End Function

    ''' <summary>
    ''' Checks the cases in order: 0 when bit &amp;H20 is clear, 1 when IntensiveBackup is set, 2
    ''' when the whole value is below &amp;H10000 and 3 otherwise. For example, &amp;H320 with
    ''' IntensiveBackup off gives 2. Each check reads the registry again.
    ''' </summary>
    Public Function BackupType() As Integer

        If BackupEnv(HM_BACKUPENV.Intensive) = 0 Then
            Return 0
        ElseIf IntensiveBackup() Then
            Return 1
        ElseIf BackupEnv(CType(-1, HM_BACKUPENV)) < &H10000 Then
            Return 2
        Else
            Return 3
        End If

    End Function

End Class
