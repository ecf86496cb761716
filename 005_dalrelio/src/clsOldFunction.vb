' Wraps user32 and kernel32 calls for Windows Forms code: finding windows by title prefix or class
' name, forcing a window to the foreground, flipping style bits, reading system colours, and
' naming a window's executable, plus a Unix-time string converter. Window handles travel as 32-bit
' integers between these methods, so a handle returned by either SearchWindow can be passed
' straight to SetForceForegroundWindow, IsTopMost or GetExeFileName. The class keeps no instance
' state, so its methods can be called in any order. GetExeFileName and GetSystemColor fall back to
' framework APIs when the native library or entry point cannot be loaded.
Imports System.Runtime.InteropServices

Public Class clsOldFunction
    Private Declare Function GetSysColor Lib "user32" (ByVal nIndex As Int32) As Int32
    Private Declare Function GetWindowLong Lib "user32" Alias _
        "GetWindowLongA" (ByVal hwnd As Int32, ByVal nIndex As Int32) As Int32
    Private Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Int32, ByVal nIndex As Int32, ByVal dwNewLong As Int32) As Int32
    Private Declare Function GetWindow Lib "user32" (ByVal hwnd As Int32, ByVal wCmd As Int32) As Int32
    Private Declare Function GetModuleFileName Lib "kernel32" Alias "GetModuleFileNameA" (ByVal hModule As Int32, ByVal lpFileName As String, ByVal nSize As Int32) As Int32
    Private Declare Function GetWindowWord Lib "user32" (ByVal hwnd As Int32, ByVal nIndex As Int32) As Int16
    Private Declare Function GetClassName Lib "user32" Alias "GetClassNameA" (ByVal hwnd As Int32, ByVal lpClassName As String, ByVal nMaxCount As Int32) As Int32
    Private Declare Function GetWindowThreadProcessId Lib "user32" (ByVal hwnd As Integer, ByRef lpdwProcessId As Integer) As Integer
    Private Declare Function AttachThreadInput Lib "user32" (ByVal idAttach As Integer, ByVal idAttachTo As Integer, ByVal fAttach As Integer) As Integer
    ''' <summary>
    ''' Declared ByRef so the GET action can write the current value into the caller's variable.
    ''' </summary>
    Private Declare Function SystemParametersInfo Lib "user32" Alias "SystemParametersInfoA" (ByVal uiAction As Integer, ByVal uiParam As Integer, ByRef pvParam As Integer, ByVal fWinIni As Integer) As Integer
    ''' <summary>
    ''' Same entry point declared ByVal, because the SET action takes the new value itself in
    ''' pvParam rather than a pointer to it.
    ''' </summary>
    Private Declare Function SystemParametersInfoValue Lib "user32" Alias "SystemParametersInfoA" (ByVal uiAction As Integer, ByVal uiParam As Integer, ByVal pvParam As Integer, ByVal fWinIni As Integer) As Integer
    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Integer) As Integer
    Private Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As Integer, ByVal lpstring As String, ByVal cch As Integer) As Integer
    Private Declare Function GetDesktopWindow Lib "user32" () As Integer
    Private Declare Function GetCurrentThreadId Lib "kernel32" () As Integer
    Private Const GWL_STYLE = -16
    Private Const GWL_EXSTYLE = (-20)

    Private Const WS_EX_TOPMOST As Long = &H8
    Private Const TVS_NOTOOLTIPS = &H80             '//don't display
    '定数
    Private Const GW_HWNDNEXT As Short = 2
    Private Const GW_CHILD As Short = 5
    'GetWindowWordの定数
    Const GWW_HINSTANCE As Short = (-6)
    Const SPI_GETFOREGROUNDLOCKTIMEOUT = &H2000  '//8192
    Const SPI_SETFOREGROUNDLOCKTIMEOUT = &H2001   '//8193        

    Public Enum SystemColorIndexConst As Integer
        COLOR_SCROLLBAR = 0
        COLOR_BACKGROUND = 1
        COLOR_ACTIVECAPTION = 2
        COLOR_INACTIVECAPTION = 3
        COLOR_MENU = 4
        COLOR_WINDOW = 5
        COLOR_WINDOWFRAME = 6
        COLOR_MENUTEXT = 7
        COLOR_WINDOWTEXT = 8
        COLOR_CAPTIONTEXT = 9
        COLOR_ACTIVEBORDER = 10
        COLOR_INACTIVEBORDER = 11
        COLOR_APPWORKSPACE = 12
        COLOR_HIGHLIGHT = 13
        COLOR_HIGHLIGHTTEXT = 14
        COLOR_BTNFACE = 15
        COLOR_BTNSHADOW = 16
        COLOR_GRAYTEXT = 17
        COLOR_BTNTEXT = 18
        COLOR_INACTIVECAPTIONTEXT = 19
        COLOR_BTNHIGHLIGHT = 20
        COLOR_ADJ_MAX = 100
        COLOR_ADJ_MIN = -100
    End Enum

    ''' <summary>
    ''' Direction for UnixTime: DECODE turns a date string into seconds since the epoch, and ENCODE
    ''' does the reverse.
    ''' </summary>
    Public Enum UTM
        DECODE
        ENCODE
    End Enum

    Public Enum TVTT
        SHOW
        HIDE
    End Enum

    ''' <summary>
    ''' Returns the first top-level window, in z-order, whose title starts with WindowText, or 0.
    ''' The match is a prefix match, so "Note" also finds a window titled "Notepad". An empty
    ''' WindowText matches the first window enumerated.
    ''' </summary>
    Public Function SearchWindow(ByVal WindowText As String) As Integer

        On Error Resume Next

        Dim TopWnd As Integer
        Dim hwnd As Integer
        Dim TempText As String

        hwnd = 0
        TopWnd = 0
        TempText = ""

        'デスクトップウィンドウのハンドルを取得
        TopWnd = GetDesktopWindow()
        'デスクトップウィンドウの子ウィンドウのハンドルを取得
        hwnd = GetWindow(TopWnd, GW_CHILD)
        While hwnd <> 0
            ' The 256-space buffer must be refilled on each pass because GetWindowText writes into
            ' it in place. Characters after its null terminator stay spaces, so a search text
            ' longer than the title takes in that null and fails to match.
            TempText = Space(256)
            GetWindowText(hwnd, TempText, 255)
            If WindowText = Microsoft.VisualBasic.Left(TempText, Len(WindowText)) Then
                SearchWindow = hwnd
                Exit Function
            End If
            hwnd = GetWindow(hwnd, GW_HWNDNEXT)
        End While

        SearchWindow = 0

    End Function

    ''' <summary>
    ''' Lets this thread bring another window to the front. Its input is first attached to the
    ''' foreground window's thread, and the foreground lock timeout is saved, set to PTime (0 here)
    ''' and then restored around the SetForegroundWindow call. The detach must mirror the attach, or
    ''' the two threads stay joined.
    ''' </summary>
    Public Sub SetForceForegroundWindow(ByVal hwnd As Integer)
        Dim fwnd As Integer
        Dim ftid As Integer
        Dim ctid As Integer
        Dim Ret As Integer
        Dim PTime As Integer
        Dim PBeforTime As Integer

        Dim dummy As Integer
        fwnd = GetForegroundWindow()
        ftid = GetWindowThreadProcessId(fwnd, dummy)
        ctid = GetCurrentThreadId()
        If ftid <> ctid Then
            Call AttachThreadInput(ctid, ftid, 1)
        End If
        ' The fWinIni of 0 keeps the timeout change out of the user profile, so only the live
        ' setting changes.
        Ret = SystemParametersInfo(SPI_GETFOREGROUNDLOCKTIMEOUT, 0, PBeforTime, 0)
        Ret = SystemParametersInfoValue(SPI_SETFOREGROUNDLOCKTIMEOUT, 0, PTime, 0)
        Ret = SetForegroundWindow(hwnd)
        Ret = SystemParametersInfoValue(SPI_SETFOREGROUNDLOCKTIMEOUT, 0, PBeforTime, 0)
        If ftid <> ctid Then
            Call AttachThreadInput(ctid, ftid, 0)
        End If
    End Sub

    ''' <summary>
    ''' Resolves the owning process ID from the window and returns that process's full exe path. If
    ''' that fails, it returns the process name plus ".exe", and if that also fails, an empty
    ''' string.
    ''' </summary>
    Public Function GetExeFileName(ByVal hwnd As Integer) As String
        Dim tmp As String
        Dim Buf As String
        Dim Ret As Integer

        Buf = ""
        tmp = ""
        Ret = 0

        Buf = Space(255)
        '実行ファイル名の取得
        Try
            Dim Pid As Integer
            Call GetWindowThreadProcessId(hwnd, Pid)
            Try
                Buf = System.Diagnostics.Process.GetProcessById(Pid).MainModule.FileName & vbNullChar
            Catch
                ' MainModule fails across 32/64-bit processes; the process name still names the exe.
                Try
                    Buf = System.Diagnostics.Process.GetProcessById(Pid).ProcessName & ".exe" & vbNullChar
                Catch
                    Buf = ""
                End Try
            End Try
            Ret = Len(Buf)
        Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
            ' Without user32/kernel32, only a window of this process is known: its exe is this
            ' program's.
            If Control.FromHandle(New IntPtr(hwnd)) Is Nothing OrElse Reflection.Assembly.GetEntryAssembly() Is Nothing Then Return ""
            Return Reflection.Assembly.GetEntryAssembly().Location
        End Try
        If Ret = 0 Then
            Return ""
        End If

        ' Buf always ends in a null, so this cuts at the first one. For example, "x.exe" plus a
        ' null gives InStr 6, and Left keeps 5 characters.
        Ret = InStr(1, Buf, vbNullChar)
        Buf = Microsoft.VisualBasic.Left(Buf, Ret - 1)
        Return Buf

    End Function

    ''' <summary>
    ''' Sets TVS_NOTOOLTIPS for HIDE and clears it for SHOW by rewriting the whole style word. The
    ''' Refresh call then repaints the tree with the new style.
    ''' </summary>
    Public Sub TV_SetNoToolTip(ATreeView As TreeView, Flg As TVTT)
        '========================================================================================
        '　機能：ＴｒｅｅＶｉｅｗコントロールのツールチップを補正する

        '　引数：ATreeView  - (INPUT)ＴｒｅｅＶｉｅｗコントロール
        '　　　：Flg   - 1:表示する 0:表示しない

        '　備考：ツールチップがランダムで表示される問題を回避する
        '========================================================================================
        Dim Style As Integer
        Dim hwnd As Integer

        Style = GetWindowLong(ATreeView.Handle, GWL_STYLE)

        Select Case Flg
            Case TVTT.SHOW
                ' Any nonzero And result counts as True, so Xor clears the bit only when it is
                ' already set.
                If Style And TVS_NOTOOLTIPS Then
                    Style = Style Xor TVS_NOTOOLTIPS
                End If
            Case TVTT.HIDE
                ' Not binds before And, so this tests that the bit is currently clear before Or
                ' sets it.
                If Not Style And TVS_NOTOOLTIPS Then
                    Style = Style Or TVS_NOTOOLTIPS
                End If
        End Select
        Call SetWindowLong(ATreeView.Handle, GWL_STYLE, Style)
        '再表示
        Call ATreeView.Refresh()


    End Sub
    ''' <summary>
    ''' ウィンドウが最前面かどうか？
    ''' </summary>
    ''' <param name="ParentHwnd">対象のウィンドウハンドル</param>
    ''' <returns>true:最前面 false:それ以外</returns>
    ''' <remarks></remarks>
    Public Function IsTopMost(ByVal ParentHwnd As Integer) As Boolean
        ' WS_EX_TOPMOST lives in the extended style word (GWL_EXSTYLE), not the normal style word.
        If CBool(GetWindowLong(ParentHwnd, GWL_EXSTYLE) And WS_EX_TOPMOST) = True Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' システムの色を返す
    ''' </summary>
    ''' <param name="ColorIndex"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSystemColor(ColorIndex As SystemColorIndexConst) As Integer

        ' GetSysColor returns a Win32 COLORREF laid out as 0x00BBGGRR, and ColorTranslator.ToWin32
        ' in the fallback produces the same layout.
        Dim Code As Integer
        Try
            Code = GetSysColor(ColorIndex)
        Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
            ' Without user32, the framework's colour of that index (COLOR_SCROLLBAR to COLOR_BTNHIGHLIGHT).
            Dim known() As KnownColor = {KnownColor.ScrollBar, KnownColor.Desktop, KnownColor.ActiveCaption, KnownColor.InactiveCaption,
                KnownColor.Menu, KnownColor.Window, KnownColor.WindowFrame, KnownColor.MenuText, KnownColor.WindowText,
                KnownColor.ActiveCaptionText, KnownColor.ActiveBorder, KnownColor.InactiveBorder, KnownColor.AppWorkspace,
                KnownColor.Highlight, KnownColor.HighlightText, KnownColor.Control, KnownColor.ControlDark, KnownColor.GrayText,
                KnownColor.ControlText, KnownColor.InactiveCaptionText, KnownColor.ControlLightLight}
            Code = ColorTranslator.ToWin32(Color.FromKnownColor(known(ColorIndex)))
        End Try
        Return Code

    End Function

    ''' <summary>
    ''' The result is a string in both directions. Any error, or a Mode outside the enum, leaves the
    ''' return value as Nothing, because On Error Resume Next skips the failing assignment.
    ''' </summary>
    Public Function UnixTime(NowTime As String, Mode As UTM) As String
        On Error Resume Next

        Select Case Mode
            Case UTM.DECODE
                UnixTime = DateDiff(DateInterval.Second, ParseDateTimeExact("1970/01/01 00:00:00"), ParseDateTimeExact(NowTime))
            Case UTM.ENCODE
                ' If the epoch string parses to midnight on 1 January 1970, NowTime "90" gives
                ' "1970/01/01 00:01:30". Fractional seconds go through CDbl before DateAdd.
                UnixTime = Format(DateAdd(DateInterval.Second, CDbl(NowTime), ParseDateTimeExact("1970/01/01 00:00:00")), "yyyy/MM/dd HH:mm:ss")
        End Select

    End Function

    ''' <summary>
    ''' Finds the first direct child of ParentHwnd whose class name equals TargetClassName exactly,
    ''' or returns 0. Grandchildren are not searched.
    ''' </summary>
    Public Function SearchWindow(ParentHwnd As Integer, TargetClassName As String) As Integer

        Dim hwnd As Integer
        Dim ClassName As String
        Dim Ret As Integer

        hwnd = 0
        ClassName = ""
        Ret = 0

        hwnd = GetWindow(ParentHwnd, GW_CHILD)
        While hwnd <> 0
            ClassName = Space(255)
            ' GetClassName returns the number of characters copied, so Left with Ret gives the
            ' exact name without padding. A failed call returns 0, which matches only an empty
            ' target.
            Ret = GetClassName(hwnd, ClassName, Len(ClassName))
            If TargetClassName = Microsoft.VisualBasic.Left(ClassName, Ret) Then
                SearchWindow = hwnd
                Exit Function
            End If
            hwnd = GetWindow(hwnd, GW_HWNDNEXT)
        End While

        SearchWindow = 0

    End Function

End Class
