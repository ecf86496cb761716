' Connects the FTP engine object pclsTKFP to the application's windows. It turns the engine's
' listings for the current folder into folder and file item arrays, sorts them, and fills the tree
' and list controls. It also moves single files to and from the server. Listings and per-folder
' sort choices are stored in HKEY_CURRENT_USER under the host's Title, each keyed by the Base64 of
' the UTF-8 folder path, so GetFTPListing, DeleteCache and the two sorters must build keys the
' same way. The sorters set the shared SortMode on the item structures just before Array.Sort, and
' that is how CompareTo learns which column to use. Most routines reuse the single pclsREG object
' and set its HKEY and SubKey before each access.
Imports System.Net.Sockets

Module basFTP

    ''' <summary>
    ''' RefreshFileView reads names from parrFileList to decide where its list ends, so this array
    ''' is consulted even when another array is passed in.
    ''' </summary>
    Public parrFolderList() As FTPFolderItem = Nothing              'サーバー上のフォルダリスト
    Public parrFileList() As FTPFileItem = Nothing                  'サーバー上のファイルリスト
    ''' <summary>
    ''' MakeFolderTree raises this only around one Expand call on a node it has just built, and
    ''' lowers it straight afterwards; everywhere else in this module it stays False.
    ''' </summary>
    Public pbolNotClearNode As Boolean = False

    ''' <summary>
    ''' The values line up with list columns. SortFileList stores the clicked column index straight
    ''' into SortMode, so column 0 is name, 1 size, 2 date and 3 permission.
    ''' </summary>
    Public Enum FLSM
        Name = 0
        Size = 1
        LastDate = 2
        Parmission = 3
    End Enum

    ''' <summary>
    ''' One folder entry. Its ordering depends only on the shared SortMode, so the same array can
    ''' sort differently from one call to the next.
    ''' </summary>
    Public Structure FTPFolderItem
        Implements IComparable
        ''' <summary>
        ''' Shared by every FTPFolderItem, so there is one setting per process. SortFolderList
        ''' assigns it immediately before Array.Sort, and CompareTo reads it during the sort.
        ''' </summary>
        Public Shared SortMode As FLSM
        Public Name As String
        Public FullName As String
        Public LastDate As Date
        Public PermissionCode As String
        Public PermissionChar As String

        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            Dim sR As Integer

            ' Any exception, such as a Nothing Name on this item or obj not being an
            ' FTPFolderItem, is swallowed and sR stays 0, so the pair counts as equal.
            Try
                ' Folders carry no size, so FLSM.Size falls to Case Else and sorts by name. Name
                ' comparison uses String.CompareTo, which is culture-sensitive.
                Select Case SortMode
                    Case FLSM.Name
                        sR = Me.Name.CompareTo(CType(obj, FTPFolderItem).Name)
                    Case FLSM.LastDate
                        sR = Me.LastDate.CompareTo(CType(obj, FTPFolderItem).LastDate)
                    Case FLSM.Parmission
                        sR = Me.PermissionCode.CompareTo(CType(obj, FTPFolderItem).PermissionCode)
                    Case Else
                        sR = Me.Name.CompareTo(CType(obj, FTPFolderItem).Name)
                End Select
            Catch ex As Exception
            End Try
            Return sR
        End Function
    End Structure

    ''' <summary>
    ''' One file entry, with the same sorting scheme as FTPFolderItem plus a Size column. Being
    ''' Private does not stop Array.Sort from reaching it through IComparable.
    ''' </summary>
    Public Structure FTPFileItem
        Implements IComparable
        Public Shared SortMode As FLSM
        Public Name As String
        Public FullName As String
        Public Size As Long
        Public LastDate As Date
        Public PermissionCode As String
        Public PermissionChar As String
        Private Function IComparable_CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
            Dim sR As Integer

            ' As with folders, a failed comparison returns 0 and the two items are treated as
            ' equal.
            Try
                Select Case SortMode
                    Case FLSM.Name
                        sR = Me.Name.CompareTo(CType(obj, FTPFileItem).Name)
                    Case FLSM.Size
                        sR = Me.Size.CompareTo(CType(obj, FTPFileItem).Size)
                    Case FLSM.LastDate
                        sR = Me.LastDate.CompareTo(CType(obj, FTPFileItem).LastDate)
                    Case FLSM.Parmission
                        sR = Me.PermissionCode.CompareTo(CType(obj, FTPFileItem).PermissionCode)
                    Case Else
                        sR = Me.Name.CompareTo(CType(obj, FTPFileItem).Name)
                End Select
            Catch ex As Exception
            End Try
            Return sR
        End Function
    End Structure

    ''' <summary>
    ''' Selects which registry value GetFTPServerValue reads for a stored server entry.
    ''' </summary>
    Public Enum FTPSERVERVALUES
        ServerAddress = 0
        ConvAddressOpt
    End Enum

    ''' <summary>
    ''' Replaces ANode's children in the share-link window's FileTree: folders first, then files.
    ''' Each node's key is the item's FullName, so ANode must be supplied and is cleared before
    ''' filling. Folders get a placeholder child so they show an expand marker before their contents
    ''' are known.
    ''' </summary>
    Public Sub RefreshFileTree(ByVal ArrFolderList() As FTPFolderItem, ByVal ArrFileList() As FTPFileItem, Optional ANode As TreeNode = Nothing)
        Dim strFolderImageKey As String = ""
        Dim strFileImageKey As String = ""
        Dim sI As Integer = 0
        Dim sRootFolder As TreeNode = Nothing
        Dim sFolder As TreeNode = Nothing
        Dim sNode As TreeNode = Nothing
        Dim sFullImageKey As String = ""
        Dim sNewImageKey As String = ""

        ' The default cursor is restored only inside the If below, after the tree has been filled.
        Cursor.Current = Cursors.WaitCursor
        '
        If GetFormObject(0, "SDShareLinkDlgWin") IsNot Nothing Then
            Dim strParentFolder As String = pclsTKFP.ParentDir
            strFolderImageKey = ""
            With pfrmSDShareLinkWin
                ' The first image in FileImage serves as the folder icon for every folder node.
                strFolderImageKey = .FileImage.Images.Keys(0)
                With .FileTree
                    sRootFolder = ANode
                    sRootFolder.Nodes.Clear()
                    If IsArray(ArrFolderList) Then
                        For sI = 0 To ArrFolderList.Length - 1
                            If pfrmFTPRefWin IsNot Nothing Then
                                ' The label shows the index against the last index, so ten folders
                                ' run from "(0/9)" to "(9/9)". DoEvents lets the label repaint and
                                ' keeps the window responsive during long lists.
                                pfrmFTPRefWin.InfoLabel.Text = "ファイルツリーの設定中(" & sI & "/" & ArrFolderList.Length - 1 & ")..."
                                pfrmFTPRefWin.InfoLabel.Refresh()
                                Application.DoEvents()
                            End If
                            ' The first entry with a Nothing or empty name ends the loop, so
                            ' unused trailing slots in an array are ignored, and so is anything
                            ' after them.
                            If ArrFolderList(sI).Name Is Nothing Then
                                Exit For
                            Else
                                If ArrFolderList(sI).Name = "" Then
                                    Exit For
                                End If
                            End If
                            sFolder = sRootFolder.Nodes.Add(ArrFolderList(sI).FullName, ArrFolderList(sI).Name, strFolderImageKey, strFolderImageKey)
                            ' The placeholder key is the folder key plus "?Dummy?", for example
                            ' "/pub/" gives "/pub/?Dummy?", so it cannot collide with a real child
                            ' key.
                            sNode = sFolder.Nodes.Add(sFolder.Name & "?Dummy?", "?Dummy?")
                        Next
                    End If
                    If IsArray(ArrFileList) Then
                        For sI = 0 To ArrFileList.Length - 1
                            If pfrmFTPRefWin IsNot Nothing Then
                                pfrmFTPRefWin.InfoLabel.Text = "ファイルツリーの設定中(" & sI & "/" & ArrFileList.Length - 1 & ")..."
                                pfrmFTPRefWin.InfoLabel.Refresh()
                                Application.DoEvents()
                            End If
                            If ArrFileList(sI).Name Is Nothing Then
                                Exit For
                            Else
                                If ArrFileList(sI).Name = "" Then
                                    Exit For
                                End If
                            End If
                            ' AddFileIcon returns an extension-based key such as "ICON:TXT",
                            ' registering the icon in FileImage the first time that extension is
                            ' seen.
                            sNewImageKey = AddFileIcon(pfrmSDShareLinkWin.FileImage, ArrFileList(sI).Name)
                            sFolder = sRootFolder.Nodes.Add(ArrFileList(sI).FullName, ArrFileList(sI).Name, sNewImageKey, sNewImageKey)
                        Next
                    End If
                End With
            End With
            Cursor.Current = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Turns a past time into a relative Japanese phrase. DateDiff(Minute, Now, NDate) is negative
    ''' for past times, hence the -1. For example, 150 minutes ago gives Int(150/60) = 2 and "2時間前";
    ''' 3000 minutes ago gives Int(3000/1440) = 2 days plus the clock time.
    ''' </summary>
    Private Function GetDateString(ByVal NDate As Date) As String
        Dim sString As String = ""
        Dim sMinustime As Integer = 0

        sMinustime = DateDiff(DateInterval.Minute, Now, NDate) * -1
        ' A future NDate yields a negative count and lands in this branch, giving for example
        ' "-5分前".
        If sMinustime < 60 Then
            sString = CStr(sMinustime) & "分前"
        ElseIf sMinustime >= 60 And sMinustime < 1440 Then
            sString = CStr(Int(sMinustime / 60)) & "時間前"
        ElseIf sMinustime >= 1440 Then
            sString = CStr(Int(sMinustime / 1440)) & "日前の" & Format(NDate, "HH時mm分")
        End If
        GetDateString = sString
    End Function

    ''' <summary>
    ''' Fills the revision window's list with one row per entry, keyed and labelled by Rev, with
    ''' columns for time and size. Rows are added in the order given.
    ''' </summary>
    Public Sub RefreshRevList(ByVal FileList() As clsDropbox.DropBoxFileItem)
        If GetFormObject(0, "DropboxRevisionsWin") IsNot Nothing Then
            With pfrmDBRevWin.RevList
                Dim sI As Integer
                .Items.Clear()
                If IsArray(FileList) Then
                    For sI = 0 To FileList.Length - 1
                        If pfrmFTPRefWin IsNot Nothing Then
                            pfrmFTPRefWin.InfoLabel.Text = "ファイルリストの設定中(" & sI & "/" & FileList.Length - 1 & ")..."
                            pfrmFTPRefWin.InfoLabel.Refresh()
                        End If
                        ' Like the tree fillers, the list ends at the first entry with no name.
                        If FileList(sI).Name Is Nothing Then
                            Exit For
                        Else
                            If FileList(sI).Name = "" Then
                                Exit For
                            End If
                        End If
                        Dim sTimeString As String = ""
                        ' Only the first element is labelled as the current version, so the
                        ' caller's array must put the current revision at index 0. Every later row
                        ' adds a relative age from GetDateString.
                        If sI = 0 Then
                            sTimeString = Format(FileList(sI).LastDate, "yyyy/MM/dd HH:mm:ss") & " (現在のバージョン)"
                        Else
                            sTimeString = Format(FileList(sI).LastDate, "yyyy/MM/dd HH:mm:ss") & " (" & GetDateString(FileList(sI).LastDate) & ")"
                        End If
                        Dim sListItem As ListViewItem = .Items.Add(FileList(sI).Rev, FileList(sI).Rev, "")
                        sListItem.SubItems.Add(sTimeString)
                        ' The pattern groups thousands and always keeps one digit: 1234567 gives
                        ' "1,234,567" and 0 gives "0".
                        sListItem.SubItems.Add(Format(FileList(sI).Size, "###,###,###,###,##0"))
                    Next
                End If
            End With
        End If
    End Sub


    '
    '機能：FTPサーバー情報を取得する
    '
    '引数：ItemName     ファイル上のアイテム名
    '      ValueName    取得したいもの
    '戻値：サーバー情報
    '
    Public Function GetFTPServerValue(ByVal ItemName As String, ByVal ValueName As FTPSERVERVALUES, ByRef ItemValue As Object) As Boolean
        If ItemName = "" Then
            Return False
        End If
        With pclsREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            ' Each server entry is a subkey named by ItemName under the FTP key, the same place
            ' where the per-host caches and sort settings live.
            .SubKey = "Software\Evdeza\DalreLio\FTP\" & ItemName
            Select Case ValueName
                Case FTPSERVERVALUES.ServerAddress
                    Return .GetValue("HostAddress", "", ItemValue)
                Case FTPSERVERVALUES.ConvAddressOpt
                    Return .GetValue("ConvAddressOpt", 0, ItemValue)
            End Select
        End With
        Return False
    End Function

    ''' <summary>
    ''' Downloads the file named by URL into FileName. Only the path comes from URL; Connect takes
    ''' no arguments, so pclsTKFP must already be set up for the server. The connection is closed
    ''' whether or not the transfer succeeds.
    ''' </summary>
    Public Function GetFTPFile(ByVal URL As String, ByVal FileName As String) As Boolean
        Dim strFTPFile As String
        Dim sParam As URLParam = New URLParam
        Dim strFavoriteName As String = ""
        '
        '戻す場所を記録
        CheckURL(URL, sParam)
        strFTPFile = ""
        ' Joins the directory and name with exactly one slash: "/pub" or "/pub/" with "a.txt" both
        ' give "/pub/a.txt".
        If "/" = Mid(sParam.RemoteDir, Len(sParam.RemoteDir), 1) Then
            strFTPFile = sParam.RemoteDir & sParam.Filename
        Else
            strFTPFile = sParam.RemoteDir & "/" & sParam.Filename
        End If
        'サーバーに接続
        If pclsTKFP.Connect = False Then
            ' When the login option is AskPassword, a failed connection also deletes the entry
            ' named after the URL's domain under the FTPA key.
            If pclsTKFP.LoginOpt = LOGINOPT.AskPassword Then
                pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                pclsREG.SubKey = "Software\Evdeza\DalreLio\FTPA"
                pclsREG.DeleteKey(sParam.Domain)
            End If
            Return False
        End If
        'ファイルを取得
        If pclsTKFP.GetFile(strFTPFile, FileName) = True Then
            'サーバーへの接続を終了
            pclsTKFP.Close()
            Return True
        Else
            pclsTKFP.Close()
            Return False
        End If
    End Function

    ''' <summary>
    ''' Uploads FileName to the path given by URL. Unlike GetFTPFile, it connects before parsing the
    ''' URL and removes nothing when the connection fails.
    ''' </summary>
    Public Function PutFTPFile(ByVal URL As String, ByVal FileName As String) As Boolean
        Dim strFTPFile As String
        Dim sParam As URLParam = New URLParam
        'サーバーに接続
        If pclsTKFP.Connect = False Then
            Return False
        End If
        '戻す場所を記録
        CheckURL(URL, sParam)
        strFTPFile = ""
        ' Same single-slash join as in GetFTPFile.
        If "/" = Mid(sParam.RemoteDir, Len(sParam.RemoteDir), 1) Then
            strFTPFile = sParam.RemoteDir & sParam.Filename
        Else
            strFTPFile = sParam.RemoteDir & "/" & sParam.Filename
        End If
        If pclsTKFP.PutFile(strFTPFile, FileName) = True Then
            'サーバーへの接続を終了
            pclsTKFP.Close()
            Return True
        Else
            pclsTKFP.Close()
            Return False
        End If
    End Function

    ''' <summary>
    ''' Clears cached listings for a host. An empty DirName drops the whole DirCache and FileCache
    ''' subkeys, and an empty HostName does nothing.
    ''' </summary>
    Public Sub DeleteCache(ByVal HostName As String, ByVal DirName As String)
        Dim sDirPath As String
        Dim sDirPathWithSlash As String
        Dim sREG As clsRegistory

        If HostName = "" Then
            Exit Sub
        End If
        ' sREG refers to the shared pclsREG, so the HKEY and SubKey set here remain in place for
        ' the next user of pclsREG.
        sREG = pclsREG
        With sREG
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            If DirName = "" Then
                .SubKey = "Software\Evdeza\DalreLio\FTP\" & HostName
                .DeleteSubKey("DirCache")
                .DeleteSubKey("FileCache")
            Else
                ' Cache keys are the Base64 of the exact path text, so "/pub" and "/pub/" are
                ' different keys. Both forms are deleted from both caches so neither spelling
                ' survives.
                sDirPath = pclsSYS.Base64Encode(pclsSYS.StringToBytes(DirName, clsSystem.STRINGENCODETYPE.UTF8))
                sDirPathWithSlash = pclsSYS.Base64Encode(pclsSYS.StringToBytes(DirName & "/", clsSystem.STRINGENCODETYPE.UTF8))
                .SubKey = "Software\Evdeza\DalreLio\FTP\" & HostName & "\DirCache"
                .DeleteKey(sDirPath)
                .DeleteKey(sDirPathWithSlash)
                .SubKey = "Software\Evdeza\DalreLio\FTP\" & HostName & "\FileCache"
                .DeleteKey(sDirPath)
                .DeleteKey(sDirPathWithSlash)
            End If
        End With
        sREG = Nothing
    End Sub

    ''' <summary>
    ''' The folders of pclsTKFP.CurrentFolder in the stored sort order. With UseCache the listing
    ''' kept under the host's DirCache is used when there is one; otherwise the engine's listing is
    ''' taken and kept there.
    ''' </summary>
    Public Function GetFTPFolderList(ByVal UseCache As Boolean) As FTPFolderItem()
        Dim arrItems() As String = GetFTPListing("DirCache", UseCache)
        ' An empty listing gives arrResult(-1), which is a zero-length array, so the result is
        ' empty rather than Nothing.
        Dim arrResult(arrItems.Length - 1) As FTPFolderItem
        For sI As Integer = 0 To arrItems.Length - 1
            ' Field 2, the size, is ignored for folders; field 3 holds Date ticks, which are
            ' turned back into a Date.
            Dim strF() As String = Split(arrItems(sI), vbTab)
            arrResult(sI) = New FTPFolderItem With {.Name = strF(0), .FullName = strF(1), .LastDate = New Date(CLng(strF(3))), .PermissionCode = strF(4), .PermissionChar = strF(5)}
        Next
        ' Passing -1 reapplies the stored sort for this folder without toggling it.
        SortFolderList(-1, arrResult)
        Return arrResult
    End Function

    ''' <summary>
    ''' Like GetFTPFolderList for the files, kept under FileCache. A NameFilter holding * or ? keeps
    ''' only the names that match it, case ignored.
    ''' </summary>
    Public Function GetFTPFileList(ByVal UseCache As Boolean, ByVal NameFilter As String) As FTPFileItem()
        Dim lstResult As New List(Of FTPFileItem)
        ' Filtering applies only when the filter holds a wildcard. A plain name such as "a.txt",
        ' or an empty filter, returns every file.
        Dim bolFilter As Boolean = (InStr(NameFilter, "*") > 0 Or InStr(NameFilter, "?") > 0)
        For Each strItem As String In GetFTPListing("FileCache", UseCache)
            Dim strF() As String = Split(strItem, vbTab)
            ' Both sides are lowered before Like, so "*.TXT" matches "Read.txt". Like also gives
            ' "#" and "[ ]" their pattern meanings.
            If bolFilter AndAlso Not (LCase(strF(0)) Like LCase(NameFilter)) Then Continue For
            lstResult.Add(New FTPFileItem With {.Name = strF(0), .FullName = strF(1), .Size = CLng(strF(2)), .LastDate = New Date(CLng(strF(3))), .PermissionCode = strF(4), .PermissionChar = strF(5)})
        Next
        Dim arrResult() As FTPFileItem = lstResult.ToArray()
        SortFileList(-1, arrResult)
        Return arrResult
    End Function

    ' One line per entry (name, full name, size, date ticks, permission code and text, tab
    ' separated), from the cache value named by the Base64 of the UTF-8 folder, as DeleteCache
    ' removes it, or from the engine, whose listing is then stored there as Base64 of UTF-8.
    Private Function GetFTPListing(ByVal CacheName As String, ByVal UseCache As Boolean) As String()
        Dim strValue As String = ""
        ' The value name comes from the engine's current folder, so callers must set CurrentFolder
        ' before asking for a listing.
        Dim strKey As String = pclsSYS.Base64Encode(pclsSYS.StringToBytes(pclsTKFP.CurrentFolder, clsSystem.STRINGENCODETYPE.UTF8))
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        ' The subkey uses the engine's Title, so the HostName given to DeleteCache has to be that
        ' same Title for both routines to reach the same entries.
        pclsREG.SubKey = "Software\Evdeza\DalreLio\FTP\" & pclsTKFP.Title & "\" & CacheName
        ' Without UseCache, strValue stays empty, which forces a fresh listing from the engine and
        ' overwrites the stored one.
        If UseCache Then pclsREG.GetValue(strKey, "", strValue)
        If strValue = "" Then
            Dim lstLines As New List(Of String)
            ' "DirCache" takes the folder list; any other cache name takes the file list.
            For Each objItem As TKFP.FTPItem In If(CacheName = "DirCache", pclsTKFP.FolderList, pclsTKFP.FileList)
                lstLines.Add(objItem.Name & vbTab & objItem.FullName & vbTab & objItem.Size & vbTab & objItem.LastDate.Ticks & vbTab & objItem.PermissionCode & vbTab & objItem.PermissionChar)
            Next
            ' An empty listing is returned as an empty array and nothing is stored, so the next
            ' call asks the engine again.
            If lstLines.Count = 0 Then Return New String() {}
            ' The whole tab- and LF-separated text is Base64-encoded from UTF-8 and stored as a
            ' single registry value.
            strValue = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(Join(lstLines.ToArray(), vbLf)))
            pclsREG.SetValue(strKey, strValue)
        End If
        Return Split(System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(strValue)), vbLf)
    End Function

    ''' <summary>
    ''' Moves the engine to TargetFolder, or to StartDir when that folder does not exist. It then
    ''' builds the tree from RootDir down to the target, adding any missing node along the way, and
    ''' selects the deepest node. The share-link window or the dialog's DirTree is used according to
    ''' pbolSDShareLinkMode.
    ''' </summary>
    Public Sub MakeFolderTree(ByVal TargetFolder As String)
        Dim strTempFolder As String
        Dim sRootFolder As TreeNode = Nothing
        Dim sFolder As TreeNode = Nothing
        Dim sNode As TreeNode = Nothing

        If pclsTKFP.ExistsFolder(TargetFolder) Then
            pclsTKFP.CurrentFolder = TargetFolder
        Else
            pclsTKFP.CurrentFolder = pclsTKFP.StartDir
        End If
        strTempFolder = pclsTKFP.RootDir
        If pbolSDShareLinkMode = True Then
            Dim sImageKey1 As String = pfrmSDShareLinkWin.FileImage.Images.Keys(0)
            Dim sImageKey2 As String = pfrmSDShareLinkWin.FileImage.Images.Keys(1)
            ' The root node is keyed by RootDir and labelled with the domain, for example "/ [
            ' host ]", with image keys 0 and 1 of the share-link image list.
            sRootFolder = pfrmSDShareLinkWin.FileTree.Nodes.Add(strTempFolder, strTempFolder & " [ " & pclsTKFP.Domain & " ]", sImageKey1, sImageKey2)
            sNode = sRootFolder.Nodes.Add(sRootFolder.Name & "?Dummy?", "?Dummy?")
            ' The root check is case-insensitive, and when it matches the walk below is skipped.
            If LCase(TargetFolder) = LCase(strTempFolder) Then
                sRootFolder.Expand()
                pfrmSDShareLinkWin.FileTree.SelectedNode = sRootFolder
                Exit Sub
            End If
        Else
            ' In the dialog tree the root uses image index 2 for both the normal and the selected
            ' state.
            sRootFolder = pfrmDialogWin.DirTree.Nodes.Add(strTempFolder, strTempFolder & " [ " & pclsTKFP.Domain & " ]", 2, 2)
            sNode = sRootFolder.Nodes.Add(sRootFolder.Name & "?Dummy?", "?Dummy?")
            If LCase(TargetFolder) = LCase(strTempFolder) Then
                pfrmDialogWin.DirTree.SelectedNode = sRootFolder
                Exit Sub
            End If
        End If
        Dim strFolders() As String = Nothing
        Dim sI As Integer = 0
        Dim strTemp As String = ""
        Dim sFolderPath As String = ""

        sRootFolder.Expand()
        ' Splitting "/a/b" gives "", "a" and "b". Because of the leading slash, the keys built
        ' below are "/a/" and then "/a/b/", matching the trailing-slash form of folder keys.
        strFolders = Split(TargetFolder, "/")
        If "/" = Mid(TargetFolder, 1, 1) Then
            sFolderPath = "/"
        End If
        For sI = 0 To strFolders.Length - 1
            ' Empty segments from leading, trailing or doubled slashes are skipped.
            If strFolders(sI) <> "" Then
                sFolderPath = sFolderPath & strFolders(sI) & "/"
                ' Each key is searched only among the children of the node reached so far. The
                ' TreeNodeCollection string indexer returns Nothing when no child has that key.
                sNode = sRootFolder.Nodes.Item(sFolderPath)
                If sNode Is Nothing Then
                    sNode = sRootFolder.Nodes.Add(sFolderPath, strFolders(sI), If(pbolSDShareLinkMode = True, pfrmSDShareLinkWin.FileImage.Images.Keys(0), pfrmDialogWin.DirImage.Images.Keys(2)))
                    '展開して子ノードを作成
                    pbolNotClearNode = True
                    ' The parent is expanded while pbolNotClearNode is True, and the flag is
                    ' lowered again right after.
                    sRootFolder.Expand()
                    pbolNotClearNode = False
                    '子ノードに切り替える
                    sRootFolder = sNode
                    '新しい子ノードを作成
                    sRootFolder.Nodes.Add(sRootFolder.Name & "?Dummy?", "?Dummy?")
                End If
                ' The walk always descends into the node for this segment and expands it, whether
                ' the node was found or newly added.
                sRootFolder = sNode
                sRootFolder.Expand()
            End If
        Next
        If sRootFolder IsNot Nothing Then
            If pbolSDShareLinkMode = True Then
                pfrmSDShareLinkWin.FileTree.SelectedNode = sRootFolder
            Else
                pfrmDialogWin.DirTree.SelectedNode = sRootFolder
            End If
        End If
    End Sub

    Public Sub RefreshInfoPanel()

        Dim pfrmDialog As DialogWin
        Dim strSelectFileName As String
        Dim sFItem As ListViewItem

        If GetFormObject(0, "DialogWin") IsNot Nothing Then
            pfrmDialog = pfrmDialogWin
            If pclsTKFP.Domain = "" Then
                pfrmDialog.SImage.Visible = False
                pfrmDialog.SLabel.Text = ""
                pfrmDialog.SLabel.Visible = False
                pfrmDialog.DImage.Visible = False
                pfrmDialog.DLabel.Text = ""
                pfrmDialog.DLabel.Visible = False
                pfrmDialog.StatusBar.Items.Item(0).Text = ""
            Else
                pfrmDialog.SImage.Visible = True
                pfrmDialog.SLabel.Text = pclsTKFP.Domain
                pfrmDialog.SLabel.Visible = True
                pfrmDialog.DImage.Visible = True
                pfrmDialog.DLabel.Text = pclsTKFP.CurrentFolder
                pfrmDialog.DLabel.Visible = True
                strSelectFileName = ""
                ' With several items selected, the last one enumerated wins. Item keys are
                ' FullName values set by RefreshFileView.
                For Each sFItem In pfrmDialog.FileView.SelectedItems
                    strSelectFileName = sFItem.Name
                Next
                If strSelectFileName = "" Then
                    pfrmDialog.StatusBar.Items.Item(0).Text = "ftp://" & pclsTKFP.Domain & pfrmDialog.DLabel.Text
                Else
                    pfrmDialog.StatusBar.Items.Item(0).Text = "ftp://" & pclsTKFP.Domain & strSelectFileName
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Refills the dialog's FileView with one row per file, keyed by FullName and showing name,
    ''' grouped size, date and permission text.
    ''' </summary>
    Public Sub RefreshFileView(ByVal ArrFileList() As FTPFileItem)
        Dim sI As Integer
        Dim strFileImageKey As String = ""

        If GetFormObject(0, "DialogWin") IsNot Nothing Then
            With pfrmDialogWin
                With .FileView
                    .Items.Clear()
                    If IsArray(ArrFileList) Then
                        'ファイルリストを設定
                        .Items.Clear()
                        For sI = 0 To ArrFileList.Length - 1
                            If pfrmFTPRefWin IsNot Nothing Then
                                pfrmFTPRefWin.InfoLabel.Text = "ファイルリストの設定中(" & sI & "/" & ArrFileList.Length - 1 & ")..."
                                pfrmFTPRefWin.InfoLabel.Refresh()
                            End If
                            ' The end test reads the module's parrFileList at the same index
                            ' rather than ArrFileList, so that array must have at least as many
                            ' entries as the list being shown.
                            If parrFileList(sI).Name Is Nothing Then
                                Exit For
                            Else
                                If parrFileList(sI).Name = "" Then
                                    Exit For
                                End If
                            End If
                            strFileImageKey = AddFileIcon(pfrmDialogWin.FileImage, ArrFileList(sI).Name)
                            With pfrmDialogWin.FileView.Items.Add(ArrFileList(sI).FullName, ArrFileList(sI).Name, strFileImageKey)
                                .SubItems.Add(Format(ArrFileList(sI).Size, "###,###,###,###,##0"))
                                .SubItems.Add(Format(ArrFileList(sI).LastDate, "yyyy/MM/dd HH:mm:ss"))
                                .SubItems.Add(ArrFileList(sI).PermissionChar)
                            End With
                        Next
                    End If
                End With
            End With
        End If
    End Sub

    '機能：ファイルアイコンをイメージコントロールに登録する(アイコン名を返す)
    '引数：ImageControl     アイコンを追加するImageControl
    '      FileName         アイコンを取得したいファイル名
    '戻値：アイコン名
    Public Function AddFileIcon(ByVal ImageControl As ImageList, ByVal FileName As String) As String
        Dim sIndex As Integer = 0
        Dim strTempFileName As String = ""
        Dim strFileType As String = ""
        Dim strImageName As String = ""
        Dim sImage As System.Drawing.Image = Nothing
        Dim sIcon As System.Drawing.Icon = Nothing

        strTempFileName = FileName
        ' The name is cut at the first "?" and then after the last "/" and "\", so
        ' "dir/Report.pdf?x=1" becomes "Report.pdf" and later the key "ICON:PDF".
        sIndex = InStr(1, strTempFileName, "?")
        If sIndex <> 0 Then
            strTempFileName = Mid(strTempFileName, 1, sIndex - 1)
        End If
        sIndex = InStrRev(strTempFileName, "/")
        If sIndex <> 0 Then
            strTempFileName = Mid(strTempFileName, sIndex + 1)
        End If
        sIndex = InStrRev(strTempFileName, "\")
        If sIndex <> 0 Then
            strTempFileName = Mid(strTempFileName, sIndex + 1)
        End If
        strTempFileName = pstrTempDir & "\" & strTempFileName
        ' A name with no dot keeps "???" as its type and shares the key "ICON:???", probing the
        ' temp file under its own name.
        strFileType = "???"
        sIndex = InStrRev(strTempFileName, ".")
        If sIndex <> 0 Then
            strFileType = Mid(strTempFileName, sIndex + 1)
        End If
        ' A file with an extension is probed through a fixed temp name carrying that extension.
        ' For example, "TXT" gives "dalreliotemp.TXT" and the key "ICON:TXT".
        If strFileType <> "???" Then
            strTempFileName = pstrTempDir & "\dalreliotemp." & strFileType
        End If
        strImageName = "ICON:" & UCase(strFileType)
        sImage = Nothing
        sIcon = Nothing
        ' From here on, errors are skipped, so failures in writing, fetching or adding the icon
        ' still return the key.
        On Error Resume Next
        sImage = ImageControl.Images.Item(strImageName)
        If sImage Is Nothing Then
            Err.Clear()
            ' A real file with the extension is written so that GetIcon, using the SHGFI_ICON and
            ' SHGFI_SMALLICON flags, can return the small icon for that type. The file is deleted
            ' again afterwards.
            pclsFS.TextFileWrite(strTempFileName, Now, False, clsFileSystem.FILEENCODETYPE.UTF8)
            sIcon = pclsSYS.GetIcon(strTempFileName, clsSystem.SHGFI.SHGFI_ICON Or clsSystem.SHGFI.SHGFI_SMALLICON)
            AddImage(ImageControl, strImageName, sIcon)
            pclsFS.DeleteFile(strTempFileName, clsFileSystem.FILEDELETEMODE.NoMessage)
        End If
        AddFileIcon = strImageName
    End Function

    ''' <summary>
    ''' Sorts ArrFileList in place using the stored "type,flag" for the current folder under
    ''' FileSort, then saves the result. A column of -1 only reapplies the stored order; the same
    ''' column toggles direction; a new column starts ascending. For example, stored "2,0" and a
    ''' click on column 2 give "2,1", descending by date.
    ''' </summary>
    Public Sub SortFileList(ByVal TargetColumIndex As Integer, ByRef ArrFileList() As FTPFileItem)
        Dim sKey As String = ""
        Dim strCurrentDir As String = ""
        Dim strTemp As String = ""
        Dim sSortType As Integer = 0
        Dim sSortFlag As Integer = 0

        ' Without a Title the array is left as it is and nothing is stored.
        If pclsTKFP.Title <> "" Then
            strCurrentDir = pclsTKFP.CurrentFolder
            ' In VB, comparing a string with Nothing treats Nothing as "", so an empty folder path
            ' also skips sorting.
            If strCurrentDir <> Nothing Then
                With pclsREG
                    .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                    .SubKey = "Software\Evdeza\DalreLio\FTP\" & pclsTKFP.Title & "\FileSort"
                    sKey = pclsSYS.Base64Encode(pclsSYS.StringToBytes(strCurrentDir, clsSystem.STRINGENCODETYPE.UTF8))
                    .GetValue(sKey, "0,0", strTemp)
                    If strTemp = "" Then
                        sSortType = 0
                        sSortFlag = 0
                    Else
                        Dim strRegItem() As String = Nothing
                        strRegItem = Split(strTemp, ",")
                        If IsArray(strRegItem) Then
                            sSortType = strRegItem(0)
                            sSortFlag = strRegItem(1)
                        Else
                            sSortType = 0
                            sSortFlag = 0
                        End If
                    End If
                    If TargetColumIndex <> -1 Then
                        If TargetColumIndex = sSortType Then
                            If sSortFlag = 0 Then
                                sSortFlag = 1
                            Else
                                sSortFlag = 0
                            End If
                        Else
                            sSortType = TargetColumIndex
                            sSortFlag = 0
                        End If
                    End If
                    ' A column index above 3 has no matching case in CompareTo and sorts by name.
                    FTPFileItem.SortMode = sSortType
                    Select Case sSortFlag
                        Case 0
                            Array.Sort(ArrFileList)
                        Case 1
                            ' Descending order is an ascending sort followed by Reverse, so
                            ' entries that compare equal also come out in reversed order.
                            Array.Sort(ArrFileList)
                            Array.Reverse(ArrFileList)
                    End Select
                End With
                With pclsREG
                    .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                    .SubKey = "Software\Evdeza\DalreLio\FTP\" & pclsTKFP.Title & "\FileSort"
                    sKey = pclsSYS.Base64Encode(pclsSYS.StringToBytes(strCurrentDir, clsSystem.STRINGENCODETYPE.UTF8))
                    ' The default "0,0" is deleted rather than stored, so only non-default choices
                    ' occupy registry values.
                    If CStr(sSortType) & "," & CStr(sSortFlag) = "0,0" Then
                        .DeleteKey(sKey)
                    Else
                        .SetValue(sKey, CStr(sSortType) & "," & CStr(sSortFlag))
                    End If
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the dialog's folder display for the current folder. Option 0 fills DirView as a list
    ''' with a leading up row; option 1 replaces ANode's children in DirTree, giving each folder a
    ''' placeholder child as RefreshFileTree does.
    ''' </summary>
    Public Sub RefreshFolderView(ByVal ArrFolderList() As FTPFolderItem, Optional ANode As TreeNode = Nothing)
        Dim strFolderImageKey As String = ""
        Dim sI As Integer = 0
        Dim sFolderItem As ListViewItem = Nothing
        Dim sParentFolder As String = ""
        Dim strUUPImageKey As String = ""
        Dim strFolderImageKey2 As String = ""
        Dim strUUPText As String = ""

        If GetFormObject(0, "DialogWin") IsNot Nothing Then
            sParentFolder = pclsTKFP.ParentDir
            With pfrmDialogWin
                ' When ParentDir equals the current folder (compared case-insensitively), the
                ' folder is taken as the top, and the up row shows "." with image 0 instead of
                ' ".." with image 1.
                If LCase(sParentFolder) = LCase(pclsTKFP.CurrentFolder) Then
                    strUUPImageKey = .DirImage.Images.Keys(0)
                    strUUPText = "."
                Else
                    strUUPImageKey = .DirImage.Images.Keys(1)
                    strUUPText = ".."
                End If
                strFolderImageKey2 = .DirImage.Images.Keys(2)
                With pfrmDialogWin
                    Select Case EnvValue.FolderViewOpt
                        Case 0 'ListView
                            With .DirView
                                .Items.Clear()
                                ' Without an array only the up row appears, keyed by the parent
                                ' folder so it can be opened like any other row.
                                If IsArray(ArrFolderList) = False Then
                                    sFolderItem = pfrmDialogWin.DirView.Items.Add(sParentFolder, strUUPText, strUUPImageKey)
                                    sFolderItem.SubItems.Add("<dir>")
                                    sFolderItem.SubItems.Add("")
                                Else
                                    .Items.Clear()
                                    sFolderItem = pfrmDialogWin.DirView.Items.Add(sParentFolder, strUUPText, strUUPImageKey)
                                    sFolderItem.SubItems.Add("<dir>")
                                    sFolderItem.SubItems.Add("")
                                    For sI = 0 To ArrFolderList.Length - 1
                                        If pfrmFTPRefWin IsNot Nothing Then
                                            pfrmFTPRefWin.InfoLabel.Text = "フォルダリストの設定中(" & sI & "/" & ArrFolderList.Length - 1 & ")..."
                                            pfrmFTPRefWin.InfoLabel.Refresh()
                                        End If
                                        If ArrFolderList(sI).Name Is Nothing Then
                                            Exit For
                                        Else
                                            If ArrFolderList(sI).Name = "" Then
                                                Exit For
                                            End If
                                        End If
                                        ' Folder rows are keyed by FullName and show "<dir>" in
                                        ' the size column.
                                        sFolderItem = pfrmDialogWin.DirView.Items.Add(ArrFolderList(sI).FullName, ArrFolderList(sI).Name, strFolderImageKey2)
                                        sFolderItem.SubItems.Add("<dir>")
                                        ' The date column is filled only for plausible dates. An
                                        ' unset Date, which is year 1, gets an empty cell.
                                        If ArrFolderList(sI).LastDate.Year >= 1600 Then
                                            sFolderItem.SubItems.Add(Format(ArrFolderList(sI).LastDate, "yyyy/MM/dd HH:mm:ss"))
                                        Else
                                            sFolderItem.SubItems.Add("")
                                        End If
                                        sFolderItem.SubItems.Add(ArrFolderList(sI).PermissionChar)
                                    Next
                                End If
                            End With
                        Case 1 'TreeView
                            Dim sRootFolder As TreeNode = Nothing
                            Dim sFolder As TreeNode = Nothing
                            With pfrmDialogWin.DirTree
                                sRootFolder = ANode
                                ' ANode must be supplied in tree mode; its existing children are
                                ' discarded.
                                sRootFolder.Nodes.Clear()
                                If IsArray(ArrFolderList) Then
                                    For sI = 0 To ArrFolderList.Length - 1
                                        If pfrmFTPRefWin IsNot Nothing Then
                                            pfrmFTPRefWin.InfoLabel.Text = "フォルダリストの設定中(" & sI & "/" & ArrFolderList.Length - 1 & ")..."
                                            pfrmFTPRefWin.InfoLabel.Refresh()
                                            Application.DoEvents()
                                        End If
                                        If ArrFolderList(sI).Name Is Nothing Then
                                            Exit For
                                        Else
                                            If ArrFolderList(sI).Name = "" Then
                                                Exit For
                                            End If
                                        End If
                                        sFolder = sRootFolder.Nodes.Add(ArrFolderList(sI).FullName, ArrFolderList(sI).Name, strFolderImageKey2, strFolderImageKey2)
                                        sFolder.Nodes.Add(sFolder.Name & "?Dummy?", "?Dummy?")
                                    Next
                                End If
                            End With
                    End Select
                End With
            End With
        End If
    End Sub

    ''' <summary>
    ''' Same logic as SortFileList, except that the stored "type,flag" under DirSort is read and
    ''' saved only in list view mode. In tree view strTemp stays empty, so the folders sort
    ''' ascending by name, or by the requested column, and nothing is stored.
    ''' </summary>
    Public Sub SortFolderList(ByVal TargetColumIndex As Integer, ByRef ArrFolderList() As FTPFolderItem)
        Dim sKey As String = ""
        Dim strCurrentDir As String = ""
        Dim strTemp As String = ""
        Dim sSortType As Integer = 0
        Dim sSortFlag As Integer = 0

        If pclsTKFP.Title <> "" Then
            strCurrentDir = pclsTKFP.CurrentFolder
            If strCurrentDir <> Nothing Then
                If EnvValue.FolderViewOpt = FVOPTION.LISTVIEW Then
                    With pclsREG
                        .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                        .SubKey = "Software\Evdeza\DalreLio\FTP\" & pclsTKFP.Title & "\DirSort"
                        sKey = pclsSYS.Base64Encode(pclsSYS.StringToBytes(strCurrentDir, clsSystem.STRINGENCODETYPE.UTF8))
                        .GetValue(sKey, "0,0", strTemp)
                    End With
                End If
                If strTemp = "" Then
                    sSortType = 0
                    sSortFlag = 0
                Else
                    Dim strRegItem() As String = Nothing
                    strRegItem = Split(strTemp, ",")
                    If IsArray(strRegItem) Then
                        sSortType = strRegItem(0)
                        sSortFlag = strRegItem(1)
                    Else
                        sSortType = 0
                        sSortFlag = 0
                    End If
                End If
                If TargetColumIndex <> -1 Then
                    If TargetColumIndex = sSortType Then
                        If sSortFlag = 0 Then
                            sSortFlag = 1
                        Else
                            sSortFlag = 0
                        End If
                    Else
                        sSortType = TargetColumIndex
                        sSortFlag = 0
                    End If
                End If
                ' For folders, column 1 (size) has no case of its own in CompareTo and sorts by
                ' name.
                FTPFolderItem.SortMode = sSortType
                Select Case sSortFlag
                    Case 0
                        Array.Sort(ArrFolderList)
                    Case 1
                        Array.Sort(ArrFolderList)
                        Array.Reverse(ArrFolderList)
                End Select
                If EnvValue.FolderViewOpt = FVOPTION.LISTVIEW Then
                    With pclsREG
                        .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                        .SubKey = "Software\Evdeza\DalreLio\FTP\" & pclsTKFP.Title & "\DirSort"
                        sKey = pclsSYS.Base64Encode(pclsSYS.StringToBytes(strCurrentDir, clsSystem.STRINGENCODETYPE.UTF8))
                        If CStr(sSortType) & "," & CStr(sSortFlag) = "0,0" Then
                            .DeleteKey(sKey)
                        Else
                            .SetValue(sKey, CStr(sSortType) & "," & CStr(sSortFlag))
                        End If
                    End With
                End If
            End If
        End If
    End Sub

End Module
