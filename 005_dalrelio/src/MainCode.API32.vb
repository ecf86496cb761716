Imports System.Runtime.InteropServices

Partial Module MainCode

#Region "Windows API"
    '----[ WinAPI ]-------------------------------------------------------------------------------------------
    ''' <summary>
    ''' ウインドウ操作関数 
    ''' </summary>
    ''' <remarks>
    ''' FindWindowExA
    ''' </remarks>
    ''' <param name="hWnd1"></param>
    ''' <param name="hWnd2"></param>
    ''' <param name="lpsz1"></param>
    ''' <param name="lpsz2"></param>
    ''' <returns></returns>
    ''' <remarks>Hwndが１つ目のパラメータですが整数型なので注意</remarks>
    Public Declare Function FindWindowEx Lib "user32" Alias "FindWindowExA" (ByVal hWnd1 As Integer, ByVal hWnd2 As Integer, ByVal lpsz1 As String, ByVal lpsz2 As String) As Integer

    ''' <summary>
    ''' ウインドウ操作関数
    ''' </summary>
    ''' <remarks>GetParent</remarks>
    ''' <param name="hwnd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Declare Function GetParentAPI Lib "user32" Alias "GetParent" (ByVal hwnd As Integer) As Integer
    ' Without user32: the parent control of a window of this process; any other window counts as
    ' a top-level window, which has no parent.
    Public Function GetParent(ByVal hwnd As Integer) As Integer
        Try
            Return GetParentAPI(hwnd)
        Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
            Dim ctlHost As Control = Control.FromHandle(New IntPtr(hwnd))
            Return If(ctlHost Is Nothing OrElse ctlHost.Parent Is Nothing, 0, ctlHost.Parent.Handle.ToInt32)
        End Try
    End Function

    ''' <summary>
    ''' ウインドウ操作関数
    ''' </summary>
    ''' <remarks>SetParent</remarks>
    ''' <param name="hWndChild"></param>
    ''' <param name="hWndNewParent"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Declare Function SetParent Lib "user32" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer

    ''' <summary>
    ''' スリープ処理
    ''' </summary>
    ''' <remarks></remarks>
    Private Declare Sub Sleep32 Lib "kernel32" Alias "Sleep" (ByVal dwMilliseconds As Integer)
    ' Without kernel32 the framework waits the same way.
    Public Sub Sleep(ByVal dwMilliseconds As Integer)
        Try : Sleep32(dwMilliseconds) : Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException : Threading.Thread.Sleep(dwMilliseconds) : End Try
    End Sub

    ''' <summary>
    ''' 時間関連
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Declare Function GetTickCountAPI Lib "kernel32" Alias "GetTickCount" () As Integer
    ' Where kernel32 is missing, the framework's count of milliseconds since start.
    Public Function GetTickCount() As Integer
        Try
            Return GetTickCountAPI()
        Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
            Return Environment.TickCount
        End Try
    End Function

    ''' <summary>
    ''' ウインドウ属性処理
    ''' </summary>
    ''' <param name="hwnd"></param>
    ''' <param name="nIndex"></param>
    ''' <param name="dwNewLong"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer

    ''' <summary>
    ''' クラス名称取得
    ''' </summary>
    ''' <param name="hwnd"></param>
    ''' <param name="lpClassName"></param>
    ''' <param name="nMaxCount"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Declare Function GetClassName Lib "user32" Alias "GetClassNameA" (ByVal hwnd As Integer, ByVal lpClassName As String, ByVal nMaxCount As Integer) As Integer

    ''' <summary>
    ''' フォーカス設定
    ''' </summary>
    ''' <param name="hwnd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Declare Function ApiSetFocus Lib "user32" Alias "SetFocus" (ByVal hwnd As Integer) As Integer

    ''' <summary>
    ''' コントロールの有効化関数
    ''' </summary>
    ''' <param name="hwnd"></param>
    ''' <param name="fEnable"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Declare Function EnableWindow Lib "user32" (ByVal hwnd As Integer, ByVal fEnable As Integer) As Integer

    ''' <summary>
    ''' キーステイト取得関数
    ''' </summary>
    ''' <param name="nVirtKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Declare Function GetKeyState Lib "user32" (ByVal nVirtKey As Integer) As Integer

    ''' <summary>
    ''' ウィンドウテキストの長さ取得
    ''' </summary>
    ''' <param name="hwnd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Declare Function GetWindowTextLength Lib "user32" Alias "GetWindowTextLengthA" (ByVal hwnd As Integer) As Integer

    ''' <summary>
    ''' ウィンドウフォアグランド
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Declare Function GetForegroundWindow Lib "user32" () As Integer

    ''' <summary>
    ''' ウィンドウメッセージのポスト
    ''' </summary>
    ''' <param name="hwnd"></param>
    ''' <param name="wMsg"></param>
    ''' <param name="wParam"></param>
    ''' <param name="lParam"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Declare Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    ''' <summary>
    ''' ウィンドウの状態関係
    ''' </summary>
    ''' <param name="hwnd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Declare Function IsWindowVisible Lib "user32" (ByVal hwnd As Integer) As Integer

    ''' <summary>
    ''' ウィンドウをフォアグラウンドへ持ってくる
    ''' </summary>
    ''' <param name="hwnd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Integer) As Integer

    ''' <summary>
    ''' PeekMessageオプション
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum PeekMsgOption As Integer
        ''' <summary>
        ''' メッセージはキューから削除されない
        ''' </summary>
        ''' <remarks></remarks>
        PM_NOREMOVE = &H0
        ''' <summary>
        ''' メッセージはキューから削除される
        ''' </summary>
        ''' <remarks></remarks>
        PM_REMOVE = &H1
    End Enum

    ''' <summary>
    ''' メッセージ構造体
    ''' </summary>
    ''' <remarks>windows.hから転記</remarks>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure MSG
        Friend hwnd As Integer
        Friend message As Integer
        Friend wParam As Integer
        Friend lParam As Integer
        Friend time As Integer
        Friend pt_x As Integer
        Friend pt_y As Integer
    End Structure

    ''' <summary>
    ''' メッセージ取得関数
    ''' </summary>
    ''' <param name="lpMsg"></param>
    ''' <param name="hwnd"></param>
    ''' <param name="wMsgFilterMin"></param>
    ''' <param name="wMsgFilterMax"></param>
    ''' <param name="wRemoveMsg"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DllImport("user32.dll", EntryPoint:="PeekMessage", SetLastError:=True)> _
    Public Function PeekMessage(ByRef lpMsg As MSG, ByVal hwnd As Integer, ByVal wMsgFilterMin As Integer, ByVal wMsgFilterMax As Integer, ByVal wRemoveMsg As PeekMsgOption) As Boolean
    End Function

    ''' <summary>
    ''' システムメニュー取得関数
    ''' </summary>
    ''' <param name="hwnd"></param>
    ''' <param name="bRevert"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Declare Function GetSystemMenu Lib "user32" (ByVal hwnd As Integer, ByVal bRevert As Integer) As Integer

    ''' <summary>
    ''' メニュー追加関数
    ''' </summary>
    ''' <param name="hMenu"></param>
    ''' <param name="wFlags"></param>
    ''' <param name="wIDNewItem"></param>
    ''' <param name="lpNewItem"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Declare Function AppendMenu Lib "user32" Alias "AppendMenuA" (ByVal hMenu As Integer, ByVal wFlags As Integer, ByVal wIDNewItem As Integer, ByVal lpNewItem As String) As Integer

    ''' <summary>
    ''' メニュー削除関数
    ''' </summary>
    ''' <param name="hMenu"></param>
    ''' <param name="nPosition"></param>
    ''' <param name="wFlags"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Declare Function DeleteMenu Lib "user32" (ByVal hMenu As Integer, ByVal nPosition As Integer, ByVal wFlags As Integer) As Integer

    ''' <summary>
    ''' メニューを描画関数
    ''' </summary>
    ''' <param name="hwnd"></param>
    ''' <returns></returns>
    ''' <remarks>メニューに追加を行った際に見かけ上 反映させる必要があるので</remarks>
    Public Declare Function DrawMenuBar Lib "user32" (ByVal hwnd As Integer) As Integer

    ''' <summary>
    ''' メニュー設定関数
    ''' </summary>
    ''' <param name="hMenu"></param>
    ''' <param name="wIDEnableItem"></param>
    ''' <param name="wEnable"></param>
    ''' <returns></returns>
    ''' <remarks>EnableMenuItemはメニューの使用可・不可状態を設定する関数</remarks>
    Public Declare Function EnableMenuItem Lib "user32" (ByVal hMenu As Integer, ByVal wIDEnableItem As Integer, ByVal wEnable As Integer) As Integer

    '----[ 定数定義 ]-----------------------------------------------------------------------------------------
    Public Const GWL_STYLE As Short = -16
    Public Const GWL_EXSTYLE As Short = -20
    Public Const GWL_HWNDPARENT As Short = -8
    Public Const WS_CHILD As Integer = &H40000000
    Public Const WS_EX_TOPMOST As Integer = &H8
    Public Const WS_POPUP As Integer = &H80000000
    Public Const WS_CLIPSIBLINGS As Integer = &H4000000
    Public Const WS_CLIPCHILDREN As Integer = &H2000000
    Public Const WS_BORDER As Integer = &H800000
    Public Const WS_DLGFRAME As Integer = &H400000
    Public Const WS_SYSMENU As Integer = &H80000
    Public Const WS_THICKFRAME As Integer = &H40000
    Public Const WS_OVERLAPPED As Integer = &H0
    Public Const WS_VISIBLE As Integer = &H10000000
    '
    Public Const DS_SETFONT As Integer = &H40    '  User specified font for Dlg controls
    Public Const DS_MODALFRAME As Integer = &H80 '  Can be combined with WS_CAPTION

    Public Const SW_HIDE As Short = 0
    Public Const SW_SHOWNORMAL As Short = 1
    Public Const SW_NORMAL As Short = 1
    Public Const SW_SHOWNOACTIVATE As Short = 4
    Public Const SW_SHOW As Short = 5

    Public Const SWP_NOSIZE As Integer = &H1

    '定数
    Public Const PM_REMOVE As Integer = 1

    Public Const WM_PAINT As Integer = &HF
    Public Const WM_QUIT As Integer = &H12  ' メッセージ・ループの終了
    Public Const WM_SYSKEYDOWN As Integer = &H104
    Public Const WM_KEYDOWN = &H100                      '// キーが押された瞬間(シフトキーは押されない時のWM)
    Public Const WM_CHAR = &H102
    Public Const WM_KEYUP As Integer = &H101
    Public Const WM_SYSCHAR As Integer = &H106
    Public Const WM_SYSKEYUP As Integer = &H105

    Public Const VK_LSHIFT As Integer = 160
    Public Const VK_RSHIFT As Integer = 161
    Public Const VK_CONTROL As Integer = 17
    Public Const VK_MENU As Integer = 18
    Public Const VK_SHIFT As Integer = 16
    Public Const VK_F4 As Integer = 115
    Public Const VK_ESCAPE As Integer = 27

    Public Const WM_MOUSEWHEEL As Integer = &H20A


    Public Const MIIM_CHECKMARKS As Integer = &H8
    Public Const MIIM_DATA As Integer = &H20
    Public Const MIIM_ID As Integer = &H2
    Public Const MIIM_STATE As Integer = &H1
    Public Const MIIM_STRING As Integer = &H40
    Public Const MIIM_TYPE As Integer = &H10
    Public Const MIIM_SUBMENU As Integer = &H4

    Public Const MF_CHECKED As Integer = 8
    Public Const MF_HILITE As Integer = 128
    Public Const MF_MENUBARBREAK As Integer = 32
    Public Const MF_RIGHTJUSTIFY As Integer = 16384
    Public Const MF_SEPARATOR As Integer = 2048
    Public Const MF_STRING As Integer = 0
    Public Const MF_UNCHECKED As Integer = 0
    Public Const MF_BYCOMMAND As Integer = 0

    Public Const MFS_CHECKED As Integer = 8
    Public Const MFS_GRAYED As Integer = 3
    Public Const MFS_DISIBLED As Integer = 3
    Public Const MFS_HILITE As Integer = 128
    Public Const MFS_UNHILITE As Integer = 0
    Public Const MFS_UNCHEKCED As Integer = 0
    Public Const MFT_RADIOCHECK As Integer = 512
    Public Const MFT_RIGHTJUSTIFY As Integer = 16384
    Public Const MFS_DEFAULT = &H1000
    Public Const MFS_ENABLED As Integer = 0


#End Region

End Module
