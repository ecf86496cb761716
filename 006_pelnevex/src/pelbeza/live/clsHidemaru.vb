' Wraps a running text editor's window handles and its per-user registry settings so callers can
' drive the editor from outside. Window helpers walk the parent and child chains through Win32
' calls to find the editor's top window or client pane, move focus, disable and re-enable the
' editor around a dialog, and post commands to it. GetVersion builds a version string that Major
' and Revision slice, and SetDialogShowMode checks Major and GetTabMode to choose its path. Most
' settings are read through the shared pclsREG object, whose HKEY and SubKey are set just before
' each GetValue call, so every reader states both itself. The backup readers decode one packed
' integer bit by bit.
Namespace pelbeza.live
Public Class clsHidemaru
#Region "Windowsメッセージ定数"
    ''' <summary>
    ''' Win32 message and window-index values; the GW_ values pick the step direction in GetWindow.
    ''' </summary>
    Private Const WM_USER As Integer = 1024
    Private Const WM_COMMAND As Integer = &H111
    Private Const WM_SETREDRAW As Integer = &HB

    Private Const ERROR_SUCCESS = 0 'Windows API 成功コード
    Private Const GWL_HWNDPARENT As Short = -8
    Private Const GWW_HINSTANCE As Short = (-6)
    Private Const GW_HWNDNEXT As Short = 2
    Private Const GW_CHILD As Short = 5

#End Region

    'レジストリ格納場所
    Private Const REGSUBKEY_HIDEMARU = "Software\Hidemaruo\Hidemaru"
    ''' <summary>
    ''' Subkeys under the current-user root: Env holds the tab and backup flags, and Config holds
    ''' the per-file-type settings used by FileType_Backup.
    ''' </summary>
    Private Const REGSUBKEY_HIDEMARU_ENV = "Software\Hidemaruo\Hidemaru\Env"
    Private Const REGSUBKEY_HIDEMARU_CONF = "Software\Hidemaruo\Hidemaru\Config"

    ''' <summary>
    ''' GetVersion reads this value, and GetTabMode reads REGKEY_TABEDIT below it.
    ''' </summary>
    Private Const REGKEY_VERSION = "RegVer"   '修正日2021/09/30
    Private Const REGKEY_TABEDIT = "TabEdit"  '修正日2021/09/30

    ''' <summary>
    ''' PostMessage queues the message and returns at once, so its nonzero result means only that
    ''' the message was queued, not that it was handled.
    ''' </summary>
    Private Declare Function PostMessage Lib "user32" _
        Alias "PostMessageA" (
       ByVal hwnd As Integer,
       ByVal wMsg As Integer,
       ByVal wParam As Integer,
       ByVal lParam As Integer) As Integer

    Private Declare Function SendMessage Lib "user32" Alias _
        "SendMessageA" (ByVal hwnd As Integer,
                        ByVal wMsg As Integer,
                        ByVal wParam As Integer,
                        ByVal lParam As Integer) As Integer

    Private Declare Function GetParent Lib "user32" (ByVal hwnd As _
                                         Integer) As Integer


    ''' <summary>
    ''' With GWL_HWNDPARENT this call sets a window's owner, which keeps the dialog above the owner
    ''' and ties it to that window.
    ''' </summary>
    Private Declare Function SetWindowLong Lib "user32" Alias _
     "SetWindowLongA" (ByVal hwnd As Integer,
         ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer

    Private Declare Function EnableWindow Lib "user32" (ByVal hwnd As _
                             Integer, ByVal fEnable As Integer) As Integer

    Private Declare Function FindWindow Lib "user32" Alias _
        "FindWindowA" (ByVal lpClassName As String,
                       ByVal lpWindowName As String) As Integer

    ''' <summary>
    ''' Aliased so that it does not clash with any other SetFocus name in scope.
    ''' </summary>
    Private Declare Function ApiSetFocus Lib "user32" _
        Alias "SetFocus" (ByVal hwnd As Integer) As Integer

    ''' <summary>
    ''' Field order matches the Win32 RECT layout, because GetWindowRect fills it by reference.
    ''' </summary>
    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    ''' <summary>
    ''' Predefined registry root values. GetRegValue turns only HKEY_CURRENT_USER and
    ''' HKEY_LOCAL_MACHINE into path prefixes.
    ''' </summary>
    Private Enum REGTOPKEY As Integer
        HKEY_CLASSES_ROOT = &H80000000
        HKEY_CURRENT_USER = &H80000001
        HKEY_LOCAL_MACHINE = &H80000002
        HKEY_USERS = &H80000003
        HKEY_PERFORMANCE_DATA = &H80000004
        HKEY_CURRENT_CONFIG = &H80000005
        HKEY_DYN_DATA = &H80000006
    End Enum

    ''' <summary>
    ''' All handles pass as 32-bit Integer, and the ANSI variants take plain String buffers.
    ''' </summary>
    Private Declare Function GetWindow Lib "user32" Alias "GetWindow" (ByVal hwnd As Integer, ByVal wCmd As Integer) As Integer
    Private Declare Function GetClassName Lib "user32" Alias "GetClassNameA" (ByVal hwnd As Integer, ByVal lpClassName As String, ByVal nMaxCount As Integer) As Integer
    Private Declare Function IsWindowEnabled Lib "user32" Alias "IsWindowEnabled" (ByVal hwnd As Integer) As Integer
    Private Declare Function GetWindowRect Lib "user32" (ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer

Public Sub SetClientFocus(ByVal HMHandle As Integer)
        Dim ClientWindowHwnd As Integer = 0
        Dim SearchParentHwnd As Integer = GetParent(HMHandle)
        ' The client window is searched for among the children of the handle's parent, or of the
        ' handle itself when it is top-level. The 32-bit class name is tried first, then the
        ' 64-bit one.
        If SearchParentHwnd = 0 Then
            SearchParentHwnd = HMHandle
        End If
        ClientWindowHwnd = SearchWindow(SearchParentHwnd, "HM32CLIENT")
        If ClientWindowHwnd = 0 Then
            ClientWindowHwnd = SearchWindow(SearchParentHwnd, "HM64CLIENT")
        End If
        If ClientWindowHwnd <> 0 Then
            ' The handle that SetFocus returns, which is the window that had focus before,
            ' overwrites the local and is not used.
            ClientWindowHwnd = ApiSetFocus(ClientWindowHwnd)
        End If
    End Sub

    ''' <summary>
    ''' Returns the first direct child of ParentHwnd whose window class equals TargetClassName, or 0
    ''' when none matches; grandchildren are never searched.
    ''' </summary>
    Private Function SearchWindow(ByVal ParentHwnd As Integer, ByVal TargetClassName As String) As Integer
        Const MaxLenStr As Integer = 255
        Dim WindowsHwnd As Integer = 0
        Dim RetStr As String = ""
        Dim RetLen As Integer = 0

        ' GW_CHILD gives the first child, and GW_HWNDNEXT then steps through its siblings until
        ' GetWindow returns 0.
        WindowsHwnd = GetWindow(ParentHwnd, GW_CHILD)

        Do Until WindowsHwnd = 0
            ' A fresh 255-space buffer for each child, because GetClassName writes into it in
            ' place.
            RetStr = Space(MaxLenStr)
            RetLen = GetClassName(WindowsHwnd, RetStr, Len(RetStr))

            ' GetClassName returns the number of characters copied, so Left trims off the padding;
            ' a failed call returns 0, which gives an empty string that never equals a non-empty
            ' target.
            If TargetClassName = Left(RetStr, RetLen) Then
                Return WindowsHwnd
            End If

            WindowsHwnd = GetWindow(WindowsHwnd, GW_HWNDNEXT)
        Loop

        Return 0

    End Function
    '-----------------------------------------------------------------------------------
    ' 関数     ：GetVersion
    '-----------------------------------------------------------------------------------
    Private Function GetVersion() As String
        Dim RetValue As String = ""
        Dim FilePath As String = ""
        Dim RevInt As Integer = 0
        '--------------------------------------------------------------
        ' 2016/08/12
        '保存されてるバージョンレジストリを最優先
        '--------------------------------------------------------------
        RevInt = 0
        ' The stored RegVer value takes priority, and the install path is only consulted when that
        ' value reads as 0.
        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = REGSUBKEY_HIDEMARU
            .GetValue(REGKEY_VERSION, 0, RevInt)
        End With
        If RevInt = 0 Then
            'インストールパスから取得
            FilePath = GetHidemaruFilePath()
            If FilePath <> "" Then
                '秀丸マクロからバージョンを取得
                RetValue = GetFileVersionInfo(FilePath)
                ' A null FileVersion compares equal to "" in VB, so a file with no version
                ' resource also falls back to the fixed "711".
                If RetValue <> "" Then
                    RetValue = RetValue.Replace(".", "")
                Else
                    RetValue = "711"
                End If
            Else
                RetValue = "711"
            End If
        Else
            ' A stored value is rendered in hex, for example &H8990 gives "8990".
            RetValue = Hex(RevInt)
        End If

        ' When the first three characters are below 650, the rest is read as hex and appended in
        ' decimal, for example "6400B" gives "640" & 11, which is "64011".
        If 650 > CInt(Mid(RetValue, 1, 3)) Then
            RetValue = Mid(RetValue, 1, 3) & Val("&H" & Mid(RetValue, 4))
        End If



        Return RetValue
    End Function

    Private Function GetFileVersionInfo(ByVal FileName As String) As String
        Dim FileVersionInfo As System.Diagnostics.FileVersionInfo
        FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(FileName)
        ' A file with no version resource yields Nothing here, and GetVersion then uses its
        ' fallback.
        Return FileVersionInfo.FileVersion
    End Function
    Private Function CheckFile(ByVal Filename As String) As Boolean
        On Error Resume Next
        If My.Computer.FileSystem.FileExists(Filename) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Looks in the uninstall entries under the local-machine root, trying the first product key
    ''' and then the second. It returns the full path to the matching exe only when that file
    ''' exists, and "" otherwise.
    ''' </summary>
    Private Function GetHidemaruFilePath() As String
        '秀丸がインストールされている場所をレジストリから探す。
        Dim InstallPath As String = ""
        Dim SubKey As String = ""
        Dim KeyName As String = ""

        SubKey = "Software\Microsoft\Windows\CurrentVersion\Uninstall\Hidemaru"
        KeyName = "InstallLocation"
        ' InstallPath is passed into an Object ByRef parameter, and VB copies the value back into
        ' the String.
        GetRegValue(REGTOPKEY.HKEY_LOCAL_MACHINE, SubKey, KeyName, "", InstallPath)
        If InstallPath = "" Then
            SubKey = "Software\Microsoft\Windows\CurrentVersion\Uninstall\Maruo"
            KeyName = "InstallLocation"
            GetRegValue(REGTOPKEY.HKEY_LOCAL_MACHINE, SubKey, KeyName, "", InstallPath)
            If InstallPath = "" Then
                Return ""
            Else
                InstallPath = InstallPath & "\maruo.exe"
                If CheckFile(InstallPath) Then
                    Return InstallPath
                End If
            End If
        Else
            InstallPath = InstallPath & "\hidemaru.exe"
            If CheckFile(InstallPath) Then
                Return InstallPath
            End If
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Reads one value through My.Computer.Registry. Value is set to DefValue first, so on every
    ''' False return the caller still holds the default.
    ''' </summary>
    Private Function GetRegValue(ByVal HKEY As REGTOPKEY, ByVal SubKey As String, ByVal KeyName As String, ByVal DefValue As Object, ByRef Value As Object) As Boolean
        ' With Resume Next, any exception in the read skips ahead; TempValue stays Nothing and the
        ' function returns False.
        On Error Resume Next
        Dim TempValue As Object
        Dim FinalSubKey As String = ""

        Value = DefValue
        If HKEY = 0 Then
            Return False
        End If
        If SubKey = "" Then
            Return False
        End If

        ' Any other root leaves FinalSubKey empty, so the read fails and ends as False.
        Select Case HKEY
            Case REGTOPKEY.HKEY_CURRENT_USER
                FinalSubKey = "HKEY_CURRENT_USER\" & SubKey
            Case REGTOPKEY.HKEY_LOCAL_MACHINE
                FinalSubKey = "HKEY_LOCAL_MACHINE\" & SubKey
        End Select
        ' GetValue returns Nothing both when the key is missing and when the value is missing, and
        ' both cases count as failure.
        TempValue = My.Computer.Registry.GetValue(FinalSubKey, KeyName, Nothing)
        If TempValue Is Nothing Then
            Return False
        End If
        Value = TempValue
        Return True
    End Function
    ''' <summary>
    ''' 秀丸のタブバーとツールバーが出ている状態で、秀丸の本体を取得する
    ''' </summary>
    ''' <param name="HidemaruHandle"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTopHidemaruHwnd(ByVal HidemaruHandle As Integer) As Integer
        ' The parent is used first; when there is none, the first top-level window of class
        ' "Hidemaru32Class" is used; when that is also missing, the given handle is returned, so
        ' the result is 0 only when the input is 0 and no such window exists.
        Dim ws As Integer = 0

        ws = GetParent(HidemaruHandle)
        If 0 = ws Then
            ws = FindWindow("Hidemaru32Class", vbNullString)
        End If
        If 0 = ws Then
            ws = HidemaruHandle
        End If
        GetTopHidemaruHwnd = ws
    End Function
    '''<summary>
    ''' ウィンドウを別のダイアログウィンドウに変える
    ''' </summary>
    ''' <param name="DialogHwnd"></param>
    ''' <param name="HidemaruHwnd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SetDialogShowMode(ByVal HidemaruHwnd As Integer, ByVal DialogHwnd As Integer, ByVal SetMode As Boolean) As Integer
        '--------------------------------------------------------------
        ' 2014/09/08 追加
        ' スクリプトからの呼び出しダイアログを秀丸ウィンドウの
        ' ダイアログ始動時に秀丸ウィンドウが操作不能になる件の解
        ' 決策.  SetDialogShowMode
        '--------------------------------------------------------------
        Dim RetBool As Integer = 0
        ' The caller opens the dialog with SetMode True and closes it with SetMode False. The
        ' False path re-enables and refocuses only when the window is still disabled.
        Dim SWL As Integer = 0
        Dim EWND As Integer = 0
        Dim ParentHwnd As Integer = 0
        Dim ws As Integer
        Const GWL_HWNDPARENT As Short = -8

        ' Only in tab mode with Major 8 or above is the handle climbed to the outermost ancestor
        ' and the window disabled; otherwise only the dialog's owner is set.
        If pclsHM.Major >= 8 And GetTabMode() Then
            ' Walks GetParent until it returns 0, so HidemaruHwnd ends at the topmost window in
            ' the chain.
            Do While True
                ws = GetParent(HidemaruHwnd)
                If 0 = ws Then
                    Exit Do
                Else
                    HidemaruHwnd = ws
                End If
            Loop

            RetBool = IsWindowEnabled(HidemaruHwnd)
            If SetMode Then
                '秀丸ウィンドウの禁止と親ウィンドウの設定 

                If RetBool = 0 Then
                    If DialogHwnd <> 0 Then
                        SWL = SetWindowLong(DialogHwnd, GWL_HWNDPARENT, HidemaruHwnd)
                    End If
                    ' -1 tells the caller that the window was already disabled before this call,
                    ' which left it untouched apart from setting the owner.
                    Return -1
                Else
                    If DialogHwnd <> 0 Then
                        SWL = SetWindowLong(DialogHwnd, GWL_HWNDPARENT, HidemaruHwnd)
                    End If
                    EnableWindow(HidemaruHwnd, 0)
                    ' Returns the nonzero IsWindowEnabled result, which tells the caller that this
                    ' call did the disabling.
                    Return RetBool

                End If
            Else
                If RetBool = 0 Then
                    EnableWindow(HidemaruHwnd, 1)
                    ' After re-enabling, focus is moved back into the editor's client pane through
                    ' SetClientFocus.
                    pclsHM.SetClientFocus(HidemaruHwnd)
                End If
            End If
        Else
            ' This path and the SetMode False path have no Return statement, so they give the
            ' function's default value of 0.
            If DialogHwnd <> 0 Then
                Try
                    SWL = SetWindowLong(DialogHwnd, GWL_HWNDPARENT, HidemaruHwnd)
                Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
                    ' No user32 here (not Windows): the dialog is shown without an owner window.
                End Try
            End If
        End If
    End Function
    ''' <summary>
    ''' Turns the edge coordinates from GetWindowRect into a location and a size; for example Left
    ''' 100 and Right 900 give X 100 and Width 800.
    ''' </summary>
    Public Function WindowRect(ByVal HMHandle As Integer, ByRef HMRECT As Rectangle) As Boolean
        ' An exception jumps to ErrorHandler, and the function returns False.
        On Error GoTo ErrorHandler
        Dim RetBool As Integer = 0
        Dim tmpRect As New RECT
        Dim tmpPoint As New Point
        Dim tmpSize As New Size

        RetBool = GetWindowRect(HMHandle, tmpRect)
        tmpPoint.X = tmpRect.Left
        tmpPoint.Y = tmpRect.Top
        tmpSize.Width = tmpRect.Right - tmpRect.Left
        tmpSize.Height = tmpRect.Bottom - tmpRect.Top

        HMRECT.Location = tmpPoint

        HMRECT.Size = tmpSize

        Return True
ErrorHandler:
        Return False
    End Function

    Public Function GetTabMode() As Boolean
        Dim BackupEnv As Integer = 0
        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = REGSUBKEY_HIDEMARU_ENV
            .GetValue(REGKEY_TABEDIT, 0, BackupEnv)
        End With
        ' Only bit 0 of TabEdit counts: a stored 3 gives True and a stored 2 gives False.
        If 0 = (BackupEnv And 1) Then
            Return False
        Else : Return True
        End If
    End Function
#Region "共通デフォルト値"
    ''' <summary>
    ''' The message number is kept as Decimal, and VB narrows it to Integer when it is passed to
    ''' PostMessage.
    ''' </summary>
    Private Const WM_REARRANGE_WINDOW As Decimal = 1239
#End Region
    Public Function ChangeToolbarHeight(ByVal Hwnd As Integer) As Boolean
        Dim RetInt As Integer = 0
        ' Posts with zero wParam and lParam and does not wait; True means only that the message
        ' was queued.
        RetInt = PostMessage(Hwnd, WM_REARRANGE_WINDOW, 0, 0)
        If 0 = RetInt Then
            Return False
        Else
            Return True
        End If
    End Function
    Public Function SendCommand(ByVal hwnd As Integer,
            ByVal CommandCode As Integer,
            Optional ByRef lParam As Integer = 0) As Boolean
        Dim RetInt As Integer = 0

        If CommandCode = 4113 Then
        End If
        ' The command code goes in wParam with lParam 0; the optional lParam argument is not
        ' passed on.
        RetInt = PostMessage(hwnd, WM_COMMAND, CommandCode, 0)

        If 0 = RetInt Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Function CheckHidemaruHwnd(ByVal Hwnd As Integer) As Boolean
        Dim RetValue As String = ""
        ' Only a zero handle is rejected; the window itself is not checked.
        If Hwnd = 0 Then
            Return False
        End If
        Return True
    End Function

    Public ReadOnly Property Revision()
        Get
            Dim RetValue As String = ""
            RetValue = GetVersion()
            ' Uses the same below-650 test as GetVersion: "64011" gives the number 11, while
            ' "89900" gives the string "00".
            If 650 > CShort(Left(RetValue, 3)) Then
                Return Val(Mid(RetValue, 4))
            Else
                Return Mid(RetValue, 4)
            End If
        End Get
    End Property

    Public ReadOnly Property Major()
        Get
            Dim RetValue As String = ""
            RetValue = GetVersion()
            ' Only the first character is taken, so "89900" gives "8"; SetDialogShowMode compares
            ' this with 8.
            Return Left(RetValue, 1)
        End Get
    End Property

    Public Function GetFileType(ByVal FileName As String) As String
        Dim RetValue As String
        Dim Temp As Integer = 0
        Dim Temp2 As String = ""
        Dim Temp3 As String = ""

        ' Searches for the last dot, so "a.b.txt" gives ".txt", and a name with no dot maps to
        ' "Default".
        Temp = InStrRev(FileName, ".", , vbBinaryCompare)

        If Temp = 0 Then
            GetFileType = "Default"
            Exit Function
        End If

        Temp2 = Mid(FileName, Temp)

        If Temp2 = "" Then
            GetFileType = "Default"
            Exit Function
        End If

        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Hidemaruo\Hidemaru\" & Temp2
            ' Name and default are omitted, and the result goes into Temp3, which stays "" when
            ' nothing is found.
            .GetValue(, , Temp3)
        End With

        If Temp3 = "" Then
            GetFileType = "Default"
            Exit Function
        End If

        GetFileType = Temp3
    End Function

    Public Function FileType_Backup(ByVal FileType As String) As Integer
        Dim ReturnValue As Integer = 0

        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            ' "Default" is read from its own key, and every other type is read under Config, for
            ' example Config\.txt.
            If FileType = "Default" Then
                .SubKey = "Software\Hidemaruo\Hidemaru\Default"
            Else
                .SubKey = "Software\Hidemaruo\Hidemaru\Config\" & FileType
            End If
            ' Missing values read as 0.
            .GetValue("Backup", 0, ReturnValue)
        End With

        Return ReturnValue
    End Function

    Public Function IntensiveBackup() As Boolean
        Dim ReturnValue As Integer = 0

        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = REGSUBKEY_HIDEMARU_ENV
            .GetValue("IntensiveBackup", 0, ReturnValue)
        End With

        ' Any nonzero stored value counts as True.
        If ReturnValue = 0 Then
            Return False
        Else : Return True
        End If
    End Function

    Public Function BackupPath() As String
        Dim ReturnValue As String = ""

        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = REGSUBKEY_HIDEMARU_ENV
            .GetValue("BackupPath", "", ReturnValue)
        End With

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Selects which field of the packed BackupEnv value BackupEnv returns; any other number, such
    ''' as the -1 used by BackupType, returns the raw value.
    ''' </summary>
    Public Enum HM_BACKUPENV
        Series
        HowTo
        MakeDir
        Intensiveflg
        Intensive
    End Enum
    Public Function BackupEnv(ByVal Mode As HM_BACKUPENV) As Integer
        Dim ReturnValue As Integer = 0
        Dim FlgReturnValue As Integer = 0

        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = REGSUBKEY_HIDEMARU_ENV
            ' When the value is missing, 768 (&H300) is used.
            .GetValue("BackupEnv", 768, ReturnValue)
        End With

        Select Case Mode

            Case HM_BACKUPENV.Series
                ' Bits 8 to 15 are shifted down and 256 is subtracted, which always gives a
                ' negative number, so the next step adds 256 back; 768 gives 3.
                FlgReturnValue = ((ReturnValue And &HFF00) / 256) - 256
                If FlgReturnValue < 0 Then
                    FlgReturnValue = FlgReturnValue + 256
                End If
                Return FlgReturnValue
            Case HM_BACKUPENV.HowTo
                ' The low four bits are returned, so 768 gives 0.
                Return ReturnValue And ((2 ^ 4) - 1)
            Case HM_BACKUPENV.MakeDir
                ' These cases return the masked bit itself (16, 64 or 32) or 0, not 1, so callers
                ' should test for nonzero.
                Return ReturnValue And 16 '2 ^ 4
            Case HM_BACKUPENV.Intensiveflg
                Return ReturnValue And 64 '2 ^ 6
            Case HM_BACKUPENV.Intensive
                Return ReturnValue And 32 '2 ^ 5
            Case Else
                Return ReturnValue
        End Select

    End Function


    Public Function BackupType() As Integer

        Dim ReturnValue As Integer = 0

        ' The result is 0 when bit 5 is clear, and 1 when the IntensiveBackup value is set.
        ' Otherwise the raw value decides: 800 (768 plus 32) is below 65536 and gives 2, while
        ' 65568 (&H10020) has a bit above 15 set and gives 3.
        If BackupEnv(HM_BACKUPENV.Intensive) = 0 Then
            Return 0
        End If

        If Me.IntensiveBackup Then Return 1

        ' -1 matches no named mode, so the Case Else branch returns the whole raw value.
        ReturnValue = BackupEnv(-1)
        If ReturnValue < 65536 Then '2^16=65536
            Return 2
        Else
            Return 3
        End If

    End Function

End Class
End Namespace
