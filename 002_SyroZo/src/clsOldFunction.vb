' Wraps user32, kernel32 and psapi calls behind instance methods that take raw Integer window
' handles. They force a window to the foreground, read the executable path of a window's process,
' switch tree-view tooltips on or off, test the topmost extended style, read system colours and
' search a window's direct children by class name. UnixTime adds a string conversion between dates
' and seconds counted from 1970/01/01 00:00:00. The class keeps no state of its own, so the
' methods can be called in any order. Each call releases what it takes before it returns, such as
' the process handle in GetExeFileName or the thread input link and lock timeout in
' SetForceForegroundWindow.
Imports Microsoft.Win32


Public Class clsOldFunction

    '################################################################################
    ' 
    '    <<< クラス内定義ブロック >>>
    ' 
    '################################################################################
    ' ---- APIウィンドウ・メッセージ定数定義 ----
    Private Declare Function GetSysColor _
                            Lib "user32" (ByVal nIndex As Integer) As Integer
    'ターゲットウィンドウ,親ウィンドウのハンドル
    Private Declare Function GetForegroundWindow Lib "user32" () As Integer
    'ウィンドウ情報取得
    Private Declare Function GetWindowLong Lib "user32" _
                                           Alias "GetWindowLongA" _
                                           (ByVal hwnd As Integer, _
                                            ByVal nIndex As Integer) As Integer
    'ウィンドウ情報設定
    Private Declare Function SetWindowLong Lib "user32" _
                                           Alias "SetWindowLongA" _
                                           (ByVal hwnd As Integer, _
                                            ByVal nIndex As Integer, _
                                            ByVal dwNewLong As Integer) As Integer
    'ウィンドウから別のウィンドウへの位置関係から指定の物のハンドルを得る
    Private Declare Function GetWindow Lib "user32" _
                                       (ByVal hwnd As Integer, _
                                        ByVal wCmd As Integer) As Integer
    'ウィンドウのカレントディレクトリのパスとEXE名を得る
    Private Declare Function GetModuleFileName Lib "kernel32" _
                                               Alias "GetModuleFileNameA" _
                                               (ByVal hModule As Integer, _
                                                ByVal lpFileName As String, _
                                                ByVal nSize As Integer) As Integer
    'インスタンスハンドルを得る
    Private Declare Function GetWindowWord Lib "user32" _
                                           Alias "GetWindowWord" _
                                           (ByVal hwnd As Integer, _
                                            ByVal nIndex As Integer) As Short
    'ウィンドウのクラス名を得る
    Private Declare Function GetClassName Lib "user32" _
                                          Alias "GetClassNameA" _
                                          (ByVal hwnd As Integer, _
                                           ByVal lpClassName As String, _
                                           ByVal nMaxCount As Integer) As Integer

    ''' <summary>
    ''' Returns the id of the thread that created the window; the process id comes back through the
    ''' ByRef argument.
    ''' </summary>
    Private Declare Function GetWindowThreadProcessId Lib "user32" _
                                                      (ByVal hwnd As Integer, _
                                                       ByRef lpdwProcessId As Integer) As Integer

    ''' <summary>
    ''' Links the input state of two threads when fAttach is 1 and unlinks it when fAttach is 0;
    ''' SetForceForegroundWindow uses it so its thread shares the foreground thread's input queue
    ''' while it switches windows.
    ''' </summary>
    Private Declare Function AttachThreadInput Lib "user32" _
                                               (ByVal idAttach As Integer, _
                                                ByVal idAttachTo As Integer, _
                                                ByVal fAttach As Integer) As Integer

    ''' <summary>
    ''' Reading form of the API: pvParam is ByRef, so SPI_GETFOREGROUNDLOCKTIMEOUT writes the
    ''' current timeout into the caller's Integer.
    ''' </summary>
    Private Declare Function SystemParametersInfo Lib "user32" _
                                                  Alias "SystemParametersInfoA" _
                                                  (ByVal uiAction As Integer, _
                                                   ByVal uiParam As Integer, _
                                                   ByRef pvParam As Integer, _
                                                   ByVal fWinIni As Integer) As Integer

    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Integer) As Integer

    Private Declare Function GetCurrentThreadId Lib "kernel32" () As Integer

    ''' <summary>
    ''' Same entry point declared with pvParam as a plain IntPtr, because
    ''' SPI_SETFOREGROUNDLOCKTIMEOUT takes the new timeout as the pointer value itself, not through
    ''' a pointer.
    ''' </summary>
    Private Declare Function SystemParametersInfoValue Lib "user32" _
                                                       Alias "SystemParametersInfoA" _
                                                       (ByVal uiAction As Integer, _
                                                        ByVal uiParam As Integer, _
                                                        ByVal pvParam As IntPtr, _
                                                        ByVal fWinIni As Integer) As Integer

    ''' <summary>
    ''' Returns 0 on failure; GetExeFileName checks for that before asking for the module name, and
    ''' closes any nonzero handle with CloseHandle.
    ''' </summary>
    Private Declare Function OpenProcess Lib "kernel32" _
                                         (ByVal dwDesiredAccess As Integer, _
                                          ByVal bInheritHandle As Integer, _
                                          ByVal dwProcessId As Integer) As Integer

    ''' <summary>
    ''' With hModule 0 this fills lpFileName with the path of the process's main executable and
    ''' returns the number of characters copied, or 0 on failure.
    ''' </summary>
    Private Declare Function GetModuleFileNameEx Lib "psapi" _
                                                 Alias "GetModuleFileNameExA" _
                                                 (ByVal hProcess As Integer, _
                                                  ByVal hModule As Integer, _
                                                  ByVal lpFileName As String, _
                                                  ByVal nSize As Integer) As Integer

    Private Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Integer) As Integer

    ''' <summary>
    ''' Access requested from OpenProcess in GetExeFileName; if the target process refuses it,
    ''' OpenProcess returns 0 and the method returns an empty string.
    ''' </summary>
    Private Const PROCESS_QUERY_INFORMATION_VM_READ As Integer = &H410

    '################################################################################
    ' 
    '    <<< 内部処理 ＝＞ ブロック >>>
    ' 
    '################################################################################
    Public Enum SystemColorIndexConst
    ''' <summary>
    ''' Each member is passed unchanged to GetSysColor as nIndex; GetSystemColor gives the two
    ''' COLOR_ADJ members no special handling.
    ''' </summary>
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
    ' --[クラス内定数定義]----------------------------------------------------------------------
    Enum TVTT
        ''' <summary>
        ''' TV_SetNoToolTip clears the TVS_NOTOOLTIPS bit for SHOW and sets it for HIDE.
        ''' </summary>
        SHOW = 0                                    'ノーマル表示
        HIDE = 1                                    'ツールチップ非表示
    End Enum
    '+++ライブラリー内定数定義 ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '+++ユーザー定数定義
    ' ---クラス内列挙体定数定義--------------------------------------------------------
    Enum UTM
        ''' <summary>
        ''' UnixTime maps DECODE to date-to-seconds and ENCODE to seconds-to-date; any other Mode
        ''' makes it return Nothing.
        ''' </summary>
        DECODE = 0                                  'NowTime To UnixTime
        ENCODE = 1                                  'UnixTime To NowTime
    End Enum
    ' +++ 一般定数
    '注意ウィンドウスタイル
    Private Const GWL_STYLE As Integer = (-16)       'GetWindowLong API用定数
    ''' <summary>
    ''' Index of the extended style value read by IsTopMost.
    ''' </summary>
    Private Const GWL_EXSTYLE As Integer = (-20)     'GetWindowLong API用に追加
    ''' <summary>
    ''' Declared Long, so the And in IsTopMost widens GetWindowLong's Integer result to Long before
    ''' it is compared with 0.
    ''' </summary>
    Private Const WS_EX_TOPMOST As Long = &H8L       '常に前面へ WinAPI用に追加
    'ツリービューのツールチップのテキスト非表示
    Private Const TVS_NOTOOLTIPS As Integer = &H80
    'ウィンドウリスト順へのアクセス定数
    Private Const GW_HWNDNEXT As Short = 2          'GetWindowに指定する列挙体定数
    'ウィンドウ親子間のアクセス定数
    Private Const GW_CHILD As Short = 5             'GetWindowに指定する列挙体定数
    'インスタンスハンドル取得
    Private Const GWW_HINSTANCE As Short = (-6)      'GetWindowWordに指定する用定数
    'フォアグラウンドウィンドウ作成定数
    Private Const SPI_GETFOREGROUNDLOCKTIMEOUT As Integer = &H2000
    ''' <summary>
    ''' Used with SystemParametersInfoValue to set the lock timeout to 0 and then restore it around
    ''' the SetForegroundWindow call.
    ''' </summary>
    Private Const SPI_SETFOREGROUNDLOCKTIMEOUT As Integer = &H2001
    '+++ライブラリー内変数定義 ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '#################################################################################
    ' 
    '    <<< 権限変更ブロック >>>
    ' 
    '#################################################################################
    ' ※隠しフォームがフォアグラウンドとなる現象が見られる
    'システムのフォアグラウンドロック時間を０にし、非フォアグラウンドウィンドウ操作可能
    Public Sub SetForceForegroundWindow(ByVal hwnd As Integer)
        '   SPI_GETFOREGROUNDLOCKTIMEOUT(API)
        '   SetForegroundWindowが行われた時、システムアクティブウィンドウを変更するか否かの設定値
        ' 　フォアグラウンドロック機構無し＝０（デフォルト値：限定期間アクティブ＝20000(ms)  ）
        '【定数】
        '   SPI_SETFOREGROUNDLOCKTIMEOUT(API)
        '   SetForegroundWindowが行われた時、システムアクティブウィンドウを変更するか否かの設定値
        ' 　フォアグラウンドロック機構無し＝０（デフォルト値：限定期間アクティブ＝20000(ms)  ）
        '
        '【適用条件】
        '　フォアグラウンドウィンドウに設定するしたいウィンドウが
        '　このアプリケーションである
        '【変数定義】
        Dim ui As Integer                           ' API引数用
        ' Receives the current lock timeout from the ByRef SystemParametersInfo call, so the same
        ' value can be written back after the switch.
        Dim ost As Integer                          ' API戻り値用Dim
        Dim CurrentThreadId As Integer
        Dim ForegroundthreadId As Integer           ' API戻り値用Dim
        Dim uiDummyPid As Integer                   ' API戻り値用Dim
        Dim hOld As Integer                         ' フォアグラウンドがロックされる時点に表示されていたウィンドウ
        Dim ret As Integer                          ' API戻り値用
        '
        ' ---変数初期設定--------------------------------------------------------------------
        ui = 0
        '
        ' ---現在のフォアグラウンドウィンドウ取得---------------------------------------------
        hOld = GetForegroundWindow
        '
        ' ---現在のフォアグランドスレッドID取得------------------------------------------------
        ForegroundthreadId = GetWindowThreadProcessId(hOld, uiDummyPid)
        '
        ' ---このフォアグラウンドプロセスのスレッドIDを取得------------------------------------
        CurrentThreadId = GetCurrentThreadId()
        'フォアグラウンド保護設定
        If (ForegroundthreadId <> CurrentThreadId) Then
            ' Attaches only when the foreground window belongs to another thread; the same
            ' unchanged condition guards the detach at the end, so attach and detach always come
            ' in pairs.
            Me.AttachThreadInput(CurrentThreadId, ForegroundthreadId, 1)
        End If
        '
        ' ---システムのフォアグラウンドロック時間を保存--------------------------------------
        ret = SystemParametersInfo(SPI_GETFOREGROUNDLOCKTIMEOUT, 0, ost, 0)
        '
        ' ---システムのフォアグラウンドロック時間を０にする----------------------------------
        ret = SystemParametersInfoValue(SPI_SETFOREGROUNDLOCKTIMEOUT, _
                             ui, _
                             IntPtr.Zero, _
                             ui)
        ' Passes the result of the set call (nonzero on success) to InfoErrorLog, tagged CHECK1;
        ' the later steps run whatever that value is.
        InfoErrorLog("CALL HNS:OFCLS:SetForceForegroundWindow(CHECK1:" & ret & ")")
        '
        ' ---他のプロセスのウィンドウをフォアグラウンドにする-------------------------------
        ret = SetForegroundWindow(hwnd)
        '
        ' ---システムのフォアグラウンドロック時間を復元-------------------------------------
        ret = SystemParametersInfoValue(SPI_SETFOREGROUNDLOCKTIMEOUT, _
                             ui, _
                             New IntPtr(ost), _
                             ui)
        ' Detaches the input link only after the saved timeout in ost has been written back;
        ' fWinIni is 0 in both set calls, so the temporary zero timeout is never written to the
        ' user profile.
        If (ForegroundthreadId <> CurrentThreadId) Then
            Me.AttachThreadInput(CurrentThreadId, ForegroundthreadId, 0)
        End If

    End Sub
    '#################################################################################
    ' 
    '    <<< インスタンスハンドル ＝＞ EXEパス ＞＞
    ' 
    '#################################################################################
    Public Function GetExeFileName _
                     (ByVal hwnd As Integer) As String
        '
        Dim ret As Integer
        Dim InstanceHandle As Integer
        Dim buf As String

        ' InstanceHandle stays 0 and is passed as hModule, which selects the main executable
        ' module of the opened process.
        InstanceHandle = 0
        ret = 0
        ' A 255-space buffer that the ANSI GetModuleFileNameEx fills in place; longer paths are
        ' cut to the buffer size.
        buf = Space(255)
        ' ---インスタンスハンドルを得る--------------------------------------------
        Dim pid As Integer
        Dim hProcess As Integer
        ' Only the process id written into pid is used; the thread id that the call returns is
        ' discarded.
        GetWindowThreadProcessId(hwnd, pid)
        hProcess = OpenProcess(PROCESS_QUERY_INFORMATION_VM_READ, 0, pid)
        If hProcess = 0 Then
            Return ""
        End If
        'EXEフルパス名を得る
        ret = GetModuleFileNameEx(hProcess, InstanceHandle, buf, Len(buf))
        ' The handle is closed before ret is checked, so it is released on both the success path
        ' and the failure path.
        CloseHandle(hProcess)
        If ret = 0 Then
            Return ""
        End If
        ' The API writes a null after the path, so cutting at the first null gives the path alone:
        ' a 20-character path gives ret 21, and Left keeps the 20 characters.
        ret = InStr(1, buf, vbNullChar)
        buf = Left(buf, ret - 1)
        Return buf
    End Function
    '#################################################################################
    ' 
    '    <<< TREEVIEWツールチップ表示／非表示
    ' 
    '#################################################################################
    Public Sub TV_SetNoToolTip _
                         (ByVal ATreeView As TreeView, _
                          ByVal Flg As TVTT)

        Dim lStyle As Integer
        '
        lStyle = GetWindowLong(ATreeView.Handle, GWL_STYLE)
        Select Case Flg
            Case TVTT.SHOW
                ' Xor clears the bit only when it is set, so SHOW on a style without the bit
                ' leaves the style unchanged.
                If (lStyle And TVS_NOTOOLTIPS) Then
                    lStyle = lStyle Xor TVS_NOTOOLTIPS  'NOTOOLTIPSスタイルが立っていたら解除
                End If
            Case TVTT.HIDE
                ' Not binds tighter than And, so this test is nonzero only when the bit is clear;
                ' both branches therefore give the same style when repeated.
                If (Not lStyle And TVS_NOTOOLTIPS) Then 'NOTOOLTIPSスタイルが立っていたらスキップ
                    lStyle = lStyle Or TVS_NOTOOLTIPS   'NOTOOLTIPSスタイルを立てる
                End If
        End Select
        '
        SetWindowLong(ATreeView.Handle, GWL_STYLE, lStyle)
        ' The style is written back even when Flg already matched the current state; Refresh then
        ' repaints the control.
        ATreeView.Refresh()
    End Sub
    '#################################################################################
    ' 
    '   <<< ウィンドウの常に前面状態チェック  >>>
    ' 
    '#################################################################################
    Public Function IsTopMost(ByVal ParentHwnd As Integer) As Boolean
        'state 　0:前面状態ではない
        '　　　 -1:前面状態である
        Dim state As Integer
        '
        state = ((GetWindowLong(ParentHwnd, GWL_EXSTYLE) And WS_EX_TOPMOST) <> 0)
        ' The Boolean from the <> test becomes -1 or 0 when stored in the Integer state, so any
        ' set topmost bit maps to True: an extended style of &H8 gives True and &H0 gives False.
        If state = 0 Then
            Return False
        End If
        Return True
    End Function
    '#################################################################################
    ' 
    '    <<< カラーコード ＝＞ オブジェクト表示色 ＞＞
    ' 
    '#################################################################################
    Public Function GetSystemColor(ByVal ColorIndex As SystemColorIndexConst) As Integer
        'オブジェクト表示色を戻す。
        'ColorIndexに該当するカラーコードの色
        Dim returnvalue As Integer
        ' GetSysColor returns a COLORREF with red in the low byte, then green, then blue, so pure
        ' red is &HFF; ColorTranslator.FromWin32 reads it in that order.
        returnvalue = GetSysColor(ColorIndex)
        Return returnvalue
    End Function
    '#################################################################################
    ' 
    '    <<< Unix時間 ⇔ 年月日時分秒 変換 ＞＞
    ' 
    '#################################################################################
    Public Function UnixTime(ByVal NowTime As String, ByVal Mode As UTM) As String
        ' With this handler, an unparsable NowTime skips the assignment, so the function returns
        ' Nothing instead of raising an error.
        On Error Resume Next
        '
        '戻り値
        '   NowTimeをModeに従って変換した文字列
        'When Mode = 0    Datetime -> unixtime        '現在時刻    ⇒  UNIX時間
        'When Mode = 1    unixtime -> Datetime        'UNIX時間    ⇒   現在時刻
        '
        Select Case Mode
            Case UTM.DECODE                         'UnixTime From NowTime
                ' Seconds between the fixed epoch and the given date, both read as local times
                ' with no time-zone shift: 1970/01/02 00:00:00 gives 86400, returned as the String
                ' 86400, and earlier dates give negative counts.
                UnixTime = DateDiff(DateInterval.Second, CDate("1970/01/01 00:00:00"), CDate(NowTime))
                Exit Function
            Case UTM.ENCODE                         'UnixTime To NowTime
                ' Adds the seconds to the epoch and formats the result, so 86400 gives 1970/01/02
                ' 00:00:00.
                UnixTime = Format(DateAdd(DateInterval.Second, CDbl(NowTime), CDate("1970/01/01 00:00:00")), "yyyy/MM/dd HH:mm:ss")
                Exit Function
            Case Else
                Exit Function
        End Select

    End Function
    '#################################################################################
    ' 
    '    <<< ハンドル ＝＞ 子クラスハンドル ＞＞
    ' 
    '#################################################################################
    Public Function SearchWindow _
                     (ByVal ParentHwnd As Integer, _
                      ByVal TargetClassName As String) As Integer

        'この関数の目的
        '指定されたウィンドウの子ウィンドウのうち、指定クラス名を持つ最初のウィンドウのハンドルを返す
        '
        '戻り値
        '０　：該当する子ウィンドウなし
        '≠０：該当する子ウィンドウのハンドル
        Dim ret As Integer
        Dim Buff As String
        Dim hwnd As Integer
        '
        '変数初期設定
        hwnd = 0
        ret = 0
        Buff = ""
        '
        'ターゲット子ウィンドウ存在確認
        hwnd = GetWindow(ParentHwnd, GW_CHILD)
        '
        'ウィンドウ検索ループ
        Do Until hwnd = 0
            ' The buffer is reset on each pass because GetClassName writes into it in place.
            Buff = Space(255)
            'クラスネーム取得
            ret = GetClassName(hwnd, Buff, Len(Buff))
            ' ret is the class-name length without the null, so Left keeps exactly the name; the
            ' first match in Z order wins, and a failed GetClassName (ret 0) matches only an empty
            ' TargetClassName.
            If TargetClassName = Microsoft.VisualBasic.Left(Buff, ret) Then
                Return hwnd
            End If
            hwnd = GetWindow(hwnd, GW_HWNDNEXT)
        Loop
        ' Reached when the sibling chain ends without a match, including when ParentHwnd has no
        ' children.
        Return 0
        '
    End Function

End Class
