Imports dalrelio.MainCode

Partial Module MainCode
    ''' <summary>
    ''' Runs the startup sequence. pbolCheckMain becomes True only if every step succeeds. The
    ''' version-check exit and any error both leave it False.
    ''' </summary>
    Public Sub Main()

        ' For example, OS version 6.1 gives 6*10+1 = 61 and enables TLS 1.2, while 6.0 gives 60
        ' and keeps the default. The assignment replaces the whole protocol set rather than adding
        ' TLS 1.2 to it.
        Dim ver As Integer = System.Environment.OSVersion.Version.Major * 10 + System.Environment.OSVersion.Version.Minor
        If ver >= 61 Then
            Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
        End If

        Dim strAlertMessage As String = ""
        Dim strHMVer As String = ""

        Dim strDataFolder As String = ""

        ' From here on, any runtime error jumps to ErrorHandle. That handler logs the error,
        ' clears it and leaves pbolCheckMain False.
        On Error GoTo ErrorHandle

        pbolCheckMain = False

        pstrAboutString = ""
        pbolFTActiveFlg = False
        pbolEditFavFlg = False
        pbolReloadFlg = False

        'チェック関数
        ReDim EnvValue.HTTPKeyValue(50)

        '自分自身の情報を取得する。
        pstrMyName = pclsSYS.GetMyFileInfo(clsSystem.GMFI.gmfiFileDescription)

        If pbolBetaFlg Then
            pstrAboutString = "β5"
            pdateBetaLimit = CDate("2014/04/20")
        Else
            pstrAboutString = ""
        End If
        pstrMyPath = pclsSYS.GetMyFileInfo(clsSystem.GMFI.gmfiPath)

        ' CInt throws if a version part is not numeric. The error goes to ErrorHandle, which ends
        ' startup.
        pintVer = CInt(pclsSYS.GetMyFileInfo(clsSystem.GMFI.gmfiVerMajor))
        pintVer2 = CInt(pclsSYS.GetMyFileInfo(clsSystem.GMFI.gmfiVerMinor))
        pintVer3 = CInt(pclsSYS.GetMyFileInfo(clsSystem.GMFI.gmfiVerBuild))

        '秀丸の状態確認
        strHMVer = CStr(pclsHM.Major)
        ' If the Major value from pclsHM is below 7, Main shows the message and returns before any
        ' registry or folder work, with pbolCheckMain still False.
        If CInt(strHMVer) < 7 Then
            strAlertMessage = "　" & pstrMyName & "の動作には秀丸エディタVer8.00"
            strAlertMessage = strAlertMessage & "以上が必要です。" & vbCrLf
            strAlertMessage = strAlertMessage & "　現在の秀丸エディタでは正常に動作することはできません。"
            MsgBox(strAlertMessage, MsgBoxStyle.Critical, pstrMyName)
            Exit Sub
        End If

        '必要な情報の事前設定
        pstrHTMLHelpPath = pstrMyPath & "\dalrelio.chm"
        pstrHTMLHelpPopupPath = pstrHTMLHelpPath & "::/popup.txt"

        pstrRegistToolPath = pstrMyPath & "\SetupELROZO.exe"

        pstrTempDir = pclsSYS.GetTempPath(True)
        pstrDesktopDir = pclsSYS.GetSpecialFolder(clsSystem.GSF.Desktop, True)

        strDataFolder = ""

        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = REGSUBKEY_CONF

        ' The value is read back from strDataFolder after this call. An empty result selects the
        ' default folder on the next line.
        pclsREG.GetValue("DataFolder", "", strDataFolder)

        If strDataFolder = "" Then
            strDataFolder = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\Evdeza\DalreLio"
        End If
        pstrDataFolder = strDataFolder

        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = REGSUBKEY_CONF
        ' Writes the resolved folder back, so the next start reads a non-empty value and skips the
        ' default path.
        pclsREG.SetValue("DataFolder", pstrDataFolder)

        If pclsFS.CheckFolder(pstrDataFolder) = False Then
            pclsFS.CreateFolder(pstrDataFolder)
        End If

        ' The variable is cleared so it can be reused below to build the version text.
        strDataFolder = ""

        CheckRSSDLL()

        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = REGSUBKEY_CONF
        pclsREG.SetValue("MyPath", pstrMyPath)
        ' For example, version parts 2, 1 and 5 produce "2.15". No separator is placed between the
        ' minor and build parts.
        strDataFolder = CStr(pintVer) & "." & CStr(pintVer2) & CStr(pintVer3)
        pclsREG.SetValue("Version", strDataFolder)

        ' This must run before the following lines, because they read EnvValue.AgentName and
        ' EnvValue.LogDir.
        LoadEnvInfo()

        basWinInet.pstrUserAgentName = EnvValue.AgentName

        pstrErrorLogFileName = EnvValue.LogDir & "\DALRELIO.ERR"
        pstrSockLogFilename = EnvValue.LogDir & "\SOCKFTP.LOG"

        pstrFormFilename = EnvValue.LogDir & "\hmexform.ini"

        If pbolDebugFlg = False Then
            ClearRegistory()
        End If

        ' This is the only place pbolCheckMain becomes True, so callers can use it to tell whether
        ' startup finished.
        pbolCheckMain = True

        Exit Sub

ErrorHandle:
        InfoErrorLog("MainCode:Error(" & CStr(Err.Number) & ":" & Err.Description & ")")
        ' The error is cleared before returning, so it does not carry past Main.
        Err.Clear()
        pbolCheckMain = False
        Exit Sub
    End Sub

End Module
