' Wraps file and folder operations in one class. Many of its methods return a Boolean for success
' and confirm the result by checking the disk afterwards through CheckFile and CheckFolder. Text
' is read and written in a code page taken from FILEENCODETYPE. GetCode guesses a byte array's
' encoding by scoring it against Japanese encodings and UTF-8. The Windows call MoveFileEx queues
' a file for deletion at restart, and the class keeps no state between calls.
Imports System.IO
Imports System.Runtime.InteropServices

Public Class clsFileSystem

    ''' <summary>
    ''' Values are Windows code page numbers, passed straight to Encoding.GetEncoding by
    ''' TextFileWrite and TextFileReadAll.
    ''' </summary>
    Public Enum FILEENCODETYPE As Integer
        SHIFTJIS = 932
        UTF16 = 1200
        ASCII = 20127
        JIS = 50220
        EUC = 51932
        UTF8 = 65001
    End Enum

    ''' <summary>
    ''' Selects the field GetFileVersionInfo returns.
    ''' </summary>
    Public Enum GFVIII As Integer
        FileVersion = 0
        CompanyName = 1
    End Enum

    ''' <summary>
    ''' Selects the property GetFileInfo returns.
    ''' </summary>
    Public Enum GFIII As Integer
        LastWriteTime = 0
        Length = 1
        FolderName = 2
        Name = 3
    End Enum

    ''' <summary>
    ''' Selects how DeleteFile removes a file; NoMessage skips the shell and uses Kill.
    ''' </summary>
    Public Enum FILEDELETEMODE As Integer
        DeletePermanently = 0
        SendToRecycleBin = 1
        NoMessage = 2
    End Enum

    ''' <summary>
    ''' ANSI form of the Windows call, used only by DeleteFileForReboot with the delay-until-reboot
    ''' flag.
    ''' </summary>
    Private Declare Function MoveFileEx Lib "kernel32" Alias "MoveFileExA" (ByVal lpExistingFileName As String, ByVal lpNewFileName As String, ByVal dwFlags As Integer) As Integer
    Private Const MOVEFILE_COPY_ALLOWED As Integer = &H2
    Private Const MOVEFILE_DELAY_UNTIL_REBOOT As Integer = &H4
    Private Const MOVEFILE_REPLACE_EXISTING As Integer = &H1

    ''' <summary>
    ''' Fails if the source is missing or, without OverWriteFlg, if the target already exists. After
    ''' the move it succeeds only if the source is gone and the target is present. The move itself
    ''' has no error handler, so its exceptions reach the caller.
    ''' </summary>
    Public Function MoveFile(ByVal BaseFilename As String, ByVal NewFilename As String, ByVal OverWriteFlg As Boolean) As Boolean

        If Not Me.CheckFile(BaseFilename) Then Return False
        If Not OverWriteFlg Then
            If Me.CheckFile(NewFilename) Then Return False
        End If

        My.Computer.FileSystem.MoveFile(BaseFilename, NewFilename, OverWriteFlg)
        If Me.CheckFile(BaseFilename) Then Return False
        If Not Me.CheckFile(NewFilename) Then Return False

        Return True

    End Function

    ''' <summary>
    ''' Tests that a folder can be written to. It writes a small Shift_JIS file, deletes it without
    ''' dialogs, then creates and removes a subfolder, returning False at the first step that fails.
    ''' The folder is given without a trailing backslash, so "C:\work" becomes "C:\work\_temp.tmp".
    ''' </summary>
    Public Function CheckFileIO(ByVal Foldername As String) As Boolean

        Const TmpFile As String = "\_temp.tmp"
        Const TmpFldr As String = "\_temp"
        Dim wstr As String

        wstr = "TESTLINE"

        If Not Me.CheckFolder(Foldername) Then Return False
        If Not Me.TextFileWrite(Foldername & TmpFile, wstr, False, FILEENCODETYPE.SHIFTJIS) Then Return False
        If Not Me.CheckFile(Foldername & TmpFile) Then Return False
        If Not Me.DeleteFile(Foldername & TmpFile, FILEDELETEMODE.NoMessage) Then Return False

        If Not Me.CreateFolder(Foldername & TmpFldr) Then Return False
        If Not Me.DeleteFolder(Foldername & TmpFldr) Then Return False
        Return True

    End Function

    Public Function GetFolderList(ByVal ParentFolder As String) As String()

        Dim wlist() As String = {}
        Dim wstr As String = ""
        Dim wcnt As Integer = 0

        If Me.CheckFolder(ParentFolder) Then
            wcnt = 1
            ' ReDim Preserve grows the array by one for each entry; wcnt stays one ahead of the
            ' last index.
            For Each wstr In My.Computer.FileSystem.GetDirectories(ParentFolder)
                ' A missing folder gives an empty array.
                ReDim Preserve wlist(wcnt - 1)
                wlist(wcnt - 1) = wstr
                wcnt += 1
            Next
        End If

        Return wlist

    End Function

    Public Function GetFileList(ByVal ParentFolder As String, ByVal FileExt As String) As String()

        Dim wlist() As String = {}
        Dim wstr As String = ""
        Dim wcnt As Integer = 0

        wcnt = 1
        ' The folder is not checked first, so a missing folder raises an error to the caller.
        ' FileExt is a wildcard pattern such as "*.txt".
        For Each wstr In My.Computer.FileSystem.GetFiles(ParentFolder, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, FileExt)
            ' Same one-at-a-time growth as in GetFolderList, so no files give an empty array.
            ReDim Preserve wlist(wcnt - 1)
            wlist(wcnt - 1) = wstr
            wcnt += 1
        Next

        Return wlist

    End Function

    Public Function CheckFileCode(ByVal Filename As String) As System.Text.Encoding

        On Error Resume Next

        Dim byt() As Byte = {}
        ' If reading fails, the array stays empty, and GetCode then returns code page 932, the
        ' same as it does for plain ASCII text.
        byt = My.Computer.FileSystem.ReadAllBytes(Filename)
        Return GetCode(byt)

    End Function

    Public Function CreateFolder(ByVal Folder As String) As Boolean

        On Error Resume Next

        Dim wdbl As Double = 0
        ' An existing folder counts as success. Otherwise, since errors are skipped, success is
        ' judged only by whether the folder exists after the create call.
        If Me.CheckFolder(Folder) Then Return True
        My.Computer.FileSystem.CreateDirectory(Folder)
        If Not Me.CheckFolder(Folder) Then Return False
        Return True

    End Function

    ''' <summary>
    ''' Copies within BasePath under a new name.
    ''' </summary>
    Public Function CopyFile2(ByVal Filename As String, ByVal NewFilename As String, ByVal BasePath As String, ByVal OverWriteFlg As Boolean) As Boolean

        On Error Resume Next

        Dim srcfilename As String
        Dim dstfilename As String

        srcfilename = BasePath & "\" & Filename
        dstfilename = BasePath & "\" & NewFilename

        My.Computer.FileSystem.CopyFile(srcfilename, dstfilename, OverWriteFlg)
        ' Under Resume Next a failed copy sets Err, which is checked before the destination is
        ' confirmed on disk.
        If 0 <> Err.Number Then Return False
        If Not Me.CheckFile(dstfilename) Then Return False
        Return True

    End Function

    Public Function DeleteFileForReboot(ByVal Filename As String) As Boolean

        On Error Resume Next

        Dim ret As Integer = 0

        ' Only a full local path (with ":\") can be queued.
        If 0 = InStr(1, Filename, ":\") Then Return False
        If Not Me.CheckFile(Filename) Then Return False
        ' A null new name with the delay flag asks Windows to delete the file at the next restart;
        ' a nonzero return means the request was recorded.
        ret = MoveFileEx(Filename, Nothing, MOVEFILE_DELAY_UNTIL_REBOOT)
        If 0 = ret Then Return False
        Return True

    End Function

    Public Function GetFileVersionInfo(ByVal FileName As String, ByVal InfoIndex As GFVIII) As Object

        On Error GoTo ExitProc

        Dim vobj As System.Diagnostics.FileVersionInfo
        vobj = System.Diagnostics.FileVersionInfo.GetVersionInfo(FileName)
        ' An unknown index leaves the result Nothing. Any error, such as a missing file, jumps to
        ' ExitProc and returns an empty string.
        Select Case InfoIndex
            Case GFVIII.FileVersion
                GetFileVersionInfo = vobj.FileVersion
            Case GFVIII.CompanyName
                GetFileVersionInfo = vobj.CompanyName
            Case Else
        End Select

        Exit Function

ExitProc:
        GetFileVersionInfo = ""

    End Function

    Public Function DeleteFile(ByVal Filename As String, ByVal DeleteMode As FILEDELETEMODE) As Boolean

        Dim ix As Integer = 0

        DeleteFile = False

        On Error GoTo ExitProc

        ' The loop stops at the first check that finds the file, and a file missing on every check
        ' leaves the result False. An error raised by any delete jumps to ExitProc and also gives
        ' False.
        For ix = 0 To 9
            If Me.CheckFile(Filename) Then
                Select Case DeleteMode
                    Case FILEDELETEMODE.DeletePermanently
                        ' OnlyErrorDialogs shows the shell's dialog only when deleting fails.
                        My.Computer.FileSystem.DeleteFile(Filename, _
                            Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, _
                            Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)
                    Case FILEDELETEMODE.SendToRecycleBin
                        My.Computer.FileSystem.DeleteFile(Filename, _
                            Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, _
                            Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin)
                    Case FILEDELETEMODE.NoMessage
                        ' The attributes are reset to normal first, so a read-only file can be
                        ' removed by Kill.
                        SetAttr(Filename, vbNormal)
                        Kill(Filename)
                        If 0 <> Err.Number Then GoTo ExitProc
                    Case Else
                        My.Computer.FileSystem.DeleteFile(Filename, _
                            Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, _
                            Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin)
                End Select
                DeleteFile = True
                Exit For
            End If
        Next

        Exit Function

ExitProc:
        Return False

    End Function

    Public Function CheckFolder(ByVal Folder As String) As Boolean

        On Error Resume Next

        If My.Computer.FileSystem.DirectoryExists(Folder) Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function DeleteFolder(ByVal Folder As String) As Boolean

        On Error Resume Next
        If Not Me.CheckFolder(Folder) Then Return False
        ' DeleteAllContents removes the files and subfolders as well. DoEvents lets pending window
        ' messages run before the folder is checked again.
        My.Computer.FileSystem.DeleteDirectory(Folder, Microsoft.VisualBasic.FileIO.DeleteDirectoryOption.DeleteAllContents)
        System.Windows.Forms.Application.DoEvents()
        If Me.CheckFolder(Folder) Then Return False
        Return True

    End Function

    Public Function CopyFile(ByVal FileName As String, ByVal BasePath As String, ByVal CopyPath As String, ByVal OverWriteFlg As Boolean) As Boolean

        On Error Resume Next

        Dim srcfilename As String
        Dim dstfilename As String

        ' The same file name is copied from BasePath to CopyPath; both paths are joined with a
        ' backslash, so they are given without one at the end.
        srcfilename = BasePath & "\" & FileName
        dstfilename = CopyPath & "\" & FileName

        My.Computer.FileSystem.CopyFile(srcfilename, dstfilename, OverWriteFlg)
        If 0 <> Err.Number Then Return False
        If Not Me.CheckFile(dstfilename) Then Return False
        Return True

    End Function

    Public Function TextFileWrite(ByVal Filename As String, ByVal NewText As String, _
        ByVal IsAppendMode As Boolean, ByVal EncodeType As FILEENCODETYPE) As Boolean

        On Error GoTo ExitProc

        ' The enum value is used as the code page, and append mode adds the text to the end of an
        ' existing file. Return True sits before ExitProc, so a successful write never reaches the
        ' False branch.
        My.Computer.FileSystem.WriteAllText(Filename, NewText, IsAppendMode, System.Text.Encoding.GetEncoding(EncodeType))
        Return True

ExitProc:
        Return False

    End Function

    Public Function TextFileReadAll(ByVal Filename As String, ByVal EncodeType As FILEENCODETYPE) As String

        On Error Resume Next

        ' The result is set to an empty string first, so a missing file and a skipped read error
        ' both give "".
        TextFileReadAll = ""
        If Not My.Computer.FileSystem.FileExists(Filename) Then
            TextFileReadAll = ""
            Return TextFileReadAll
        End If
        TextFileReadAll = My.Computer.FileSystem.ReadAllText(Filename, System.Text.Encoding.GetEncoding(EncodeType))
        Return TextFileReadAll

    End Function

    Public Function Rename(ByVal OrgName As String, ByVal NewName As String) As Boolean

        On Error Resume Next

        Dim wFolder As String = ""
        Dim wFilename As String = ""

        ' Only the name part of NewName is used, and the file stays in OrgName's folder:
        ' "C:\a\x.txt" with NewName "D:\b\y.txt" gives "C:\a\y.txt". The rename fails if that name
        ' is already taken, and succeeds only when the new file exists and the old one is gone.
        If Not CheckFile(OrgName) Then Return False
        If Len(NewName) = 0 Then Return False
        wFolder = GetFileInfo(OrgName, GFIII.FolderName)
        wFilename = GetFileInfo(NewName, GFIII.Name)
        ' GetFileInfo gives Nothing on failure, which compares equal to an empty string here.
        If wFolder = "" Then Return False
        If CheckFile(wFolder & "\" & wFilename) Then Return False
        My.Computer.FileSystem.RenameFile(OrgName, wFilename)
        If CheckFile(wFolder & "\" & wFilename) Then
            If Not CheckFile(OrgName) Then
                Rename = True
            Else
                Rename = False
            End If
        Else
            Rename = False
        End If

    End Function

    Public Function GetFileInfo(ByVal FileName As String, ByVal InfoIndex As GFIII) As Object

        On Error Resume Next

        Dim vobj As System.IO.FileInfo
        Dim val As Object

        ' Errors are skipped, so a bad path leaves val as Nothing and Nothing is returned; an
        ' unknown index exits with Nothing in the same way.
        vobj = My.Computer.FileSystem.GetFileInfo(FileName)

        Select Case InfoIndex
            Case GFIII.LastWriteTime
                val = vobj.LastWriteTime
            Case GFIII.Length
                val = vobj.Length
            Case GFIII.FolderName
                val = vobj.DirectoryName
            Case GFIII.Name
                val = vobj.Name
            Case Else
                Exit Function
        End Select

        Return val

    End Function


    Public Function CheckFile(ByVal Filename As String) As Boolean

        On Error Resume Next

        ' Several methods here call this after acting, to confirm the result on disk.
        If My.Computer.FileSystem.FileExists(Filename) Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function GetDriveFreeSpace(ByVal DriveName As String) As Integer

        On Error Resume Next

        Dim wDrive As String = ""
        Dim vobj As System.IO.DriveInfo

        GetDriveFreeSpace = 0
        wDrive = DriveName
        ' Only the first character is kept as the drive letter, so "C:\" and "C" both read drive
        ' C.
        If 1 <> Len(wDrive) Then
            wDrive = Left(wDrive, 1)
        End If
        vobj = My.Computer.FileSystem.GetDriveInfo(wDrive)
        ' Dividing twice by 1024 gives megabytes, and the Double is rounded when it is stored in
        ' the Integer result; 5,368,709,120 bytes gives 5120.
        GetDriveFreeSpace = vobj.TotalFreeSpace / 1024 / 1024
        Return GetDriveFreeSpace

    End Function

    Public Shared Function GetCode(ByVal byts As Byte()) As System.Text.Encoding

        Dim c1 As Byte
        Dim c2 As Byte
        Dim len As Integer = byts.Length
        Dim i As Integer
        Dim binary As Integer = 0
        Dim unicode As Integer = 0
        Dim shiftJIS As Integer = 0
        Dim euc As Integer = 0
        Dim utf8 As Integer = 0

        ' バイナリファイルである可能性を考慮して調べます
        For i = 0 To byts.Length - 1
            If byts(i) <= CByte(6) OrElse _
                byts(i) = CByte(127) OrElse _
                byts(i) = CByte(255) Then
                binary += 1
                ' A zero byte counts toward Unicode only when it is neither the first nor the last
                ' byte and the byte before it is at most 127.
                If len - 1 > i AndAlso _
                    byts(i) = CByte(0) AndAlso _
                    i > 0 AndAlso _
                    byts(i - 1) <= CByte(127) Then
                    unicode += 1
                End If
            End If
        Next
        If binary > 0 Then
            If unicode > 0 Then
                Return System.Text.Encoding.Unicode
            Else
                Return Nothing
            End If
        End If

        For i = 0 To byts.Length - 2
            c1 = byts(i)
            c2 = byts(i + 1)

            ' Byte 27 followed by 128 or more returns ASCII, and each listed follow-on sequence
            ' returns code page 50220. The len checks keep the look-ahead inside the array.
            If c1 = CByte(27) Then
                'ISO-2022-JPの場合
                If c2 >= CByte(128) Then
                    Return System.Text.Encoding.ASCII
                ElseIf len - 2 > i AndAlso _
                    c2 = CByte(36) AndAlso _
                    byts(i + 2) = CByte(64) Then
                    'JIS X 0208-1978
                    Return System.Text.Encoding.GetEncoding(50220)
                ElseIf len - 2 > i AndAlso _
                    c2 = CByte(36) AndAlso _
                    byts(i + 2) = CByte(66) Then
                    'JIS X 0208-1983
                    Return System.Text.Encoding.GetEncoding(50220)
                ElseIf len - 5 > i AndAlso _
                    c2 = CByte(38) AndAlso _
                    byts(i + 2) = CByte(64) AndAlso _
                    byts(i + 3) = CByte(27) AndAlso _
                    byts(i + 4) = CByte(36) AndAlso _
                    byts(i + 5) = CByte(66) Then
                    'JIS X 0208-1990
                    Return System.Text.Encoding.GetEncoding(50220)
                ElseIf len - 3 > i AndAlso _
                    c2 = CByte(36) AndAlso _
                    byts(i + 2) = CByte(40) AndAlso _
                    byts(i + 3) = CByte(68) Then
                    'JIS X 0212-1990
                    Return System.Text.Encoding.GetEncoding(50220)
                ElseIf len - 2 > i AndAlso _
                    c2 = CByte(40) AndAlso _
                    (byts(i + 2) = CByte(66) OrElse _
                     byts(i + 2) = CByte(74)) Then
                    'JISローマ字
                    Return System.Text.Encoding.GetEncoding(50220)
                ElseIf len - 2 > i AndAlso _
                    c2 = CByte(40) AndAlso _
                    byts(i + 2) = CByte(73) Then
                    '半角カタカナ
                    Return System.Text.Encoding.GetEncoding(50220)
                End If
            End If
        Next

        For i = 0 To byts.Length - 2
            c1 = byts(i)
            c2 = byts(i + 1)
            If (c1 >= CByte(129) AndAlso c1 <= CByte(159)) OrElse _
                (c1 >= CByte(224) AndAlso c1 <= CByte(252)) Then
                ' Shift_JISである可能性を調べる
                If (c2 >= CByte(64) AndAlso c2 <= CByte(126)) OrElse _
                    (c2 >= CByte(128) AndAlso c2 <= CByte(252)) Then
                    ' Each matching pair adds 2, and moving i skips its second byte so that byte
                    ' cannot also start a pair.
                    shiftJIS += 2
                    i += 1
                End If
            End If
        Next
        For i = 0 To byts.Length - 2
            c1 = byts(i)
            c2 = byts(i + 1)
            If (c1 >= CByte(161) AndAlso c1 <= CByte(254) AndAlso _
                    c2 >= CByte(161) AndAlso c2 <= CByte(254)) OrElse _
                c1 = CByte(142) AndAlso (c2 >= CByte(161) AndAlso c2 <= CByte(223)) Then
                ' EUC-JPである可能性を調べる
                euc += 2
                i += 1
            ElseIf len - 2 > i AndAlso _
                c1 = CByte(143) AndAlso _
                (c2 >= CByte(161) AndAlso c2 <= CByte(254)) AndAlso _
                (byts(i + 2) >= CByte(161) AndAlso _
                 byts(i + 2) <= CByte(254)) Then
                ' JIS X 0212-1990
                euc += 3
                i += 2
            End If
        Next
        For i = 0 To byts.Length - 2
            c1 = byts(i)
            c2 = byts(i + 1)
            If (c1 >= CByte(192) AndAlso c1 <= CByte(223)) AndAlso _
                    (c2 >= CByte(128) AndAlso c2 <= CByte(191)) Then
                ' UTF-8 (2バイト文字)
                utf8 += 2
                i += 1
            ElseIf len - 2 > i AndAlso _
                (c1 >= CByte(224) AndAlso c1 <= CByte(239)) AndAlso _
                (c2 >= CByte(128) AndAlso c2 <= CByte(191)) AndAlso _
                (byts(i + 2) >= CByte(128) AndAlso _
                 byts(i + 2) <= CByte(191)) Then
                ' UTF-8 (3バイト文字)
                utf8 += 3
                i += 2
            End If
        Next

        ' The encoding with the strictly highest score wins, and ties fall back to code page 932,
        ' including all zeros for plain ASCII. For example, the bytes 227, 129, 130 score
        ' Shift_JIS 2, EUC-JP 0 and UTF-8 3, so UTF-8 is returned.
        If euc > shiftJIS AndAlso euc > utf8 Then
            Return System.Text.Encoding.GetEncoding(51932)
        ElseIf shiftJIS > euc AndAlso shiftJIS > utf8 Then
            Return System.Text.Encoding.GetEncoding(932)
        ElseIf utf8 > euc AndAlso utf8 > shiftJIS Then
            Return System.Text.Encoding.UTF8
        Else
            Return System.Text.Encoding.GetEncoding(932)
        End If

    End Function

End Class
