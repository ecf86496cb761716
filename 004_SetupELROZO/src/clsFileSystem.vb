' Wraps file, folder, drive and text-encoding operations behind Boolean or Object results. Most
' changing methods judge success by re-checking the disk with CheckFile or CheckFolder afterwards.
' CheckFileIO chains TextFileWrite, CheckFile, DeleteFile, CreateFolder and DeleteFolder in that
' order to probe whether a folder is usable. TextFileWrite is the only method that sets the shared
' ErrorNo and ErrorMessage fields, resetting them on every call. CheckFileCode reads a whole file
' and hands its bytes to the shared GetCode heuristic, which picks UTF-16, JIS, EUC, Shift JIS or
' UTF-8 from byte patterns.
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' ファイルシステム操作クラス
''' </summary>
''' <remarks></remarks>
Public Class clsFileSystem
    ''' <summary>
    ''' Chooses how DeleteFile removes a file: 0 deletes permanently, 1 sends it to the recycle bin,
    ''' and 2 clears its attributes and uses Kill. Any other value falls back to the recycle bin.
    ''' </summary>
    Public Enum FILEDELETEMODE As Integer
        DeletePermanently
        SendToRecycleBin
        NoMessage
    End Enum

    '    ANSI ：      20127
    'JIS ：        50220
    '丁寧なEUC ： 51932
    '日本語自動検出 ： 50932

    Public Enum FILEENCODETYPE As Integer
        ''' <summary>
        ''' The members hold Windows code page numbers, which TextFileWrite and TextFileReadAll pass
        ''' unchanged to Encoding.GetEncoding.
        ''' </summary>
        SHIFTJIS = 932
        UTF16 = 1200
        ASCII = 20127
        JIS = 50220
        EUC = 51932
        UTF8 = 65001
    End Enum


    ''' <summary>
    ''' Selects which property GetFileInfo or GetFolderInfo returns; GetFolderInfo has no Length
    ''' case and returns Nothing for it.
    ''' </summary>
    Public Enum GFIII As Integer
        LastWriteTime = 0
        Length = 1
        FolderName = 2
        Name = 3
        Attributes = 4
    End Enum

    ' Why the last TextFileWrite failed (ErrorNo; 0 when it did not).
    Public Enum ERRORINDEX As Integer
        FILENOTSTRING = 1
        FILELONGLENGTH = 2
        OTHER = 3
    End Enum
    ''' <summary>
    ''' Read these right after TextFileWrite returns False; they hold that call's reason and
    ''' exception text, and the next call clears them.
    ''' </summary>
    Public ErrorNo As ERRORINDEX = 0
    Public ErrorMessage As String = ""

    ''' <summary>
    ''' Selects the field that GetFileVersionInfo returns.
    ''' </summary>
    Public Enum GFVIII As Integer
        FileVersion = 0
        CompanyName = 1
    End Enum

    ''' <summary>
    ''' Flag bits for MoveFileEx, which can be combined with Or; DeleteFileForReboot passes the
    ''' delay flag on its own.
    ''' </summary>
    Private Const MOVEFILE_COPY_ALLOWED As Int32 = &H2
    Private Const MOVEFILE_DELAY_UNTIL_REBOOT As Int32 = &H4
    Private Const MOVEFILE_REPLACE_EXISTING As Int32 = &H1

    ''' <summary>
    ''' Declares the ANSI MoveFileExA, which returns nonzero on success. A Nothing destination with
    ''' the delay flag registers the file for deletion at the next restart.
    ''' </summary>
    Private Declare Function MoveFileEx Lib "kernel32" _
    Alias "MoveFileExA" ( _
    ByVal lpExistingFileName As String, _
    ByVal lpNewFileName As String, _
    ByVal dwFlags As Integer) As Integer

    '----------------------------------------------------------------
    'フォルダを別フォルダに移動
    '引数 :BaseFolder   移動元のフォルダ
    '     :NewFolder    移動先の親フォルダ
    '     :OverWriteFlg 上書モード   TRUE 上書き
    '                                FALSE上書きしない
    '戻値 :TRUE        移動成功
    '     :FALSE       移動失敗
    '----------------------------------------------------------------
    Public Function MoveFolder(ByVal BaseFolder As String, _
                            ByVal NewFolder As String, _
                            ByVal OverWriteFlg As Boolean) As Boolean

        ' The function value starts as False, so every early Exit Function reports failure.
        Dim FldPos As Integer
        Dim FName As String = ""

        If BaseFolder = "" Or NewFolder = "" Then Exit Function

        ''フォルダ存在チェック(移動元)
        If CheckFolder(BaseFolder) = False Then Exit Function
        ''フォルダ存在チェック(移動先)
        If CheckFolder(NewFolder) = False Then Exit Function

        ''移動元フォルダ名取得
        FldPos = Math.Max(InStrRev(BaseFolder, "\"), InStrRev(BaseFolder, "/"))
        ' Example: "C:\App\Data" gives FldPos 7 and FName "Data", so the target is NewFolder &
        ' "\Data"; "/" counts as a separator too. BaseFolder must not end in a separator, or
        ' FName is empty.
        FName = Mid(BaseFolder, FldPos + 1)

        ''移動先に同名のフォルダが存在する場合
        If OverWriteFlg = False Then
            ' Without overwrite, a folder of the same name already at the target makes the call
            ' fail before anything moves.
            If CheckFolder(NewFolder & "\" & FName) = True Then Exit Function
        End If
        ' There is no error handler here, so a failing MoveDirectory raises to the caller; with
        ' OverWriteFlg True an existing target is overwritten.
        My.Computer.FileSystem.MoveDirectory(BaseFolder, NewFolder & "\" & FName, OverWriteFlg)

        ''移動先に存在し、移動元に存在しなければ成功
        If CheckFolder(BaseFolder) = True Then Exit Function
        If CheckFolder(NewFolder & "\" & FName) = False Then Exit Function

        MoveFolder = True

    End Function

    '----------------------------------------------------------------
    'ファイルを別フォルダに移動
    '引数 :BaseFilename   移動元のファイル名称(フルパス)
    '     :NewFilename    移動先のファイル名称(フルパス)
    '     :OverWriteFlg   上書モード   TRUE 上書き
    '                                  FALSE上書きしない
    '戻値 :TRUE           移動成功
    '     :FALSE          移動失敗
    '----------------------------------------------------------------
    Public Function MoveFile(ByVal BaseFilename As String, _
                            ByVal NewFilename As String, _
                            ByVal OverWriteFlg As Boolean) As Boolean

        ''ファイルがない場合は失敗
        If CheckFile(BaseFilename) = False Then Exit Function
        ''移動先に存在する場合には失敗
        If OverWriteFlg = False Then
            ''移動先に存在する場合は失敗
            If CheckFile(NewFilename) = True Then Exit Function
        End If
        ' As in MoveFolder, exceptions from the move reach the caller, and success is confirmed
        ' afterwards by the source being absent and the target present.
        My.Computer.FileSystem.MoveFile(BaseFilename, NewFilename, OverWriteFlg)
        ''移動して存在する場合は成功
        If CheckFile(BaseFilename) = True Then Exit Function
        If CheckFile(NewFilename) = False Then Exit Function

        MoveFile = True

    End Function

    '----------------------------------------------------------------
    'フォルダにファイルの作成、読込、削除が出来るか確認を行います。
    '引数 :Foldername       テストを行うフォルダ
    '戻値 :True            成功
    '     :False           失敗
    '----------------------------------------------------------------
    Public Function CheckFileIO(ByVal Foldername As String) As Boolean

        ' Both names start with a backslash, so Foldername is given without a trailing separator;
        ' for example, "C:\Work" gives "C:\Work\_temp.tmp" and "C:\Work\_temp".
        Const TempFile As String = "\_temp.tmp"
        Const TempFolder As String = "\_temp"
        Dim WriteText As String = "TESTLINE"

        If CheckFolder(Foldername) = False Then Exit Function

        ''指定フォルダにテキストファイル作成
        If TextFileWrite(Foldername & TempFile, WriteText, False, FILEENCODETYPE.SHIFTJIS) = False Then Exit Function

        ''作成されたかを確認
        If CheckFile(Foldername & TempFile) = False Then Exit Function

        ''削除する
        If DeleteFile(Foldername & TempFile, FILEDELETEMODE.NoMessage) = False Then Exit Function

        ''テンポラリフォルダを作る
        If CreateFolder(Foldername & TempFolder) = False Then Exit Function

        ''テンポラリフォルダを削除
        If DeleteFolder(Foldername & TempFolder) = False Then Exit Function

        CheckFileIO = True
    End Function

    '----------------------------------------------------------------
    'フォルダの一覧を取得します。
    '引数 :ParentFolder    親フォルダ
    '戻値 :フォルダ一覧(フルパス名)
    '     :親フォルダ内にフォルダがない(もしくは親フォルダの存在チェックに失敗)場合、空の配列を返します。
    '----------------------------------------------------------------
    Public Function GetFolderList(ByVal ParentFolder As String) As String()

        ' Starts as an empty array, so a missing parent or a parent with no subfolders returns
        ' zero elements rather than Nothing.
        Dim ReturnValue() As String = {}
        Dim Cnt As Integer
        Dim FList As String = ""

        Cnt = 0
        If CheckFolder(ParentFolder) = True Then
            Cnt = 1
            For Each FList In My.Computer.FileSystem.GetDirectories(ParentFolder)
                ' The array grows by one slot per entry, and Cnt stays one ahead of the last
                ' index; with two subfolders, the array is resized to length 1 and then to length
                ' 2.
                ReDim Preserve ReturnValue(Cnt - 1)
                ReturnValue(Cnt - 1) = FList
                Cnt = Cnt + 1
            Next
        End If

        GetFolderList = ReturnValue
    End Function

    '----------------------------------------------------------------
    'ファイルの一覧を取得します。
    '引数 :ParentFolder    親フォルダ
    '引数 :FileExt         ファイルの拡張子
    '戻値 :フォルダ一覧(フルパス名)
    '     :親フォルダ内にフォルダがない(もしくは親フォルダの存在チェックに失敗)場合、空の配列を返します。
    '----------------------------------------------------------------
    Public Function GetFileList(ByVal ParentFolder As String, ByVal FileExt As String) As String()

        ' The parent folder is not checked first and there is no error handler, so a missing
        ' folder raises from GetFiles to the caller. FileExt is used as a wildcard pattern such as
        ' "*.txt" and is matched in the top folder only.
        Dim ReturnValue() As String = {}
        Dim Cnt As Integer
        Dim FList As String = ""

        Cnt = 0
        Cnt = 1
        For Each FList In My.Computer.FileSystem.GetFiles( _
                                            ParentFolder, _
                                            FileIO.SearchOption.SearchTopLevelOnly, _
                                            FileExt _
                                            )
            ReDim Preserve ReturnValue(Cnt - 1)
            ReturnValue(Cnt - 1) = FList
            Cnt = Cnt + 1
        Next

        GetFileList = ReturnValue

    End Function
    '----------------------------------------------------------------
    'ファイルのコードを
    '引数 :Filename  ファイル名(フルパス)
    '戻値 :CodeCd    1 Shift Jis
    '                0 それ以外
    '----------------------------------------------------------------
    Public Function CheckFileCode(ByVal Filename As String) As System.Text.Encoding

        ' With Resume Next, a failed read leaves src empty; GetCode then runs no loops, every
        ' score stays 0, and it returns code page 932.
        On Error Resume Next

        Dim src As Byte() = {}
        Dim dst As System.Text.Encoding

        src = My.Computer.FileSystem.ReadAllBytes(Filename)
        dst = GetCode(src)

        Return dst
    End Function

    '----------------------------------------------------------------
    'フォルダの作成
    '引数 :Folder   作成フォルダ
    '戻値 :TRUE     作成できた
    '     :FALSE    作成失敗
    '----------------------------------------------------------------
    Public Function CreateFolder(ByVal Folder As String) As Boolean
        ' A folder that already exists counts as success. CreateDirectory also creates missing
        ' parent folders, and its exceptions reach the caller because there is no handler.
        Dim dmy As Double = 0

        ''フォルダがある場合は成功
        If CheckFolder(Folder) = True Then CreateFolder = True : Exit Function
        My.Computer.FileSystem.CreateDirectory(Folder)

        ''ない場合は失敗
        If CheckFolder(Folder) = True Then CreateFolder = True : Exit Function
        CreateFolder = False

    End Function

    '----------------------------------------------------------------
    'ファイルのコピー
    '引数 :Filename       ファイル名(拡張子付き)
    '     :BasePath       コピー元フォルダ
    '     :NewFilename    コピー先ファイル名
    '     :OverWriteflg   上書モード   TRUE 上書き
    '                                  FALSE上書きしない
    '戻値 :TRUE           コピー成功
    '     :FALSE          コピー失敗
    '----------------------------------------------------------------
    Public Function CopyFile2(ByVal Filename As String, _
                            ByVal NewFilename As String, _
                            ByVal BasePath As String, _
                            ByVal OverWriteFlg As Boolean) As Boolean
        ' Copies a file inside one folder under a new name; the arguments come in the order name,
        ' new name, folder. For example, "a.ini", "a.bak", "C:\App" copies C:\App\a.ini to
        ' C:\App\a.bak. If the target exists and OverWriteFlg is False, the copy raises,
        ' Err.Number becomes nonzero and the result is False.
        On Error Resume Next
        Dim BaseFILE As String
        Dim NewFILE As String

        BaseFILE = BasePath & "\" & Filename
        NewFILE = BasePath & "\" & NewFilename
        My.Computer.FileSystem.CopyFile(BaseFILE, NewFILE, OverWriteFlg)
        If Err.Number <> 0 Then Exit Function
        If CheckFile(NewFILE) = True Then CopyFile2 = True : Exit Function
        CopyFile2 = False

    End Function

    '----------------------------------------------------------------
    'ファイルの削除(windows 再起動後)
    '引数 :Filename       ファイル名(拡張子付き)
    '戻値 :TRUE           削除成功
    '     :FALSE          削除失敗
    '----------------------------------------------------------------
    Public Function DeleteFileForReboot(ByVal Filename As String) As Boolean
        On Error Resume Next

        Dim rtn As Int32 = 0

        ''ファイル名に:\がある場合は次へ
        If 0 = InStr(1, Filename, ":\") Then Exit Function
        ''ファイルがない場合は失敗
        If CheckFile(Filename) = False Then Exit Function

        ' Deletion is only scheduled: the file stays until the next restart, and True means the
        ' request was recorded.
        rtn = CInt(MoveFileEx(Filename, Nothing, MOVEFILE_DELAY_UNTIL_REBOOT))
        
        If rtn <> 0 Then
            DeleteFileForReboot = True : Exit Function
        End If

        DeleteFileForReboot = False
    End Function

    '----------------------------------------------------------------
    ':指定した実行ファイルやDLLのバージョン情報を入手する
    '引数 :FileName     バージョン情報を取得するファイル(フルパス)
    '     :InfoIndex    情報の種類        FILEVERSION    バージョン
    '                                    COMPANYNAME    会社名
    '戻値 :バージョン
    '----------------------------------------------------------------
    Public Function GetFileVersionInfo(ByVal FileName As String, _
                            ByVal InfoIndex As GFVIII) As Object

        ' Any exception, such as one for a missing file, jumps to L0 and yields an empty string.
        On Error GoTo L0

        Dim FVI As System.Diagnostics.FileVersionInfo = _
            System.Diagnostics.FileVersionInfo.GetVersionInfo(FileName)

        '情報を選択する
        Select Case InfoIndex
            Case clsFileSystem.GFVIII.FileVersion
                GetFileVersionInfo = FVI.FileVersion
            Case clsFileSystem.GFVIII.CompanyName
                GetFileVersionInfo = FVI.CompanyName
            ' Values outside the enum also give an empty string.
            Case Else
                GetFileVersionInfo = ""
        End Select

        Exit Function
L0:
        GetFileVersionInfo = ""
    End Function

    '----------------------------------------------------------------
    'ファイルの削除
    '引数 :Filename       ファイル名(拡張子付き)
    '     :DeleteMode     FILEDELETEMODE 値を渡します。
    ' DeleteMode   状態[D_FILEDELETEMODE 列挙型]
    ' 0            恒久的に削除
    ' 1            ごみ箱へ送る
    ' 2            メッセージを出さずに削除 (Kill を使ってみます) 
    '戻値 :TRUE           削除成功
    '     :FALSE          削除失敗
    '----------------------------------------------------------------
    Public Function DeleteFile(ByVal Filename As String, _
                            ByVal DeleteMode As FILEDELETEMODE _
                            ) As Boolean
        ' The loop makes up to 10 passes (RCnt 0 to 9) and only re-tests whether the file exists.
        ' An existing file is deleted on the first pass, while a missing file fails all ten checks
        ' and rtn stays False.
        Dim rtn As Boolean = False
        Dim RCnt As Integer = 0

        On Error GoTo L1

        RCnt = 0
        Do
            ''ファイルがある場合
            If CheckFile(Filename) = True Then
                ''まずは確実に実行するかどうか
                Select Case DeleteMode
                    Case FILEDELETEMODE.DeletePermanently
                        ' OnlyErrorDialogs shows no progress UI, but an error can still bring up a
                        ' dialog.
                        My.Computer.FileSystem.DeleteFile( _
                            Filename, _
                            FileIO.UIOption.OnlyErrorDialogs, _
                            FileIO.RecycleOption.DeletePermanently _
                            )
                    Case FILEDELETEMODE.SendToRecycleBin
                        My.Computer.FileSystem.DeleteFile( _
                            Filename, _
                            FileIO.UIOption.OnlyErrorDialogs, _
                            FileIO.RecycleOption.SendToRecycleBin _
                            )
                    ' Setting the attributes to Normal removes read-only, which would otherwise
                    ' make Kill fail; Kill bypasses the recycle bin and shows no dialog.
                    Case FILEDELETEMODE.NoMessage
                        ''読込専用解除
                        SetAttr(Filename, FileAttribute.Normal)
                        ''削除
                        Kill(Filename)
                        If Err.Number <> 0 Then GoTo L1
                    Case Else
                        My.Computer.FileSystem.DeleteFile( _
                            Filename, _
                            FileIO.UIOption.OnlyErrorDialogs, _
                            FileIO.RecycleOption.SendToRecycleBin _
                            )
                End Select
                rtn = True
                Exit Do
            End If
            RCnt = RCnt + 1
        Loop Until RCnt > 9

        ' Return leaves before L1, which is reached only through On Error GoTo when a delete
        ' raises.
        Return rtn
        '削除出来ない場合は失敗
L1:
        DeleteFile = False
    End Function

    '----------------------------------------------------------------
    'フォルダの有無チェック
    '引数 :Folder   ファイル名称(フルパス名称)
    '戻値 :TRUE     ファイルがある(チェックOK)
    '     :FALSE    ファイルがない(チェック失敗)
    '----------------------------------------------------------------
    Public Function CheckFolder(ByVal Folder As String) As Boolean
        ' Resume Next leaves the default False if the check raises.
        On Error Resume Next

        ''存在する場合には成功
        If My.Computer.FileSystem.DirectoryExists(Folder) = True Then CheckFolder = True : Exit Function
        ''その他は失敗
        CheckFolder = False

    End Function

    '----------------------------------------------------------------
    'フォルダの削除
    '引数 :Folder       削除するフォルダ名(フルパス)
    '戻値 :TRUE           削除成功
    '     :FALSE          削除失敗
    '----------------------------------------------------------------
    Public Function DeleteFolder(ByVal Folder As String) As Boolean
        ' A missing folder counts as failure here, the reverse of CreateFolder, where an existing
        ' folder counts as success.
        On Error Resume Next

        ''なければ失敗
        If CheckFolder(Folder) = False Then DeleteFolder = False : Exit Function
        ' DeleteAllContents removes the folder's files and subfolders too; with Resume Next, a
        ' failure here shows only as the folder still existing afterwards.
        My.Computer.FileSystem.DeleteDirectory( _
            Folder, _
            FileIO.DeleteDirectoryOption.DeleteAllContents _
            )
        ' Processes pending Windows Forms messages before the existence re-check.
        System.Windows.Forms.Application.DoEvents()
        ''存在したら失敗
        If CheckFolder(Folder) = True Then DeleteFolder = False : Exit Function
        ''でもしなかったら成功
        DeleteFolder = True

    End Function

    '----------------------------------------------------------------
    'ファイルのコピー
    '引数 :Filename       ファイル名(拡張子付き)
    '     :BasePath       コピー元フォルダ
    '     :CopyPath       コピー先フォルダ
    '     :OverWriteflg   上書モード   TRUE 上書き
    '                                  FALSE上書きしない
    '戻値 :TRUE           コピー成功
    '     :FALSE          コピー失敗
    '----------------------------------------------------------------
    Public Function CopyFile(ByVal FileName As String, _
                            ByVal BasePath As String, _
                            ByVal CopyPath As String, _
                            ByVal OverWriteFlg As Boolean) As Boolean
        On Error Resume Next
        Dim BaseFILE As String
        Dim NewFILE As String

        ' For example, "setup.ini", "C:\Src", "D:\Dst" copies C:\Src\setup.ini to
        ' D:\Dst\setup.ini.
        BaseFILE = BasePath & "\" & FileName
        ' The file keeps its name; only the folder changes.
        NewFILE = CopyPath & "\" & FileName
        My.Computer.FileSystem.CopyFile(BaseFILE, NewFILE, OverWriteFlg)
        ' Any copy exception sets Err.Number under Resume Next and leaves the default False;
        ' otherwise, the target's existence decides the result.
        If Err.Number <> 0 Then Exit Function
        If CheckFile(NewFILE) = True Then CopyFile = True : Exit Function
        CopyFile = False

    End Function

    ''' <summary>
    ''' 指定した文字コードでテキストファイルを書き込みます。
    ''' </summary>
    ''' <param name="Filename">書き込むファイル名(フルパス)</param>
    ''' <param name="NewText">書き込む内容</param>
    ''' <param name="IsAppendMode">追加モード(TRUE:追加 FALSE:既存ファイルを破棄)</param>
    ''' <param name="EncodeType">書き込み時のエンコード</param>
    ''' <returns>TRUE:書き込み成功 FALSE:書き込み失敗</returns>
    ''' <remarks></remarks>
    Public Function TextFileWrite(ByVal Filename As String, _
                                  ByVal NewText As String, _
                                  ByVal IsAppendMode As Boolean, _
                                  ByVal EncodeType As FILEENCODETYPE) As Boolean

        On Error GoTo L0
        ' Cleared first, so a successful call leaves no reason left over from an earlier failure.
        ErrorNo = 0 : ErrorMessage = ""

        ' The enum value is the code page number given to GetEncoding; with IsAppendMode False, an
        ' existing file is replaced.
        My.Computer.FileSystem.WriteAllText( _
                    Filename, _
                    NewText, _
                    IsAppendMode, _
                    System.Text.Encoding.GetEncoding(EncodeType) _
                    )

        TextFileWrite = True ''成功

        Exit Function
L0:
        TextFileWrite = False ''失敗
        ErrorMessage = Err.Description
        ' Maps the caught exception to ErrorNo by type, and the first match wins.
        ' PathTooLongException gives 2, and ArgumentException or NotSupportedException, for
        ' example from invalid characters in the path, gives 1. Anything else, such as access
        ' denied, gives 3.
        Select Case True
            Case TypeOf Err.GetException() Is System.IO.PathTooLongException
                ErrorNo = ERRORINDEX.FILELONGLENGTH
            Case TypeOf Err.GetException() Is ArgumentException, TypeOf Err.GetException() Is NotSupportedException
                ErrorNo = ERRORINDEX.FILENOTSTRING
            Case Else
                ErrorNo = ERRORINDEX.OTHER
        End Select

    End Function

    ''' <summary>
    ''' テキストファイルを読込みます。
    ''' </summary>
    ''' <param name="Filename">書き込むファイル名(フルパス)</param>
    ''' <param name="EncodeType">読込時のエンコード</param>
    ''' <returns>
    '''     「""」  :失敗  
    '''     それ以外:成功・ファイル内容が返される</returns>
    ''' <remarks></remarks>
    Public Function TextFileReadAll(ByVal Filename As String, _
                                    ByVal EncodeType As FILEENCODETYPE) As String
        ' An empty string comes back for a missing file, for a read error (Resume Next leaves RTN
        ' as "") and also for a file that really is empty, so callers cannot tell these cases
        ' apart.
        On Error Resume Next
        Dim RTN As String = ""

        ''ファイルなし
        If My.Computer.FileSystem.FileExists(Filename) = False Then Return ""

        RTN = My.Computer.FileSystem.ReadAllText( _
                            Filename, _
                            System.Text.Encoding.GetEncoding(EncodeType) _
                            )

        TextFileReadAll = RTN

    End Function

    '----------------------------------------------------------------
    'ファイルのリネーム
    '引数 :OrgName    元のファイル名(フルパス)
    '     :NewName    変更するファイル名(フルパス)
    '戻値 :True       成功
    '     :False      失敗
    '----------------------------------------------------------------
    Public Function Rename(ByVal OrgName As String, _
                        ByVal NewName As String) As Boolean
        On Error Resume Next

        ' Only the name part of NewName is used, so the file always stays in its own folder;
        ' "C:\A\old.txt" with "D:\B\new.txt" renames the file to C:\A\new.txt.
        Dim Foldername As String = ""
        Dim filename As String = ""

        ''存在チェック
        If CheckFile(OrgName) = False Then Rename = False : Exit Function
        ''変更するファイル名ある？
        If Len(NewName) = 0 Then Rename = False : Exit Function

        ''ディレクトリ
        Foldername = GetFileInfo(OrgName, GFIII.FolderName)
        ''変更するファイル名
        filename = GetFileInfo(NewName, GFIII.Name)

        ''フォルダ情報が取れない
        If Foldername = "" Then Rename = False : Exit Function
        ''すでにある場合は失敗
        If CheckFile(Foldername & "\" & filename) = True Then Rename = False : Exit Function
        ' RenameFile takes a bare name, not a path; under Resume Next, an error here is caught by
        ' the checks below.
        My.Computer.FileSystem.RenameFile(OrgName, filename)
        ''ただし変更出来えていた場合は、変更前のファイルがなくなるの確認
        If CheckFile(Foldername & "\" & filename) = True Then
            If CheckFile(OrgName) = False Then
                Rename = True
            Else
                Rename = False
            End If
        Else
            Rename = False
        End If

    End Function

    '----------------------------------------------------------------
    'ファイル情報の取得(FileInfo)
    '指定したファイルの情報を取得する
    '引数 :FileName         ファイル名(フルパス)
    '     :InfoIndex        返す情報番号  GFIII.FolderName    ファイルのあるフォルダ名称
    '                                     GFIII.LastWriteTime 最終更新日時
    '                                     GFIII.Length        ファイルサイズ
    '戻り値 : ファイルの情報
    '----------------------------------------------------------------
    Public Function GetFileInfo(ByVal FileName As String, _
                        ByVal InfoIndex As GFIII _
                        ) As Object
        ' Values come back boxed as Date, Long, String or FileAttributes. An unknown index, or a
        ' property that raises (such as Length of a missing file), leaves the result Nothing under
        ' Resume Next.
        On Error Resume Next

        Dim FI As System.IO.FileInfo

        FI = My.Computer.FileSystem.GetFileInfo(FileName)

        Select Case InfoIndex
            Case GFIII.LastWriteTime
                GetFileInfo = FI.LastWriteTime
            Case GFIII.Length
                GetFileInfo = FI.Length
            Case GFIII.FolderName
                GetFileInfo = FI.DirectoryName
            Case GFIII.Name
                GetFileInfo = FI.Name
            Case GFIII.Attributes
                GetFileInfo = FI.Attributes
        End Select

    End Function

    '----------------------------------------------------------------
    'フォルダ情報の取得(DirectoryInfo)：GetFileInfo のフォルダ版
    '     :InfoIndex  GFIII.FolderName 親フォルダ名称 / LastWriteTime / Name / Attributes
    '----------------------------------------------------------------
    Public Function GetFolderInfo(ByVal FolderName As String, _
                        ByVal InfoIndex As GFIII _
                        ) As Object
        ' Follows the same pattern for folders; FolderName gives the parent's full path. For a
        ' drive root, Parent is Nothing, so that access raises and the result stays Nothing.
        On Error Resume Next

        Dim DI As System.IO.DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(FolderName)

        Select Case InfoIndex
            Case GFIII.LastWriteTime
                GetFolderInfo = DI.LastWriteTime
            Case GFIII.FolderName
                GetFolderInfo = DI.Parent.FullName
            Case GFIII.Name
                GetFolderInfo = DI.Name
            Case GFIII.Attributes
                GetFolderInfo = DI.Attributes
        End Select

    End Function

    '----------------------------------------------------------------
    'ファイルの有無チェック
    '引数 :Filename ファイル名(フルパス)
    '戻値 :TRUE     ファイルがある(チェックOK)
    '     :FALSE    ファイルがない(チェック失敗)
    '----------------------------------------------------------------
    Public Function CheckFile(ByVal Filename As String) As Boolean
        ' Resume Next guards the check, so any raised error leaves the default False.
        On Error Resume Next


        If My.Computer.FileSystem.FileExists(Filename) Then
            CheckFile = True
        Else
            CheckFile = False
        End If

    End Function

    '----------------------------------------------------------------
    'ドライブにある空き容量(MB単位)を返します。
    '引数 :DriveName ドライブ名
    '戻値 :空き容量
    '----------------------------------------------------------------
    Public Function GetDriveFreeSpace(ByVal DriveName As String) As Integer
        On Error Resume Next

        Dim DI As System.IO.DriveInfo
        Dim RTN As Integer = 0
        Dim DNAME As String = ""

        DNAME = DriveName
        ' Only the first character is used as the drive letter; for example, "C:\Temp" becomes
        ' "C".
        If 1 <> Len(DNAME) Then
            DNAME = Left(DNAME, 1)
        End If

        DI = My.Computer.FileSystem.GetDriveInfo(DNAME)
        ' The byte count is divided by 1024 twice and rounded by CInt, so 5,368,709,120 bytes
        ' gives 5120. If the drive cannot be read, DI stays Nothing or this line raises, and RTN
        ' stays 0.
        RTN = CInt(DI.TotalFreeSpace / 1024 / 1024)

        Return RTN

    End Function

    ''' <summary>
    ''' Guesses an encoding from raw bytes in fixed stages: control bytes first, then JIS escape
    ''' sequences, then scores for Shift JIS, EUC and UTF-8. The first stage that decides returns,
    ''' and Nothing is returned for data that looks binary.
    ''' </summary>
    Public Shared Function GetCode(ByVal byts As Byte()) As System.Text.Encoding

        Dim len As Integer = byts.Length
        Dim b1, b2 As Byte
        Dim count_AsciiNumber As Integer = 0

        Dim count_NullChar As Integer = 0
        Dim count_jis As Integer = 0
        Dim count_sjis, count_euc, count_utf8 As Integer
        count_sjis = 0
        count_euc = 0
        count_utf8 = 0

        'null文字 or 制御文字をカウント。また、NULL文字の直後が英数だった場合にも、それをカウントする。
        For i As Integer = 0 To len - 1
            ' Bytes 0x00 to 0x06, 0x7F and 0xFF mark the data as not 8-bit text, and a 0x00 after
            ' a byte up to 0x7F (not at the last index) points to UTF-16 LE. For example, 41 00 42
            ' 00 counts the 00 at index 1 in both tallies, so Encoding.Unicode is returned.
            If byts(i) <= &H6 OrElse byts(i) = &H7F OrElse byts(i) = &HFF Then
                count_AsciiNumber = count_AsciiNumber + 1
            End If
            If len - 1 > i AndAlso byts(i) = &H0 AndAlso i > 0 AndAlso byts(i - 1) <= &H7F Then
                count_NullChar = count_NullChar + 1
            End If
        Next i

        If count_AsciiNumber > 0 Then
            If count_NullChar > 0 Then
                Return System.Text.Encoding.Unicode
            Else
                Return Nothing
            End If
        End If

        'JISコードの場合はエスケープシーケンスが存在する。
        For i As Integer = 0 To len - 2
            b1 = byts(i)
            b2 = byts(i + 1)

            ' ESC (0x1B) introduces JIS shift sequences: ESC followed by a byte of 0x80 or more
            ' returns ASCII, and each listed sequence returns code page 50220. The len checks keep
            ' the look-ahead inside the array.
            If b1 = &H1B Then
                If b2 >= &H80 Then
                    Return System.Text.Encoding.ASCII
                ElseIf len - 2 > i AndAlso b2 = &H24 AndAlso byts(i + 2) = &H40 Then
                    '1B 24 40 JIS 1978
                    Return System.Text.Encoding.GetEncoding(50220)
                ElseIf len - 2 > i AndAlso b2 = &H24 AndAlso byts(i + 2) = &H42 Then
                    '1B 24 42 JIS 1978
                    Return System.Text.Encoding.GetEncoding(50220)
                ElseIf len - 5 > i AndAlso b2 = &H26 AndAlso byts(i + 2) = &H40 AndAlso
                                            byts(i + 3) = &H1B AndAlso byts(i + 4) = &H24 AndAlso byts(i + 5) = &H42 Then
                    '1B 26 40 1B 24 42  JIS 1990
                    Return System.Text.Encoding.GetEncoding(50220)
                ElseIf len - 3 > i AndAlso b2 = &H24 AndAlso byts(i + 2) = &H28 AndAlso byts(i + 3) = &H44 Then
                    '1B 24 28 44 JIS 程
                    Return System.Text.Encoding.GetEncoding(50220)
                ElseIf len - 2 > i AndAlso b2 = &H28 AndAlso (byts(i + 2) = &H42 OrElse byts(i + 2) = &H4A) Then
                    '1B 28 42  1B 28 4A  ASCII
                    Return System.Text.Encoding.GetEncoding(50220)
                ElseIf len - 2 > i AndAlso b2 = &H28 AndAlso byts(i + 2) = &H49 Then
                    '1B 28 49  JIS X 0201ｶﾅ
                    Return System.Text.Encoding.GetEncoding(50220)
                End If
            End If
        Next i

        'SJISの1バイト目に有り、2バイト目に無い文字コードを数える
        For i As Integer = 0 To len - 2
            b1 = byts(i)
            b2 = byts(i + 1)

            ' A Shift JIS lead byte followed by a valid trail byte scores 2, and i moves past the
            ' trail byte, because changing the loop variable inside a VB.NET For loop changes the
            ' next iteration.
            If (b1 >= &H81 AndAlso b1 <= &H9F) OrElse (b1 >= &HE0 AndAlso b1 <= &HFC) Then
                If (b2 >= &H40 AndAlso b2 <= &H7E) OrElse (b2 >= &H80 AndAlso b2 <= &HFC) Then
                    count_sjis = count_sjis + 2
                    i = i + 1
                End If
            End If
        Next i

        'EUCの1バイト目に有り、2バイト目に無い文字コードを数える
        For i As Integer = 0 To len - 2
            b1 = byts(i)
            b2 = byts(i + 1)

            ' A two-byte EUC pair (both bytes A1 to FE, or 8E followed by A1 to DF) scores 2. 8F
            ' followed by two bytes in A1 to FE scores 3 and skips both.
            If (((b1 >= &HA1) AndAlso (b1 <= &HFE)) AndAlso ((b2 >= &HA1) AndAlso (b2 <= &HFE))) OrElse _
                (b1 = &H8E AndAlso (b2 >= &HA1 AndAlso b2 <= &HDF)) Then
                count_euc = count_euc + 2
                i = i + 1
            ElseIf len - 2 > i AndAlso b1 = &H8F AndAlso (b2 >= &HA1 AndAlso b2 <= &HFE) _
                        AndAlso (byts(i + 2) >= &HA1 AndAlso byts(i + 2) <= &HFE) Then
                count_euc = count_euc + 3
                i = i + 2
            End If
        Next i
        'UTF-8の1バイト目に有り、2バイト目に無い文字コードを数える
        For i As Integer = 0 To len - 2
            b1 = byts(i)
            b2 = byts(i + 1)

            ' Two-byte and three-byte UTF-8 sequences score 2 and 3; four-byte sequences are not
            ' counted.
            If (b1 >= &HC0 AndAlso b1 <= &HDF) AndAlso (b2 >= &H80 AndAlso b2 <= &HBF) Then
                count_utf8 = count_utf8 + 2
                i = i + 1
            ElseIf len - 2 > i AndAlso (((b1 >= &HE0 AndAlso b1 <= &HEF) AndAlso _
             (b2 >= &H80 AndAlso b2 <= &HBF)) AndAlso _
             (byts(i + 2) >= &H80 AndAlso byts(i + 2) <= &HBF)) Then
                count_utf8 = count_utf8 + 3
                i = i + 2
            End If
        Next i

        ' The strictly highest score wins, and ties or all-zero scores fall back to code page 932.
        ' For example, sjis 4, euc 4, utf8 0 gives 932, while utf8 6 with the other two at 4 gives
        ' UTF8.
        If count_euc > count_sjis AndAlso count_euc > count_utf8 Then
            Return System.Text.Encoding.GetEncoding(51932)
        ElseIf count_sjis > count_euc AndAlso count_sjis > count_utf8 Then
            Return System.Text.Encoding.GetEncoding(932)
        ElseIf count_utf8 > count_euc AndAlso count_utf8 > count_sjis Then
            Return System.Text.Encoding.UTF8
        Else
            Return System.Text.Encoding.GetEncoding(932)
        End If

    End Function

End Class
