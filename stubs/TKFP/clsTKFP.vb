' Stands in for TKFP.DLL, the outside FTP transfer engine (TKFP.clsTKFP) that dalrelio
' imports. It has only the members dalrelio calls; the FTP work is handed on to FluentFTP, a
' Dropbox site (ServerType 1) to the caller's clsDropbox and a OneDrive site (2) to its SkyDrive.
' Errors never throw: the call returns False and ErrorMessage tells why.
' TKFP.Strings is not built: dalrelio imports it but calls nothing in it, and a type of that
' name would clash with Microsoft.VisualBasic.Strings where TKFP is imported.

''' <summary>One entry of the current folder's listing.</summary>
Public Class FTPItem
    Public Name As String
    Public FullName As String
    Public Size As Long
    Public LastDate As Date
    Public PermissionCode As String
    Public PermissionChar As String
End Class

Public Class clsTKFP
    Public mstrErrorMessage As String = ""
    Private mobjFTP As FtpClient = Nothing
    Private mstrCurrentFolder As String = ""
    Private mstrStartDir As String = "/"
    Private mbolListed As Boolean = False
    ' Set by a successful Connect, cleared by Clear.
    Private mbolOpened As Boolean = False
    Private marrFolders() As FTPItem = {}
    Private marrFiles() As FTPItem = {}

    ' Settings set by the caller (SetFTPValue); RemoteDir outlives Clear.
    Public Title As String, Domain As String, UserName As String, Password As String
    Public LoginOpt As Integer, MailAddressOpt As Integer, SaveOpt As Integer, LFOpt As Integer
    Public InitDir As String, LastDir As String, RemoteDir As String = ""
    Public PortNo As Integer, PassiveMode As Integer, ListCode As Integer, ListCommand As Integer
    Public ListType As Integer, TFDOpt As Integer, TransferBufferSize As Integer
    Public SyncOpt As Boolean, SyncRootDir As String, SyncSaveDir As String, ConvAddressOpt As Boolean
    Public SSLMode As Integer, SSLType As Integer, SSLListTransfer As Integer, SSLFileTransfer As Integer
    ''' <summary>0 FTP; 1 Dropbox and 2 OneDrive are served by the caller's clsDropbox / SkyDrive.</summary>
    Public ServerType As Integer, DBProxyOpt As Boolean, SDProxyOpt As Boolean
    ''' <summary>The caller's clients for ServerType 1 (its clsDropbox, late-bound) and 2.</summary>
    Public Dropbox As Object, SkyDrive As Global.pelnevex.SkyDrive
    Private mbolCloud As Boolean = False
    Public DebugLogFilename As String, SocketLogFilename As String
    Public ShowLogControl As System.Windows.Forms.TextBox

    Public Sub New()
        Clear()
    End Sub

    ''' <summary>Closes the connection and drops every setting except RemoteDir.</summary>
    Public Sub Clear()
        Close()
        Title = "" : Domain = "" : UserName = "" : Password = ""
        LoginOpt = 0 : MailAddressOpt = 0 : SaveOpt = 0 : LFOpt = 0 : InitDir = "" : LastDir = ""
        PortNo = 21 : PassiveMode = 1 : ListCode = 0 : ListCommand = 1 : ListType = 0 : TFDOpt = 0
        TransferBufferSize = 0 : SyncOpt = False : SyncRootDir = "" : SyncSaveDir = "" : ConvAddressOpt = False
        SSLMode = 0 : SSLType = 2 : SSLListTransfer = 0 : SSLFileTransfer = 0
        ServerType = 0 : DBProxyOpt = False : SDProxyOpt = False
        DebugLogFilename = "" : SocketLogFilename = ""
        mstrCurrentFolder = "" : mstrStartDir = "/" : mstrErrorMessage = ""
        mbolListed = False : mbolOpened = False
    End Sub

    Public ReadOnly Property ErrorMessage As String
        Get
            Return mstrErrorMessage
        End Get
    End Property

    Public ReadOnly Property IsConnected As Boolean
        Get
            If ServerType <> 0 Then Return mbolCloud
            Return mobjFTP IsNot Nothing AndAlso mobjFTP.IsConnected
        End Get
    End Property

    Public Function Connect() As Boolean
        Close()
        mstrErrorMessage = ""
        If ServerType <> 0 Then Return ConnectCloud()
        Dim strUser As String = UserName
        If strUser = "" AndAlso LoginOpt <> 0 Then strUser = "anonymous"
        mobjFTP = New FtpClient(Domain, strUser, Password, If(PortNo > 0, PortNo, 21))
        With mobjFTP.Config
            .DataConnectionType = If(PassiveMode <> 0, FtpDataConnectionType.AutoPassive, FtpDataConnectionType.AutoActive)
            .ListingParser = If(ListType = 1, FtpParser.Windows, FtpParser.Unix)
            If TransferBufferSize > 0 Then .TransferChunkSize = TransferBufferSize
            If SSLMode <> 0 Then
                .EncryptionMode = If(SSLType = 0, FtpEncryptionMode.Implicit, FtpEncryptionMode.Explicit)
                .DataConnectionEncryption = (SSLListTransfer <> 0 OrElse SSLFileTransfer <> 0)
            End If
        End With
        Try
            mobjFTP.Encoding = System.Text.Encoding.GetEncoding(CInt(Choose(ListCode + 1, 932, 51932, 65001)))
        Catch ex As Exception
            mobjFTP.Encoding = System.Text.Encoding.UTF8
        End Try
        mobjFTP.LegacyLogger = AddressOf WriteSocketLog
        Try
            mobjFTP.Connect()
            mstrStartDir = mobjFTP.GetWorkingDirectory()
            If mstrCurrentFolder = "" Then mstrCurrentFolder = mstrStartDir
            mbolOpened = True
            Return True
        Catch ex As Exception
            Close()
            Return Fail(ex)
        End Try
    End Function

    ' Signs in to the site's Dropbox / OneDrive account, its tokens kept as FTPProWin keeps them.
    Private Function ConnectCloud() As Boolean
        If ServerType = 1 Then
            Dropbox.UserAddress = UserName
            Dropbox.SaveTokenKey = "Software\Evdeza\DalreLio\FTP\" & Title
            Dropbox.OAKeySave = (SaveOpt <> 0)
            Dropbox.ProxyOpt = DBProxyOpt
            mbolCloud = Dropbox.IsAccess()
        Else
            With SkyDrive
                .ClientID = "YOUR_CLIENT_ID"
                .ClientSecret = "YOUR_CLIENT_SECRET"
                .RedirectURL = "https://www.hostname.example/_azureredirect/azureredirect.asp"
                .Scope = "offline_access%20Files.ReadWrite"
                .MailAddress = UserName
                .SaveTokenFlg = (SaveOpt <> 0)
                .ProxyOpt = SDProxyOpt
                mbolCloud = .IsAccess(True)
            End With
        End If
        If Not mbolCloud Then Return Cloud(False)
        mstrStartDir = "/"
        If mstrCurrentFolder = "" Then mstrCurrentFolder = "/"
        mbolOpened = True
        Return True
    End Function

    Public Sub Close()
        mbolCloud = False
        If mobjFTP Is Nothing Then Exit Sub
        Try
            If mobjFTP.IsConnected Then mobjFTP.Disconnect()
        Catch ex As Exception
        End Try
        mobjFTP.Dispose()
        mobjFTP = Nothing
        mbolListed = False
    End Sub

    ''' <summary>The folder the listing is taken from; a new value drops the last listing.</summary>
    Public Property CurrentFolder As String
        Get
            Return mstrCurrentFolder
        End Get
        Set(value As String)
            If value <> mstrCurrentFolder Then mbolListed = False
            mstrCurrentFolder = value
        End Set
    End Property

    ''' <summary>The folder the server put the login in.</summary>
    Public ReadOnly Property StartDir As String
        Get
            Return mstrStartDir
        End Get
    End Property

    Public ReadOnly Property RootDir As String
        Get
            Return "/"
        End Get
    End Property

    ''' <summary>The parent of CurrentFolder, ending in "/"; at the root, the root itself.</summary>
    Public ReadOnly Property ParentDir As String
        Get
            Dim strDir As String = mstrCurrentFolder.TrimEnd("/"c)
            Dim intPos As Integer = strDir.LastIndexOf("/"c)
            If intPos < 0 Then Return RootDir
            Return strDir.Substring(0, intPos + 1)
        End Get
    End Property

    ''' <summary>Folders of CurrentFolder, listed from the server when not listed yet.</summary>
    Public ReadOnly Property FolderList As FTPItem()
        Get
            If Not mbolListed Then RefreshFolderList()
            Return marrFolders
        End Get
    End Property

    Public ReadOnly Property FileList As FTPItem()
        Get
            If Not mbolListed Then RefreshFolderList()
            Return marrFiles
        End Get
    End Property

    ''' <summary>Lists CurrentFolder from the server again.</summary>
    Public Function RefreshFolderList() As Boolean
        marrFolders = New FTPItem() {}
        marrFiles = New FTPItem() {}
        mbolListed = True
        If Not CheckConnected() Then Return False
        If ServerType <> 0 Then Return ListCloud()
        Try
            Dim strDir As String = mstrCurrentFolder
            If Not strDir.EndsWith("/") Then strDir &= "/"
            Dim lstFolders As New List(Of FTPItem), lstFiles As New List(Of FTPItem)
            For Each objItem As FtpListItem In mobjFTP.GetListing(Trail(mstrCurrentFolder), FtpListOption.ForceList)
                If objItem.Name = "." OrElse objItem.Name = ".." Then Continue For
                Dim objNew As New FTPItem With {.Name = objItem.Name, .Size = objItem.Size, .LastDate = objItem.Modified,
                    .PermissionCode = If(objItem.Chmod > 0, CStr(objItem.Chmod), ""), .PermissionChar = objItem.RawPermissions}
                If objItem.Type = FtpObjectType.Directory Then
                    objNew.FullName = strDir & objItem.Name & "/"
                    lstFolders.Add(objNew)
                Else
                    objNew.FullName = strDir & objItem.Name
                    lstFiles.Add(objNew)
                End If
            Next
            marrFolders = lstFolders.ToArray()
            marrFiles = lstFiles.ToArray()
            Return True
        Catch ex As Exception
            Return Fail(ex)
        End Try
    End Function

    ' The cloud client lists CurrentFolder (Dropbox without its closing "/") into FolderList / FileList.
    Private Function ListCloud() As Boolean
        Dim objClient As Object = If(ServerType = 1, Dropbox, SkyDrive)
        Dim strDir As String = Trail(mstrCurrentFolder)
        If ServerType = 2 AndAlso Not strDir.EndsWith("/") Then strDir &= "/"
        If LCase(objClient.CurrentFolder) <> LCase(strDir) Then
            objClient.CurrentFolder = strDir
            If LCase(objClient.CurrentFolder) <> LCase(strDir) Then Return Cloud(False)
        ElseIf ServerType = 1 Then
            objClient.RefreshMetaList()
        Else
            objClient.RefreshList()
        End If
        Dim lstFolders As New List(Of FTPItem), lstFiles As New List(Of FTPItem)
        For Each objItem As Object In If(objClient.FolderList, New Object() {})
            If objItem.Name <> "" Then lstFolders.Add(New FTPItem With {.Name = objItem.Name, .FullName = objItem.FullName, .LastDate = objItem.LastDate})
        Next
        For Each objItem As Object In If(objClient.FileList, New Object() {})
            If objItem.Name <> "" Then lstFiles.Add(New FTPItem With {.Name = objItem.Name, .FullName = objItem.FullName, .Size = objItem.Size, .LastDate = objItem.LastDate})
        Next
        marrFolders = lstFolders.ToArray()
        marrFiles = lstFiles.ToArray()
        Return True
    End Function

    ' The outcome of a Dropbox / OneDrive call; a failure takes the client's message.
    Private Function Cloud(Success As Boolean) As Boolean
        If Success Then Return True
        Return Fail(If(ServerType = 1, Dropbox.ErrorMessage, SkyDrive.ErrorMessage))
    End Function

    Public Function GetFile(RemoteFile As String, LocalFile As String) As Boolean
        If Not CheckConnected() Then Return False
        If ServerType <> 0 Then Return Cloud(If(ServerType = 1, Dropbox.GetFile(RemoteFile, LocalFile), SkyDrive.GetFile(RemoteFile, LocalFile)))
        Try
            If mobjFTP.DownloadFile(LocalFile, RemoteFile, FtpLocalExists.Overwrite) = FtpStatus.Success Then Return True
            Return Fail(RemoteFile & ": " & mobjFTP.LastReply.ErrorMessage)
        Catch ex As Exception
            Return Fail(ex)
        End Try
    End Function

    Public Function PutFile(RemoteFile As String, LocalFile As String) As Boolean
        If Not CheckConnected() Then Return False
        If ServerType <> 0 Then Return Cloud(If(ServerType = 1, Dropbox.PutFile(RemoteFile, LocalFile, ""), SkyDrive.PutFile(RemoteFile, LocalFile)))
        Try
            If mobjFTP.UploadFile(LocalFile, RemoteFile, FtpRemoteExists.Overwrite) = FtpStatus.Success Then Return True
            Return Fail(RemoteFile & ": " & mobjFTP.LastReply.ErrorMessage)
        Catch ex As Exception
            Return Fail(ex)
        End Try
    End Function

    Public Function DeleteFile(RemoteFile As String) As Boolean
        If Not CheckConnected() Then Return False
        If ServerType <> 0 Then Return Cloud(If(ServerType = 1, Dropbox.Delete(RemoteFile, ""), SkyDrive.DeleteFile(RemoteFile)))
        Try
            mobjFTP.DeleteFile(RemoteFile)
            Return True
        Catch ex As Exception
            Return Fail(ex)
        End Try
    End Function

    ''' <summary>Deletes the folder with every file and subfolder in it.</summary>
    Public Function DeleteFolder(RemoteFolder As String) As Boolean
        If Not CheckConnected() Then Return False
        If ServerType <> 0 Then Return Cloud(If(ServerType = 1, Dropbox.Delete(RemoteFolder, ""), SkyDrive.DeleteFolder(RemoteFolder)))
        Try
            mobjFTP.DeleteDirectory(Trail(RemoteFolder))
            Return True
        Catch ex As Exception
            Return Fail(ex)
        End Try
    End Function

    Public Function CreateFolder(RemoteFolder As String) As Boolean
        If Not CheckConnected() Then Return False
        If ServerType <> 0 Then Return Cloud(If(ServerType = 1, Dropbox.CreateFolder(Trail(RemoteFolder), ""), SkyDrive.CreateFolder(RemoteFolder, "")))
        Try
            Dim objReply As FtpReply = mobjFTP.Execute("MKD " & Trail(RemoteFolder))
            If objReply.Success Then Return True
            Return Fail(objReply.ErrorMessage)
        Catch ex As Exception
            Return Fail(ex)
        End Try
    End Function

    ''' <summary>Renames OldName in ParentFolder to NewName.</summary>
    Public Function RenameFolder(ParentFolder As String, OldName As String, NewName As String) As Boolean
        Dim strDir As String = ParentFolder
        If Not strDir.EndsWith("/") Then strDir &= "/"
        If ServerType = 2 AndAlso CheckConnected() Then Return Cloud(SkyDrive.RenameFolder(strDir & Trail(OldName) & "/", strDir & Trail(NewName) & "/"))
        Return RenameFile(strDir & Trail(OldName), strDir & Trail(NewName))
    End Function

    Public Function RenameFile(OldPath As String, NewPath As String) As Boolean
        If Not CheckConnected() Then Return False
        If ServerType <> 0 Then Return Cloud(If(ServerType = 1, Dropbox.Move(Trail(OldPath), Trail(NewPath), ""), SkyDrive.RenameFile(OldPath, NewPath)))
        Try
            mobjFTP.Rename(Trail(OldPath), Trail(NewPath))
            Return True
        Catch ex As Exception
            Return Fail(ex)
        End Try
    End Function

    ''' <summary>Sends SITE CHMOD with a code such as "755" for a file or folder.</summary>
    Public Function ChangePermission(RemotePath As String, PermissionCode As String) As Boolean
        If Not CheckConnected() Then Return False
        Try
            Dim objReply As FtpReply = mobjFTP.Execute("SITE CHMOD " & PermissionCode & " " & Trail(RemotePath))
            If objReply.Success Then Return True
            Return Fail(objReply.ErrorMessage)
        Catch ex As Exception
            Return Fail(ex)
        End Try
    End Function

    Public Function ExistsFolder(RemoteFolder As String) As Boolean
        If Not CheckConnected() Then Return False
        If ServerType <> 0 Then Return If(ServerType = 1, Dropbox.FolderExists(RemoteFolder), SkyDrive.FolderExists(RemoteFolder, ""))
        Try
            Return mobjFTP.DirectoryExists(Trail(RemoteFolder))
        Catch ex As Exception
            Return Fail(ex)
        End Try
    End Function

    Public Function ExistsFile(RemoteFile As String) As Boolean
        If Not CheckConnected() Then Return False
        If ServerType <> 0 Then Return If(ServerType = 1, Dropbox.FileExists(RemoteFile), SkyDrive.FileExists(RemoteFile, ""))
        Try
            Return mobjFTP.FileExists(RemoteFile)
        Catch ex As Exception
            Return Fail(ex)
        End Try
    End Function

    ' A folder path without its closing "/", the root kept.
    Private Shared Function Trail(Path As String) As String
        If Path.Length > 1 Then Return Path.TrimEnd("/"c)
        Return Path
    End Function

    Private Function CheckConnected() As Boolean
        mstrErrorMessage = ""
        If IsConnected Then Return True
        ' Once connected, an operation after Close connects again: the share dialog lists the
        ' folder after basFTP.PutFTPFile has closed the connection.
        If mbolOpened AndAlso Connect() Then Return True
        Return Fail("Not connected to " & Domain & ".")
    End Function

    Private Function Fail(ex As Exception) As Boolean
        Dim strMessage As String = ex.Message
        If ex.InnerException IsNot Nothing Then strMessage &= " " & ex.InnerException.Message
        Return Fail(strMessage)
    End Function

    Private Function Fail(Message As String) As Boolean
        mstrErrorMessage = Message
        WriteLog(DebugLogFilename, Message)
        Return False
    End Function

    Private Sub WriteSocketLog(Level As FtpTraceLevel, Message As String)
        WriteLog(SocketLogFilename, Message)
        If ShowLogControl IsNot Nothing AndAlso Not ShowLogControl.IsDisposed AndAlso Not ShowLogControl.InvokeRequired Then
            ShowLogControl.AppendText(Message & vbCrLf)
        End If
    End Sub

    Private Shared Sub WriteLog(FileName As String, Message As String)
        If FileName = "" Then Exit Sub
        Try
            System.IO.File.AppendAllText(FileName, Format(Now, "yyyy/MM/dd HH:mm:ss") & " " & Message & vbCrLf)
        Catch ex As Exception
        End Try
    End Sub
End Class
