' Loads a saved FTP host's settings into the shared transfer object and parses URLs into their
' parts. SetFTPValue points the shared registry helper at the host's subkey, then copies each
' stored value, or its default, onto pclsTKFP. Along the way it moves a password kept under the
' older "Password" value to the "HostKey" value. When an open URL is given, it calls CheckURL and
' uses only the remote directory that CheckURL derives. CheckURL fills protocol, port, host,
' credentials, directory and file name in a URLParam passed by reference.
Partial Module MainCode

    '保存ファイル

    Public Sub SetFTPValue(HostTitle As String,
                           OpenURL As String,
                           LogViewControl As System.Windows.Forms.TextBox)
        Dim strTemp As String = ""
        Dim intTemp As Integer = 0

        ' An empty title loads nothing and leaves pclsTKFP exactly as it was.
        If HostTitle = "" Then Exit Sub

        With pclsTKFP
            '-------------------------------------
            '共通設定
            .Title = HostTitle
            ' Log file names are only assigned when their option is on; when the option is off, a
            ' name set by an earlier call stays in place.
            If EnvValue.ErrorLogOpt Then
                .DebugLogFilename = pstrErrorLogFileName
            End If
            If EnvValue.LogOpt Then
                .SocketLogFilename = pstrSockLogFilename
            End If
            If LogViewControl Is Nothing Then
                If .ShowLogControl IsNot Nothing Then
                    .ShowLogControl = Nothing
                End If
            Else
                .ShowLogControl = LogViewControl
            End If
            ' HKEY and SubKey must be set before any GetValue below, because pclsREG is shared
            ' state and every read goes to the last key set here.
            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            pclsREG.SubKey = "Software\Evdeza\DalreLio\FTP\" & HostTitle

            ' intTemp and strTemp are reused for every read, and each GetValue overwrites them
            ' with the stored value or the given default. Other defaults below are port 21,
            ' passive checked, list command 1 and SSL type 2.
            pclsREG.GetValue("ServerType", 0, intTemp)
            .ServerType = intTemp
            .DBProxyOpt = EnvValue.DBProxyOpt
            .SDProxyOpt = EnvValue.SDProxyOpt
            .Dropbox = pclsDB : .SkyDrive = pclsSD

            pclsREG.GetValue("HostAddress", "", strTemp)
            .Domain = strTemp
            pclsREG.GetValue("UserName", "", strTemp)
            .UserName = strTemp
            pclsREG.GetValue("LoginOpt", CheckState.Unchecked, intTemp)
            .LoginOpt = intTemp
            pclsREG.GetValue("Password", "", strTemp)
            ' A value still stored as "Password" is decoded with ConvPassword, re-encoded with
            ' ConvPassword2, written as "HostKey", and then deleted. Later calls find only
            ' "HostKey", so this block runs once per host.
            If strTemp <> "" Then
                strTemp = ConvPassword(strTemp, CPCM.DECODE)
                strTemp = pclsSYS.ConvPassword2(strTemp, clsSystem.CPCM.ENCODE)
                pclsREG.SetValue("HostKey", strTemp)
                pclsREG.DeleteKey("Password")
            End If
            ' This runs whether or not migration happened, so the password always comes from
            ' HostKey through the ConvPassword2 decode.
            pclsREG.GetValue("HostKey", "", strTemp)
            .Password = pclsSYS.ConvPassword2(strTemp, clsSystem.CPCM.DECODE)

            pclsREG.GetValue("EMailOpt", CheckState.Unchecked, intTemp)
            .MailAddressOpt = intTemp

            pclsREG.GetValue("SaveOpt", CheckState.Unchecked, intTemp)
            .SaveOpt = intTemp
            pclsREG.GetValue("InitDir", "", strTemp)
            .InitDir = strTemp
            pclsREG.GetValue("LFOpt", CheckState.Unchecked, intTemp)
            .LFOpt = intTemp
            pclsREG.GetValue("PortNo", 21, intTemp)
            .PortNo = intTemp
            pclsREG.GetValue("Passive", CheckState.Checked, intTemp)
            .PassiveMode = intTemp
            pclsREG.GetValue("CCode", 0, intTemp)
            .ListCode = intTemp
            pclsREG.GetValue("ListCOpt", 1, intTemp)
            .ListCommand = intTemp
            pclsREG.GetValue("ListType", 0, intTemp)
            .ListType = intTemp
            pclsREG.GetValue("TFDOpt", 0, intTemp)
            .TFDOpt = intTemp
            pclsREG.GetValue("SyncOpt", 0, intTemp)
            .SyncOpt = intTemp
            pclsREG.GetValue("SyncDir", "", strTemp)
            .SyncRootDir = strTemp
            pclsREG.GetValue("SyncSDir", "", strTemp)
            .SyncSaveDir = strTemp

            pclsREG.GetValue("SSLOpt", 0, intTemp)
            .SSLMode = intTemp
            pclsREG.GetValue("SSLType", 2, intTemp)
            .SSLType = intTemp
            pclsREG.GetValue("ListTransferSSLOpt", 0, intTemp)
            .SSLListTransfer = intTemp
            pclsREG.GetValue("FileTransferSSLOpt", 0, intTemp)
            .SSLFileTransfer = intTemp

            '他の値
            pclsREG.GetValue("LastDir", "", strTemp)
            .LastDir = strTemp

            ' RemoteDir changes only when the URL parses; otherwise the previous RemoteDir is
            ' kept.
            If OpenURL <> "" Then
                Dim typResult As New URLParam
                If CheckURL(OpenURL, typResult) Then
                    .RemoteDir = typResult.RemoteDir
                End If
            End If

            .TransferBufferSize = EnvValue.TransferBufferSize

            GetFTPServerValue(HostTitle, FTPSERVERVALUES.ConvAddressOpt, intTemp)
            .ConvAddressOpt = intTemp
        End With

    End Sub

    Public Function CheckURL(URL As String,
                             ByRef URLInfo As URLParam) As Boolean
        Dim objUri As System.Uri = Nothing
        Dim strArray() As String = Nothing
        Dim strTemp As String = ""
        Dim intTemp1 As Integer = 0

        If URL = "" Then
            Return False
        End If

        ' HTML-escaped ampersands are turned back into "&" so that query strings copied from
        ' markup parse normally.
        URL = URL.Replace("&amp;", "&")

        ' A bare scheme prefix with no host only records that scheme's protocol and default port,
        ' and returns False.
        Select Case LCase(URL)
            Case "http://", "http:", ""
                With URLInfo
                    .Protcol = ACCESS_HTTP
                    .PortNo = 80
                End With
                Return False

            Case "ftp://", "ftp:"
                With URLInfo
                    .Protcol = ACCESS_FTP
                    .PortNo = 21
                End With
                Return False

            Case "https://", "https:"
                With URLInfo
                    .Protcol = ACCESS_HTTPS
                    .PortNo = 443
                End With
                Return False
        End Select

        If "file://" = LCase(Mid(URL, 1, 7)) Then
            With URLInfo
                .Protcol = ACCESS_FILE
                .PortNo = 80
                .Filename = pclsFS.GetFileInfo(Mid(URL, 8), clsFileSystem.GFIII.Name)
            End With
            Return True

        ElseIf LCase(URL) Like "[a-z]:\*" Then
            With URLInfo
                .Protcol = ACCESS_FILE
                .PortNo = 80
                .Filename = pclsFS.GetFileInfo(URL, clsFileSystem.GFIII.Name)
            End With
            Return True

        Else
            ' Text with no "//" that is not a drive path is treated as a local file.
            intTemp1 = InStr(1, URL, "//")
            If intTemp1 = 0 Then
                'ファイルの可能性あり
                With URLInfo
                    .Protcol = ACCESS_FILE
                    .PortNo = 80
                    .Filename = pclsFS.GetFileInfo(URL, clsFileSystem.GFIII.Name)
                End With
                Return True
            End If
            strTemp = Mid(URL, intTemp1 + 2)
            ' A URL whose part after "//" is just a drive root such as "c:\" is a file access with
            ' no file name set.
            If LCase(strTemp) Like "[a-z]:\" Then
                'ドライブ文字そのもの
                With URLInfo
                    .Protcol = ACCESS_FILE
                    .PortNo = 80
                End With
                Return True
            End If
        End If

' If the Uri constructor throws, objUri stays Nothing and the angle-bracket recovery below runs
' instead.
On Error Resume Next
        objUri = New System.Uri(URL)
        Dim intTemp2 As Integer = 0
        Dim strTemp2 As String = ""

        If objUri Is Nothing Then
            intTemp1 = InStr(1, URL, "//", CompareMethod.Text)
            If intTemp1 = 0 Then
                Return False
            End If
            intTemp2 = InStr(intTemp1 + 2, URL, "/", CompareMethod.Text)
            If intTemp2 <> 0 Then
                strTemp = Mid(URL, 1, intTemp2 - 1)
                intTemp1 = InStr(intTemp1 + 2, strTemp, "<", CompareMethod.Text)
                If intTemp1 = 0 Then
                    Return False
                End If
                intTemp2 = InStr(intTemp1, strTemp, ">", CompareMethod.Text)
                If intTemp2 = 0 Then
                    Return False
                End If
                strTemp2 = Mid(URL, intTemp1, intTemp2 - (intTemp1 - 1))
                URL = Mid(URL, 1, intTemp1 - 1) & "ftp.dummyhost.example" & Mid(URL, intTemp2 + 1)
            Else
                ' With no path slash after the host, the brackets are searched for in the whole
                ' URL instead.
                intTemp1 = InStr(intTemp1 + 2, URL, "<", CompareMethod.Text)
                If intTemp1 = 0 Then
                    Return False
                End If
                intTemp2 = InStr(intTemp1, URL, ">", CompareMethod.Text)
                If intTemp2 = 0 Then
                    Return False
                End If
                strTemp2 = Mid(URL, intTemp1, intTemp2 - (intTemp1 - 1))
                URL = Mid(URL, 1, intTemp1 - 1) & "ftp.dummyhost.example" & Mid(URL, intTemp2 + 1)
            End If
            objUri = New System.Uri(URL)
            If objUri Is Nothing Then
                Return False
            End If
        End If
On Error GoTo 0

        ' Each known scheme sets its protocol and default port. A "file" URI returns True here
        ' without any host, path or user checks. An unknown scheme gets ACCESS_NONE and port 0 but
        ' continues parsing.
        Select Case LCase(objUri.Scheme)
            Case "http"
                URLInfo.Protcol = ACCESS_HTTP
                URLInfo.PortNo = 80
            Case "https"
                URLInfo.Protcol = ACCESS_HTTPS
                URLInfo.PortNo = 443
            Case "ftp"
                URLInfo.Protcol = ACCESS_FTP
                URLInfo.PortNo = 21
            Case "file"
                URLInfo.Protcol = ACCESS_FILE
                URLInfo.PortNo = 80
                Return True
            Case "rtsp"
                URLInfo.Protcol = ACCESS_RTSP
                URLInfo.PortNo = 554
            Case "mms"
                URLInfo.Protcol = ACCESS_MMS
                URLInfo.PortNo = 1755
            Case Else
                URLInfo.Protcol = ACCESS_NONE
                URLInfo.PortNo = 0
        End Select

        '-------------------------------------
        If objUri.Host = "" Then
            Return False
        End If
        ' When the host matches the fixed name substituted above, the bracketed text saved in
        ' strTemp2 becomes the domain.
        If objUri.Host = "ftp.dummyhost.example" Then
            URLInfo.Domain = strTemp2
        Else
            URLInfo.Domain = objUri.Host
        End If
        ' Credentials are taken only when UserInfo has a colon. "user:pw" gives both parts, while
        ' "user" alone leaves UserName and Password unchanged.
        strArray = Split(objUri.UserInfo, ":")
        If strArray.Length > 1 Then
            URLInfo.UserName = strArray(0)
            URLInfo.Password = strArray(1)
        End If
        If objUri.Port <> -1 Then
            URLInfo.PortNo = objUri.Port
        End If

        '-------------------------------------
        'パス
        If URLInfo.Protcol = ACCESS_FTP Then
            'FTP
            If objUri.LocalPath = "" Then
                URLInfo.RemoteDir = "/"
                Return True
            Else
                URLInfo.Fragment = objUri.Fragment
                URLInfo.Query = objUri.Query
                URLInfo.RemoteDir = objUri.LocalPath
                If objUri.LocalPath = "" Then
                    Return True
                End If
            End If

        Else
            'HTTP
            If objUri.PathAndQuery = "" Then
                URLInfo.RemoteDir = "/"
                Return True
            Else
                URLInfo.Fragment = objUri.Fragment
                URLInfo.Query = objUri.Query
                URLInfo.RemoteDir = objUri.AbsolutePath
                If objUri.AbsolutePath = "" Then
                    Return True
                End If
            End If
        End If

        '-------------------------------------
        intTemp1 = InStr(1, URLInfo.RemoteDir, ".", CompareMethod.Text)
        If intTemp1 <> 0 Then
            intTemp1 = InStrRev(URLInfo.RemoteDir, "/", -1, CompareMethod.Binary)
            Select Case intTemp1
                Case 0 'ファイルのみ
                    URLInfo.Filename = URLInfo.RemoteDir
                    URLInfo.RemoteDir = "/"
                Case 1 '/file
                    URLInfo.Filename = Mid(URLInfo.RemoteDir, 2)
                    URLInfo.RemoteDir = "/"
                Case Else
                    URLInfo.Filename = Mid(URLInfo.RemoteDir, intTemp1 + 1)
                    URLInfo.RemoteDir = Mid(URLInfo.RemoteDir, 1, intTemp1 - 1)
            End Select
        Else
            '-------------------------------------
            If "/" = Right(URLInfo.RemoteDir, 1) Then
                URLInfo.Filename = ""
                If "/" = Mid(URLInfo.RemoteDir, 1, 1) Then
                    URLInfo.RemoteDir = URLInfo.RemoteDir
                Else
                    URLInfo.RemoteDir = "/" & URLInfo.RemoteDir
                End If
            Else
                ' With no dot and no trailing slash, the last segment still becomes Filename.
                ' "/pub/docs" gives Filename "docs" and RemoteDir "/pub".
                intTemp1 = InStrRev(URLInfo.RemoteDir, "/", -1, CompareMethod.Binary)
                If intTemp1 = 0 Then
                    URLInfo.Filename = URLInfo.RemoteDir
                    URLInfo.RemoteDir = "/"
                Else
                    URLInfo.Filename = Mid(URLInfo.RemoteDir, intTemp1 + 1)
                    URLInfo.RemoteDir = Mid(URLInfo.RemoteDir, 1, intTemp1 - 1)
                End If
            End If
        End If

        Return True
    End Function

End Module
