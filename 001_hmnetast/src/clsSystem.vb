' Wraps Windows shell and user32 calls and .NET framework services into one helper class whose
' methods callers use independently. The helpers cover text encoding by code page, Base64 and URL
' encoding, window lookup and titling, process launching, icon extraction, folder paths and
' version data of this assembly. The class holds no fields, so each method works only from its
' arguments and from what it asks the system. Several methods use On Error Resume Next, so a
' failing step does not raise and the function returns whatever its result held at that point.
' IsX64 is built on GetWindowsFolder and CheckFolder.
Imports System.Drawing
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Imports System.Web

Public Class clsSystem
    ''' <summary>
    ''' Fills psfi with data for the path, and uFlags chooses which fields are filled. With
    ''' SHGFI_ICON set, a non-zero return means an icon handle was placed in hIcon, and the caller
    ''' must release that handle.
    ''' </summary>
    Private Declare Function SHGetFileInfo Lib "shell32.dll" _
    (ByVal pszPath As String _
    , ByVal dwFileAttributes As Integer _
    , ByRef psfi As SHFILEINFO _
    , ByVal cbFileInfo As Integer _
    , ByVal uFlags As Integer) As System.IntPtr

    ''' <summary>
    ''' The layout must match the shell's structure field for field because it is passed by
    ''' reference to SHGetFileInfo. The fixed string sizes reserve inline buffers that the native
    ''' call writes into, and Marshal.SizeOf of this structure is what GetIcon passes as cbFileInfo.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure SHFILEINFO
        Public hIcon As System.IntPtr
        Public iIcon As System.IntPtr
        Public dwAttributes As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> _
        Public szDisplayName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)> _
        Public szTypeName As String
    End Structure

    ''' <summary>
    ''' Both user32 declarations use the ANSI entry points. SetWindowText returns zero on failure,
    ''' and GetClassName returns the number of characters it copied, which is zero on failure.
    ''' </summary>
    Private Declare Function SetWindowText Lib "user32" Alias "SetWindowTextA" (ByVal hwnd As Integer, ByVal lpString As String) As Integer

    Private Declare Function GetClassName Lib "user32" Alias "GetClassNameA" (ByVal hwnd As Integer, ByVal lpClassName As String, ByVal nMaxCount As Integer) As Integer

    Private Declare Sub Sleep Lib "kernel32" Alias "Sleep" (ByVal dwMilliseconds As Integer)

    Private Declare Function DestroyIcon Lib "user32" (ByVal hIcon As System.IntPtr) As Integer

    ''' <summary>
    ''' Flag bits for SHGetFileInfo that are ORed together. For example, SHGFI_ICON Or
    ''' SHGFI_SMALLICON (&amp;H101) asks for the small icon handle.
    ''' </summary>
    Public Enum SHGFI As Integer
        SHGFI_SMALLICON = &H1
        SHGFI_DISPLAYNAME = &H200
        SHGFI_ICON = &H100
        SHGFI_TYPENAME = &H400
        SHGFI_OPENICON = &H2
    End Enum

    ''' <summary>
    ''' The values line up with ProcessWindowStyle (Normal 0, Hidden 1, Minimized 2, Maximized 3),
    ''' which is why ShellEx can assign them straight to StartInfo.WindowStyle.
    ''' </summary>
    Public Enum SHEX As Integer
        shexWSNormal = 0
        shexWSHidden = 1
        shexWSMinimized = 2
        shexWSMaximized = 3
    End Enum

    ''' <summary>
    ''' The values equal the matching Environment.SpecialFolder members, so GetSpecialFolder passes
    ''' them to GetFolderPath unchanged.
    ''' </summary>
    Public Enum GSF As Integer
        Desktop = 0
        Favorites = 6
        ApplicationData = &H1A
    End Enum

    ''' <summary>
    ''' Indexes accepted by GetMyFileInfo. Values 7 to 9 are not defined, so passing them reaches
    ''' the Case Else result of "-1".
    ''' </summary>
    Public Enum GMFI As Integer
        gmfiVerMajor = 0
        gmfiVerMinor
        gmfiVerBuild
        gmfiFileDescription
        gmfiLegalCopyright
        gmfiFileName
        gmfiPath
        gmfiFullVersion = 10
        gmfiFullVersion2
    End Enum

    Public Enum GFBSM As Integer
        HEIGHT = 0
        WIDTH
    End Enum

    ''' <summary>
    ''' Windows code page numbers handed to Encoding.GetEncoding. FILEENCODETYPE repeats the same
    ''' numbers.
    ''' </summary>
    Public Enum STRINGENCODETYPE As Integer
        SHIFTJIS = 932
        UTF16 = 1200
        ASCII = 20127
        JIS = 50220
        EUC = 51932
        UTF8 = 65001
    End Enum

    Public Enum FILEENCODETYPE As Integer
        SHIFTJIS = 932
        UTF16 = 1200
        ASCII = 20127
        JIS = 50220
        EUC = 51932
        UTF8 = 65001
    End Enum

    ''' <summary>
    ''' Byte Array -> String Object
    ''' </summary>
    ''' <param name="BaseBuf">Base Buffer</param>
    ''' <param name="Code">String Encode Type</param>
    ''' <returns>Converted String</returns>
    Public Function BytesToString(ByVal BaseBuf() As Byte, ByVal Code As STRINGENCODETYPE) As String
        Const _funcName = "BytesToString"
        Dim outStr As String

        ' Decodes the whole buffer with the code page named by Code. Byte sequences that are
        ' invalid in that code page become replacement characters instead of raising.
        outStr = Encoding.GetEncoding(CInt(Code)).GetString(BaseBuf)

        BytesToString = outStr
    End Function

    ''' <summary>
    ''' String Object -> Byte Array
    ''' </summary>
    ''' <param name="BaseString">Base String Object</param>
    ''' <param name="Code">String Encode Type</param>
    ''' <returns>Converted Byte Array</returns>
    Public Function StringToBytes(ByVal BaseString As String, ByVal Code As STRINGENCODETYPE) As Byte()
        Const _funcName = "StringToBytes"
        Dim outByte() As Byte

        ' The inverse of BytesToString. Characters the code page cannot represent are substituted
        ' instead of raising, so a round trip is lossless only for text that the code page can
        ' hold.
        outByte = Encoding.GetEncoding(CInt(Code)).GetBytes(BaseString)

        StringToBytes = outByte
    End Function

    ''' <summary>
    ''' Set Window Title
    ''' </summary>
    ''' <param name="AHwnd">Window Handle</param>
    ''' <param name="NewTitle">Title String</param>
    ''' <returns>TRUE/FALSE</returns>
    Public Function SetWindowTitle(ByVal AHwnd As Integer, ByVal NewTitle As String) As Boolean
        Const _funcName = "SetWindowTitle"
        Dim ret As Integer

        ret = 0

        ' SetWindowText reports success with a non-zero value, and that value is mapped to True.
        ret = SetWindowText(AHwnd, NewTitle)
        If ret = 0 Then
            SetWindowTitle = False
        Else
            SetWindowTitle = True
        End If
    End Function

    ''' <summary>
    ''' The Application was Open or not
    ''' </summary>
    ''' <param name="AppModuleName">The Application Module Name</param>
    ''' <param name="AppTitle">The Application Title One</param>
    ''' <param name="AppClassName">The Application Class Name(VB）</param>
    ''' <returns>Application Handle(0 is Not Found)</returns>
    Public Function IsOpenWindow(ByVal AppModuleName As String, ByVal AppTitle As String, ByVal AppClassName As String) As Integer
        Const _funcName = "IsOpenWindow"
        Dim Target As String
        Dim CheckProcesses() As Process
        Dim CheckProcess As System.Diagnostics.Process
        Dim WindowClassName As String
        Dim ChkI1 As Integer, ChkI2 As Integer
        Dim ChkCnt As Integer, NameLen As Integer

        Target = ""
        ChkI1 = 0
        WindowClassName = ""

        IsOpenWindow = 0

        ChkCnt = 2
        NameLen = 0
        ChkI2 = 0

        ' Only one criterion is used, chosen in this order of priority: module name, then window
        ' title, then class name. If all three are empty, ChkI1 stays 0, no case matches, and the
        ' function returns 0 after its passes.
        If AppModuleName <> "" Then
            Target = AppModuleName
            ChkI1 = 1
        ElseIf AppTitle <> "" Then
            Target = AppTitle
            ChkI1 = 2
        ElseIf AppClassName <> "" Then
            Target = AppClassName
            ChkI1 = 3
        End If
        ChkI2 = 0
        ' The process list is scanned ChkCnt (2) times. Between the passes the message queue is
        ' pumped and the thread sleeps 10 ms, which gives a window that is just starting a second
        ' chance to appear.
        Do While True
            CheckProcesses = System.Diagnostics.Process.GetProcesses()
            For Each CheckProcess In CheckProcesses
                Select Case ChkI1
                    Case 1
                        ' Reading MainModule throws for processes this one cannot inspect. Those
                        ' processes are skipped so the scan goes on.
                        Try
                            If LCase(CheckProcess.MainModule.ModuleName) = LCase(Target) Then
                                ' Returns the handle of the matched process's main window, which
                                ' is zero when that process has no main window. A zero result
                                ' therefore does not always mean that nothing matched.
                                IsOpenWindow = CheckProcess.MainWindowHandle
                                Exit Function
                            End If
                        Catch ex As Exception
                        End Try
                    Case 2
                        ' In every case both sides are lower-cased, so matching ignores case. The
                        ' title must match in full, not as a substring.
                        If LCase(CheckProcess.MainWindowTitle) = LCase(Target) Then
                            IsOpenWindow = CheckProcess.MainWindowHandle
                            Exit Function
                        End If
                    Case 3
                        ' GetClassName writes into a 256-character buffer filled with spaces and
                        ' returns the count it copied, and Mid keeps only that count. A process
                        ' without a main window yields an empty name, which never matches a
                        ' non-empty target.
                        WindowClassName = Space(256)
                        NameLen = GetClassName(CheckProcess.MainWindowHandle, WindowClassName, Len(WindowClassName))
                        WindowClassName = Mid(WindowClassName, 1, NameLen)
                        If LCase(WindowClassName) = LCase(Target) Then
                            IsOpenWindow = CheckProcess.MainWindowHandle
                            Exit Function
                        End If
                End Select
            Next
            ChkI2 = ChkI2 + 1
            If ChkI2 = ChkCnt Then Exit Do
            Application.DoEvents()
            Sleep(10)
        Loop

        IsOpenWindow = 0
    End Function

    ''' <summary>
    ''' Byte Length of String
    ''' </summary>
    ''' <param name="TargetString">Target String</param>
    ''' <returns>Length of Byte</returns>
    Public Function LenB(ByVal TargetString As String) As Integer
        Const _funcName = "LenB"

        ' Counts the bytes the string takes in code page 932 (STRINGENCODETYPE.SHIFTJIS). For
        ' example, "ab" gives 2, while characters outside ASCII can take two bytes each.
        LenB = System.Text.Encoding.GetEncoding(932).GetByteCount(TargetString)
    End Function

    ''' <summary>
    ''' 64Bit Environment
    ''' </summary>
    ''' <returns>TRUE is 64bit</returns>
    Public Function IsX64() As Boolean
        Const _funcName = "IsX64"
        Dim ret As Boolean
        Dim SysRoot As String
        Dim SysPath As String

        ' If the lookup fails, ret stays False, so the function returns False instead of raising.
        On Error Resume Next

        SysRoot = GetWindowsFolder()

        ' A SysWOW64 folder under the Windows folder is taken as the sign of a 64-bit system. This
        ' tests the operating system, not the bitness of the running process.
        SysPath = SysRoot & "\SysWOW64"

        ret = CheckFolder(SysPath)
        If ret = True Then
            IsX64 = True
        Else
            IsX64 = False
        End If
    End Function

    ''' <summary>
    ''' Windows Folder Path
    ''' </summary>
    ''' <returns>Folder Path</returns>
    Public Function GetWindowsFolder() As String
        Const _funcName = "GetWindowsFolder"
        Dim ret As String

        On Error Resume Next

        ' The parent of the System folder is taken as the Windows folder. For example,
        ' C:\Windows\System32 gives C:\Windows.
        ret = Environment.GetFolderPath(Environment.SpecialFolder.System)

        GetWindowsFolder = System.IO.Path.GetDirectoryName(ret)
    End Function

    ''' <summary>
    ''' Get Modify-Mask of Object Event
    ''' </summary>
    ''' <param name="KeyEvent">Key Event Args</param>
    ''' <returns>Value of Modfy-Mask</returns>
    Public Function ConvertMaskKey(ByVal KeyEvent As KeyEventArgs) As Integer
        Const _funcName = "ConvertMaskKey"
        Dim ret As Integer

        ret = 0
        ' Builds a bit mask with Shift=1, Ctrl=2 and Alt=4. Ctrl+Shift gives 3, and Ctrl+Alt+Shift
        ' gives 7.
        If KeyEvent.Shift Then ret = ret + 1
        If KeyEvent.Control Then ret = ret + 2
        If KeyEvent.Alt Then ret = ret + 4

        ConvertMaskKey = ret
    End Function

    ''' <summary>
    ''' Form Border Size
    ''' </summary>
    ''' <param name="Mode">Border of Mode</param>
    ''' <returns>Size of Border</returns>
    Public Function GetFormBorderSize(ByVal Mode As GFBSM) As Integer
        Const _funcName = "GetFormBorderSize"
        Dim ret As Integer

        ret = 0

        ' The edge size is the 3D border plus the flat border on the chosen axis. A Mode outside
        ' the enum leaves the result at 0.
        Select Case Mode
            Case GFBSM.HEIGHT
                ret = SystemInformation.Border3DSize.Height
                ret = ret + SystemInformation.BorderSize.Height
            Case GFBSM.WIDTH
                ret = SystemInformation.Border3DSize.Width
                ret = ret + SystemInformation.BorderSize.Width
        End Select

        GetFormBorderSize = ret
    End Function

    ''' <summary>
    ''' Form Caption Size
    ''' </summary>
    ''' <returns>Size of Caption</returns>
    Public Function GetFormTitleHeight() As Integer
        Const _funcName = "GetFormTitleHeight"

        GetFormTitleHeight = SystemInformation.CaptionHeight
    End Function

    ''' <summary>
    ''' URL Encode
    ''' </summary>
    ''' <param name="BaseString">Base String</param>
    ''' <param name="Charset">Charset</param>
    ''' <returns>Encoded String</returns>
    Public Function URLEncode(ByVal BaseString As String, ByVal Charset As Short) As String
        Const _funcName = "URLEncode"
        Dim retString As String
        Dim codePage As Integer

        retString = ""
        codePage = 0

        ' An empty or Nothing string returns before any encoding, because VB compares Nothing as
        ' equal to "".
        If BaseString = "" Then
            URLEncode = ""
            Exit Function
        End If

        ' Charset 1 maps to code page 932, 2 to 51932 and 3 to 65001, which are the SHIFTJIS, EUC
        ' and UTF8 members of STRINGENCODETYPE. Any other value falls back to 932.
        Select Case Charset
            Case 1
                codePage = 932
            Case 2
                codePage = 51932
            Case 3
                codePage = 65001
            Case Else
                codePage = 932
        End Select

        ' UrlEncode turns spaces into '+' and each byte that is not URL-safe in the chosen
        ' encoding into %xx. The same text therefore gives different output for each code page.
        retString = System.Web.HttpUtility.UrlEncode(BaseString, System.Text.Encoding.GetEncoding(codePage))

        URLEncode = retString

    End Function

    ''' <summary>
    ''' Get Icon Object
    ''' </summary>
    ''' <param name="FilePath">FilePath</param>
    ''' <param name="Param">Size Param</param>
    ''' <returns>Icon Object</returns>
    Public Function GetIcon(ByVal FilePath As String, ByVal Param As SHGFI) As Icon
        Const _funcName = "GetIcon"
        Dim ret As Icon
        Dim RetVal As System.IntPtr
        Dim pszPath As String
        Dim psfi As New SHFILEINFO()

        ' If the clone fails, ret stays Nothing. Callers must check for Nothing even when RetVal
        ' is non-zero.
        On Error Resume Next

        pszPath = FilePath
        ' Param carries the SHGFI flags. hIcon is filled only when SHGFI_ICON is among them,
        ' optionally with SHGFI_SMALLICON or SHGFI_OPENICON; other flag sets give no usable icon
        ' here.
        RetVal = SHGetFileInfo(pszPath, 0, psfi, Marshal.SizeOf(psfi), Param)

        If False = RetVal.Equals(IntPtr.Zero) Then
            ' Icon.FromHandle does not take ownership of hIcon, so the icon is copied and the
            ' shell's icon handle is destroyed here.
            ret = CType(Icon.FromHandle(psfi.hIcon).Clone(), Icon)
            DestroyIcon(psfi.hIcon)

            GetIcon = ret
        Else
            GetIcon = Nothing
        End If

    End Function

    ''' <summary>
    ''' Base64Enc
    ''' </summary>
    ''' <param name="BaseByte">Base Byte Buffer</param>
    ''' <returns>Encoded String</returns>
    Public Function Base64Encode(ByVal BaseByte() As Byte) As String
        Const _funcName = "Base64Encode"
        Dim ret As String

        ret = ""

        ' Produces standard Base64 with padding and no line breaks. An empty array gives an empty
        ' string.
        ret = System.Convert.ToBase64String(BaseByte)
        Base64Encode = ret
    End Function

    ''' <summary>
    ''' Base64Dec
    ''' </summary>
    ''' <param name="Base64String">Base64 String</param>
    ''' <returns>Decoded Byte</returns>
    Public Function Base64Decode(ByVal Base64String As String) As Byte()
        Const _funcName = "Base64Decode"
        Dim ret() As Byte

        ' FromBase64String raises FormatException for input that is not valid Base64, and that
        ' exception is not caught here.
        ret = System.Convert.FromBase64String(Base64String)
        Base64Decode = ret

    End Function

    ''' <summary>
    ''' Execute a Application
    ''' </summary>
    ''' <param name="Filename">Application File Path</param>
    ''' <param name="CLine">Command Line String</param>
    ''' <param name="WindowStyle">Window Style</param>
    ''' <param name="WaitFlg">Wait Flag</param>
    ''' <returns>Process ID(0 is Error)</returns>
    Public Function ShellEx(ByVal Filename As String, ByVal CLine As String, ByVal WindowStyle As SHEX, ByVal WaitFlg As Boolean, ByVal WaitTime As Integer) As Integer
        Const _funcName = "ShellEx"
        Dim proc As System.Diagnostics.Process


        proc = New System.Diagnostics.Process

        With proc.StartInfo
            .FileName = Filename
            .Arguments = CLine
            .CreateNoWindow = False
            ' ErrorDialog asks the system to show its own error dialog when the file cannot be
            ' started.
            .ErrorDialog = True
            .WindowStyle = WindowStyle
        End With

        ' Start returns Nothing when no new process was created, for example when a document is
        ' handed to a program that is already running. That case returns 0.
        proc = System.Diagnostics.Process.Start(proc.StartInfo)
        If proc Is Nothing Then
            ShellEx = 0
            Exit Function
        End If

        If WaitFlg = True Then
            ' A WaitTime of 0 waits until the process exits. Any other value waits at most that
            ' many milliseconds and then continues, leaving the process running.
            If WaitTime = 0 Then
                proc.WaitForExit()
            Else
                proc.WaitForExit(WaitTime)
            End If
        End If

        InfoErrorLog("SCLS:ShellEx(" & CStr(proc.Id) & ")")

        ' The ID is read before Dispose, which releases only this Process object and does not end
        ' the launched program.
        ShellEx = proc.Id
        proc.Dispose()
    End Function


    ''' <summary>
    ''' Get My Product Version
    ''' </summary>
    ''' <param name="InfoIndex">Info Type</param>
    ''' <returns>Info Data</returns>
    Public Function GetMyFileInfo(ByVal InfoIndex As GMFI) As String
        Const _funcName = "GetMyFileInfo"
        Dim retString As String
        Dim targetIndex As Integer
        Dim tmp As String

        ' Errors are suppressed, so a case whose property read fails leaves the return value
        ' unset, and the function returns Nothing.
        On Error Resume Next

        ' The version data comes from the file of the executing assembly, which is this library's
        ' own file and not the host program that loaded it.
        Dim myVersionInfo As System.Diagnostics.FileVersionInfo = _
            System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)

        Select Case InfoIndex
            Case GMFI.gmfiVerMajor
                retString = CStr(myVersionInfo.FileMajorPart)
                GetMyFileInfo = retString
            Case GMFI.gmfiVerMinor
                retString = CStr(myVersionInfo.FileMinorPart)
                GetMyFileInfo = retString
            Case GMFI.gmfiVerBuild
                retString = CStr(myVersionInfo.FileBuildPart)
                GetMyFileInfo = retString
            Case GMFI.gmfiFileDescription
                retString = CStr(myVersionInfo.FileDescription)
                GetMyFileInfo = retString
            Case GMFI.gmfiLegalCopyright
                retString = CStr(myVersionInfo.LegalCopyright)
                GetMyFileInfo = retString
            Case GMFI.gmfiFileName
                retString = CStr(myVersionInfo.FileName)
                GetMyFileInfo = retString
            Case GMFI.gmfiPath
                ' Cuts at the last backslash to leave the folder without a trailing separator. For
                ' example, C:\App\x.dll gives C:\App.
                tmp = myVersionInfo.FileName
                targetIndex = InStrRev(tmp, "\")
                tmp = Left(tmp, targetIndex - 1)
                retString = CStr(tmp)
                GetMyFileInfo = retString
            Case GMFI.gmfiFullVersion
                retString = CStr(myVersionInfo.FileMajorPart)
                retString = retString & "." & myVersionInfo.FileMinorPart
                retString = retString & myVersionInfo.FileBuildPart
                GetMyFileInfo = retString
            Case GMFI.gmfiFullVersion2
                ' The parts are joined without separators, so version 1.2.3 gives "123".
                retString = CStr(myVersionInfo.FileMajorPart)
                retString = retString & myVersionInfo.FileMinorPart
                retString = retString & myVersionInfo.FileBuildPart
                GetMyFileInfo = retString
            Case Else
                retString = CStr(-1)
                GetMyFileInfo = retString
        End Select

    End Function

    ''' <summary>
    ''' Get Special Folder full path
    ''' </summary>
    ''' <param name="FolderType">Folder Type</param>
    ''' <param name="CutEndFlg">End \ Flag</param>
    ''' <returns>Folder Path</returns>
    Public Function GetSpecialFolder(ByVal FolderType As GSF, Optional ByVal CutEndFlg As Boolean = True) As String
        Const _funcName = "GetSpecialFolder"
        Dim TargetFolder As String

        On Error Resume Next

        ' GetFolderPath returns an empty string when the folder is not defined on this system, and
        ' that empty string is passed back as is.
        TargetFolder = Environment.GetFolderPath(FolderType)

        If TargetFolder = "" Then
            GetSpecialFolder = ""
            Exit Function
        End If

        ' A CutEndFlg of True strips one trailing backslash, and False makes sure there is one.
        ' For example, with False, C:\Data becomes C:\Data\.
        If CutEndFlg = True Then
            If "\" = Mid(TargetFolder, TargetFolder.Length, 1) Then
                TargetFolder = Mid(TargetFolder, 1, TargetFolder.Length - 1)
            End If
        Else
            If "\" <> Mid(TargetFolder, TargetFolder.Length, 1) Then
                TargetFolder = TargetFolder & "\"
            End If
        End If

        GetSpecialFolder = TargetFolder

    End Function

    ''' <summary>
    ''' Get Temp Folder Path
    ''' </summary>
    ''' <param name="CutEndFlg">End \ Flag</param>
    ''' <returns>Temp Folder Path</returns>
    Public Function GetTempPath(Optional ByVal CutEndFlg As Boolean = True) As String
        Const _funcName = "GetTempPath"
        Dim TargetFolder As String

        On Error Resume Next

        TargetFolder = ""

        ' The temporary path normally ends with a backslash, so the default CutEndFlg of True
        ' returns it without one.
        TargetFolder = System.IO.Path.GetTempPath

        If TargetFolder = "" Then
            GetTempPath = ""
            Exit Function
        End If

        If CutEndFlg = True Then
            If "\" = Mid(TargetFolder, TargetFolder.Length, 1) Then
                TargetFolder = Mid(TargetFolder, 1, TargetFolder.Length - 1)
            End If
        Else
            If "\" <> Mid(TargetFolder, TargetFolder.Length, 1) Then
                TargetFolder = TargetFolder & "\"
            End If
        End If

        GetTempPath = TargetFolder
    End Function

    ''' <summary>
    ''' Directory and File Check
    ''' </summary>
    ''' <returns>TRUE/FALSE</returns>
    Private Function CheckFolder(ByVal Folder As String) As Boolean
        Const _funcName = "CheckFolder"

        On Error Resume Next

        ' Only directories are checked, so a file at this path counts as absent.
        If My.Computer.FileSystem.DirectoryExists(Folder) Then
            CheckFolder = True
        Else
            CheckFolder = False
        End If
    End Function

End Class
