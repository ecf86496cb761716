' Collects independent helpers for a WinForms program: window queries through user32, DPAPI
' protection of passwords as Base64, text and URL encoding by code page, process search and
' launch, file icons through shell32 with a framework fallback, and paths of special folders and
' of this program. The class has no instance fields, so each call stands alone and calls can come
' in any order. Several helpers run under On Error Resume Next or a catch-all, and return an empty
' string, Nothing, False or zero instead of throwing, so callers must check return values.
Imports System.Security.Cryptography
Imports System.Text
Imports System.IO
Namespace pelbeza.live
    Public Class clsSystem
        Private Const GWL_STYLE As Integer = (-16)
        Private Const GWL_EXSTYLE As Integer = (-20)
        ''' <summary>
        ''' This is the extended-style bit that marks a window as always on top, and IsTopMost tests
        ''' it against the GWL_EXSTYLE value.
        ''' </summary>
        Private Const WS_EX_TOPMOST As Long = &H8

        ''' <summary>
        ''' These are the ANSI entry points, so strings are marshaled as ANSI text and window
        ''' handles go across as 32-bit integers.
        ''' </summary>
        Private Declare Function SetWindowText Lib "user32" Alias "SetWindowTextA" (ByVal hwnd As Integer, ByVal lpString As String) As Integer

        Private Declare Function GetClassName Lib "user32" Alias "GetClassNameA" (ByVal hwnd As Integer, ByVal lpClassName As String, ByVal nMaxCount As Integer) As Integer
        Private Declare Sub Sleep Lib "kernel32" Alias "Sleep" (ByVal dwMilliseconds As Integer)
        Private Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer
        ''' <summary>
        ''' The field order and the fixed string sizes of 260 and 80 must match the record
        ''' SHGetFileInfo fills, or the fields after hIcon are read from the wrong offsets.
        ''' </summary>
        Private Structure SHFILEINFO
            Public hIcon As IntPtr   ' : icon
            Public iIcon As IntPtr   ' : icoIndex
            Public dwAttributes As Integer  ' : SFGAO_ flags
            <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=260)> Public szDisplayName As String
            <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=80)> Public szTypeName As String
        End Structure

        Private Declare Function SHGetFileInfo Lib "shell32.dll" Alias "SHGetFileInfo" _
        (ByVal pszPath As String, ByVal dwFileAttributes As Integer, _
        ByRef psfi As SHFILEINFO, ByVal cbFileInfo As Integer, _
        ByVal uFlags As Integer) As IntPtr

        Private Declare Function DestroyIcon Lib "user32" (ByVal hIcon As IntPtr) As Integer

        ''' <summary>
        ''' GetSpecialFolder passes these values straight to Environment.GetFolderPath, so each
        ''' member must keep the number of the matching Environment.SpecialFolder.
        ''' </summary>
        Public Enum GSF As Integer
            Desktop = 0
            Favorites = 6
            ApplicationData = 26
            SystemFolder = 37
        End Enum

        ''' <summary>
        ''' ShellEx casts these onto ProcessWindowStyle, whose Normal, Hidden, Minimized and
        ''' Maximized carry the same values 0 to 3.
        ''' </summary>
        Public Enum SHEX As Integer
            shexWSNormal = 0 'ウィンドウ表示状態
            shexWSHidden = 1 '非表示
            shexWSMinimized = 2 '最小化
            shexWSMaximized = 3 '最大化
        End Enum

        ''' <summary>
        ''' These values select the field that GetMyFileInfo returns, and any number without a Case
        ''' there yields -1.
        ''' </summary>
        Public Enum GMFI As Integer
            gmfiVerMajor = 0
            gmfiVerMinor = 1
            gmfiVerBuild = 2
            gmfiFileDescription = 3
            gmfiLegalCopyright = 4
            gmfiFileName = 5
            gmfiPath = 6
            gmfiFullVersion = 10
            gmfiFullVersion2 = 11
        End Enum

        Public Enum GFBSM As Integer
            HEIGHT = 0
            WIDTH = 1
        End Enum
        ''' <summary>
        ''' Each value is a code page number handed to Encoding.GetEncoding by BytesToString and
        ''' StringToBytes.
        ''' </summary>
        Public Enum STRINGENCODETYPE As Integer
            ''' <summary>シフトJIS</summary>
            SHIFTJIS = 932
            ''' <summary>UTF-16</summary>
            UTF16 = 1200
            ''' <summary>ASCII</summary>
            ASCII = 20127
            ''' <summary>JIS</summary>
            JIS = 50220
            ''' <summary>EUC</summary>
            EUC = 51932
            ''' <summary>UTF-8</summary>
            UTF8 = 65001
        End Enum
        Public Enum CPCM As Integer
            ENCODE = 0 '暗号化 PackString→Byte→暗号化→Base64文字列
            DECODE = 1 '複合化 Base64文字列→Byte→複合化→UnPackString
        End Enum

        ''' <summary>
        ''' The flags can be combined with Or before being passed to GetIcon, but SHGFI_ICON must be
        ''' among them for shInfo.hIcon to hold an icon that GetIcon can wrap.
        ''' </summary>
        Public Enum SHGFI As Integer
            'SHGetFileInfoのパラメータuFlagsの値
            SHGFI_SMALLICON = &H1            'アイコンサイズ(小)の取得(SHGFI_ICONと組み合わ
            SHGFI_DISPLAYNAME = &H200        '表示名の取得
            SHGFI_ICON = &H100               'アイコンの取得
            SHGFI_TYPENAME = &H400           'ファイル種別の取得
            SHGFI_OPENICON = &H2S            ' show open icon
        End Enum
        Public Enum FILEENCODETYPE As Integer
            ''' <summary>シフトJIS</summary>
            SHIFTJIS = 932
            ''' <summary>UTF-16</summary>
            UTF16 = 1200
            ''' <summary>ASCII</summary>
            ASCII = 20127
            ''' <summary>JIS</summary>
            JIS = 50220
            ''' <summary>EUC</summary>
            EUC = 51932
            ''' <summary>UTF-8(BOMなし)</summary>
            UTF8 = 65001
        End Enum
        ''' <summary>
        ''' GetWindowLong returns the extended style, and the mask with WS_EX_TOPMOST is compared
        ''' with zero. A True comparison is -1 as a number, so negating it gives 1 for a topmost
        ''' window and 0 otherwise.
        ''' </summary>
        Public Function IsTopMost(ParentHwnd As Integer) As Boolean
            Dim mCtlStyle As Integer = 0
            mCtlStyle = -((GetWindowLong(ParentHwnd, GWL_EXSTYLE) And WS_EX_TOPMOST) <> 0)
            If mCtlStyle = 0 Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' 文字列の暗号化、複合化を行う
        ''' </summary>
        ''' <param name="Password"></param>
        ''' <param name="ConvMode"></param>
        ''' <returns></returns>
        ''' <remarks>Error:返却値にZLSを返す</remarks>
        Public Function ConvPassword2(Password As String, ConvMode As CPCM) As String
            ' Any exception, such as input that is not Base64 or data protected on another
            ' machine, is caught and turned into the empty string, so the empty string is the only
            ' failure signal.
            Try
                ' Empty input returns before Base64 or DPAPI runs, so an empty password stays
                ' empty in both directions.
                If Password = "" Then Return ""
                Select Case ConvMode
                    ' Both branches use LocalMachine scope with no extra entropy. A value encoded
                    ' here therefore decodes only on the same machine, under any account on it.
                    ' The round trip is UTF-8 text, then protected bytes, then Base64.
                    Case CPCM.ENCODE
                        'パスワードをバイト配列に変換
                        Dim data As Byte() = System.Text.Encoding.UTF8.GetBytes(Password)
                        '暗号化（DPAPIを使用）
                        Dim encData As Byte() = System.Security.Cryptography.ProtectedData.Protect(data, Nothing, DataProtectionScope.LocalMachine)
                        'Base64文字列に変換
                        Dim base64 As String = Convert.ToBase64String(encData)
                        Return base64
                        '複合化
                    Case CPCM.DECODE
                        'base64文字列をバイト配列に変換
                        Dim base64 As Byte() = Convert.FromBase64String(Password)
                        '複合化（DPAPIを使用）
                        Dim data As Byte() = System.Security.Cryptography.ProtectedData.Unprotect(base64, Nothing, DataProtectionScope.LocalMachine)
                        '文字列に変換
                        Dim decPassword As String = System.Text.Encoding.UTF8.GetString(data)
                        Return decPassword
                    Case Else
                        Return ""
                End Select
            Catch ex As Exception
                Return ""
            End Try
        End Function
        ''' <summary>
        ''' バイト配列から字列に変換
        ''' </summary>
        ''' <param name="BaseBuf"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function BytesToString(BaseBuf() As Byte, Code As STRINGENCODETYPE) As String
            ' The enum value is used directly as the code page number. Errors, including a Nothing
            ' buffer, are not caught here and reach the caller.
            Dim Buff As String = System.Text.Encoding.GetEncoding(Code).GetString(BaseBuf)
            Return Buff
        End Function
        ''' <summary>
        ''' 文字列→バイト配列
        ''' </summary>
        ''' <param name="BaseString"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function StringToBytes(BaseString As String, Code As STRINGENCODETYPE) As Byte()
            ' Characters with no mapping in the chosen code page are replaced with the encoding's
            ' default replacement character instead of raising an error.
            Dim Byte1() As Byte = System.Text.Encoding.GetEncoding(Code).GetBytes(BaseString)
            Return Byte1
        End Function
        Public Function SetWindowTitle(AHwnd As Integer, NewTitle As String) As Boolean
            Dim Stat As Integer = 0
            ' SetWindowText returns zero on failure, and that zero is mapped to False.
            Stat = SetWindowText(AHwnd, NewTitle)
            If (Stat = 0) Then
                Return False
            Else
                Return True
            End If
        End Function
        Public Function IsOpenWindow(AppModuleName As String, AppTitle As String, AppClassName As String) As Integer
            Dim ps As System.Diagnostics.Process() = Nothing
            Dim p As System.Diagnostics.Process = Nothing
            Dim SearchWord As String = ""
            Dim Mode As Integer = 0
            Dim strBuf As String = ""
            Dim Stat As Integer = 0
            Dim i As Integer = 0

            Dim RetryCount As Integer = 2

            ' Only the first non-empty argument is used, in the order module name, title, class
            ' name. With all three empty, Mode stays 0, no Case matches, and the method returns 0
            ' after its scans.
            If (AppModuleName <> "") Then
                SearchWord = AppModuleName
                Mode = 1
            ElseIf (AppTitle <> "") Then
                SearchWord = AppTitle
                Mode = 2
            ElseIf (AppClassName <> "") Then
                SearchWord = AppClassName
                Mode = 3
            End If

            i = 0
            ' The process list is scanned twice, since RetryCount is 2. Between the scans, pending
            ' messages are processed and the thread pauses about 10 ms, so a window that is just
            ' opening has a chance to appear.
            Do
                ps = System.Diagnostics.Process.GetProcesses()
                For Each p In ps
                    Select Case Mode
                        Case 1
                            Try
                                ' The match ignores case, so a search for APP.EXE finds app.exe.
                                If LCase(p.MainModule.ModuleName) = LCase(SearchWord) Then
                                    ' The IntPtr handle is converted to Integer. A matched process
                                    ' with no main window returns 0, which looks the same as no
                                    ' match.
                                    Return p.MainWindowHandle
                                End If
                            Catch ex As Exception
                                'モジュール情報を取得できないプロセスは対象外
                            End Try
                        Case 2
                            ' The whole title must match, ignoring case, so a partial title does
                            ' not match.
                            If LCase(p.MainWindowTitle) = LCase(SearchWord) Then
                                Return p.MainWindowHandle
                            End If
                            ' Mono gives no process a main window: this process's own windows are looked at.
                            If p.MainWindowHandle = IntPtr.Zero AndAlso p.Id = System.Diagnostics.Process.GetCurrentProcess().Id Then
                                For Each f As Form In Application.OpenForms
                                    ' Only visible forms count, and the first one whose caption
                                    ' matches is returned as a 32-bit handle.
                                    If f.Visible AndAlso LCase(f.Text) = LCase(SearchWord) Then Return f.Handle.ToInt32()
                                Next
                            End If
                        Case 3
                            ' The 256-space buffer receives the class name, and GetClassName
                            ' returns the number of characters it wrote. Mid keeps just those
                            ' characters, so a return of 7 keeps "Notepad" and a return of 0
                            ' leaves an empty name.
                            strBuf = Space(256)
                            Stat = GetClassName(p.MainWindowHandle, strBuf, Len(strBuf))
                            strBuf = Mid(strBuf, 1, Stat)
                            If LCase(strBuf) = LCase(SearchWord) Then
                                Return p.MainWindowHandle
                            End If
                    End Select
                Next p
                i += 1
                If (i = RetryCount) Then
                    Exit Do
                End If
                Application.DoEvents()
                ' The Win32 Sleep is tried first, and where kernel32 cannot be loaded the
                ' DllNotFoundException falls back to Thread.Sleep for the same 10 ms.
                Try
                    Call Sleep(10)
                Catch ex As DllNotFoundException
                    System.Threading.Thread.Sleep(10)
                End Try
            Loop
            ' Zero means neither scan found a match.
            Return 0
        End Function

        ''' <summary>
        ''' 全角を2byteとしてバイト長を計算して返す
        ''' </summary>
        ''' <param name="TargetString"></param>
        ''' <returns></returns>
        ''' <remarks>マルチバイト文字をShift-JISと仮定する</remarks>
        Public Function LenB(TargetString As String) As Integer
            ' Code page 932 counts single-byte characters as 1 and full-width ones as 2, so "aあ"
            ' gives 3.
            Return System.Text.Encoding.GetEncoding(932).GetByteCount(TargetString)
        End Function

        Public Function IsX64() As Boolean
            On Error Resume Next
            Dim WinPath As String = ""
            Dim SubFolder As String = ""
            ' The presence of a SysWOW64 folder is taken as the sign of a 64-bit system. For
            ' example, C:\Windows leads to a check of C:\Windows\SysWOW64.
            WinPath = GetWindowsFolder()
            SubFolder = WinPath + "\SysWOW64"
            If CheckFolder(SubFolder) = True Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Windowsフォルダのパスを返す
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>最後に\はつかない 要：参照追加 Microsoft.VisualBasic</remarks>
        Public Function GetWindowsFolder() As String
            On Error Resume Next
            Dim SysPath As String = Environment.GetFolderPath(Environment.SpecialFolder.System)
            ' The parent of the system folder is taken as the Windows folder, so
            ' C:\Windows\system32 gives C:\Windows.
            Dim WinPath As String = System.IO.Path.GetDirectoryName(SysPath)
            Return WinPath
        End Function

        ''' <summary>
        ''' キー情報を何番のマスクかを返す
        ''' </summary>
        ''' <param name="KeyEvent"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ConvertMaskKey(ByVal KeyEvent As KeyEventArgs) As Integer
            ' Each modifier sets its own bit: Shift 1, Control 2, Alt 4. Ctrl+Shift gives 3, all
            ' three give 7, and results run from 0 to 7.
            Dim Param As Integer = 0
            If KeyEvent.Shift = True Then Param += 1
            If KeyEvent.Control = True Then Param += 2
            If KeyEvent.Alt = True Then Param += 4
            Return Param
        End Function

        ''' <summary>
        ''' フォームの外枠サイズを取得する
        ''' </summary>
        ''' <param name="Mode"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetFormBorderSize(Mode As GFBSM) As Integer
            ' The 3D border and the plain border sizes are added together, and a Mode outside the
            ' enum returns 0.
            Dim Ret As Integer = 0
            Select Case Mode
                Case GFBSM.HEIGHT
                    Ret = SystemInformation.Border3DSize.Height
                    Ret += SystemInformation.BorderSize.Height
                Case GFBSM.WIDTH
                    Ret = SystemInformation.Border3DSize.Width
                    Ret += SystemInformation.BorderSize.Width
            End Select
            Return Ret
        End Function

        ''' <summary>
        ''' タイトルバーの高さを取得する
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetFormTitleHeight() As Integer
            Return SystemInformation.CaptionHeight
        End Function

        ''' <summary>
        ''' URLエンコードする
        ''' </summary>
        ''' <param name="BaseString"></param>
        ''' <returns></returns>
        ''' <remarks>
        ''' Charset
        ''' * 1 : Shift-JIS(cp 932)  
        ''' * 2 : iso-2022-jp(cp 51932 ※cp50220とは若干違うので注意)  
        ''' * 3 : UTF-8(cp 65001)
        ''' </remarks>
        Public Function URLEncode(BaseString As String, Charset As Int16) As String
            Dim Buf As String = ""
            Dim CharsetNo As Integer = 0
            ' Empty input returns before any encoding is looked up.
            If BaseString = "" Then Return ""
            ' Charset 1, 2 and 3 select code pages 932, 51932 and 65001, and any other number
            ' falls back to 932, the same as 1.
            Select Case Charset
                Case 1
                    CharsetNo = 932
                Case 2
                    CharsetNo = 51932
                Case 3
                    CharsetNo = 65001
                Case Else
                    CharsetNo = 932
            End Select
            ' HttpUtility.UrlEncode turns a space into + and each byte of a non-ASCII character
            ' into a %XX pair. The same text therefore encodes differently under each charset.
            Buf = System.Web.HttpUtility.UrlEncode(BaseString, System.Text.Encoding.GetEncoding(CharsetNo))

            Return Buf
        End Function

        ''' <summary>
        ''' ファイルのアイコンを取得し返す
        ''' </summary>
        ''' <param name="FilePath">ファイルの完全パス</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetIcon(ByVal FilePath As String, ByVal Param As SHGFI) As System.Drawing.Icon
            ' Resume Next lets a missing shell32 or entry point be detected after the call through
            ' Err, instead of being thrown out of the method.
            On Error Resume Next

            Dim sFile As String = FilePath
            Dim shInfo As New SHFILEINFO()
            Dim uFlags As SHGFI = Param
            Dim dwAttr As UInteger = 0
            Dim hImg As IntPtr = SHGetFileInfo(sFile, dwAttr, shInfo, System.Runtime.InteropServices.Marshal.SizeOf(shInfo), uFlags)
            ' Without shell32 the framework gives a file's icon, and a folder a new stock icon.
            If TypeOf Err.GetException() Is DllNotFoundException OrElse TypeOf Err.GetException() Is EntryPointNotFoundException Then
                If IO.File.Exists(sFile) Then Return Drawing.Icon.ExtractAssociatedIcon(sFile)
                ' The stock icon is copied at 16 by 16 pixels, whatever size Param asked for.
                Return New Drawing.Icon(Drawing.SystemIcons.Application, 16, 16)
            End If

            ' A non-zero return means success. The icon is cloned so the managed Icon has its own
            ' copy, and only then is the shell's handle destroyed, since Icon.FromHandle does not
            ' take ownership and the handle would otherwise stay allocated.
            If Not hImg.Equals(IntPtr.Zero) Then
                'アイコンのハンドルを渡して、Iconを作成する
                Dim icon As Drawing.Icon = CType(Drawing.Icon.FromHandle(shInfo.hIcon).Clone(), Drawing.Icon)
                DestroyIcon(shInfo.hIcon)
                Return icon
            Else
                ' Failure gives Nothing, so callers must check the result before using it.
                Return Nothing
            End If
        End Function

        Public Function Base64Encode(ByVal BaseByte() As Byte) As String
            Dim Buf As String = ""
            Buf = Convert.ToBase64String(BaseByte)
            Return Buf
        End Function
        ''' <summary>
        ''' Input that is not valid Base64 raises FormatException here, unlike ConvPassword2, which
        ''' catches it.
        ''' </summary>
        Public Function Base64Decode(Base64String As String) As Byte()
            Dim Buf() As Byte = Convert.FromBase64String(Base64String)
            Return Buf
        End Function
        ''' <summary>
        ''' Shell関数の拡張版
        ''' </summary>
        ''' <param name="Filename">ファイル名</param>
        ''' <param name="CLine">コマンドライン　スペースがある場合は「"」で括る"</param>
        ''' <param name="WindowStyle">ウィンドウの表示状態 0:通常 1:非表示 2:最小化 3:最大化</param>
        ''' <param name="WaitFlg">待機フラグ </param>
        ''' <param name="WaitTime">最大待ち時間 </param>
        ''' <returns>VBのShell関数と異なり　プロセスIDを返します失敗時はゼロ</returns>
        ''' <remarks></remarks>
        Public Function ShellEx(Filename As String, CLine As String, WindowStyle As SHEX, WaitFlg As Boolean, Optional WaitTime As Integer = 0) As Integer
            Dim p As System.Diagnostics.Process = New System.Diagnostics.Process()
            ' A program is found by its path with this platform's separator, so that it loads the
            ' assemblies beside it.
            p.StartInfo.FileName = Filename.Replace("\"c, System.IO.Path.DirectorySeparatorChar)
            p.StartInfo.Arguments = CLine
            p.StartInfo.CreateNoWindow = False
            p.StartInfo.ErrorDialog = True
            p.StartInfo.WindowStyle = CType(WindowStyle, System.Diagnostics.ProcessWindowStyle)
            'コマンドとして設定するファイルを起動する
            p = System.Diagnostics.Process.Start(p.StartInfo)

            ' Process.Start can return Nothing when no new process is started, such as when an
            ' existing process handles the request, and this is reported as 0.
            If p Is Nothing Then
                Return 0
            End If

            ' A WaitTime of 0 waits without limit. Any other value is in milliseconds, and after a
            ' timeout the method carries on and returns the Id of a process that may still be
            ' running.
            If WaitFlg Then
                If (WaitTime = 0) Then
                    p.WaitForExit()
                Else
                    p.WaitForExit(WaitTime)
                End If
            End If
            ' The Id is copied before Dispose releases the Process object.
            Dim Id As Integer = p.Id
            p.Dispose()
            Return Id
        End Function
        ''' <summary>
        ''' 自プログラムのファイル情報を取得する
        ''' </summary>
        ''' <param name="InfoIndex"></param>
        ''' <returns></returns>
        ''' <remarks>エラーは -1 を返す</remarks>
        Public Function GetMyFileInfo(InfoIndex As GMFI) As String
            On Error Resume Next
            Dim Ret As String
            ' Info describes the assembly that contains this class, which is not necessarily the
            ' running executable.
            Dim Info As System.Diagnostics.FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)
            Dim BackSlash As Integer = 0
            Dim FullPath As String = ""
            Select Case InfoIndex
                Case GMFI.gmfiVerMajor
                    ' Numbers are stored in the String Ret by implicit conversion, and Case Else
                    ' stores -1 as the text "-1".
                    Ret = Info.FileMajorPart
                Case GMFI.gmfiVerMinor
                    Ret = Info.FileMinorPart
                Case GMFI.gmfiVerBuild
                    Ret = Info.FileBuildPart
                Case GMFI.gmfiFileDescription
                    Ret = Info.FileDescription
                Case GMFI.gmfiLegalCopyright
                    Ret = Info.LegalCopyright
                Case GMFI.gmfiFileName
                    Ret = Info.FileName
                Case GMFI.gmfiPath
                    FullPath = Info.FileName
                    ' The path is cut before the last separator, so C:\App\a.exe gives C:\App.
                    BackSlash = InStrRev(FullPath, System.IO.Path.DirectorySeparatorChar)
                    ' With no separator in the path, InStrRev gives 0 and Left gets -1 and raises.
                    ' Resume Next then skips this line, and the full file name is returned
                    ' unchanged.
                    FullPath = Left(FullPath, BackSlash - 1)
                    Ret = FullPath
                Case GMFI.gmfiFullVersion
                    Ret = Info.FileMajorPart & "." & Info.FileMinorPart & Info.FileBuildPart
                Case GMFI.gmfiFullVersion2
                    Ret = Info.FileMajorPart & Info.FileMinorPart & Info.FileBuildPart
                Case Else
                    Ret = -1
            End Select
            Return Ret
        End Function
        ''' <summary>
        ''' Windowsのフォルダパスを返す
        ''' </summary>
        ''' <param name="FolderType"></param>
        ''' <param name="CutEndFlg"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetSpecialFolder(ByVal FolderType As GSF, Optional CutEndFlg As Boolean = True) As String
            On Error Resume Next
            ' The GSF values 0, 6, 26 and 37 equal Environment.SpecialFolder Desktop, Favorites,
            ' ApplicationData and System, so the cast keeps the folder.
            Dim strBuf As String = Environment.GetFolderPath(FolderType)
            ' An empty path returns at once, before Mid tries to read a last character that does
            ' not exist.
            If strBuf = "" Then Return ""
            ' When CutEndFlg is True, one trailing backslash is stripped. When it is False, a
            ' backslash is added only if missing, so C:\Users\me\Desktop becomes
            ' C:\Users\me\Desktop\.
            If CutEndFlg = True Then
                If "\" = Mid(strBuf, strBuf.Length, 1) Then
                    strBuf = Mid(strBuf, 1, strBuf.Length - 1)
                End If
            Else
                If "\" <> Mid(strBuf, strBuf.Length, 1) Then
                    strBuf = strBuf & "\"
                End If
            End If
            Return strBuf
        End Function
        Public Function GetTempPath(Optional CutEndFlg As Boolean = True) As String
            On Error Resume Next
            Dim WinPath As String = ""
            WinPath = Path.GetTempPath()
            If (WinPath = "") Then Return ""
            ' With the default True, a temp path such as C:\Temp\ comes back as C:\Temp.
            If CutEndFlg = True Then
                If "\" = Mid(WinPath, WinPath.Length, 1) Then
                    WinPath = Mid(WinPath, 1, WinPath.Length - 1)
                End If
            Else
                If "\" <> Mid(WinPath, WinPath.Length, 1) Then
                    WinPath = WinPath & "\"
                End If
            End If
            Return WinPath
        End Function
        Private Function CheckFolder(Folder As String) As Boolean
            On Error Resume Next
            ' The existence check goes through the My.Computer file system, so a path that is a
            ' file rather than a folder gives False.
            If My.Computer.FileSystem.DirectoryExists(Folder) = True Then
                Return True
            End If
            Return False
        End Function


    End Class
End Namespace
