''' <summary>
''' Asks the user for confirmation, then launches an external version-check script with the
''' program's title, version and download URL as quoted arguments. Callers set the public fields
''' first. CheckNewVersion validates them through CheckProperty, builds the argument line, and shows
''' an OK/Cancel box whose Help button opens SoftwareHelpFilePath at SoftwareHelpTopic. It then
''' starts the script with ShellEx without waiting, and any missing or invalid field makes it return
''' VERSION_NOT_OK.
''' </summary>
Public Class clsVersion

    'CheckNewVersion()の戻り値
    Const VERSION_NOT_OK As Integer = 0     '何かエラーがあるときはこれ
    Const VERSION_DOWNLOAD As Integer = 1   'だうんろーどしてねー
    Const VERSION_CANCEL As Integer = 2     'キャンセルが押されたよ
    ' Version states that ToolbarWin names; CheckNewVersion returns the VERSION_* codes above.
    Public Enum VERSIONRESULT
        ''' <summary>
        ''' Starting at 3 gives the values 3, 4 and 5, so they never overlap the 0–2 VERSION_*
        ''' codes.
        ''' </summary>
        ResultLatest = 3
        ResultNodata
        ResultOlder
    End Enum

    Public VersionCheckScriptPath As String = ""    '最新バージョンかのチェックするスクリプトのパス
    Public SoftwareTitle As String = ""             'ソフトウェア名
    Public SoftwareNowVersion As String = ""        '現在のバージョン（短い数値を渡してね）
    Public SoftwareDownloadURL As String = ""       'ダウンロード先のURL
    Public SoftwareHelpFilePath As String = ""      'HelpFilePath
    Public SoftwareHelpTopic As String = ""         'HelpTopic
    Public SoftwareBetaFlg As Boolean = False       'このプログラムのバージョンがBetaならtrue
    Public ScriptRunMode As Boolean = False         'バージョンチェックスクリプトをメッセージ無しに処理するならtrue

    Private Const MESSAGE As String = _
        "最新バージョンの確認のために、wscript.exeがインターネットにアクセスします。"

    ''' <summary>
    ''' These values equal ProcessWindowStyle Normal, Hidden, Minimized and Maximized, so ShellEx
    ''' converts with a plain cast.
    ''' </summary>
    Private Enum SHEX
        shexWSNormal = 0
        shexWSHidden = 1
        shexWSMinimized = 2
        shexWSMaximized = 3
    End Enum

    Public Function CheckNewVersion() As Integer

        Dim mClineArg As String
        'プロパティチェック
        If CheckProperty() = False Then Return VERSION_NOT_OK
        'コマンドライン作る
        mClineArg = """" & SoftwareTitle & """ """ & _
            SoftwareNowVersion & """ """ & SoftwareDownloadURL & """"
        ' The beta flag is the fourth argument. When only ScriptRunMode is set, an empty "" fills
        ' that slot so the run-mode flag stays fifth. Example: beta False and run mode True give
        ' "Title" "120" "URL" "" "True".
        If SoftwareBetaFlg Then
            mClineArg = mClineArg & " ""True"""
        ElseIf ScriptRunMode Then
            mClineArg = mClineArg & " """""
        End If
        If ScriptRunMode Then
            mClineArg = mClineArg & " ""True"""
        End If
        '実行するよーメッセージ
        Select Case MessageBox.Show(MESSAGE, SoftwareTitle, _
         MessageBoxButtons.OKCancel, MessageBoxIcon.Information, _
         MessageBoxDefaultButton.Button1, 0, SoftwareHelpFilePath, _
         HelpNavigator.Topic, SoftwareHelpTopic)
            Case DialogResult.OK
                '実行
                Try
                    Call ShellEx(VersionCheckScriptPath, mClineArg, SHEX.shexWSNormal, False, 0)
                Catch ex As System.ComponentModel.Win32Exception
                    ' Nothing here runs the script (no Windows Script Host): the error result.
                    Return VERSION_NOT_OK
                End Try

                ' VERSION_DOWNLOAD means only that the script was started; its outcome is not
                ' awaited.
                Return VERSION_DOWNLOAD
            Case DialogResult.Cancel
                Return VERSION_CANCEL
        End Select

        Return VERSION_NOT_OK

    End Function
    Private Function CheckProperty() As Boolean

        If VersionCheckScriptPath = "" Then Return False 'プロパティ値が取得されていない場合
        If CheckFile(VersionCheckScriptPath) = False Then Return False 'スクリプトが存在しない場合
        If SoftwareTitle = "" Then Return False 'プロパティ値が取得されていない場合
        If SoftwareNowVersion = "" Then Return False 'プロパティ値が取得されていない場合
        ' Versions longer than five characters are rejected: "1.2.3" passes, but "1.2.10" does
        ' not.
        If 5 < Len(SoftwareNowVersion) Then Return False 'バージョン文字列が長すぎる場合
        If SoftwareHelpFilePath = "" Then Return False 'プロパティ値が取得されていない場合
        If CheckFile(SoftwareHelpFilePath) = False Then Return False 'HelpFIleが存在しない場合

        Return True

    End Function
    Private Function CheckFile(ByVal Filename As String) As Boolean

        On Error Resume Next
        If My.Computer.FileSystem.FileExists(Filename) = True Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Starts Filename with CLine in the given window style. When WaitFlg is True it waits, with
    ''' WaitTime 0 meaning no limit and any other value a limit in milliseconds. Returns the new
    ''' process id, or 0 when Process.Start reports no new process; start failures surface as
    ''' exceptions.
    ''' </summary>
    Private Function ShellEx(ByVal Filename As String, ByVal CLine As String, _
     ByVal WindowStyle As SHEX, ByVal WaitFlg As Boolean, ByVal WaitTime As Integer) As Integer

        Dim mNewProc As New System.Diagnostics.Process
        With mNewProc.StartInfo
            .FileName = Filename
            .Arguments = CLine
            .CreateNoWindow = False
            ' With ErrorDialog set, the system shows its own error dialog when the file cannot be
            ' started.
            .ErrorDialog = True
            .WindowStyle = CType(WindowStyle, System.Diagnostics.ProcessWindowStyle)
        End With
        ' Only the configured StartInfo is kept; the placeholder Process is disposed, and
        ' Process.Start creates the process that actually runs.
        Dim mStartInfo As System.Diagnostics.ProcessStartInfo = mNewProc.StartInfo
        mNewProc.Dispose()
        mNewProc = System.Diagnostics.Process.Start(mStartInfo)
        If mNewProc Is Nothing Then Return 0
        If WaitFlg = True Then
            If WaitTime = 0 Then
                mNewProc.WaitForExit()
            Else
                mNewProc.WaitForExit(WaitTime)
            End If
        End If

        ' The Id is read before Dispose releases the process object.
        Dim mProcId As Integer = mNewProc.Id
        mNewProc.Dispose()
        Return mProcId

    End Function

End Class
