' Loads the user's settings from the registry into the shared EnvValue structure and the HEDLL
' table, clears leftover temporary files, and checks that the COM component used to format RSS
' feeds is present and registered. Each registry access first sets pclsREG.HKEY and
' pclsREG.SubKey, then calls GetValue with a default, and numeric settings are clamped into fixed
' ranges. CheckRSSDLL stores the user's choice about repeating its check under the same config
' key, and it may run an external registration tool and then try again. ConvPassword swaps letter
' case and Base64-wraps code page 932 bytes, and LoadEnvInfo uses its decode direction once to
' move an old proxy password to the pclsSYS.ConvPassword2 format.
Imports Microsoft.Win32
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices
Imports System.ComponentModel

Partial Module MainCode

#Region "定数宣言"

    ''' <summary>
    ''' Subkey under HKEY_CURRENT_USER that holds the general settings; LoadEnvInfo and CheckRSSDLL
    ''' both read and write values here.
    ''' </summary>
    Public Const REGSUBKEY_CONF As String = "Software\Evdeza\DalreLio\Config"
    ''' <summary>
    ''' Subkey whose numbered values list the URL type and DLL path pairs that LoadEnvInfo loads
    ''' into HEDLL.
    ''' </summary>
    Public Const REGSUBKEY_HTMLDll As String = "Software\Evdeza\DalreLio\HTMLExpDll"

#End Region

#Region "環境情報(CONFIG.XML項目対応)"

    ''' <summary>
    ''' Lower bound shared by the HTTP timeout clamp and the RSS item count clamp in LoadEnvInfo, so
    ''' changing it moves both minimums.
    ''' </summary>
    Public Const ENV_HTTPKEY_CTRL_E As Integer = 10

    ''' <summary>
    ''' Default for HTTPKeyValue when the registry value is missing: comma-separated flags, all "1",
    ''' so every flag it covers starts True.
    ''' </summary>
    Public Const DEF_HTTPKEY_VALUE As String = "1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1"

#End Region

#Region "変数定義"

    ' ##########SkyDrive用追加変数 2015/02/22##########
    ' ##################################################

#End Region

#Region "CheckRSSDLL - RSSDll存在チェック"

    '''<summary>
    '''RSSフィード解析用のWEB整形モジュールの存在と登録をチェックする
    '''</summary>
    '''<remarks>
    ''' 2002.10.03 000 雛型作成
    '''</remarks>
    Private Sub CheckRSSDLL()
        Dim blnChk As Boolean
        Dim strMsg As String
        Dim usatoro As Object
        Dim intRet As Integer

        blnChk = False

        blnChk = True
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = REGSUBKEY_CONF
        ' If the value is absent, the default True makes the check run; only a False stored by an
        ' earlier "No" answer skips it.
        pclsREG.GetValue("CheckRSSDLL", True, blnChk)

        If blnChk = False Then
            Exit Sub
        End If
        '------------------------------------------------------------------
        '①rss表示dllのチェック
        If pclsFS.CheckFile(pstrMyPath & "\hmnetrss.dll") = False Then
            ' The DLL is looked for only in the program's own folder, pstrMyPath.
            MsgBox("RSSフィード解析用のWEB整形モジュールのチェックを行ったところ、" _
            & "RSSフィード解析用のWEB整形モジュールが見つかりませんでした。", _
            vbCritical, pstrMyName)

' Shared failure path, reached directly when the file is missing and by GoTo when the registration
' tool is missing or the user declines registration; it asks whether to check again at the next
' start.
RSSDllNothing:
            '見つからなかった時の動作
            intRet = MsgBox("RSSフィード解析用のWEB整形モジュールは使用することが出来ません。" & vbCrLf _
                             & vbCrLf _
                             & "次回起動時もチェックを行いますか？", vbInformation + vbYesNo, pstrMyName)
            If intRet = vbNo Then
                pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                pclsREG.SubKey = REGSUBKEY_CONF
                ' Storing False makes the GetValue at the top return False on later runs, so the
                ' whole check is skipped until this value changes.
                pclsREG.SetValue("CheckRSSDLL", False)
            End If

            Exit Sub
        End If
        '------------------------------------------------------------------
        '②dllがレジストリに登録されているかどうか
        Try
            ' Registration is tested by creating the object from its ProgID; if the class is not
            ' registered, CreateObject throws and the exception is turned into Nothing.
            usatoro = CreateObject("hmnetrss.extend")
        Catch ex As Exception
            usatoro = Nothing
        End Try
        If usatoro Is Nothing Then
            'レジストリに登録されていない
            'RegisterToolが存在するか調べる
            If pclsFS.CheckFile(pstrRegistToolPath) = False Then
                MsgBox("WEB整形モジュール登録用ツールが見つかりませんでした。", vbCritical, pstrMyName)
                'ツールがなかったら登録できない
                GoTo RSSDllNothing
            End If

            intRet = MsgBox("RSSフィード解析用のWEB整形モジュールファイルは、システムのレジストリに登録されていません。" & vbCrLf _
                           & "WEB整形モジュール登録用ツールを起動してレジストリへの登録を行ってよろしいですか？", vbQuestion + vbYesNo, pstrMyName)
            Select Case intRet
                Case vbYes
                    Dim prgstr As String
                    prgstr = pstrMyPath & "\hmnetrss.dll"
                    ' Runs the registration tool in a hidden window with the DLL's full path as
                    ' its argument; the object is created again straight after this to see whether
                    ' registration worked.
                    pclsSYS.ShellEx(pstrRegistToolPath, prgstr, clsSystem.SHEX.shexWSHidden, True)
                    '再度作成してチェック
                    Try
                        usatoro = CreateObject("hmnetrss.extend")
                    Catch ex As Exception
                        usatoro = Nothing
                    End Try
                    ' A failed retry only informs the user and, unlike the other failure paths,
                    ' does not offer to turn the check off, so the check runs again at the next
                    ' start.
                    If usatoro Is Nothing Then
                        MsgBox("RSSフィード解析用のWEB整形モジュールのレジストリへの登録に" _
                               & "失敗しました。" & vbCrLf _
                               & "RSSフィード解析用のWEB整形モジュールは使用することが出来ません。", vbInformation, pstrMyName)
                    End If
                Case vbNo
                    GoTo RSSDllNothing
                Case Else
                    Exit Sub
            End Select
        End If

    End Sub

#End Region

#Region "環境情報のロード"

    ''' <summary>
    ''' 環境情報のロード
    ''' </summary>
    ''' <remarks>
    ''' レジストリデータをEnvValueへ読み込み
    ''' データが存在しない場合はデフォルトデータを作成
    ''' </remarks>
    Public Sub LoadEnvInfo()
        ' Any error is logged by ErrorHandle and execution resumes at the next statement, so one
        ' bad setting does not stop the remaining settings from loading.
        On Error GoTo ErrorHandle

        Dim lngTmp As Integer
        Dim strTemp As String
        Dim aryTmp() As String
        Dim strTmp1() As String

        Dim intKeyVal As Integer

        'HTMLException用Dllパスのロード
        'Info(新しい物から)
        '        LINK         ,DLL PATH
        '        \HTMLExpDll\1
        '        \HTMLExpDll\2
        Array.Clear(HEDLL, 0, HEDLL.Length)
        ' pclsREG keeps HKEY and SubKey as state for the calls that follow, so both must be set
        ' before GetValue.
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER '2002.08.01 Add HKEY_LOCAL_MACHINE変更
        pclsREG.SubKey = REGSUBKEY_HTMLDll
        ' Index 0 of HEDLL stays as Array.Clear left it.
        lngTmp = 1
        ' Values are named 1, 2, 3 and so on. The first missing or empty one ends the list, so a
        ' gap hides every later entry. Each value is "UrlType" & Chr(1) & "DLLPath", as the settings
        ' window writes it, and HEDLL is filled from index 1.
        Do While pclsREG.GetValue(lngTmp, "", strTemp)
            If strTemp = "" Then
                Exit Do
            End If

            strTmp1 = Split(strTemp, Chr(1))
            HEDLL(lngTmp).UrlType = strTmp1(0)
            HEDLL(lngTmp).DLLPath = strTmp1(1)

            lngTmp = lngTmp + 1
        Loop

        ' Deletes leftover HNE*.tmp files in the data and temp folders and HEI* files in the temp
        ' folder, top level only and without messages; this runs on every load.
        For Each strFile As String In My.Computer.FileSystem.GetFiles(pstrDataFolder, FileIO.SearchOption.SearchTopLevelOnly, "HNE*.tmp")
            Call pclsFS.DeleteFile(strFile, clsFileSystem.FILEDELETEMODE.NoMessage)
        Next

        For Each strFile As String In My.Computer.FileSystem.GetFiles(pstrTempDir, FileIO.SearchOption.SearchTopLevelOnly, "HNE*.tmp")
            Call pclsFS.DeleteFile(strFile, clsFileSystem.FILEDELETEMODE.NoMessage)
        Next

        For Each strFile As String In My.Computer.FileSystem.GetFiles(pstrTempDir, FileIO.SearchOption.SearchTopLevelOnly, "HEI*")
            Call pclsFS.DeleteFile(strFile, clsFileSystem.FILEDELETEMODE.NoMessage)
        Next

        ' HKEY is still HKEY_CURRENT_USER from above; only the subkey changes for the config
        ' values that follow.
        pclsREG.SubKey = REGSUBKEY_CONF

        pclsREG.GetValue("MailAddress", "", EnvValue.MailAddress)
        pclsREG.GetValue("FolderViewOpt", 0, EnvValue.FolderViewOpt)
        pclsREG.GetValue("ConnectOpt", 1, EnvValue.ConnectOpt)               '2002.09.09 Add
        pclsREG.GetValue("TransferBufferSizeOpt", 1024, EnvValue.TransferBufferSize)
        ' Keeps the buffer size within 32 to 5120: a stored 10 becomes 32, 8000 becomes 5120, and
        ' the default 1024 is unchanged.
        If EnvValue.TransferBufferSize < 32 Then
            EnvValue.TransferBufferSize = 32
        ElseIf EnvValue.TransferBufferSize > 5120 Then
            EnvValue.TransferBufferSize = 5120
        End If
        pclsREG.GetValue("DBProxyOpt", False, EnvValue.DBProxyOpt)
        pclsREG.GetValue("SDProxyOpt", False, EnvValue.SDProxyOpt)
        pclsREG.GetValue("CasheOpt", True, EnvValue.CACHE_Flg)
        pclsREG.GetValue("COpt", False, EnvValue.CACHEKill_Flg)
        pclsREG.GetValue("ProxyUserName", "", EnvValue.ProxyUserName)
        pclsREG.GetValue("ProxyPassword", "", strTemp)
        ' Moves an old ProxyPassword value to the new format: it is decoded with ConvPassword,
        ' re-encoded with ConvPassword2, stored as ProxyHostKey, and the old value is deleted, so
        ' this happens only once per user.
        If strTemp <> "" Then
            '旧パスワード削除処理
            strTemp = ConvPassword(strTemp, CPCM.DECODE)
            strTemp = pclsSYS.ConvPassword2(strTemp, clsSystem.CPCM.ENCODE)
            pclsREG.SetValue("ProxyHostKey", strTemp)
            pclsREG.DeleteKey("ProxyPassword")
        End If
        ' ProxyHostKey is read and decoded on every load, so EnvValue.ProxyPassword holds the
        ' decoded text in memory.
        pclsREG.GetValue("ProxyHostKey", "", EnvValue.ProxyPassword)
        EnvValue.ProxyPassword = pclsSYS.ConvPassword2(EnvValue.ProxyPassword, clsSystem.CPCM.DECODE)

        ' The option is fixed to 1 and any stored value is removed, so the registry setting has no
        ' effect.
        EnvValue.SeaURLOpt = 1
        pclsREG.DeleteKey("SeaURLOpt")
        pclsREG.GetValue("ImgShowOpt", 0, EnvValue.ImgShowOpt)

        '↓2002.09.18 Add --
        pclsREG.GetValue("FirstFocusOpt", 0, EnvValue.FirstFocusOpt)
        '↑2002.09.18 Add --

        '2015/02/22 SSL3.0周りカット
        pclsREG.GetValue("HttpTimeOutTime", 15, EnvValue.HttpTimeOutTime)
        ' Keeps the timeout within ENV_HTTPKEY_CTRL_E to 300: the default 15 stays, a stored 5
        ' becomes 10, and 600 becomes 300.
        If EnvValue.HttpTimeOutTime < ENV_HTTPKEY_CTRL_E Then
            EnvValue.HttpTimeOutTime = ENV_HTTPKEY_CTRL_E
        ElseIf EnvValue.HttpTimeOutTime > 300 Then
            EnvValue.HttpTimeOutTime = 300
        End If

        pclsREG.GetValue("AgentName", "", EnvValue.AgentName)
        EnvValue.AgentName = Trim(EnvValue.AgentName)
        If EnvValue.AgentName = "" Then
            ' A blank or all-space agent name is rebuilt from the program name and version; with
            ' pintVer 2, pintVer2 1 and pintVer3 3 the suffix is "2.13", because the last two
            ' parts are joined without a dot.
            EnvValue.AgentName = pstrMyName & " " & CStr(pintVer) & "." & CStr(pintVer2) & CStr(pintVer3)
        End If

        '↓2002.09.24 DalreLio-Rev.113
        pclsREG.GetValue("FavType", 0, EnvValue.FavType)              'Type(0-2)
        pclsREG.GetValue("FavSubType", 0, EnvValue.FavSubType)        'SubType(1:表示,2:保存)
        pclsREG.GetValue("FavFilePath", "", EnvValue.FavFilePath)     'PATH
        '↑2002.09.24

        ',2003.01.31
        pclsREG.GetValue("SearchSite", 0, EnvValue.SearchSite)            'Searchサイト
        pclsREG.GetValue("SearchSiteOpt", 0, EnvValue.SearchSiteOpt)      '追加オプション
        pclsREG.GetValue("SearchSiteURL", "", EnvValue.SearchSiteURL)     'User定義サーチサイトPATH
        pclsREG.GetValue("SearchSiteCharset", 0, EnvValue.SearchSiteCharset)      'Charset
        '2003.12.25
        pclsREG.GetValue("RSSGetItemCount", 30, EnvValue.RSSGetItemCount)
        ' Keeps the item count within 10 to 100; the default is 30.
        If EnvValue.RSSGetItemCount < ENV_HTTPKEY_CTRL_E Then
            EnvValue.RSSGetItemCount = ENV_HTTPKEY_CTRL_E
        ElseIf EnvValue.RSSGetItemCount > 100 Then
            EnvValue.RSSGetItemCount = 100
        End If
        'UPDATE 2005.09.10
        'RSSアイテムの表示タイプ(0:表形式　1:ツリー形式）
        pclsREG.GetValue("RSSItemViewOpt", 0, EnvValue.RssItemViewOpt)
        '新着Web情報を読み込む
        pclsREG.GetValue("RSSReadOpt", 0, lngTmp)
        ' lngTmp is reused as scratch here; 0 means False and any other number means True.
        If lngTmp = 0 Then
            EnvValue.RSSReadOpt = False
        Else
            EnvValue.RSSReadOpt = True
        End If
        'お気に入りツリーのフォント
        pclsREG.GetValue("FavTreeFontName", "ＭＳ Ｐゴシック", EnvValue.FavTreeFontName)          'フォント名
        pclsREG.GetValue("FavTreeFontSize", 9, EnvValue.FavTreeFontSize)                          'フォントサイズ
        ' The colour defaults come from the current system colours, so a user with no stored
        ' colours follows the Windows palette.
        pclsREG.GetValue("FavTreeBackColor", pclsOF.GetSystemColor(clsOldFunction.SystemColorIndexConst.COLOR_WINDOW), EnvValue.FavTreeBackColor)              '背景色
        pclsREG.GetValue("FavTreeForeColor", pclsOF.GetSystemColor(clsOldFunction.SystemColorIndexConst.COLOR_WINDOWTEXT), EnvValue.FavTreeForeColor)          '文字色
        pclsREG.GetValue("FavTreeSelectBackColor", pclsOF.GetSystemColor(clsOldFunction.SystemColorIndexConst.COLOR_HIGHLIGHT), EnvValue.FavTreeSelectBackColor)   '選択時背景色
        pclsREG.GetValue("FavTreeSelectForeColor", pclsOF.GetSystemColor(clsOldFunction.SystemColorIndexConst.COLOR_HIGHLIGHTTEXT), EnvValue.FavTreeSelectForeColor)    '選択時文字色
        'フォーカスの無い選択時の色のロード
        '2003.05.20
        pclsREG.GetValue("FavTreeSelectBackColor2", pclsOF.GetSystemColor(clsOldFunction.SystemColorIndexConst.COLOR_BTNFACE), EnvValue.FavTreeSelectBackColor2)
        pclsREG.GetValue("FavTreeSelectForeColor2", pclsOF.GetSystemColor(clsOldFunction.SystemColorIndexConst.COLOR_WINDOWTEXT), EnvValue.FavTreeSelectForeColor2)

        pclsREG.GetValue("FavTreeSelectedItem", "", EnvValue.FavTreeSelectedItem)                '最後に選択されたお気に入り

        Erase aryTmp
        pclsREG.GetValue("HTTPKeyValue", DEF_HTTPKEY_VALUE, strTemp)

        ' Each comma-separated item sets the flag at the same index. Only "0" gives False, and
        ' anything else gives True, so "1,0,x" gives True, False, True; flags past the last item
        ' keep their earlier values.
        aryTmp = Split(strTemp, ",")
        For lngTmp = 0 To UBound(aryTmp)
            Select Case aryTmp(lngTmp)
                Case "0" : EnvValue.HTTPKeyValue(lngTmp) = False
                Case "1" : EnvValue.HTTPKeyValue(lngTmp) = True
                Case Else : EnvValue.HTTPKeyValue(lngTmp) = True
            End Select
        Next lngTmp

        pclsREG.GetValue("LogOpt", 0, EnvValue.LogOpt)
        pclsREG.GetValue("ErrorLogOpt", 0, EnvValue.ErrorLogOpt)
        pclsREG.GetValue("LogDir", pstrDataFolder, EnvValue.LogDir)

        ' A stored empty string also falls back to the data folder, not only a missing value.
        If EnvValue.LogDir = "" Then
            EnvValue.LogDir = pstrDataFolder
        End If

        ' Only the value 1 turns on error logging; any other value turns it off.
        If EnvValue.ErrorLogOpt = 1 Then
            pclsSD.OutputLog = True
            ' The error log always has this fixed file name inside LogDir.
            pclsSD.ErrorLogFileName = EnvValue.LogDir & "\sk.lib.err"
        Else
            pclsSD.OutputLog = False
        End If

        Exit Sub

ErrorHandle:
        ' Logs the error number and description with the method name, then resumes after the
        ' failing statement.
        Call InfoErrorLog("MC:LoadEnvInfo:Error(" & Err.Number & ":" & Err.Description & ")")
        Err.Clear()
        Resume Next
    End Sub

#End Region

#Region "パスワード暗号/複合"

    '-----------------------------
    '   パスワードの暗号/複号
    Public Function ConvPassword(ByVal Password As String, ByVal ConvMode As CPCM) As String
        ' Reversible conversion: encoding swaps the case of ASCII letters and then Base64-encodes
        ' the code page 932 bytes; decoding undoes these steps in reverse order. For example,
        ' "aB1" becomes "Ab1", the bytes 41 62 31, and then "QWIx".
        Dim strPass As String
        Dim strDecode As String
        Dim strTemp As String

        Dim bytBuf() As Byte

        Dim intLen As Integer
        Dim intCnt As Integer
        Dim intVal As Integer

        strPass = ""
        strDecode = ""

        strPass = Password

        ' Empty input returns empty in both modes, so a stored password that is absent stays
        ' empty.
        If strPass = "" Then
            ConvPassword = ""
            Exit Function
        End If

        Select Case ConvMode
            Case CPCM.ENCODE
                intLen = Len(Password)
                For intCnt = 1 To intLen
                    strTemp = Mid(strPass, intCnt, 1)
                    intVal = Asc(strTemp)
                    ' Only A–Z and a–z change case; digits, symbols and double-byte characters
                    ' pass through unchanged.
                    If (intVal >= Asc("A") And intVal <= Asc("Z")) Then
                        strDecode = strDecode & LCase(strTemp)
                    ElseIf (intVal >= Asc("a") And intVal <= Asc("z")) Then
                        strDecode = strDecode & UCase(strTemp)
                    Else
                        strDecode = strDecode & strTemp
                    End If
                Next

                ' Both directions must use code page 932, or double-byte characters would not come
                ' back the same after decoding.
                bytBuf = System.Text.Encoding.GetEncoding(932).GetBytes(strDecode)
                strDecode = pclsSYS.Base64Encode(bytBuf)
            Case CPCM.DECODE
                bytBuf = pclsSYS.Base64Decode(Password)
                strPass = System.Text.Encoding.GetEncoding(932).GetString(bytBuf)

                ' Swapping case twice restores the original, so the same loop used for encoding
                ' recovers the text after Base64 decoding.
                intLen = Len(strPass)
                For intCnt = 1 To intLen
                    strTemp = Mid(strPass, intCnt, 1)
                    intVal = Asc(strTemp)
                    If (intVal >= Asc("A") And intVal <= Asc("Z")) Then
                        strDecode = strDecode & LCase(strTemp)
                    ElseIf (intVal >= Asc("a") And intVal <= Asc("z")) Then
                        strDecode = strDecode & UCase(strTemp)
                    Else
                        strDecode = strDecode & strTemp
                    End If
                Next
        End Select

        ' Returns the Base64 text in ENCODE mode and the plain text in DECODE mode.
        ConvPassword = strDecode
    End Function

#End Region

End Module
