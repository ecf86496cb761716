''' <summary>
''' Keeps connection settings for one FTP host and rebuilds an FtpWebRequest target Uri and a
''' NetworkCredential whenever a part changes. Server, RemoteDir, PortNo and FileName rebuild the
''' Uri, but only once Server has a value; UserName and Password rebuild the credential. ConnectFTP
''' and QuitFTP send PWD through FtpWebRequest and return the server's current directory parsed from
''' the reply. Setting HostTitle to a different name wipes the other settings, so it has to be set
''' before them. Server replies build up a log that ResponseLog returns and clears, and parse
''' failures go to ErrorMessage rather than being thrown.
''' </summary>
Public Class clsNETFTP

    Private mstrErrorMessage As String = ""
    Private mstrResponseLog As String = ""
    Private mstrPrevLogLine As String = ""
    Private mstrHostTitle As String = ""
    Private mstrServer As String = ""
    Private mintPortNo As Integer = 21
    Private mstrUserName As String = ""
    Private mstrPassword As String = ""
    Private mstrRemoteDir As String = "/"
    Private mstrFileName As String = ""
    Private mbolPassive As Boolean = False
    Private mbolSSLFlg As Boolean = False
    Private mintCharacterCode As Integer = 0
    Private mintListCommand As Integer = 0
    Private mintTFDOpt As Integer = 0
    ''' <summary>
    ''' This is Nothing until Server has been set successfully, and ConnectFTP and QuitFTP refuse to
    ''' run while it is Nothing.
    ''' </summary>
    Private muriFTPURI As Uri = Nothing
    ''' <summary>
    ''' This is Nothing until UserName or Password has been set; setting either one is enough to
    ''' create it.
    ''' </summary>
    Private micFTPCredential As System.Net.ICredentials = Nothing
    Private mobjControl As System.Windows.Forms.Control = Nothing

    '------------------------------------------------------------------
    WriteOnly Property TFDFlg() As Integer
        '------------------------------------------------------------------
        Set(value As Integer)

            mintTFDOpt = value

        End Set
    End Property
    '------------------------------------------------------------------
    Property ListCommand() As Integer
        '------------------------------------------------------------------
        Get
            Return mintListCommand
        End Get
        Set(value As Integer)
            mintListCommand = value
        End Set
    End Property
    '------------------------------------------------------------------
    Property CharacterCode() As Integer
        '------------------------------------------------------------------
        Get
            Return mintCharacterCode
        End Get
        Set(value As Integer)
            mintCharacterCode = value
        End Set
    End Property

    '------------------------------------------------------------------
    Property HostTitle() As String
        '------------------------------------------------------------------
        Get
            Return mstrHostTitle
        End Get
        Set(value As String)
            ' Settings are only wiped when a different name replaces a non-empty one, so the first
            ' assignment keeps any values set earlier. ClearFTPValue blanks the title too, and the
            ' new value is stored after that.
            If mstrHostTitle <> "" AndAlso mstrHostTitle <> value Then
                ClearFTPValue()
            End If
            mstrHostTitle = value
        End Set
    End Property

    '------------------------------------------------------------------
    Private Sub ClearFTPValue()
        '------------------------------------------------------------------
        mstrErrorMessage = ""
        ' This also drops the pending log and the registered log control, so LogControl must be
        ' set again after a host change or after QuitFTP. CharacterCode, ListCommand and the TFD
        ' option keep their values.
        mstrResponseLog = ""
        mstrPrevLogLine = ""
        mstrHostTitle = ""
        mstrServer = ""
        mintPortNo = 21
        mstrUserName = ""
        mstrPassword = ""
        mstrRemoteDir = "/"
        mstrFileName = ""
        mbolPassive = False
        mbolSSLFlg = False
        muriFTPURI = Nothing
        micFTPCredential = Nothing
        mobjControl = Nothing
    End Sub

    '------------------------------------------------------------------
    Public Function QuitFTP(ByRef LastFolder As String) As Boolean
        '------------------------------------------------------------------
        Dim ftp As Net.FtpWebRequest
        ' KeepAlive is False, so the control connection is closed after this PWD.
        Dim objFTPResponse As Net.FtpWebResponse = Nothing
        Dim strResp As String = ""
        Dim intSlashPos As Integer = 0

        Try
            If muriFTPURI Is Nothing Then
                mstrErrorMessage = "サーバー情報が設定されていません。"
                Return False
            End If
            If micFTPCredential Is Nothing Then
                mstrErrorMessage = "アクセス情報が設定されていません。"
                Return False
            End If
            ftp = CType(Net.WebRequest.Create(muriFTPURI), Net.FtpWebRequest)
            ftp.Credentials = micFTPCredential
            ftp.Method = "PWD"
            ftp.KeepAlive = False
            ftp.UsePassive = mbolPassive
            ftp.EnableSsl = mbolSSLFlg
            objFTPResponse = CType(ftp.GetResponse, Net.FtpWebResponse)
            AddResonseLog(objFTPResponse.StatusDescription)
            strResp = objFTPResponse.StatusDescription
            objFTPResponse.Close()
            AddResonseLog(objFTPResponse.StatusDescription)
            intSlashPos = 0
            ' The reply is parsed the same way in ConnectFTP. For example, `257 "/pub/docs/" is
            ' current directory` loses its first five characters, is cut before the closing quote
            ' to give /pub/docs/, and has its trailing slash trimmed to give /pub/docs. A reply
            ' with no quote gives "/", and a bare "/" is kept as is.
            strResp = Mid(strResp, 6)
            intSlashPos = InStr(1, strResp, Chr(34), CompareMethod.Text)
            If intSlashPos <> 0 Then
                strResp = Mid(strResp, 1, intSlashPos - 1)
            Else
                strResp = "/"
            End If
            If strResp <> "/" AndAlso Right(strResp, 1) = "/" Then
                strResp = Mid(strResp, 1, Len(strResp) - 1)
            End If
            LastFolder = strResp
            ' Settings are cleared after the request whether it succeeds or throws. The two checks
            ' at the top return before any clearing, and they only set ErrorMessage.
            ClearFTPValue()
            Return True
        Catch ex As Exception
            InfoErrorLog("NETFTPCLS:QuitFTP:" & ex.Message)
            LastFolder = ""
            ClearFTPValue()
            Return False
        End Try
    End Function

    '------------------------------------------------------------------
    Public Function ConnectFTP() As String
        '------------------------------------------------------------------
        Dim ftp As Net.FtpWebRequest
        Dim objFTPResponse As Net.FtpWebResponse = Nothing
        Dim strResp As String = ""
        Dim intSlashPos As Integer = 0

        Try
            If muriFTPURI Is Nothing Then
                mstrErrorMessage = "サーバー情報が設定されていません。"
                Return ""
            End If
            If micFTPCredential Is Nothing Then
                mstrErrorMessage = "アクセス情報が設定されていません。"
                Return ""
            End If
            ftp = CType(Net.WebRequest.Create(muriFTPURI), Net.FtpWebRequest)
            ftp.Credentials = micFTPCredential
            ftp.Method = "PWD"
            ' KeepAlive is True, so FtpWebRequest may reuse this control connection for later
            ' requests to the same Uri with the same credentials.
            ftp.KeepAlive = True
            ftp.UsePassive = mbolPassive
            ftp.EnableSsl = mbolSSLFlg
            objFTPResponse = CType(ftp.GetResponse, Net.FtpWebResponse)
            AddResonseLog(objFTPResponse.BannerMessage)
            AddResonseLog(objFTPResponse.WelcomeMessage)
            AddResonseLog(objFTPResponse.StatusDescription)
            strResp = objFTPResponse.StatusDescription
            objFTPResponse.Close()
            AddResonseLog(objFTPResponse.StatusDescription)
            intSlashPos = 0
            strResp = Mid(strResp, 6)
            intSlashPos = InStr(1, strResp, Chr(34), CompareMethod.Text)
            If intSlashPos <> 0 Then
                strResp = Mid(strResp, 1, intSlashPos - 1)
            Else
                strResp = "/"
            End If
            If strResp <> "/" AndAlso Right(strResp, 1) = "/" Then
                strResp = Mid(strResp, 1, Len(strResp) - 1)
            End If
            ' An empty string means failure, since a successful parse always returns at least "/".
            ' Exceptions are only logged, and ErrorMessage is set only by the two checks above.
            Return strResp
        Catch ex As Exception
            InfoErrorLog("NETFTPCLS:ConnectFTP:" & ex.Message)
            Return ""
        End Try
    End Function

    '------------------------------------------------------------------
    '表示コントロール
    '登録されたコントロールにレスポンスログが表示される
    WriteOnly Property LogControl(ByVal NewControl As System.Windows.Forms.Control) As System.Windows.Forms.Control
    '------------------------------------------------------------------
        Set(ByVal value As System.Windows.Forms.Control)
            ' Only a TextBox receives lines (see AddResonseLog); any other control is stored but
            ' never written to.
            mobjControl = value
        End Set
    End Property

    '------------------------------------------------------------------
    Private Sub AddResonseLog(ByVal NewLine As String)
        '------------------------------------------------------------------
        If mstrPrevLogLine <> NewLine Then
            ' A line equal to the one just before it is skipped, so a StatusDescription logged
            ' before and after Close appears once. Lines are joined with no separator added.
            mstrPrevLogLine = NewLine
            mstrResponseLog = mstrResponseLog & NewLine
            If Not mobjControl Is Nothing AndAlso TypeOf mobjControl Is System.Windows.Forms.TextBox Then
                Dim ctlTextBox As System.Windows.Forms.TextBox = CType(mobjControl, System.Windows.Forms.TextBox)
                ctlTextBox.Text = ctlTextBox.Text & NewLine
                ' Moving the caret to the end keeps the newest reply in view.
                ctlTextBox.SelectionStart = ctlTextBox.Text.Length
            End If
        End If
    End Sub

    '------------------------------------------------------------------
    ReadOnly Property ResponseLog() As String
        '------------------------------------------------------------------
        Get
            ' Reading the log clears it, so each read returns only the lines added since the
            ' previous read.
            ResponseLog = mstrResponseLog
            mstrResponseLog = ""    '読んだらクリア
        End Get
    End Property

    '------------------------------------------------------------------
    Property SSLFlg() As Boolean
        '------------------------------------------------------------------
        Get
            Return mbolSSLFlg
        End Get
        Set(value As Boolean)
            mbolSSLFlg = value
        End Set
    End Property

    '------------------------------------------------------------------
    Property Password() As String
    '------------------------------------------------------------------
        Get
            Password = mstrPassword
        End Get
        Set(ByVal Value As String)
            ' The credential is rebuilt from both current values, so the order of setting UserName
            ' and Password does not matter.
            mstrPassword = Value
            MakeNetworkCredential()
        End Set
    End Property

    '------------------------------------------------------------------
    Property UserName() As String
    '------------------------------------------------------------------
        Get
            UserName = mstrUserName
        End Get
        Set(ByVal value As String)
            mstrUserName = value
            MakeNetworkCredential()
        End Set
    End Property

    '------------------------------------------------------------------
    Property Passive() As Boolean
    '------------------------------------------------------------------
        Get
            Passive = mbolPassive
        End Get
        Set(ByVal value As Boolean)
            mbolPassive = value
        End Set
    End Property

    '------------------------------------------------------------------
    Property PortNo() As Integer
    '------------------------------------------------------------------
        Get
            PortNo = mintPortNo
        End Get
        Set(ByVal value As Integer)
            ' The port always appears explicitly in the Uri, even when it is the default 21.
            mintPortNo = value
            MakeURI()
        End Set
    End Property

    '------------------------------------------------------------------
    Property FileName() As String
    '------------------------------------------------------------------
        Get
            FileName = mstrFileName
        End Get
        Set(ByVal value As String)
            ' The file name is appended directly after RemoteDir, which always ends with "/".
            mstrFileName = value
            MakeURI()
        End Set
    End Property

    '------------------------------------------------------------------
    Property RemoteDir() As String
    '------------------------------------------------------------------
        Get
            RemoteDir = mstrRemoteDir
        End Get
        Set(ByVal value As String)
            Try
                mstrErrorMessage = ""
                Dim strPath As String = ""
                'フォルダの最初にスラッシュがなければ追加する
                strPath = value
                ' The path gets a leading and a trailing slash, so "pub" becomes "/pub/" and an
                ' empty value becomes "/".
                If "/" <> Mid(strPath, 1, 1) Then
                    strPath = "/" & strPath
                End If
                If "/" <> Right(strPath, 1) Then
                    strPath = strPath & "/"
                End If

                ' localhost stands in while Server is unset, so the path can still be checked.
                ' AbsolutePath returns the path escaped and with dot segments resolved: "a b"
                ' becomes "/a%20b/" and "x/../y" becomes "/y/". If parsing fails, the previous
                ' RemoteDir is kept and ErrorMessage holds the reason.
                Dim objUriCheck As New Uri("ftp://" & If(mstrServer = "", "localhost", mstrServer) & strPath)
                'URIで解析
                mstrRemoteDir = objUriCheck.AbsolutePath
                MakeURI()
            Catch ex As Exception
                mstrErrorMessage = ex.Message
            End Try
        End Set
    End Property

    '------------------------------------------------------------------
    Property Server() As String
    '------------------------------------------------------------------
        Get
            Server = mstrServer
        End Get
        Set(ByVal value As String)
            Try
                Dim objUriCheck As Uri
                'サーバー名にftp://を追加してデコード
                mstrErrorMessage = ""
                ' Only Host is kept, so a port or path written into the value is discarded. If
                ' parsing fails, the previous server and Uri stay as they were.
                objUriCheck = New Uri("ftp://" & value)
                mstrServer = objUriCheck.Host
                MakeURI()
            Catch ex As Exception
                mstrErrorMessage = ex.Message
            End Try
        End Set
    End Property

    '------------------------------------------------------------------
    ReadOnly Property ErrorMessage() As String
    '------------------------------------------------------------------
        Get
            ' RemoteDir and Server clear this at the start of their setters, so it reports the
            ' most recent setter or check that failed.
            Return mstrErrorMessage
        End Get
    End Property


    '------------------------------------------------------------------
    Private Sub MakeURI()
    '------------------------------------------------------------------
        If mstrServer = "" Then Return
        muriFTPURI = New Uri("ftp://" & mstrServer & ":" & mintPortNo & mstrRemoteDir & mstrFileName)
    End Sub

    '------------------------------------------------------------------
    Private Sub MakeNetworkCredential()
    '------------------------------------------------------------------
        micFTPCredential = New System.Net.NetworkCredential(mstrUserName, mstrPassword)
    End Sub

End Class
