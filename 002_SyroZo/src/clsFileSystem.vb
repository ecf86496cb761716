' Wraps My.Computer.FileSystem, the VB file functions and kernel32 MoveFileEx so that callers
' mostly get True or False, an empty string or array, or Nothing instead of exceptions; most
' methods use On Error Resume Next or On Error GoTo J. CheckFile and CheckFolder are the existence
' checks the other methods call both before an operation and again after it, and success usually
' means the second check agrees with the intended result. CheckFileIO chains TextFileWrite,
' CheckFile, DeleteFile, CreateFolder and DeleteFolder into one writability probe. CheckFileCode
' reads a file's bytes and passes them to the shared GetCode, which guesses the text encoding by
' scoring byte patterns.
Imports Microsoft.VisualBasic
Imports System
Imports System.Text
Imports System.Runtime.InteropServices

Public Class clsFileSystem

  Private Const MOVEFILE_REPLACE_EXISTING = &H1
  Private Const MOVEFILE_COPY_ALLOWED = &H2
  Private Const MOVEFILE_DELAY_UNTIL_REBOOT = &H4

  ''' <summary>
  ''' ANSI entry point, called only by DeleteFileForReboot.
  ''' </summary>
  Private Declare Function MoveFileEx Lib "kernel32" Alias "MoveFileExA" (ByVal lpExistingFileName As String, ByVal lpNewFileName As String, ByVal dwFlags As Integer) As Integer

  ''' <summary>
  ''' Selects which FileInfo property GetFileInfo returns; Rename relies on FolderName and Name.
  ''' </summary>
  Public Enum GFIII
    LastWriteTime '更新日時
    Length 'ファイルサイズ
    FolderName 'フォルダー名
    Name 'ファイル名

  End Enum

  ''' <summary>
  ''' Selects which FileVersionInfo field GetFileVersionInfo returns.
  ''' </summary>
  Public Enum GFVIII
    FileVersion
    CompanyName
  End Enum

  '# File削除モード .......................
  '     ・DeletePermanently：ごみ箱には保存しない
  '     ・SendToRecycleBin：ごみ箱へ移動
  '     ・NoMessage：属性を解除して削除
  Public Enum FILEDELETEMODE
    DeletePermanently
    SendToRecycleBin

    ''' <summary>
    ''' NoMessage deletes with Kill rather than My.Computer.FileSystem, so no dialog can appear and
    ''' the recycle bin is not used.
    ''' </summary>
    NoMessage
  End Enum

  '#File Mode .......................
  Public Enum FILEENCODETYPE

    ''' <summary>
    ''' Values are Windows code page numbers, passed unchanged to Encoding.GetEncoding by
    ''' TextFileWrite and TextFileReadAll.
    ''' </summary>
    SHIFTJIS = 932
    UTF16 = 1200
    ASCII = 20127
    JIS = 50220
    EUC = 51932
    UTF8 = 65001
  End Enum

  ''' <summary>
  ''' Returns False without moving when the source is missing, or when the target exists and
  ''' OverWriteFlg is False. Unlike most methods here, it has no error trap, so an exception from
  ''' the move reaches the caller. After the move, success requires that the source is gone and that
  ''' the target exists.
  ''' </summary>
  Public Function MoveFile(ByVal BaseFilename As String, ByVal NewFilename As String, ByVal OverWriteFlg As Boolean) As Boolean
    '# ファイルの存在チェック
    If CheckFile(BaseFilename) = False Then
      Return False
    End If

    If OverWriteFlg = False Then
      If CheckFile(NewFilename) = True Then
        Return False
      End If
    End If

    ' VB.NET Framework
    My.Computer.FileSystem.MoveFile(BaseFilename, NewFilename, OverWriteFlg)

    If CheckFile(BaseFilename) = True Then
      Return False
    End If
    If CheckFile(NewFilename) = False Then
      Return False
    End If

    Return True
  End Function

  '-----------------------------------------------------
  ' Function >> CheckFileIO
  ' Func Type >> Function・Boolean
  ' func which is to take >> フォルダーの読み書きテスト
  ' Argument >> フォルダーパス
  '-----------------------------------------------------
  Public Function CheckFileIO(ByVal Foldername As String) As Boolean

    ' Names are appended with a leading backslash, so Foldername is expected without a trailing
    ' one, e.g. C:\data probes C:\data\_temp.tmp and C:\data\_temp. The steps run in order, and
    ' the first failure returns False.
    Dim testfile As String = "\_temp.tmp"
    Dim testfolder As String = "\_temp"
    Dim testline As String = "TESTLINE"

    '# ベースフォルダーチェック
    If CheckFolder(Foldername) = False Then Return False

    '# ファイル書き込みテスト
    If TextFileWrite(Foldername & testfile, testline, False, FILEENCODETYPE.SHIFTJIS) = False Then Return False
    '# ファイルの存在チェック
    If CheckFile(Foldername & testfile) = False Then Return False
    '# ファイルの削除
    If DeleteFile(Foldername & testfile, FILEDELETEMODE.NoMessage) = False Then Return False

    '# フォルダーの作成テスト
    If CreateFolder(Foldername & testfolder) = False Then Return False
    '# フォルダーの削除テスト
    If DeleteFolder(Foldername & testfolder) = False Then Return False

    Return True
  End Function

  '-----------------------------------------------------
  ' Function >> GetFolderList
  ' Func Type >> Function・
  ' func which is to take >> 指定フォルダー内にあるフォルダー取得
  '-----------------------------------------------------
  Public Function GetFolderList(ByVal ParentFolder As String) As String()

    ' Starts as an empty array with upper bound -1, so a missing or empty folder returns a
    ' zero-length array rather than Nothing.
    Dim ar_folderlist(-1) As String
    Dim Folder As String = ""

    Dim cnt As Integer = 0
    If CheckFolder(ParentFolder) = True Then
      cnt = 1

      ' VB.NET Framework
      For Each Folder In My.Computer.FileSystem.GetDirectories( _
            ParentFolder)

        ' Grows by one slot per entry: cnt starts at 1, so the n-th folder lands at index n - 1;
        ' e.g. three subfolders end with cnt = 4 and length 3. Each ReDim Preserve copies the
        ' array.
        ReDim Preserve ar_folderlist(cnt - 1)
        ar_folderlist(cnt - 1) = Folder
        cnt += 1
      Next
    End If

    Return ar_folderlist

  End Function

  '-----------------------------------------------------
  ' Function >> GetFileList
  ' Func Type >> Function・
  ' func which is to take >> 指定フォルダー内にある指定ファイル取得
  '-----------------------------------------------------
  Public Function GetFileList(ByVal ParentFolder As String, ByVal FileExt As String) As String()

    ' Uses the same growth scheme as GetFolderList, but with no CheckFolder guard or error trap,
    ' so a missing ParentFolder raises to the caller. FileExt is a wildcard pattern such as *.txt,
    ' matched in the top folder only.
    Dim ar_fileList(-1) As String
    Dim Folder As String = ""

    Dim cnt As Integer = 0
    cnt = 1
    ' VB.NET Framework

    For Each Folder In My.Computer.FileSystem.GetFiles( _
          ParentFolder, _
          FileIO.SearchOption.SearchTopLevelOnly, _
          FileExt)

      ReDim Preserve ar_fileList(cnt - 1)
      ar_fileList(cnt - 1) = Folder
      cnt += 1
    Next

    Return ar_fileList

  End Function

  '-----------------------------------------------------
  ' Function >> CheckFileCode
  ' Func Type >> Function・String
  ' Argument >> Filename
  ' Return >> エンコードタイプ
  '-----------------------------------------------------
  Public Function CheckFileCode(ByVal Filename As String) As Text.Encoding

    ' Any read failure returns Nothing. The whole file is read into memory before GetCode inspects
    ' it, and GetCode may itself return Nothing.
    On Error Resume Next '# on エラーの罠

    Dim ar_fileCode(-1) As Byte

    ' VB.NET Framework
    ar_fileCode = My.Computer.FileSystem.ReadAllBytes(Filename)
    If Err.Number <> 0 Then Return Nothing

    Return GetCode(ar_fileCode)

  End Function


  '-----------------------------------------------------
  ' Function >> CreateFolder
  ' Func Type >> Function・boolean
  ' Argument >> path
  ' Return >> bool
  '-----------------------------------------------------
  Public Function CreateFolder(ByVal Folder As String) As Boolean

    On Error Resume Next '# on エラーの罠

    Dim slptim As Double = 0

    ' An existing folder counts as success. Errors from CreateDirectory are skipped by Resume
    ' Next, so the second existence check alone decides the result.
    If CheckFolder(Folder) = True Then Return True
    ' VB.NET Framework
    My.Computer.FileSystem.CreateDirectory(Folder)

    '# Check again
    If CheckFolder(Folder) = True Then Return True
    Return False
  End Function

  Public Function CopyFile2(ByVal Filename As String, ByVal NewFilename As String, ByVal BasePath As String, ByVal OverWriteFlg As Boolean) As Boolean

    On Error Resume Next '# on エラーの罠

    Dim Foldername As String '# ターゲットフォルダー
    Dim Newfoldername As String '# ターゲットフォルダー
    ' Source and copy both sit in BasePath, e.g. a.txt, b.txt and C:\d copy C:\d\a.txt to
    ' C:\d\b.txt. With OverWriteFlg False, an existing target raises, which sets Err and returns
    ' False.
    Foldername = BasePath & "\" & Filename '# ターゲットフォルダーと日付フォルダーを結合
    Newfoldername = BasePath & "\" & NewFilename '# ターゲットフォルダーと日付フォルダーを結合

    ' VB.NET Framework
    My.Computer.FileSystem.CopyFile(Foldername, Newfoldername, OverWriteFlg)
    If Err.Number <> 0 Then Return False

    '# Check again
    If CheckFile(Newfoldername) = True Then Return True
    Return False

  End Function

  '-----------------------------------------------------
  ' Function >> 削除ファイルの更新
  ' Func Type >> Function・boolean
  ' func which is to take >> ファイルの予約削除
  ' Argument >> path
  ' Return >> bool
  '-----------------------------------------------------
  Public Function DeleteFileForReboot(ByVal Filename As String) As Boolean

    On Error Resume Next '# on エラーの罠

    Dim ret As Integer = 0

    ' Only paths containing a drive-rooted :\ are accepted, so relative and UNC paths return
    ' False.
    If InStr(1, Filename, ":\") = 0 Then
      Return False
    End If
    '# ファイルの存在チェック
    If CheckFile(Filename) = False Then
      Return False
    End If

    ' A null target with MOVEFILE_DELAY_UNTIL_REBOOT schedules the file for deletion at the next
    ' restart instead of deleting it now; a nonzero return means the request was accepted.
    ret = MoveFileEx(Filename, vbNullString, MOVEFILE_DELAY_UNTIL_REBOOT)
    If ret <> 0 Then Return True
    Return False
  End Function

  '-----------------------------------------------------
  ' Function >> GetFileVersionInfo
  ' Func Type >> Function・
  '-----------------------------------------------------
  Public Function GetFileVersionInfo(ByVal FileName As String, _
                                     ByVal InfoIndex As GFVIII)

    ' Declared without a return type, so it returns Object. Any error, such as a missing file,
    ' jumps to J and yields an empty string.
    On Error GoTo J

    Dim myFileVersionInfo As System.Diagnostics.FileVersionInfo = _
         System.Diagnostics.FileVersionInfo.GetVersionInfo(FileName)

    Select Case InfoIndex
      Case GFVIII.FileVersion
        Return myFileVersionInfo.FileVersion
      Case GFVIII.CompanyName
        Return myFileVersionInfo.CompanyName

    End Select

    ' Reached only for an InfoIndex outside the enum's listed values.
    Return ""
    Exit Function

    ' like as Error_Handler_Exit
J:
    Return ""

  End Function

  '-------------------------------------------------------------------------------
  '   機能：ファイルを消去する
  '   引数：Filename    ：ファイルパス
  '         DeleteMode  ：消去モード
  '         0           ：ごみ箱には保存しない
  '         1           ：ごみ箱へ移動
  '         2           ：属性を解除して削除
  '   戻値：True        ：実行結果　正　：消去後
  '         False       ：実行結果　否　：ファイルなし／エラー
  '---------------------------------------------------------------------------------
  Public Function DeleteFile(ByVal Filename As String, ByVal DeleteMode As FILEDELETEMODE) As Boolean
    ' Returns True as soon as one existence check finds the file and the delete call completes;
    ' any raised error jumps to J and returns False.
    On Error GoTo J
    Dim lngC As Integer = 0
    Dim blnRET As Boolean = False

    lngC = 0
    ' The check runs up to ten times (lngC 0 to 9) with no pause between passes, and a file not
    ' seen on any pass returns False.
    Do

      If CheckFile(Filename) = True Then
        Select Case DeleteMode
          Case FILEDELETEMODE.DeletePermanently
            ' OnlyErrorDialogs hides progress UI but still lets an error dialog appear.
            My.Computer.FileSystem.DeleteFile(Filename, FileIO.UIOption.OnlyErrorDialogs _
            , FileIO.RecycleOption.DeletePermanently)

          Case FILEDELETEMODE.SendToRecycleBin
            My.Computer.FileSystem.DeleteFile(Filename, FileIO.UIOption.OnlyErrorDialogs _
            , FileIO.RecycleOption.SendToRecycleBin)

          Case FILEDELETEMODE.NoMessage
            '# Me.KILLでは何故か属性で引っかかる場合
            SetAttr(Filename, vbNormal)
            Kill(Filename)
            If Err.Number Then
              GoTo J
            End If

          ' Any other mode value behaves like SendToRecycleBin.
          Case Else
            My.Computer.FileSystem.DeleteFile(Filename, FileIO.UIOption.OnlyErrorDialogs _
            , FileIO.RecycleOption.SendToRecycleBin)
        End Select

        Return True
      End If


      '# 再度ファイルチェック
      lngC += 1
    Loop While lngC <= 9

    Return blnRET
    Exit Function

    ' like as Error_Handler_Exit
J:
    Return False

  End Function

  '-----------------------------------------------------
  ' Function >> CheckFolder
  ' Func Type >> Function・boolean
  ' func which is to take >> Folder exist check
  ' Argument >> path
  ' Return >> bool
  '-----------------------------------------------------
  Public Function CheckFolder(ByVal Folder As String) As Boolean

    On Error Resume Next '# on エラーの罠


    ' DirectoryExists returns False rather than raising for a missing or inaccessible path, so
    ' False covers both cases.
    If My.Computer.FileSystem.DirectoryExists(Folder) = True Then
      Return True
    End If
    Return False
  End Function

  ''' <summary>
  ''' Deletes the folder with all its contents. A folder that does not exist returns False, unlike
  ''' CreateFolder, which treats an existing folder as success.
  ''' </summary>
  Public Function DeleteFolder(ByVal Folder As String) As Boolean

    On Error Resume Next '# on エラーの罠

    If CheckFolder(Folder) = False Then
      Return False
    End If


    My.Computer.FileSystem.DeleteDirectory(Folder, _
                                FileIO.DeleteDirectoryOption.DeleteAllContents)
    ' Lets pending window messages run before the re-check; because errors are skipped, the
    ' re-check decides the result.
    Application.DoEvents()
    '# Check again
    If CheckFolder(Folder) = True Then Return False
    Return True
  End Function

  Public Function CopyFile(ByVal FileName As String, ByVal BasePath As String, ByVal CopyPath As String, ByVal OverWriteFlg As Boolean) As Boolean

    On Error Resume Next '# on エラーの罠

    Dim Foldername As String '# ターゲットフォルダー
    Dim Newfoldername As String '# ターゲットフォルダーと日付フォルダー

    ' Copies FileName from BasePath into CopyPath under the same name, e.g. a.txt, C:\src and
    ' C:\bak produce C:\bak\a.txt. A raised error or a missing copy returns False.
    Foldername = BasePath & "\" & FileName '# ターゲットフォルダーと日付フォルダーを結合
    Newfoldername = CopyPath & "\" & FileName '# ターゲットフォルダーと日付フォルダーを結合

    ' VB.NET Framework
    My.Computer.FileSystem.CopyFile(Foldername, Newfoldername, OverWriteFlg)
    If Err.Number <> 0 Then Return False

    '# Check again
    If CheckFile(Newfoldername) = True Then Return True
    Return False
  End Function

  '-----------------------------------------------------
  ' Function >> TextFileWrite
  ' Func Type >> Function・Boolean
  ' func which is to take >> テキストファイルに書き込む
  ' Argument >> Filename, NewText, IsAppendMode, EncodeType
  ' Return >> 成否
  '-----------------------------------------------------
  Public Function TextFileWrite(ByVal Filename As String, ByVal NewText As String, ByVal IsAppendMode As Boolean, ByVal EncodeType As FILEENCODETYPE) As Boolean
    On Error GoTo J

    ' With IsAppendMode False the whole file is replaced; with True the text is appended, and a
    ' missing file is created either way. Any error, including an unsupported code page, returns
    ' False.
    My.Computer.FileSystem.WriteAllText(Filename, NewText, IsAppendMode, System.Text.Encoding.GetEncoding(EncodeType))
    Return True

    Exit Function

J:
    Return False

  End Function

  '-----------------------------------------------------
  ' Function >> TextFileReadAll
  ' Func Type >> Function・String
  ' func which is to take >> ファイルを読み込む
  ' Argument >> filename
  ' Return >> 読み込んだ内容
  '-----------------------------------------------------
  Public Function TextFileReadAll(ByVal Filename As String, ByVal EncodeType As FILEENCODETYPE) As String

    ' A missing file and a failed read both return an empty string, so callers cannot tell either
    ' from an empty file.
    On Error Resume Next '# on エラーの罠

    Dim retstr As String = ""

    ' VB.NET Framework
    If My.Computer.FileSystem.FileExists(Filename) = False Then
      Return ""
    End If
    retstr = My.Computer.FileSystem.ReadAllText(Filename, System.Text.Encoding.GetEncoding(EncodeType))

    Return retstr
  End Function

  '-----------------------------------------------------
  ' Function >> Rename
  ' Func Type >> Function・Boolean
  ' Return >> 成否
  '-----------------------------------------------------
  Public Function Rename(ByVal OrgName As String, ByVal NewName As String) As Boolean

    On Error Resume Next '# on エラーの罠

    Dim parentfolder As String = ""
    Dim newfilename As String = ""

    If CheckFile(OrgName) = False Then
      Return False
    End If

    If Len(NewName) = 0 Then
      Return False
    End If

    ' Only the file-name part of NewName is used, so the file always stays in OrgName's folder,
    ' e.g. C:\d\a.txt with NewName x\b.txt targets C:\d\b.txt.
    parentfolder = GetFileInfo(OrgName, GFIII.FolderName)
    newfilename = GetFileInfo(NewName, GFIII.Name)

    ' GetFileInfo leaves Nothing on error, and Nothing compares equal to an empty string here, so
    ' a failed lookup returns False.
    If parentfolder = "" Then
      Return False
    End If

    ' An existing target is refused. On a case-insensitive file system this also blocks case-only
    ' renames such as a.txt to A.txt, because the check finds the original.
    If CheckFile(parentfolder & "\" & newfilename) = True Then
      Return False
    End If

    ' VB.NET Framework
    My.Computer.FileSystem.RenameFile(OrgName, newfilename)

    ' Success requires that the new name exists and the old one is gone.
    If CheckFile(parentfolder & "\" & newfilename) = True Then
      If CheckFile(OrgName) = False Then
        Return True
      Else
        Return False
      End If
    Else
      Return False
    End If

  End Function
  '-----------------------------------------------------
  ' Function >> GetFileInfo
  ' Func Type >> Function・
  ' func which is to take >> Get file Informations
  ' Argument >> filename
  '             InfoIndex:取得情報
  ' Return >> Informations
  '-----------------------------------------------------
  Public Function GetFileInfo(ByVal FileName As String, ByVal InfoIndex As GFIII)

    ' Returns Object: a Date, Long or String depending on InfoIndex. Errors are skipped, so a
    ' lookup or property read that raises leaves the result as Nothing.
    On Error Resume Next '# on エラーの罠

    Dim myFile As System.IO.FileInfo = _
          My.Computer.FileSystem.GetFileInfo(FileName)


    Select Case InfoIndex
      Case GFIII.LastWriteTime : GetFileInfo = myFile.LastWriteTime
      Case GFIII.Length : GetFileInfo = myFile.Length
      Case GFIII.FolderName : GetFileInfo = myFile.DirectoryName
      Case GFIII.Name : GetFileInfo = myFile.Name
      Case Else
    End Select

  End Function

  '-----------------------------------------------------
  ' Function >> CheckFile
  ' Func Type >> Function・Boolean
  ' Argument >> Filename
  ' Return >> 可否
  '-----------------------------------------------------
  Public Function CheckFile(ByVal Filename As String) As Boolean

    On Error Resume Next '# on エラーの罠

    ' FileExists is False for a folder, so a folder path fails this check.
    If My.Computer.FileSystem.FileExists(Filename) = True Then
      Return True
    End If
    Return False
  End Function

  '-----------------------------------------------------
  ' Function >> GetDriveFreeSpace
  ' Func Type >> Function・
  ' func which is to take >> Check Free Drive MB
  '-----------------------------------------------------
  Public Function GetDriveFreeSpace(ByVal DriveName As String) As Integer

    On Error Resume Next '# on エラーの罠

    Dim d As System.IO.DriveInfo

    Dim ret As String = ""
    Dim mb As Integer = 0

    ret = DriveName
    ' Only the first character is kept as the drive letter, e.g. D:\data becomes D.
    If Len(ret) <> 1 Then
      ret = Left(ret, 1)
    End If
    '# VBネイティブ
    d = My.Computer.FileSystem.GetDriveInfo(ret)

    ' Free bytes are converted to megabytes by dividing by 1024 twice, e.g. 5,368,709,120 bytes
    ' gives 5120, and the Double is rounded on assignment. TotalFreeSpace counts all free space on
    ' the volume, not only the space the current user may use.
    mb = d.TotalFreeSpace / 1024 / 1024
    Return mb
  End Function


  '-------------------------------------------------------------------------------
  '   機能：テキストの文字コードを判別する
  '   引数：文字コードを判別するバイト配列
  '   戻値：以下のいずれかを返す
  '    　　   Encoding.Unicode (UTF-16)
  '    　　   JIS     ：Encoding.GetEncoding(50220)
  '    　　   EUC     ：Encoding.GetEncoding(51932)
  '    　　   SJIS    ：Encoding.GetEncoding(932)
  '    　　   UTF-8   ：Encoding.UTF8
  '-------------------------------------------------------------------------------
  Public Shared Function GetCode(ByVal byts As Byte()) As System.Text.Encoding

    Dim byts2_1 As Byte
    Dim byts2_2 As Byte

    ' Shared, so callers need no instance. An empty array skips every loop and reaches the final
    ' tie, returning code page 932.
    Dim len As Integer = byts.Length
    Dim i As Integer

    'utf16用バッファ
    Dim utfcnt_SBytes As Integer = 0
    Dim utfcnt_16UTF As Integer = 0

    Dim ShiftJISBytes As Integer = 0
    Dim EUCBytes As Integer = 0
    Dim UTF8Bytes As Integer = 0

    'Sバイト文字の条件を満たすバイト数を調べる
    'UTF-16かどうかチェック
    For i = 0 To len - 1
      ' Bytes at or below 0x06, and 0x7F and 0xFF, count as non-text. A 0x00 that is neither first
      ' nor last and follows a byte at or below 0x7F counts as the high half of a little-endian
      ' UTF-16 character; e.g. AB as 41 00 42 00 counts two non-text bytes and one such null, the
      ' one at index 1.
      If (byts(i) <= &H6 OrElse byts(i) = &H7F OrElse byts(i) = &HFF) Then
        'JISで規定されていない文字コードのとき、
        'Sバイト文字として優先的にカウントする
        utfcnt_SBytes += 1
        If len - 1 > i Then
          If byts(i) = &H0 AndAlso i > 0 AndAlso byts(i - 1) <= &H7F Then
            utfcnt_16UTF += +1
          End If
        End If
      End If
    Next i

    'SBytesが規定内であれば
    'UTF-16の可能性が高い１Bytesで収まる文字はspaceが推定される
    '２Bytesの場合は確率が低い
    If utfcnt_SBytes > 0 Then
      'UTF16か？
      If utfcnt_16UTF > 0 Then
        ' Reached only when some non-text byte was seen, and at least one null matched the UTF-16
        ' pattern.
        Return System.Text.Encoding.Unicode
      Else
        ' Non-text bytes without that null pattern, e.g. binary data, return Nothing, which
        ' CheckFileCode passes on.
        Return Nothing
      End If

    End If

    'JIS
    For i = 0 To len - 2
      byts2_1 = byts(i)
      byts2_2 = byts(i + 1)
      ' Scans for ESC (0x1B). ESC followed by a byte of 0x80 or more returns ASCII at once, each
      ' listed escape sequence returns code page 50220, and an ESC followed by anything else lets
      ' the scan continue. The len - n > i tests keep i + n inside the array.
      If byts2_1 = &H1B Then
        If byts2_2 >= &H80 Then
          'Not JIS
          Return System.Text.Encoding.ASCII
        ElseIf len - 2 > i AndAlso byts2_2 = &H24 AndAlso byts(i + 2) = &H40 Then
          'ESC-$-@ : JIS X 0208-1978
          Return System.Text.Encoding.GetEncoding(50220)
        ElseIf len - 2 > i AndAlso byts2_2 = &H24 AndAlso byts(i + 2) = &H42 Then
          'ESC-$-B : JIS X 0208-1983
          Return System.Text.Encoding.GetEncoding(50220)
        ElseIf len - 5 > i AndAlso byts2_2 = &H26 AndAlso byts(i + 2) = &H40 AndAlso byts(i + 3) = &H1B AndAlso byts(i + 4) = &H24 AndAlso byts(i + 5) = &H42 Then
          'ESC-&-@-ESC-$-B : JIS X 0208-1990
          Return System.Text.Encoding.GetEncoding(50220)
        ElseIf len - 3 > i AndAlso byts2_2 = &H24 AndAlso byts(i + 2) = &H28 AndAlso byts(i + 3) = &H44 Then
          'ESC-$-(-D : JIS X 0212-1990
          Return System.Text.Encoding.GetEncoding(50220)
        ElseIf len - 2 > i AndAlso byts2_2 = &H28 AndAlso (byts(i + 2) = &H42 OrElse byts(i + 2) = &H4A) Then
          'ESC-(-B : ASCII
          'ESC-(-J : JIS X 0201-1976 Roman
          Return System.Text.Encoding.GetEncoding(50220)
        ElseIf len - 2 > i AndAlso byts2_2 = &H28 AndAlso byts(i + 2) = &H49 Then
          'ESC-(-I : JIS X 0201-1976 Kana
          Return System.Text.Encoding.GetEncoding(50220)
        End If
      End If
    Next i

    'ShiftJIS
    For i = 0 To len - 2
      byts2_1 = byts(i)
      byts2_2 = byts(i + 1)
      ' A Shift-JIS lead byte followed by a valid trail byte scores 2, and i += 1 skips the trail
      ' byte, since changing i inside a VB For loop affects the next pass.
      If (byts2_1 >= &H81 AndAlso byts2_1 <= &H9F) _
      OrElse (byts2_1 >= &HE0 AndAlso byts2_1 <= &HFC) Then
        'ShiftJISでデコードした時に全角文字と思われる箇所がある場合
        If (byts2_2 >= &H40 AndAlso byts2_2 <= &H7E) OrElse (byts2_2 >= &H80 AndAlso byts2_2 <= &HFC) Then
          ShiftJISBytes += 2
          i += 1
        End If
      End If
    Next i


    'EUC
    For i = 0 To len - 2
      byts2_1 = byts(i)
      byts2_2 = byts(i + 1)
      ' Two-byte pairs, including 0x8E kana pairs, score 2, and three-byte 0x8F sequences score 3;
      ' the bytes consumed are skipped.
      If (byts2_1 >= &HA1 AndAlso byts2_1 <= &HFE AndAlso byts2_2 >= &HA1 AndAlso byts2_2 <= &HFE) _
      OrElse (byts2_1 = &H8E AndAlso byts2_2 >= &HA1 AndAlso byts2_2 <= &HDF) _
      Then
        '2バイトコード形式と判断する
        EUCBytes += 2
        i += 1
      ElseIf len - 2 > i AndAlso byts2_1 = &H8F AndAlso byts2_2 >= &HA1 AndAlso byts2_2 <= &HFE AndAlso _
          byts(i + 2) >= &HA1 AndAlso byts(i + 2) <= &HFE Then

        '3バイトコード形式と判断する
        EUCBytes += 3
        i += 2
      End If

    Next i

    'UTF-8
    For i = 0 To len - 2
      byts2_1 = byts(i)
      byts2_2 = byts(i + 1)
      ' Only two- and three-byte UTF-8 forms are scored; four-byte sequences add nothing.
      If (byts2_1 >= &HC0 AndAlso byts2_1 <= &HDF AndAlso byts2_2 >= &H80 AndAlso byts2_2 <= &HBF) Then

        '2バイトコード形式と判断する
        UTF8Bytes += 2
        i += 1
      ElseIf (len - 2 > i AndAlso byts2_1 >= &HE0 AndAlso byts2_1 <= &HEF AndAlso byts2_2 >= &H80 AndAlso byts2_2 <= &HBF AndAlso byts(i + 2) >= &H80 AndAlso byts(i + 2) <= &HBF) Then
        '3バイトコード形式と判断する
        UTF8Bytes += 3
        i += 2
      End If

    Next i

    ' ShiftJIS/EUC/UTF-8の優位点数を比較する
    If EUCBytes > ShiftJISBytes AndAlso (EUCBytes > UTF8Bytes) Then
      Return System.Text.Encoding.GetEncoding(51932)
    ElseIf ShiftJISBytes > EUCBytes AndAlso (ShiftJISBytes > UTF8Bytes) Then
      Return System.Text.Encoding.GetEncoding(932)
    ElseIf UTF8Bytes > EUCBytes AndAlso (UTF8Bytes > ShiftJISBytes) Then
      Return System.Text.Encoding.UTF8
    Else
      ' Any tie, including all scores zero for plain ASCII text, falls back to code page 932.
      Return System.Text.Encoding.GetEncoding(932)
    End If

  End Function

End Class
