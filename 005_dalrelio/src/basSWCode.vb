' Decides whether the program counts as registered and enforces a day-based trial period.
' IsSwRegister reads a DPAPI-protected value from the current user's registry through GetSwPass
' and validates it with CheckSWPass. CheckSWPass accepts either an exact byte match against
' parrbytPass or a serial key that passes CheckSerial. CheckSw gathers up to three encoded date
' stamps (one file and two registry values) and measures the days elapsed since the earliest one.
' It then either allows the run, shows SWInfoWin, or offers a repair launch; ParseDateTimeExact
' and Format2 are date helpers for it.
Option Explicit On

Imports System.Security.Cryptography
Imports System.Text

Module basSWCode
    ''' <summary>
    ''' Bit that must be set in the high part of a decoded serial number, tested in CheckSerial.
    ''' </summary>
    Public Const SFLG As Integer = 2
    ''' <summary>
    ''' Second required bit in the same high part; a serial passes only when both flags are set.
    ''' </summary>
    Public Const XFLG As Integer = &H8000

    ''' <summary>
    ''' Fails both when no value could be read (GetSwPass returns "" on any exception) and when the
    ''' read value does not validate.
    ''' </summary>
    Public Function IsSwRegister() As Boolean
        '登録状況
        Dim strPass As String = ""

        'パスワードの取得
        strPass = GetSwPass()
        If (strPass = "") Then Return False

        'パスワードのチェック
        If (CheckSWPass(strPass) = False) Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Only two inputs succeed: a value whose UTF-8 bytes equal parrbytPass, or a string accepted
    ''' by CheckSerial. Any other 19-character string falls through to CheckSerial, which needs 27
    ''' characters, so it fails.
    ''' </summary>
    Public Function CheckSWPass(ByVal Password As String) As Boolean
        '登録状況
        Dim bolFlg As Boolean = False

        If (Password = "") Then Return False

        '19文字かどうかチェックする
        If (Password.Length = 19) Then bolFlg = True

        '19文字で内容が違っていればシリアルキーのチェックを行う
        If (bolFlg = True) Then
            Dim i As Integer = 0
            Dim b As Byte() = Nothing


            'パスワードをチェックする
            b = pclsSYS.StringToBytes(Password, clsSystem.STRINGENCODETYPE.UTF8)
            ' Walks the bytes of the candidate rather than parrbytPass, so each candidate byte is
            ' compared with the stored byte at the same index; the first mismatch ends the loop.
            For i = 0 To b.Length - 1
                If (b(i) <> parrbytPass(i)) Then bolFlg = False : Exit For
            Next
            If (bolFlg = True) Then Return True
        End If

        '--- プロダクトコードのチェック
        Dim dblSerialNo As Long = 0
        ' The serial number that CheckSerial extracts is discarded here; only its pass or fail
        ' result matters.
        If (CheckSerial(Password, dblSerialNo) = False) Then Return False 'エラー

        Return True
    End Function

    ''' <summary>
    ''' When no value is stored yet, a random placeholder the size of parrbytPass is generated and
    ''' saved, so later calls find a value. Random bytes decoded as UTF-8 usually fail CheckSWPass,
    ''' which leaves the program unregistered.
    ''' </summary>
    Public Function GetSwPass() As String
        Dim Crypted As Byte() = Nothing
        Dim Decrypted As Byte() = Nothing
        Dim R As String = "" '值

        '-- デフォルト文字列の生成
        Dim rng As System.Random = New System.Random()
        Dim bytrnd() As Byte = Nothing
        Dim strDefault As String = ""
        ReDim bytrnd(parrbytPass.Length - 1)

        rng.NextBytes(bytrnd)

        '変換
        strDefault = System.Text.Encoding.UTF8.GetString(bytrnd)

        Try
            'Root Key 0=HKey_Current_User, 1=HKEY_LOCAL_MACHINE
            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER

            ' Sebe KEY to Value
            pclsREG.SubKey = "Software\Evdeza\DalreLio\Config"

            ' Input Value
            pclsREG.GetValue("InstallWindowsHandle", Nothing, Crypted)
            ' A missing value is the first-run case. SaveSwPass stores the same placeholder,
            ' because it replaces failing passwords with a random one of its own.
            If (Crypted Is Nothing) Then
                SaveSwPass(strDefault)
                Return strDefault
            End If

            '復号化
            Decrypted = ProtectedData.Unprotect(Crypted, Nothing, DataProtectionScope.LocalMachine)

            R = System.Text.Encoding.UTF8.GetString(Decrypted)

            Return R
        Catch ex As Exception
            ' Any read or decrypt failure is reported as "", which IsSwRegister treats as not
            ' registered.
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Never writes an invalid password as is. Empty or failing input is swapped for a fresh random
    ''' placeholder before it is protected and written, and it returns False only if an exception is
    ''' thrown.
    ''' </summary>
    Public Function SaveSwPass(ByVal Password As String) As Boolean
        '-- デフォルト文字列の生成
        Dim rng As System.Random = New System.Random()
        Dim bytrnd() As Byte = Nothing
        Dim strDefault As String = ""
        ReDim bytrnd(parrbytPass.Length - 1)

        rng.NextBytes(bytrnd)

        '変換
        strDefault = System.Text.Encoding.UTF8.GetString(bytrnd)

        Try
            If (Password = "") Then Password = strDefault
            If (CheckSWPass(Password) = False) Then Password = strDefault

            ' 暗号化
            Dim Crypted As Byte() = ProtectedData.Protect(System.Text.Encoding.UTF8.GetBytes(Password), Nothing, DataProtectionScope.LocalMachine)

            'Root Key 0=HKey_Current_User, 1=HKEY_LOCAL_MACHINE
            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER

            ' Sebe KEY to Value
            pclsREG.SubKey = "Software\Evdeza\DalreLio\Config"

            ' Input Value
            pclsREG.SetValue("InstallWindowsHandle", Crypted)

            Return True

        Catch ex As Exception
            Return False ' エラー
        End Try
    End Function

    ''' <summary>
    ''' Tries each listed format with the invariant culture and surrounding whitespace allowed. If
    ''' none matches, it falls back to culture-dependent DateTime.Parse.
    ''' </summary>
    Public Function ParseDateTimeExact(ByVal str As String) As DateTime
        'サポートされる文字列を列挙
        Dim formats As String() = New String() _
        {"yyyy/M/d H:m:s", "yyyy/M/d H:m", "yyyy/M/d", _
          "yyyy-M-d H:m:s", "yyyy-M-d H:m", "yyyy-M-d"}
        ' Because of this, a failing DateTime.Parse does not raise. Execution falls through to End
        ' Function, which yields the default DateTime.
        On Error Resume Next

        Dim stDate As DateTime
        '日時に変換
        For Each s As String In formats
            If DateTime.TryParseExact(str, s, _
            System.Globalization.CultureInfo.InvariantCulture, _
            System.Globalization.DateTimeStyles.AllowLeadingWhite Or _
            System.Globalization.DateTimeStyles.AllowTrailingWhite, _
            stDate) Then
                Return stDate
            End If
        Next s
        Return DateTime.Parse(str)
    End Function

    ''' <summary>
    ''' First tries str as a .NET custom format with the invariant culture. Only if that throws does
    ''' it use the VB Format function instead.
    ''' </summary>
    Public Function Format2(ByVal dateX As DateTime, ByVal str As String) As String

        On Error GoTo L0
        str = dateX.ToString(str, System.Globalization.CultureInfo.InvariantCulture)
        Return str
L0:
        ' For the fallback, a leading "yyyy" is stripped and the year is prepended as a number.
        ' For example, "yyyy/MM/dd" becomes Year & Format(dateX, "/MM/dd").
        If Left(str, 4) <> "yyyy" Then Return Format(dateX, str)
        str = Mid(str, 5)
        Return dateX.Year & Format(dateX, str)

    End Function

    ''' <summary>
    ''' Returns False only when the user refuses repair, or when three repair launches still leave
    ''' no usable date. Otherwise it returns True, after showing SWInfoWin once 20 or more days have
    ''' passed.
    ''' </summary>
    Public Function CheckSw() As Boolean
        Dim strFn As String = ""
        Dim strPath As String = ""
        Dim strPath64 As String = ""
        Dim strWCKey As String = ""
        Dim strWCKey64 As String = ""

        ' Starts as the current time. Every path that reaches L2 has at least one stored date and
        ' overwrites it below.
        Dim dtDate As Date = Format2(Now(), "yyyy/MM/dd HH:mm:ss")

        ' Counts repair launches across jumps back to L0, where all three sources are read again.
        Dim iCnt As Integer = 0
L0:
        ' Source one: a file in the system folder, decoded with ConvPassword2 and kept only if it
        ' looks like a date followed by a space.
        strFn = pclsSYS.GetSpecialFolder(clsSystem.GSF.SystemFolder, True) & "\HEInst.dat"
        If pclsFS.CheckFile(strFn) = True Then
            strPath = pclsFS.TextFileReadAll(strFn, clsFileSystem.FILEENCODETYPE.UTF8)
            strPath = pclsSYS.ConvPassword2(strPath, clsSystem.CPCM.DECODE)
            ' The four patterns accept a 4- or 2-digit year with "/" or "-" separators. A space
            ' must follow the day, so a value without a time part is rejected.
            If strPath Like "[1-2][0-9][0-9][0-9]/[0-1][0-9]/[0-3][0-9] *" Or _
                    strPath Like "[0-9][0-9]/[0-1][0-9]/[0-3][0-9] *" Or _
                    strPath Like "[1-2][0-9][0-9][0-9]-[0-1][0-9]-[0-3][0-9] *" Or _
                    strPath Like "[0-9][0-9]-[0-1][0-9]-[0-3][0-9] *" Then
                strPath64 = strPath
            End If
        End If

        ' Sources two and three are the same value name under the user config key and the machine
        ' uninstall key; strPath is reused for both reads.
        With pclsREG
            ' Root Key 0=HKey_Current_User, 1=HKEY_LOCAL_MACHINE
            .HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER

            ' Sebe KEY to Value
            .SubKey = "Software\Evdeza\dalrelio\Config"

            ' Input Value
            .GetValue("UninstallKey", "", strPath)
            strPath = pclsSYS.ConvPassword2(strPath, clsSystem.CPCM.DECODE)

            '-- 日付型かチェックする
            If strPath Like "[1-2][0-9][0-9][0-9]/[0-1][0-9]/[0-3][0-9] *" Or _
                    strPath Like "[0-9][0-9]/[0-1][0-9]/[0-3][0-9] *" Or _
                    strPath Like "[1-2][0-9][0-9][0-9]-[0-1][0-9]-[0-3][0-9] *" Or _
                    strPath Like "[0-9][0-9]-[0-1][0-9]-[0-3][0-9] *" Then
                strWCKey = strPath
            End If

            ' Root Key 0=HKey_Current_User, 1=HKEY_LOCAL_MACHINE
            .HKEY = clsRegistory.REGTOPKEY.HKEY_LOCAL_MACHINE

            ' Sebe KEY to Value
            .SubKey = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\dalrelio"

            ' Input Value
            .GetValue("UninstallKey", "", strPath)
            strPath = pclsSYS.ConvPassword2(strPath, clsSystem.CPCM.DECODE)


            '-- 日付型かチェックする
            If strPath Like "[1-2][0-9][0-9][0-9]/[0-1][0-9]/[0-3][0-9] *" Or _
                    strPath Like "[0-9][0-9]/[0-1][0-9]/[0-3][0-9] *" Or _
                    strPath Like "[1-2][0-9][0-9][0-9]-[0-1][0-9]-[0-3][0-9] *" Or _
                    strPath Like "[0-9][0-9]-[0-1][0-9]-[0-3][0-9] *" Then
                strWCKey64 = strPath
            End If
        End With

        '--- 実行時間
        If strPath64 <> "" Then
            If strWCKey <> "" Then
                If strWCKey64 <> "" Then

                    If strPath64 = strWCKey Then
                        If strPath64 = strWCKey64 Then
                            dtDate = ParseDateTimeExact(strPath64)
                        Else
                            If (DateAndTime.DateDiff(DateInterval.Day, ParseDateTimeExact(strPath64), ParseDateTimeExact(strWCKey64)) < 0) Then
                                dtDate = ParseDateTimeExact(strWCKey64)
                            Else
                                dtDate = ParseDateTimeExact(strPath64)
                            End If
                        End If
                    Else
                        ' All three differ. If strWCKey is earlier than strPath64, it is then
                        ' compared with strWCKey64; otherwise strPath64 is, so the overall
                        ' earliest wins.
                        If (DateAndTime.DateDiff(DateInterval.Day, ParseDateTimeExact(strPath64), ParseDateTimeExact(strWCKey)) < 0) Then
                            If (DateAndTime.DateDiff(DateInterval.Day, ParseDateTimeExact(strWCKey), ParseDateTimeExact(strWCKey64)) < 0) Then
                                dtDate = ParseDateTimeExact(strWCKey64)
                            Else
                                dtDate = ParseDateTimeExact(strWCKey)
                            End If
                        Else
                            dtDate = ParseDateTimeExact(strPath64)
                            If (DateAndTime.DateDiff(DateInterval.Day, ParseDateTimeExact(strPath64), ParseDateTimeExact(strWCKey64)) < 0) Then
                                dtDate = ParseDateTimeExact(strWCKey64)
                            Else
                                dtDate = ParseDateTimeExact(strPath64)
                            End If
                        End If

                    End If
                Else
                    If strPath64 = strWCKey Then
                        dtDate = ParseDateTimeExact(strPath64)
                    Else
                        If (DateAndTime.DateDiff(DateInterval.Day, ParseDateTimeExact(strPath64), ParseDateTimeExact(strWCKey)) < 0) Then
                            dtDate = ParseDateTimeExact(strWCKey)
                        Else
                            dtDate = ParseDateTimeExact(strPath64)
                        End If
                    End If
                End If
            Else
                If strWCKey64 <> "" Then
                    If strPath64 = strWCKey64 Then
                        dtDate = ParseDateTimeExact(strPath64)
                    Else
                        If (DateAndTime.DateDiff(DateInterval.Day, ParseDateTimeExact(strPath64), ParseDateTimeExact(strWCKey64)) < 0) Then
                            dtDate = ParseDateTimeExact(strWCKey64)
                        Else
                            dtDate = ParseDateTimeExact(strPath64)
                        End If
                    End If
                Else
                    dtDate = ParseDateTimeExact(strPath64)
                End If
            End If
        Else
            If strWCKey <> "" Then
                If strWCKey64 <> "" Then

                    If strWCKey = strWCKey64 Then
                        dtDate = ParseDateTimeExact(strWCKey)
                    Else
                        If (DateAndTime.DateDiff(DateInterval.Day, ParseDateTimeExact(strWCKey), ParseDateTimeExact(strWCKey64)) < 0) Then
                            dtDate = ParseDateTimeExact(strWCKey64)
                        Else
                            dtDate = ParseDateTimeExact(strWCKey)
                        End If
                    End If
                Else
                    dtDate = ParseDateTimeExact(strWCKey)
                End If
            Else
                If strWCKey64 <> "" Then
                    dtDate = ParseDateTimeExact(strWCKey64)
                End If
            End If

        End If

        ' With no usable stamp in any source, control falls into the repair prompt.
        If strPath64 <> "" Or strWCKey <> "" Or strWCKey64 <> "" Then GoTo L2

' Also reached from L2 when the earliest stamp lies in the future.
L1:
        strPath = ""
        strPath = "　" & MainCode.pstrMyName & "のレジストリ情報の一部が壊れています。" & vbCrLf
        strPath &= "　セットアッププログラムを起動してレジストリの修復を行ってもよろしいですか？"
        If MsgBoxResult.Yes <> MsgBox(strPath, vbYesNo + MsgBoxStyle.Question, MainCode.pstrMyName) Then
            strPath = ""
            strPath = "　レジストリ情報が壊れた状態のまま起動することはできません。" & vbCrLf
            strPath &= "　" & MainCode.pstrMyName & "を終了します。"
            MsgBox(strPath, MsgBoxStyle.Information, MainCode.pstrMyName)
            Return False
        End If

        '-> 修復プログラムを起動する
        pclsSYS.ShellEx(MainCode.pstrMyPath & "\heinst.exe", "/swcode ""Hidemarnet Explorer with FTPS""", clsSystem.SHEX.shexWSHidden, True, 0)

        ' The repair tool runs hidden and is waited on. After the third launch, the function stops
        ' retrying and reports failure.
        iCnt += 1
        If iCnt < 3 Then GoTo L0

        strPath = ""
        strPath = "　レジストリ情報の修復が正常に行われていない可能性があります。" & vbCrLf
        strPath &= "　一旦アンインストールした後に再インストールを行ってください。" & vbCrLf
        strPath &= "　それでも正常化しない場合はご連絡ください。"
        MsgBox(strPath, MsgBoxStyle.Critical, MainCode.pstrMyName)
        Return False


L2:
        Dim iDay As Integer = 0
        ' Whole days from the chosen stamp to now.
        iDay = CInt(DateAndTime.DateDiff(DateInterval.Day, dtDate, Now()))

        ' A negative count means the stamp is after today, which is treated as damaged data.
        If iDay < 0 Then GoTo L1
        If iDay < 20 Then
            Return True
        End If

        ' Converts days to weeks for SWInfoWin. CInt rounds to even, so 24 days gives 24/7≈3.43,
        ' which becomes 3, and 20 days gives 2.86, which becomes 3.
        iDay = CInt(iDay / 7)
        '-- 20日を超えている場合はメッセージを出す
        pfrmSWInfoWin = Nothing
        pfrmSWInfoWin = New SWInfoWin()
        pfrmSWInfoWin.CloseTime = iDay
        pfrmSWInfoWin.ShowDialog()

        Return True

    End Function

    ''' <summary>
    ''' Checks a 27-character key of the form letters ending in a 0–2 digit, a hyphen, then digits.
    ''' Succeeds only if the decoded number carries both flag bits. The low 20 bits are returned
    ''' through SerialNo, and any exception gives False.
    ''' </summary>
    Private Function CheckSerial(ByVal SerialKey As String, ByRef SerialNo As Long) As Boolean

        Try
            '- SerialKeyのフォーマットをチェックする
            If Not (SerialKey Like ("[A-Z]*[0-2]-[0-9]*[0-9]")) Then
                Return False
            End If

            '- SerialKeyの桁数をチェックする
            If SerialKey.Length <> 27 Then Return False

            '- シリアルキーから暗号・復号化キーを生成する

            '- シリアルキーを復号化キーと暗号に分ける
            Dim arrKey() As String = Split(SerialKey, "-")

            '- 復号化キーをビット列にする
            Dim strBit As String = Convert.ToString(CInt(arrKey(1)), 2).PadLeft(CInt(arrKey(0).Length), CChar("0"))

            '- 暗号クリプトキーの大文字文字に変換する
            Dim strSK As String = arrKey(0)
            Dim i As Integer = 0
            ' The loop stops one short of the last character, so the trailing padding digit is
            ' never changed. For example, arrKey(1)="5" with a 4-character part gives bits "0101",
            ' so only character 2 is lowercased.
            For i = 1 To (strSK.Length - 1)
                '大文字なら小文字に変換する 3bit内は0となっている
                If ("1" = Mid(strBit, i, 1)) Then
                    Mid(strSK, i, 1) = Mid(strSK, i, 1).ToLower()
                End If
            Next
            '- 最後の文字の数だけ末尾に"="を付けてBase64から復号化する
            strSK = Mid(strSK, 1, strSK.Length - 1) & (New String(CChar("="), CInt(Mid(strSK, strSK.Length, 1))))
            ' The last character's digit is the number of "=" signs restored before Base64
            ' decoding. GetEncoding(0) uses the system default code page.
            strSK = System.Text.Encoding.GetEncoding(0).GetString(Convert.FromBase64String(strSK))

            '復号化した文字列の書式をチェックする
            If Not (strSK Like "[A-Za-z][0-9]*[0-9][A-Za-z][0-9]*[0-9]") Then
                Return False
            End If

            '- 先頭1バイトを取得する
            Dim strTM As String = Mid(strSK, 1, 1)

            '-- シリアル番号を取得する
            Dim dblSerNo As Long = 0
            Dim iCNo As Integer = 0
            ' Finds the next occurrence of the first letter, ignoring case. If the second letter
            ' differs, posTemp is 0, Mid gets a negative length and throws, and the catch returns
            ' False.
            Dim posTemp As Integer = InStr(2, strSK, strTM, CompareMethod.Text)
            ' Four digits between the letters means the first group is the small number iCNo and
            ' the second is the serial. Any other length swaps the roles.
            If (posTemp = 6) Then
                iCNo = CInt(Mid(strSK, 2, posTemp - 2))
                dblSerNo = CLng(Mid(strSK, posTemp + 1))
            Else
                dblSerNo = CLng(Mid(strSK, 2, posTemp - 2))
                iCNo = CInt(Mid(strSK, posTemp + 1))
            End If

            '- 上記の先頭１バイトの文字コードを10倍する

            '- 末尾の番号を足し算する
            '- シリアル番号 * ( 先頭１バイトの文字コード * 10 ) + 末尾の番号をシリアル番号にする
            dblSerNo = dblSerNo * (Asc(strTM) * 10) + iCNo

            '- シリアル番号から1バイト切り出してビット列にする

            SerialNo = dblSerNo Mod (1024 * 1024) ' (2 ^ 20)

            ' Bits above the low 20 carry the flags. The combined value is serial × (character
            ' code of the first letter × 10) + iCNo, for example serial × 650 for "A".
            Dim lngCKeycode As Long = dblSerNo >> 20  '-- 20Bit

            ' Not binds looser than <>, so this rejects the key when the XFLG bit is clear.
            If (Not (lngCKeycode And XFLG) <> 0) Then
                Return False
            End If

            If (Not (lngCKeycode And SFLG) <> 0) Then
                Return False
            End If

        Catch ex As Exception
            Return False ' エラー

        End Try
        ' Reached only after the format, length, decode and both flag checks have passed.
        Return True
    End Function

End Module
