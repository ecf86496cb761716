' Fills the two list views of the FTP main window: one for the local disk and one for the remote
' server. Local lists are built from the drive list or a folder's visible subfolders and files,
' then sorted before display. The chosen sort column and direction are saved per folder under
' HKEY_CURRENT_USER, so SortLocalList and SortRemoteList read the previous setting, change it,
' sort, and write it back. The three local item structures share a static SortMode that these
' sorts set just before Array.Sort calls CompareTo. RefreshLocalView and RefreshRemoteView then
' turn the arrays into rows, stopping at the first entry with no name.
Option Strict Off
Option Explicit On

Imports dalrelio.MainCode
Module basFTPClient
#Region "共通クラス定数"
#Region "ファイルアイコン文字列定数"
    ''' <summary>
    ''' Image list keys for folder rows. RefreshRemoteView uses the root icon when the parent equals
    ''' the current folder and the top icon otherwise; RefreshLocalView always uses the top icon for
    ''' its "." row.
    ''' </summary>
    Public Const FC_ICON_ROOTFOLDER As String = "RootFolder"
    Public Const FC_ICON_TOPFOLDER As String = "TopFolder"
    Public Const FC_ICON_OPENFOLDER As String = "OpenFolder"
    Public Const FC_ICON_CLOSEFOLDER As String = "CloseFolder"

    ''' <summary>
    ''' Image list keys chosen by RefreshLocalView from each drive's DriveType; any type other than
    ''' these three gets the hard disk key.
    ''' </summary>
    Public Const FC_ICON_REMOVABLE As String = "Removable"
    Public Const FC_ICON_OPTICAL As String = "Optical"
    Public Const FC_ICON_NETWORK As String = "Network"
    Public Const FC_ICON_HARDDISK As String = "Harddisk"
#End Region
#End Region

#Region "共通クラス定義"
    ''' <summary>
    ''' ローカルディスク情報アイテム定義
    ''' </summary>
    Public Structure LocalDriveItem
        Implements IComparable
        ''' <summary>ディスク名</summary>
        Public Name As String
        ''' <summary>ボリュームラベル</summary>
        Public FullName As String
        ''' <summary>ドライブタイプ</summary>
        Public DriveType As System.IO.DriveType
        ''' <summary>未使用枠である</summary>
        Public LastDate As DateTime
        ''' <summary>ローカルファイルリストソートモード</summary>
        ''' <remarks>0=Name / 2=LastDate</remarks>
        Public Shared SortMode As FLSM
#Region "public function"
        ''' <summary>
        ''' Array.Sort calls this comparer. The shared SortMode picks the key: Name and LastDate
        ''' sort by that field, and every other mode falls back to Name. If obj cannot be cast to
        ''' LocalDriveItem, the empty Catch is reached and the function returns 0, so the pair
        ''' counts as equal.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
            Try
                Select Case SortMode
                    Case FLSM.Name
                        Return Me.Name.CompareTo(CType(obj, LocalDriveItem).Name)
                    Case FLSM.LastDate
                        Return Me.LastDate.CompareTo(CType(obj, LocalDriveItem).LastDate)
                    Case Else
                        Return Me.Name.CompareTo(CType(obj, LocalDriveItem).Name)
                End Select
            Catch ex As Exception

            End Try
        End Function
#End Region
    End Structure

    ''' <summary>
    ''' ローカルフォルダ情報アイテム定義
    ''' </summary>
    Public Structure LocalFolderItem
        Implements IComparable
        ''' <summary>フォルダ名</summary>
        Public Name As String
        ''' <summary>フォルダフルパス名</summary>
        Public FullName As String
        ''' <summary>ファイル更新日付</summary>
        Public LastDate As DateTime
        ''' <summary>ローカルファイルリストソートモード</summary>
        ''' <remarks>0=Name / 2=LastDate</remarks>
        Public Shared SortMode As FLSM
#Region "public function"
        ''' <summary>
        ''' Same scheme as the drive comparer. A folder has no Size, so FLSM.Size (1) and Parmission
        ''' (3) both sort by Name. A failed cast returns 0.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
            Try
                Select Case SortMode
                    Case FLSM.Name
                        Return Me.Name.CompareTo(CType(obj, LocalFolderItem).Name)
                    Case FLSM.LastDate
                        Return Me.LastDate.CompareTo(CType(obj, LocalFolderItem).LastDate)
                    Case Else
                        Return Me.Name.CompareTo(CType(obj, LocalFolderItem).Name)
                End Select
            Catch ex As Exception

            End Try
        End Function
#End Region
    End Structure

    ''' <summary>
    ''' ローカルファイル情報アイテム定義
    ''' </summary>
    Public Structure LocalFileItem
        Implements IComparable
        ''' <summary>ファイル名</summary>
        Public Name As String
        ''' <summary>ファイルフルパス名</summary>
        Public FullName As String
        ''' <summary>ファイルサイズ</summary>
        Public Size As Long
        ''' <summary>ファイル更新日付</summary>
        Public LastDate As DateTime
        ''' <summary>ローカルファイルリストソートモード</summary>
        ''' <remarks>0=Name / 1=Size / 2=LastDate</remarks>
        Public Shared SortMode As FLSM
#Region "public function"
        ''' <summary>
        ''' Declared Private but still reachable through IComparable, which is how Array.Sort calls
        ''' it. This is the only comparer that handles FLSM.Size, using Long.CompareTo. For example,
        ''' sizes 1024 and 512 give a positive result, so 512 comes first in ascending order.
        ''' </summary>
        Private Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
            Try
                Select Case SortMode
                    Case FLSM.Name
                        Return Me.Name.CompareTo(CType(obj, LocalFileItem).Name)
                    Case FLSM.Size
                        Return Me.Size.CompareTo(CType(obj, LocalFileItem).Size)
                    Case FLSM.LastDate
                        Return Me.LastDate.CompareTo(CType(obj, LocalFileItem).LastDate)
                    Case Else
                        Return Me.Name.CompareTo(CType(obj, LocalFileItem).Name)
                End Select
            Catch ex As Exception

            End Try
        End Function
#End Region
    End Structure
    ''' <summary>
    ''' Values equal the list view column index, so a column index received from the UI is stored
    ''' straight into SortMode. Parmission has no case in any local comparer and sorts by name.
    ''' </summary>
    Public Enum FLSM
        Name = 0                'ファイル名
        Size = 1                'ファイルサイズ
        LastDate = 2            '最終更新日付
        Parmission = 3          'パーミッション
    End Enum
#End Region

    ''' <summary>
    ''' Module-level arrays holding the most recently fetched lists. Nothing means "no list yet" or
    ''' "empty"; the Refresh and Sort methods test this with IsArray.
    ''' </summary>
    Public parrLocalDriveList() As LocalDriveItem = Nothing         'ローカルドライブアイテムの配列オブジェクト
    Public parrLocalFolderList() As LocalFolderItem = Nothing       'ローカルフォルダアイテムの配列オブジェクト
    Public parrLocalFileList() As LocalFileItem = Nothing           'ローカルファイルアイテムの配列オブジェクト

    Public parrRemoteFolderList() As FTPFolderItem = Nothing        'リモートフォルダアイテムの配列オブジェクト
    Public parrRemoteFileList() As FTPFileItem = Nothing            'リモートファイルアイテムの配列オブジェクト
    Public parrRevFileList() As clsDropbox.DropBoxFileItem = Nothing

#Region "バックエンド関数定義"
    ''' <summary>
    ''' リモートウインドウのファイル／フォルダの一覧をソートする
    ''' </summary>
    ''' <param name="TargetColumIndex">ソートするカラムのインデックス</param>
    ''' <param name="ArrFolderList">フォルダアイテム配列オブジェクト</param>
    ''' <param name="ArrFileList">ファイルアイテム配列オブジェクト</param>
    Public Sub SortRemoteList(ByVal TargetColumIndex As Integer, ByRef ArrFolderList() As FTPFolderItem, ByRef ArrFileList() As FTPFileItem)
        ' RSK is a Base64 string of the UTF-8 bytes of the current remote folder path. Each remote
        ' folder therefore keeps its own sort setting, and the value name contains no backslashes.
        Dim RSK As String = ""             'レジストリサブキー
        Dim RSD As String = ""             'レジストリから引き出したソート指示情報

        Dim SortWay As String = ""          'レジストリに書き込むソート指示情報

        '●カレントフォルダのレジストリサブキーを生成
        RSK = pclsSYS.Base64Encode(pclsSYS.StringToBytes(pclsTKFP.CurrentFolder, clsSystem.STRINGENCODETYPE.UTF8))
        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\DalreLio\FTPC\RemoteSort"
            ' The stored value has the form "column,direction". If no entry exists, "0,0" (name,
            ' ascending) is returned.
            .GetValue(RSK, "0,0", RSD)
        End With
        Dim SC As Integer = 0                        '前回の並び替え対象カラムインデックス
        Dim ST As Integer = 0                        '並び順(0=昇順／１＝降順
        Dim arrAry() As String = Nothing
        ' A missing or empty value resets to name ascending. Otherwise the two comma-separated
        ' parts become SC (column) and ST (0 ascending, 1 descending).
        If RSD = "" Then
            SC = 0
            ST = 0
        Else
            arrAry = Split(RSD, ",")
            If IsArray(arrAry) Then
                SC = CInt(arrAry(0))
                ST = CInt(arrAry(1))
            Else
                SC = 0
                ST = 0
            End If
        End If

        ' -1 means "refresh only": the stored column and direction are reused unchanged and
        ' written back as they are.
        If TargetColumIndex = -1 Then
            '●今回の指定が無効の場合、前回の並び替え対象カラム及び順位での表示とする
        Else
            '●今回の指定に従い、レジストリに書き込む指示情報を決定する
            If TargetColumIndex = SC Then '前回と同じ項目の指定ならばSTを逆転する
                If ST = 0 Then
                    ST = 1
                Else
                    ST = 0
                End If
            Else                    '前回と異なる項目の指定ならば対象カラムを切り替え
                SC = TargetColumIndex
                ST = 0              '昇順
            End If
        End If
        '●現在のソート指示情報で変数を初期化
        LocalDriveItem.SortMode = SC
        LocalFolderItem.SortMode = SC
        LocalFileItem.SortMode = SC
        '●ソートを行う
        Select Case ST
            Case 0                  '昇順の指定ならば
                If IsArray(ArrFolderList) Then Array.Sort(ArrFolderList)
                If IsArray(ArrFileList) Then Array.Sort(ArrFileList)
            ' Descending order is produced by sorting ascending and reversing the whole array, so
            ' equal keys also end up in reverse order.
            Case 1                  '降順の指定ならば
                If IsArray(ArrFolderList) Then
                    Array.Sort(ArrFolderList)
                    Array.Reverse(ArrFolderList)
                End If
                If IsArray(ArrFileList) Then
                    Array.Sort(ArrFileList)
                    Array.Reverse(ArrFileList)
                End If
        End Select

        '●レジストリに書き込む
        SortWay = ""
        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\DalreLio\FTPC\RemoteSort"
            SortWay = SC & "," & ST
            ' The default "0,0" is not stored; its entry is removed with DeleteKey. A missing
            ' entry already reads back as "0,0", so the registry holds only non-default settings.
            If SortWay = "0,0" Then
                .DeleteKey(RSK)
            Else
                .SetValue(RSK, SortWay)
            End If
        End With
    End Sub
    ''' <summary>
    ''' FTP接続により取得したリモートのフォルダ／ファイルアイテムから実際に表示を行う
    ''' </summary>
    ''' <param name="ArrFolderList">フォルダアイテム配列オブジェクト</param>
    ''' <param name="ArrFileList">ファイルアイテム配列オブジェクト</param>
    Public Sub RefreshRemoteView(ByVal ArrFolderList() As FTPFolderItem, ByVal ArrFileList() As FTPFileItem)
        ' pclsTKFP provides the current remote folder and its parent. When the two are equal,
        ' ignoring case, the view is at the top of the tree.
        Dim ParentDir As String = ""        '親フォルダ
        ParentDir = pclsTKFP.ParentDir()

        Dim ParentIconName As String = ""   '親フォルダ(..)向けのイメージリスト参照用キー
        Dim FolderIconName As String = ""   '通常フォルダ向けのイメージリスト参照用キー
        Dim FileIconName As String = ""     '通常ファイル向けのイメージリスト参照用キー

        Dim CurrentDir As String = ""       '親フォルダ(..)向けの表示文字列
        If LCase(ParentDir) = LCase(pclsTKFP.CurrentFolder) Then
            ParentIconName = FC_ICON_ROOTFOLDER     'ルートフォルダのアイコンを
            CurrentDir = "."                        '使用する
        Else
            ParentIconName = FC_ICON_TOPFOLDER      '通常のアイコンを使用する
            CurrentDir = ".."
        End If

        FolderIconName = FC_ICON_CLOSEFOLDER        'クローズ済アイコンは共通

        ' The list is always cleared and rebuilt from the arrays. Each row is added with key =
        ' full path, text = name, and an image key, so other code can find rows by path.
        With pfrmFTPMainWin.RemoteList
            .Items.Clear()
            ' The parent row is added first in both branches, so it appears even when there are no
            ' subfolders. Its key is the parent path and it has only two subitems ("<dir>" and a
            ' blank date).
            If IsArray(ArrFolderList) = False Then
                With .Items.Add(ParentDir, CurrentDir, ParentIconName)
                    .SubItems.Add("<dir>")
                    .SubItems.Add("")
                End With
            Else
                With .Items.Add(ParentDir, CurrentDir, ParentIconName)
                    .SubItems.Add("<dir>")
                    .SubItems.Add("")
                End With
                For LC As Integer = 0 To ArrFolderList.Length - 1
                    ' If the progress window exists, it shows the current index against the last
                    ' index. For 10 folders the label counts from 0/9 to 9/9, and Refresh repaints
                    ' it at once, while the loop is still running.
                    If IsNothing(pfrmFTPRefWin) = False Then
                        pfrmFTPRefWin.InfoLabel.Text = "フォルダリストの設定中(" & LC & "/" & ArrFolderList.Length - 1 & ")..."
                        pfrmFTPRefWin.InfoLabel.Refresh()
                    End If
                    ' An entry with no name ends the loop, and no later entries are shown. The
                    ' local views use the same rule.
                    If ArrFolderList(LC).Name Is Nothing OrElse ArrFolderList(LC).Name = "" Then Exit For
                    With .Items.Add(ArrFolderList(LC).FullName, ArrFolderList(LC).Name, FolderIconName)
                        .SubItems.Add("<dir>")
                        .SubItems.Add(Format(ArrFolderList(LC).LastDate, "yyyy/MM/dd HH:mm:ss"))
                        .SubItems.Add(ArrFolderList(LC).PermissionChar)
                    End With
                Next LC
            End If
            FileIconName = ""
            If IsArray(ArrFileList) Then
                For LC As Integer = 0 To ArrFileList.Length - 1
                    If IsNothing(pfrmFTPRefWin) = False Then
                        pfrmFTPRefWin.InfoLabel.Text = "ファイルリストの設定中(" & LC & "/" & ArrFileList.Length - 1 & ")..."
                        pfrmFTPRefWin.InfoLabel.Refresh()
                    End If
                    If ArrFileList(LC).Name Is Nothing OrElse ArrFileList(LC).Name = "" Then Exit For
                    ' AddFileIcon receives the image list and the bare file name, and its returned
                    ' key becomes the row's image. The local view passes the full path instead.
                    FileIconName = AddFileIcon(pfrmFTPMainWin.FileImage, ArrFileList(LC).Name)
                    With .Items.Add(ArrFileList(LC).FullName, ArrFileList(LC).Name, FileIconName)
                        ' Sizes are shown with thousands separators and at least one digit:
                        ' 1234567 shows as "1,234,567" and 0 as "0". Remote rows also get a
                        ' permission text column, which local rows do not have.
                        .SubItems.Add(Format(ArrFileList(LC).Size, "###,###,###,###,##0"))
                        .SubItems.Add(Format(ArrFileList(LC).LastDate, "yyyy/MM/dd HH:mm:ss"))
                        .SubItems.Add(ArrFileList(LC).PermissionChar)
                    End With
                Next LC
            End If
        End With
    End Sub
    ''' <summary>
    ''' ローカルドライブ表示内容を更新する
    ''' </summary>
    ''' <param name="TargetFolder">表示するフォルダ名</param>
    ''' <param name="ArrDriveList">ドライブアイテム配列オブジェクト</param>
    ''' <param name="ArrFolderList">フォルダアイテム配列オブジェクト</param>
    ''' <param name="ArrFileList">ファイルアイテム配列オブジェクト</param>
    Public Sub RefreshLocalView(ByVal TargetFolder As String, ByVal ArrDriveList() As LocalDriveItem, ByVal ArrFolderList() As LocalFolderItem, ByVal ArrFileList() As LocalFileItem)
        Dim CurrentDir As String = ""
        Dim ParentIconName As String = ""
        Dim FolderIconName As String = ""
        Dim ParentText As String = ""
        Dim FileIconName As String = ""

        Dim LC As Integer = 0

        '                                                       フォルダ名部分処理用関数
        CurrentDir = pclsFS.GetFolderInfo(TargetFolder, clsFileSystem.GFIII.FolderName)
        With pfrmFTPMainWin.LocalList
            .Items.Clear()
            ' Drive mode applies only when TargetFolder is empty and a drive array exists. An
            ' empty folder with no drive array falls through to folder mode.
            If TargetFolder = "" AndAlso IsArray(ArrDriveList) Then                         'ドライブリストを一覧している場合
                Dim ParentIconName2 As String = ""
                Dim Msg As String = ""
                For LC = 0 To ArrDriveList.Length - 1
                    ' Name = "" is tested first. In Visual Basic, comparing Nothing to "" is True,
                    ' so a Nothing name also stops the loop.
                    If ArrDriveList(LC).Name = "" OrElse ArrDriveList(LC).Name Is Nothing Then Exit For
                    Select Case ArrDriveList(LC).DriveType
                        Case System.IO.DriveType.Removable
                            ParentIconName2 = FC_ICON_REMOVABLE
                            Msg = "リムーバブル ディスク"
                        Case System.IO.DriveType.CDRom
                            ParentIconName2 = FC_ICON_OPTICAL
                            Msg = "光学 ディスク"
                        Case System.IO.DriveType.Network
                            ParentIconName2 = FC_ICON_NETWORK
                            Msg = "ネットワーク ディスク"
                        Case Else
                            ParentIconName2 = FC_ICON_HARDDISK
                            Msg = "ローカル ディスク"
                    End Select
                    ' A non-empty volume label replaces the type description. Example: drive "D:\"
                    ' of type CDRom with no label shows as "D:\ [光学 ディスク]"; with label "DATA" it
                    ' shows as "D:\ [DATA]". Drive rows have no subitems.
                    If Not ArrDriveList(LC).FullName = "" Then
                        Msg = ArrDriveList(LC).FullName
                    End If
                    .Items.Add(ArrDriveList(LC).Name, ArrDriveList(LC).Name & " [" & Msg & "]", ParentIconName2)
                Next LC
            Else                                                'ローカルフォルダを一覧する場合
                ' In folder mode, the first row is always "." with the top-folder icon. Unlike the
                ' remote view, the local view never uses the root icon here.
                ParentIconName = FC_ICON_TOPFOLDER
                ParentText = "."
                FolderIconName = FC_ICON_CLOSEFOLDER

                If IsArray(ArrFolderList) = False Then
                    With .Items.Add(CurrentDir, ParentText, ParentIconName)
                        .SubItems.Add("<dir>")
                        .SubItems.Add("")
                    End With
                Else
                    With .Items.Add(CurrentDir, ParentText, ParentIconName)
                        .SubItems.Add("<dir>")
                        .SubItems.Add("")
                    End With

                    For LC = 0 To ArrFolderList.Length - 1
                        If ArrFolderList(LC).Name Is Nothing OrElse ArrFolderList(LC).Name = "" Then Exit For
                        With .Items.Add(ArrFolderList(LC).FullName, ArrFolderList(LC).Name, FolderIconName)
                            .SubItems.Add("<dir>")
                            .SubItems.Add(Format(ArrFolderList(LC).LastDate, "yyyy/MM/dd HH:mm:ss"))
                        End With
                    Next
                End If
                FileIconName = ""
                If IsArray(ArrFileList) Then
                    With pfrmFTPMainWin.LocalList
                        For LC = 0 To ArrFileList.Length - 1
                            If ArrFileList(LC).Name Is Nothing OrElse ArrFileList(LC).Name = "" Then Exit For
                            ' The file's full path goes to AddFileIcon. Each file row has a size
                            ' column and a date column.
                            FileIconName = AddFileIcon(pfrmFTPMainWin.FileImage, ArrFileList(LC).FullName)
                            With .Items.Add(ArrFileList(LC).FullName, ArrFileList(LC).Name, FileIconName)
                                .SubItems.Add(Format(ArrFileList(LC).Size, "###,###,###,###,##0"))
                                .SubItems.Add(Format(ArrFileList(LC).LastDate, "yyyy/MM/dd HH:mm:ss"))
                            End With
                        Next
                    End With
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' ローカルパソコンのドライブ一覧を返す
    ''' </summary>
    ''' <returns>取得結果</returns>
    Public Function GetLocalDriveList() As LocalDriveItem()
        Dim Drive As System.IO.DriveInfo = Nothing
        Dim DriveItem() As LocalDriveItem = Nothing
        Dim ArrayCount As Integer = 0
        ' Drives of type Unknown are skipped. Each other drive grows the array by one element with
        ' ReDim Preserve, so the result holds exactly the accepted drives, or is Nothing if none
        ' are accepted.
        For Each Drive In My.Computer.FileSystem.Drives
            Select Case Drive.DriveType
                Case IO.DriveType.Unknown
                Case Else
                    ReDim Preserve DriveItem(ArrayCount)
                    With DriveItem(ArrayCount)
                        .Name = Drive.Name
                        ' The volume label is read only for drives that are ready, because
                        ' DriveInfo.VolumeLabel throws on a drive that is not ready, such as an
                        ' empty optical drive. Unready drives get an empty label, and
                        ' RefreshLocalView then shows their type text. LastDate is not set here
                        ' and keeps its default value.
                        .FullName = If(Drive.IsReady, Drive.VolumeLabel, "")                   'FullNameにはラベルが入ってしまっている
                        .DriveType = Drive.DriveType
                    End With
                    ArrayCount += 1
            End Select
        Next
        Return DriveItem
    End Function
    ''' <summary>
    ''' 指定されたローカルフォルダに存在する侭ファイル一覧を配列オブジェクトにして返す
    ''' </summary>
    ''' <param name="ParentFolder">一覧を取得する親フォルダ</param>
    ''' <returns>ParentFolderに存在するファイル一覧の配列オブジェクト</returns>
    Public Function GetLocalFileList(ByVal ParentFolder As String) As LocalFileItem()
        ' Builds the visible file list of one folder. The result is sorted by the column and
        ' direction stored for that folder, or is Nothing.
        Dim ArrAry() As String = Nothing            'ファイル配列オブジェクト
        Dim RetArr() As LocalFileItem = Nothing     '返送用ファイルアイテム配列

        Dim lc As Integer = 0                       '汎用カウンタ
        Dim id As Integer = 0                       '返送用配列カウンタ
        '● 親フォルダ情報をチェック
        If ParentFolder = "" Then
            GetLocalFileList = Nothing
            Exit Function                           '必要な情報が入っていない
        End If
        '●ファイル一覧を配列オブジェクトで取得
        ArrAry = pclsFS.GetFileList(ParentFolder, "*.*")
        '●取得した情報を返送用配列オブジェクトに反映
        For lc = 0 To ArrAry.Length - 1
            ' A Nothing entry in the list from pclsFS ends the loop, and later entries are not
            ' read.
            If ArrAry(lc) Is Nothing Then Exit For
            ' Files with the Hidden attribute are left out. id counts only the kept files, so
            ' RetArr has no gaps.
            If (pclsFS.GetFileInfo(ArrAry(lc), clsFileSystem.GFIII.Attributes) And FileAttribute.Hidden) = 0 Then
                ReDim Preserve RetArr(id)
                With RetArr(id)
                    .FullName = ArrAry(lc)
                    .Name = pclsFS.GetFileInfo(ArrAry(lc), clsFileSystem.GFIII.Name)
                    .LastDate = pclsFS.GetFileInfo(ArrAry(lc), clsFileSystem.GFIII.LastWriteTime)
                    .Size = pclsFS.GetFileInfo(ArrAry(lc), clsFileSystem.GFIII.Length)
                End With
                id += 1
            End If
        Next lc
        '●正常に情報取得できたならば
        If (Not RetArr Is Nothing) Then SortLocalList(-1, Nothing, Nothing, RetArr, ParentFolder)
        '●関数から戻る
        GetLocalFileList = RetArr
    End Function
    ''' <summary>
    ''' 指定されたローカルフォルダに存在する侭フォルダ一覧を配列オブジェクトにして返す
    ''' </summary>
    ''' <param name="ParentFolder">一覧を取得する親フォルダ</param>
    ''' <returns>ParentFolderに存在するフォルダ一覧の配列オブジェクト</returns>
    Public Function GetLocalFolderList(ByVal ParentFolder As String) As LocalFolderItem()
        ' Same steps as GetLocalFileList, but for subfolders. There is no Size field, and the
        ' result is sorted as folder items.
        Dim ArrAry() As String = Nothing            'フォルダ配列オブジェクト
        Dim RetArr() As LocalFolderItem = Nothing     '返送用フォルダアイテム配列

        Dim LC As Integer = 0                   '汎用カウンタ
        Dim id As Integer = 0                       '返送用配列カウンタ
        '● 親フォルダ情報をチェック
        If ParentFolder = "" Then
            GetLocalFolderList = Nothing
            Exit Function                           '必要な情報が入っていない
        End If
        '●フォルダ一覧を配列オブジェクトで取得
        ArrAry = pclsFS.GetFolderList(ParentFolder)
        '●取得した情報を返送用配列オブジェクトに反映
        For LC = 0 To ArrAry.Length - 1
            If ArrAry(LC) Is Nothing Then Exit For
            ' Hidden folders are excluded, using the attributes returned by pclsFS.GetFolderInfo.
            If (pclsFS.GetFolderInfo(ArrAry(LC), clsFileSystem.GFIII.Attributes) And FileAttribute.Hidden) = 0 Then
                ReDim Preserve RetArr(id)
                With RetArr(id)
                    .FullName = ArrAry(LC)
                    .Name = pclsFS.GetFolderInfo(ArrAry(LC), clsFileSystem.GFIII.Name)
                    .LastDate = pclsFS.GetFolderInfo(ArrAry(LC), clsFileSystem.GFIII.LastWriteTime)
                End With
                id += 1
            End If
        Next LC
        '●正常に情報取得できたならば
        If (Not RetArr Is Nothing) Then SortLocalList(-1, Nothing, RetArr, Nothing, ParentFolder)
        '●関数から戻る
        GetLocalFolderList = RetArr
    End Function
    ''' <summary>
    ''' ローカルウインドウのファイル／フォルダの一覧をソートする
    ''' </summary>
    ''' <param name="TargetColumIndex">ソートするカラムのインデックス</param>
    ''' <param name="ArrDriveList">ドライブアイテム配列オブジェクト</param>
    ''' <param name="ArrFolderList">フォルダアイテム配列オブジェクト</param>
    ''' <param name="ArrFileList">ファイルアイテム配列オブジェクト</param>
    Public Sub SortLocalList(ByVal TargetColumIndex As Integer, ByRef ArrDriveList() As LocalDriveItem, ByRef ArrFolderList() As LocalFolderItem, ByRef ArrFileList() As LocalFileItem, ByVal ParentFolder As String)
        ' The key is built the same way as in SortRemoteList, but from the ParentFolder argument
        ' rather than the remote current folder, and it is stored under a separate LocalSort
        ' subkey. Local and remote settings for the same path text therefore do not collide.
        Dim RSK As String = ""             'レジストリサブキー
        Dim RSD As String = ""             'レジストリから引き出したソート指示情報

        Dim SortWay As String = ""          'レジストリに書き込むソート指示情報

        '●カレントフォルダのレジストリサブキーを生成
        RSK = pclsSYS.Base64Encode(pclsSYS.StringToBytes(ParentFolder, clsSystem.STRINGENCODETYPE.UTF8))
        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\DalreLio\FTPC\LocalSort"
            .GetValue(RSK, "0,0", RSD)
        End With
        Dim SC As Integer = 0                        '前回の並び替え対象カラムインデックス
        Dim ST As Integer = 0                        '並び順(0=昇順／１＝降順
        Dim arrAry() As String = Nothing
        If RSD = "" Then
            SC = 0
            ST = 0
        Else
            arrAry = Split(RSD, ",")
            If IsArray(arrAry) Then
                SC = CInt(arrAry(0))
                ST = CInt(arrAry(1))
            Else
                SC = 0
                ST = 0
            End If
        End If

        ' As in the remote sort, -1 reuses the stored setting. Any other index either toggles the
        ' direction for the same column or switches columns and resets to ascending.
        If TargetColumIndex = -1 Then
            '●今回の指定が無効の場合、前回の並び替え対象カラム及び順位での表示とする
        Else
            '●今回の指定に従い、レジストリに書き込む指示情報を決定する
            If TargetColumIndex = SC Then '前回と同じ項目の指定ならばSTを逆転する
                If ST = 0 Then
                    ST = 1
                Else
                    ST = 0
                End If
            Else                    '前回と異なる項目の指定ならば対象カラムを切り替え
                SC = TargetColumIndex
                ST = 0              '昇順
            End If
        End If
        '●現在のソート指示情報で変数を初期化
        LocalDriveItem.SortMode = SC
        LocalFolderItem.SortMode = SC
        LocalFileItem.SortMode = SC
        '●ソートを行う
        Select Case ST
            ' Any array that is Nothing is skipped. One call can therefore sort only the files,
            ' only the folders, or all three.
            Case 0                  '昇順の指定ならば
                If IsArray(ArrDriveList) Then Array.Sort(ArrDriveList)
                If IsArray(ArrFolderList) Then Array.Sort(ArrFolderList)
                If IsArray(ArrFileList) Then Array.Sort(ArrFileList)
            Case 1                  '降順の指定ならば
                If IsArray(ArrDriveList) Then
                    Array.Sort(ArrDriveList)
                    Array.Reverse(ArrDriveList)
                End If
                If IsArray(ArrFolderList) Then
                    Array.Sort(ArrFolderList)
                    Array.Reverse(ArrFolderList)
                End If
                If IsArray(ArrFileList) Then
                    Array.Sort(ArrFileList)
                    Array.Reverse(ArrFileList)
                End If
        End Select

        '●レジストリに書き込む
        SortWay = ""
        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            .SubKey = "Software\Evdeza\DalreLio\FTPC\LocalSort"
            SortWay = SC & "," & ST
            ' As in the remote sort, the default "0,0" entry is deleted rather than stored.
            If SortWay = "0,0" Then
                .DeleteKey(RSK)
            Else
                .SetValue(RSK, SortWay)
            End If
        End With
    End Sub
    ''' <summary>
    ''' 与えられたプロセスキー呼び出し元がFTPクライアントのモジュールであるかどうかをチェックする関数
    ''' </summary>
    ''' <param name="CallKey">コマンドラインで与えられた呼び出し元のキー</param>
    ''' <returns>検査結果</returns>
    Public Function CheckFTPClient(ByVal CallKey As String) As Boolean
        ' The lowercased key must end with the expected executable file name, so it matches
        ' regardless of case and with any directory prefix. For example, a full path ending in
        ' that name in capital letters passes this test.
        If LCase(CallKey) Like "*hmftp.exe" = False Then Return False       '呼び出し元キーの拡張子チェック
        ' The name test alone is not enough: the file must also exist on disk, as checked by
        ' pclsFS.CheckFile.
        If pclsFS.CheckFile(CallKey) = False Then Return False              '実際にそのファイルが存在するかチェック
        Return True                                     'ここまで来れば検査結果は真
    End Function
#End Region
End Module
