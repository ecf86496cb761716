''' <summary>
''' Opens one FTP connection through the Windows WinINet API as a two-level chain of handles: a
''' session handle from InternetOpen, then an FTP connection handle that InternetConnect opens on
''' that session. OpenFtp checks its arguments, reuses any handle it already holds and reports
''' failure through ErrorMessage. CloseFTP releases both handles and clears the connected flag, so
''' OpenFtp can then connect again. The PortNo and Passive settings must be set before OpenFtp to
''' have any effect. Most of the other properties are only stored and returned here, and OpenFtp
''' takes the host, user and password as arguments rather than from the properties.
''' </summary>
Public Class clsFTP

    Private mstrErrorMessage As String = ""
    Private mstrContentType As String = ""
    ''' <summary>
    ''' Becomes True only when InternetConnect returns a non-zero handle; while it is True,
    ''' OpenFtpServer will not connect again. Only CloseFTP sets it back to False.
    ''' </summary>
    Private mbolConnectFlg As Boolean = False
    Private mstrHostName As String = ""
    Private mstrUserName As String = ""
    Private mstrPassword As String = ""
    ''' <summary>
    ''' Passed as the server port. A value of 0 equals INTERNET_INVALID_PORT_NUMBER, which tells
    ''' WinINet to use the default port for FTP.
    ''' </summary>
    Private mintPortNo As Integer = 0
    Private mstrRemoteDIr As String = ""
    Private mstrFilename As String = ""
    Private mstrQuery As String = ""
    Private msPassive As Boolean = False
    Private miPortNo As Integer = 0
    Private miCharacterCode As Integer = 0
    Private mintListCommand As Integer = 0
    Private mbTFDFlg As Boolean = False
    ''' <summary>
    ''' Zero means no handle is open; OpenFtp and CloseFTP both use this test.
    ''' </summary>
    Private mlInternetHandle As Integer = 0
    Private mlFtpHandle As Integer = 0

    Public Const INTERNET_OPEN_TYPE_PRECONFIG = 0
    Public Const INTERNET_OPEN_TYPE_DIRECT = 1
    Public Const INTERNET_OPEN_TYPE_PROXY = 3
    Public Const INTERNET_INVALID_PORT_NUMBER = 0
    Public Const INTERNET_FLAG_SECURE = &H800000
    Public Const FTP_TRANSFER_TYPE_BINARY = &H2
    Public Const FTP_TRANSFER_TYPE_ASCII = &H1
    Public Const INTERNET_FLAG_PASSIVE = &H8000000
    Public Const INTERNET_SERVICE_URL = 0
    Public Const INTERNET_SERVICE_FTP = 1
    Public Const INTERNET_SERVICE_GOPHER = 2
    Public Const INTERNET_SERVICE_HTTP = 3

    ''' <summary>
    ''' The A aliases are the ANSI entry points, so strings are marshalled as ANSI text; handles are
    ''' carried as 32-bit Integer values.
    ''' </summary>
    Private Declare Function InternetOpen Lib "wininet.dll" Alias "InternetOpenA" (ByVal sAgent As String, ByVal lAccessType As Integer, ByVal sProxyName As String, ByVal sProxyBypass As String, ByVal lFlags As Integer) As Integer
    Private Declare Function InternetConnect Lib "wininet.dll" Alias "InternetConnectA" (ByVal hInternetSession As Integer, ByVal sServerName As String, ByVal nServerPort As Integer, ByVal sUsername As String, ByVal sPassword As String, ByVal lService As Integer, ByVal lFlags As Integer, ByVal lContext As Integer) As Integer
    Private Declare Function InternetCloseHandle Lib "wininet.dll" (ByVal hInet As Integer) As Integer

    Public Property TFDFlg() As Boolean
        Get
            Return mbTFDFlg
        End Get
        Set(ByVal value As Boolean)
            mbTFDFlg = value
        End Set
    End Property

    Public Property ListCommand() As Integer
        Get
            Return mintListCommand
        End Get
        Set(ByVal value As Integer)
            mintListCommand = value
        End Set
    End Property

    Public Property CharacterCode() As Integer
        Get
            Return miCharacterCode
        End Get
        Set(ByVal value As Integer)
            miCharacterCode = value
        End Set
    End Property

    Public Property Passive() As Boolean
        Get
            Return msPassive
        End Get
        Set(ByVal value As Boolean)
            msPassive = value
        End Set
    End Property

    ''' <summary>
    ''' Closes the connection handle before the session handle it was opened on, then zeroes both
    ''' handles and the flag. A second call therefore closes nothing and leaves the same state.
    ''' </summary>
    Public Sub CloseFTP()

        If mlFtpHandle <> 0 Then
            InternetCloseHandle(mlFtpHandle)
        End If

        If mlInternetHandle <> 0 Then
            CloseInternetSession(mlInternetHandle)
        End If

        mbolConnectFlg = False
        mlInternetHandle = 0
        mlFtpHandle = 0

    End Sub

    ''' <summary>
    ''' Closes the handle only when it is non-zero.
    ''' </summary>
    Private Sub CloseInternetSession(ByVal InetHandle As Integer)

        If InetHandle <> 0 Then
            InternetCloseHandle(InetHandle)
        End If

    End Sub

    ''' <summary>
    ''' Returns True whenever an FTP handle is held, including one from an earlier call; in that
    ''' case the new host, user and password are not used for any connection.
    ''' </summary>
    Public Function OpenFtp(ByVal HostName As String, ByVal UserName As String, ByVal Password As String) As Boolean

        ' Clears any earlier message so that a stale text is never reported after a successful
        ' call.
        mstrErrorMessage = ""

        If HostName = "" Then
            mstrErrorMessage = "ホスト名が指定されていません。"
        ElseIf UserName = "" Then
            mstrErrorMessage = "ユーザ名が指定されていません。"
        ElseIf Password = "" AndAlso UserName <> "anonymous" Then
            mstrErrorMessage = "パスワードが指定されていません。"
        End If

        If mstrErrorMessage <> "" Then
            Return False
        End If

        ' An existing session handle is reused, so after a partial failure only the FTP connection
        ' is retried.
        If mlInternetHandle = 0 Then
            mlInternetHandle = OpenInternetSession()
        End If

        If mlFtpHandle = 0 Then
            mlFtpHandle = OpenFtpServer(mlInternetHandle, HostName, UserName, Password)
        End If

        If mlFtpHandle = 0 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Builds the connection flags from Passive and connects on the given session. Returns the new
    ''' handle, or 0 after setting ErrorMessage.
    ''' </summary>
    Private Function OpenFtpServer(ByVal InetHandle As Integer, ByVal ServerName As String, ByVal UserName As String, ByVal Password As String) As Integer

        Dim lngFlags As Integer = 0
        Dim lngPort As Integer = 0
        Dim lngHandle As Integer = 0

        If msPassive Then
            lngFlags = INTERNET_FLAG_PASSIVE
        Else
            lngFlags = 0
        End If

        lngPort = mintPortNo

        ' A connection is tried only when no earlier one is flagged and a session handle exists;
        ' in every other case lngHandle stays 0 and ErrorMessage is set.
        If Not mbolConnectFlg And InetHandle <> 0 Then
            lngHandle = InternetConnect(InetHandle, ServerName, lngPort, UserName, Password, INTERNET_SERVICE_FTP, lngFlags, 0)
            If lngHandle = 0 Then
                mbolConnectFlg = False
                mstrErrorMessage = ServerName & " に接続できませんでした。"
            Else
                mbolConnectFlg = True
            End If
        Else
            mstrErrorMessage = ServerName & " に既に接続されています。"
        End If

        Return lngHandle

    End Function

    ''' <summary>
    ''' Tries the direct, proxy and preconfigured access types in that order and keeps the first
    ''' non-zero handle; returns 0 when all three fail.
    ''' </summary>
    Private Function OpenInternetSession() As Integer

        Dim lngHandle As Integer = 0

        lngHandle = InternetOpen(pstrUserAgentName, INTERNET_OPEN_TYPE_DIRECT, vbNullString, vbNullString, 0)

        If lngHandle = 0 Then
            lngHandle = InternetOpen(pstrUserAgentName, INTERNET_OPEN_TYPE_PROXY, vbNullString, vbNullString, 0)
        End If

        If lngHandle = 0 Then
            lngHandle = InternetOpen(pstrUserAgentName, INTERNET_OPEN_TYPE_PRECONFIG, vbNullString, vbNullString, 0)
        End If

        Return lngHandle

    End Function

    Public Property Password() As String
        Get
            Return mstrPassword
        End Get
        Set(ByVal value As String)
            mstrPassword = value
        End Set
    End Property

    Public Property PortNo() As Integer
        Get
            Return mintPortNo
        End Get
        Set(ByVal value As Integer)
            mintPortNo = value
        End Set
    End Property

    Public Property RemoteDir() As String
        Get
            Return mstrRemoteDIr
        End Get
        Set(ByVal value As String)
            mstrRemoteDIr = value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return mstrFilename
        End Get
        Set(ByVal value As String)
            mstrFilename = value
        End Set
    End Property

    Public Property Query() As String
        Get
            Return mstrQuery
        End Get
        Set(ByVal value As String)
            mstrQuery = value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return mstrUserName
        End Get
        Set(ByVal value As String)
            mstrUserName = value
        End Set
    End Property

    Public Property HostName() As String
        Get
            Return mstrHostName
        End Get
        Set(ByVal value As String)
            mstrHostName = value
        End Set
    End Property

    Public ReadOnly Property IsConnect() As Boolean
        Get
            Return mbolConnectFlg
        End Get
    End Property

    Public Property ContentType() As String
        Get
            Return mstrContentType
        End Get
        Set(ByVal value As String)
            mstrContentType = value
        End Set
    End Property

    Public ReadOnly Property ErrorMessage() As String
        Get
            Return mstrErrorMessage
        End Get
    End Property

End Class
