' Reads and writes settings in INI files and in the registry under HKEY_CURRENT_USER or
' HKEY_LOCAL_MACHINE. Public INI methods go through three private wrappers that call the kernel32
' profile functions. When that library or entry point is missing, the wrappers parse and rewrite
' the file in managed code and return lists in the same null-separated form. Registry methods
' share the top key and path set through HKEY and SubKey, so both must be set first. GetINIValue
' strips quotes through CutQuote and converts the text to the type the caller's variable holds,
' and SetINIValue can add quotes through PlusWQ.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32

Public Class clsRegistory
    ''''レジストリに対する操作を受け持つクラス'''

    '#########################################################################
    'レジストリは、主に、以下のキーに分類されます。
    '    HKEY_CLASSES_ROOT    ドキュメントの情報
    '    HKEY_CURRENT_USER    コンピュータをつかっているユーザーの個人設定の情報
    '    HKEY_LOCAL_MACHINGE  このマシンに関する情報
    '    HKEY_USERS           ユーザー設定に関する情報

    'トップレベルキー
    Enum REGTOPKEY
        ''' <summary>
        ''' The members count up from &amp;H80000000, the predefined Windows handle values, so
        ''' HKEY_CURRENT_USER is &amp;H80000001 and HKEY_LOCAL_MACHINE is &amp;H80000002. None of
        ''' them is 0, which SetValue and GetValue take to mean that no top key is set. Only
        ''' HKEY_CURRENT_USER and HKEY_LOCAL_MACHINE are acted on anywhere below.
        ''' </summary>
        HKEY_CLASSES_ROOT = &H80000000
        HKEY_CURRENT_USER
        HKEY_LOCAL_MACHINE
        HKEY_USERS
        HKEY_PERFORMANCE_DATA
        HKEY_CURRENT_CONFIG
        HKEY_DYN_DATA
    End Enum

    ' EnvValue.FavSubType, read when FavType is 3 (AUTO): 0 a folder of .url files, 1 and 2 a bookmark file.
    Enum FAVSubType
        HMNET
        IE
        FIREFOX
    End Enum

    'キーの基となるトップレベルキー
    Dim mhkHKey As REGTOPKEY = 0

    'トップレベルキーの下にあるキー名
    Dim mstrSubKey As String = ""

    '
    'Windows API Declare 宣言のラッパー
    '
    'PrivateProfileString
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' The A aliases are the ANSI entry points, so strings cross in the system code page, the same
    ''' Encoding.Default that the managed fallback uses to read and write the file.
    ''' </summary>
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpstring As String, ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileSection Lib "kernel32" Alias "WritePrivateProfileSectionA" (ByVal lpAppName As String, ByVal lpstring As String, ByVal lpFileName As String) As Integer
    Private Declare Function GetPrivateProfileSection Lib "kernel32" Alias "GetPrivateProfileSectionA" (ByVal lpAppName As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    ' The profile calls go through these three. Where kernel32 is missing, they do its work on the
    ' file with the framework: "[section]" and "key=value" lines in the system code page, names
    ' matched ignoring case and outer spaces; a single value read loses one pair of outer quotes.
    Private Function ProfileString(ByVal Section As String, ByVal key As String, ByVal DefValue As String, ByRef Buffer As String, ByVal Size As Integer, ByVal FileName As String) As Integer
        ' Only a missing DLL or entry point falls through to the managed code below; any other
        ' exception from the call reaches the caller.
        Try
            Return GetPrivateProfileString(Section, key, DefValue, Buffer, Size, FileName)
        Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
        End Try
        Dim Found As List(Of String) = ProfileRead(Section, key, FileName, False)
        ' A Nothing section asks for the section names, and a Nothing key asks for the key names
        ' of the section; both come back as a null-separated list.
        If Section Is Nothing Or key Is Nothing Then Return ProfileReturn(Found, Buffer, Size)
        ' A missing key gives the default with its trailing spaces removed.
        Dim Value As String = If(Found.Count = 0, RTrim(DefValue), Found(0))
        ' Example: "abc" in double quotes becomes abc, while 'abc" keeps both marks because its
        ' two ends differ.
        If Value.Length > 1 AndAlso (Value(0) = Chr(34) Or Value(0) = "'"c) AndAlso Value(Value.Length - 1) = Value(0) Then Value = Value.Substring(1, Value.Length - 2)
        ' Keeps at most Size - 1 characters plus a closing null, so with Size 1024 a longer value
        ' is cut to 1023 characters and 1023 is returned.
        Buffer = Left(Value, Size - 1) & vbNullChar
        Return Len(Buffer) - 1
    End Function

    Private Function ProfileSection(ByVal Section As String, ByRef Buffer As String, ByVal Size As Integer, ByVal FileName As String) As Integer
        Try
            Return GetPrivateProfileSection(Section, Buffer, Size, FileName)
        Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
        End Try
        ' Section entries come back as "key=value" with the spaces around name and value trimmed;
        ' a line without "=" comes back as its bare name.
        Return ProfileReturn(ProfileRead(Section, Nothing, FileName, True), Buffer, Size)
    End Function

    Private Function WriteProfile(ByVal Section As String, ByVal key As String, ByVal Value As String, ByVal FileName As String) As Integer
        Try
            Return WritePrivateProfileString(Section, key, Value, FileName)
        Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
        End Try
        Dim Lines As New List(Of String)
        If IO.File.Exists(FileName) Then Lines.AddRange(IO.File.ReadAllLines(FileName, System.Text.Encoding.Default))
        ' First is the index of the section header and Last the index of the next header, or the
        ' line count. At is the first line in the section whose name matches key. A value of -1
        ' means not found.
        Dim First As Integer = -1, Last As Integer = Lines.Count, At As Integer = -1
        For i As Integer = 0 To Lines.Count - 1
            Dim T As String = Lines(i).Trim()
            If T.StartsWith("[") Then
                ' A second header ends the scan, so when a section name appears twice only its
                ' first occurrence is changed.
                If First >= 0 Then Last = i : Exit For
                If SameName(T.Substring(1).Split("]"c)(0), Section) Then First = i
            ElseIf First >= 0 And At < 0 AndAlso key IsNot Nothing AndAlso SameName(T.Split("="c)(0), key) Then
                At = i
            End If
        Next
        If key Is Nothing Then
            ' No key: the whole section goes.
            If First >= 0 Then Lines.RemoveRange(First, Last - First)
        ElseIf At >= 0 Then
            ' A Nothing value removes the line; otherwise the whole old line is replaced by
            ' key=Value with no spaces.
            If Value Is Nothing Then Lines.RemoveAt(At) Else Lines(At) = key & "=" & Value
        ElseIf Value IsNot Nothing Then
            ' A missing section is appended as a new header at the end of the file, and the key
            ' then follows it.
            If First < 0 Then Lines.Add("[" & Section & "]") : First = Lines.Count - 1 : Last = Lines.Count
            ' A new key goes after the last entry of its section.
            Do While Last > First + 1 AndAlso Lines(Last - 1).Trim() = "" : Last -= 1 : Loop
            ' Example: with the lines [A], x=1, an empty line and [B], plus key y, Last starts at
            ' 3. It steps back over the empty line to 2, and y=2 is inserted there, keeping the
            ' empty line before [B].
            Lines.Insert(Last, key & "=" & Value)
        End If
        Try
            ' Every branch ends here, writing the whole list back with CRLF line ends and a final
            ' CRLF, so a missing file is created even when nothing was added.
            IO.File.WriteAllBytes(FileName, System.Text.Encoding.Default.GetBytes(String.Join(vbCrLf, Lines) & vbCrLf))
        Catch ex As Exception
            ' A failed write returns 0, the value kernel32 gives on failure, which SetINIValue
            ' reads as False.
            Return 0
        End Try
        Return 1
    End Function

    Private Function SameName(ByVal A As String, ByVal B As String) As Boolean
        ' Both names are trimmed and compared ordinally without case, so " Main " matches "MAIN".
        Return String.Equals(A.Trim(), B.Trim(), StringComparison.OrdinalIgnoreCase)
    End Function

    ' Section Nothing: the section names. key Nothing: the key names of Section, or its
    ' "key=value" lines when WithValues. Otherwise the value of key in Section, when it is there.
    Private Function ProfileRead(ByVal Section As String, ByVal key As String, ByVal FileName As String, ByVal WithValues As Boolean) As List(Of String)
        Dim Found As New List(Of String)
        Dim Current As String = Nothing
        ' A missing file gives an empty list, which callers see as no sections, no keys or the
        ' default value.
        If Not IO.File.Exists(FileName) Then Return Found
        For Each Line As String In IO.File.ReadAllLines(FileName, System.Text.Encoding.Default)
            Dim T As String = Line.Trim()
            If T.StartsWith("[") Then
                ' The section name is the text up to the first "]", trimmed, so "[ Main ] x" gives
                ' Main.
                Current = T.Substring(1).Split("]"c)(0).Trim()
                If Section Is Nothing Then Found.Add(Current)
            ElseIf T <> "" And Section IsNot Nothing And Current IsNot Nothing AndAlso SameName(Current, Section) Then
                Dim Name As String = T.Split("="c)(0).Trim()
                ' Name and value split at the first "=", so "a = b=c" gives name a and value b=c.
                Dim Value As String = If(T.Contains("="), T.Substring(T.IndexOf("=") + 1).Trim(), "")
                If key Is Nothing Then
                    Found.Add(If(WithValues And T.Contains("="), Name & "=" & Value, Name))
                ElseIf SameName(Name, key) Then
                    ' The first match ends the read, so a duplicated key yields its first value.
                    Found.Add(Value)
                    Exit For
                End If
            End If
        Next
        Return Found
    End Function

    ' A list returned as kernel32 does: each item ends in a null, and one more null ends the list.
    Private Function ProfileReturn(ByVal Found As List(Of String), ByRef Buffer As String, ByVal Size As Integer) As Integer
        ' Example: items A and BC give A, null, BC, null. A further null is added below, and the
        ' result 6 counts everything but that last null.
        Buffer = String.Join(vbNullChar, Found) & vbNullChar
        If Found.Count = 0 Then Buffer = vbNullChar & vbNullChar : Return 0
        ' A list that is too long is cut to Size - 2 characters before the final null, so the
        ' buffer never exceeds Size - 1 characters. With Size 5 the list above becomes A, null, B,
        ' null, and 3 is returned.
        If Len(Buffer) > Size - 1 Then Buffer = Left(Buffer, Size - 2)
        Buffer = Buffer & vbNullChar
        Return Len(Buffer) - 1
    End Function
    '
    '概要     指定されたINIファイル内のセクション名称をすべて格納した配列を返す
    '引数     FileName   INIファイル
    '         Sections   取得したセクション名称を格納するバッファ
    '戻り値   取得したセクション数(Sectionsの要素数 )
    '
    Public Function GetINISections(ByVal FileName As String, ByRef Sections() As String) As Integer
        '戻り値の長さ
        Dim RetLen As Integer = 0
        'バッファ
        Dim Buffer As String = ""
        '戻りバッファサイズ
        Dim BuffSize As Integer = CInt(My.Computer.FileSystem.GetFileInfo(FileName).Length)
        '戻り文字列
        Dim RetString As String() = Nothing
        '戻りバッファを作成
        Buffer = Space(BuffSize)

        'APIを実行
        RetLen = ProfileString(Nothing, Nothing, "", Buffer, Len(Buffer), FileName)
        '取得文字列なし
        If RetLen = 0 Then
            'Sectionsを解放
            Sections = Nothing
            '0を返す
            Return 0
        End If

        'バッファの空文字を取り除く
        Buffer = Left(Buffer, RetLen)

        'セクション別に分離
        RetString = Split(Buffer, vbNullChar)
        'Sectionsに展開
        Sections = RetString
        '取得したセクション数を返す
        Return RetString.Length
    End Function

    '概要：指定されたキー名で、直下にあるキー名を取得する
    '戻り値：キー名（直下にサブキーがない場合は長さゼロの配列)
    '
    Public Function GetKeyNames() As String()
        Dim strKeyNames() As String
        Dim regfolder As RegistryKey

        Dim strName As String = ""
        Dim i As Integer = 0
        Dim empty2 As String() = New String() {}

        ' Always reads under HKEY_CURRENT_USER, whatever HKEY holds.
        regfolder = Registry.CurrentUser.OpenSubKey(mstrSubKey, True)

        If regfolder Is Nothing Then
            ' A missing key gives a zero-length array.
            Return empty2
        Else
            i = regfolder.SubKeyCount
        End If

        ' ReDim takes an upper bound, so the array gets SubKeyCount + 1 slots and the last one
        ' stays Nothing; two subkeys give three elements.
        ReDim strKeyNames(i)
        i = 0
        For Each strName In regfolder.GetSubKeyNames
            strKeyNames(i) = strName
            i = (i + 1)
        Next
        regfolder.Close()

        Return strKeyNames
    End Function

    '概要：指定されたキーにある値の名前を取得する
    '戻り値：キーにある値名（キーが無い場合はNothing)
    '
    Public Function GetValueNames() As String()
        Dim strKeyNames() As String
        Dim regfolder As RegistryKey

        Dim strName As String = ""
        Dim i As Integer = 0

        regfolder = Registry.CurrentUser.OpenSubKey(mstrSubKey, True)

        If regfolder Is Nothing Then
            ' Unlike GetKeyNames, a missing key gives Nothing here, not an empty array.
            Return Nothing
        Else
            i = regfolder.ValueCount
        End If

        ' As in GetKeyNames, the upper bound leaves one more slot than there are values, and that
        ' slot stays Nothing.
        ReDim strKeyNames(i)
        i = 0
        For Each strName In regfolder.GetValueNames
            strKeyNames(i) = strName
            i = (i + 1)
        Next
        regfolder.Close()

        Return strKeyNames
    End Function

    '概要：指定されたキーにある値の名前を取得する
    '戻り値：値の数（キーが無い場合は0)  KeyNames：値の名前
    '
    Public Function Getkeys(ByRef KeyNames() As String) As Integer
        Dim regfolder As RegistryKey

        ' Opened read-only under HKEY_CURRENT_USER. The array is the one GetValueNames returns, so
        ' its length is the exact value count.
        regfolder = Registry.CurrentUser.OpenSubKey(mstrSubKey)
        If regfolder Is Nothing Then
            KeyNames = New String() {}
        Else
            KeyNames = regfolder.GetValueNames
        End If

        ' Gives 0 when the key is missing.
        Return KeyNames.Length
    End Function

    '概要     同一セクション内のすべての項目を取得する
    '引数     Section    セクション名
    '         Buffer     項目を格納する文字列
    '         FileName   INIファイル名
    '戻り値   成功:True 、失敗:False  項目はbufferへ代入される
    Function GetINIEnumSection(ByVal Section As String, ByRef Buffer As String, ByVal FileName As String) As Boolean
        '戻り値の長さ
        Dim RetLen As Integer = 0
        'バッファ
        Dim SectBuffer As String = ""
        '戻りバッファを作成
        SectBuffer = Space(CInt(My.Computer.FileSystem.GetFileInfo(FileName).Length))

        'APIを実行
        RetLen = ProfileSection(Section, SectBuffer, Len(SectBuffer), FileName)
        '取得文字列なし
        If RetLen = 0 Then

            ' A missing section, or one with no entries, gives 0 and leaves Buffer unchanged.
            Return False
        End If

        ' Example: entries a=1 and b=2 come back with RetLen 8, so the kept text is a=1, null,
        ' b=2, null, which the caller splits on the null.
        SectBuffer = Left(SectBuffer, RetLen)
        '戻り値を設定
        Buffer = SectBuffer

        Return True
    End Function

    '概要     INIファイルに値を書き込む
    '引数     Section    セクション名
    '         key        項目名（Nothingの場合セクションを消去する）
    '         Value      設定する値（Nothingの場合項目を消去する）
    '         FileName   INIファイル名
    '         WQFlg      値を""で括る場合 TRUE
    '戻り値   成功:True 、失敗:False

    Function SetINIValue(ByVal Section As String, ByVal key As String, ByVal Value As Object, ByVal FileName As String, ByVal WQFlg As Boolean) As Boolean
        ' Holds the result of WriteProfile, which is nonzero on success.
        Dim RetBuffer As Integer = 0
        'APIを実行
        If WQFlg = True Then
            ' The = test treats an empty string like Nothing, so an empty key also removes the
            ' whole section.
            If key = Nothing Then         'MOD  09/10/21     (省略互換)
                RetBuffer = WriteProfile(Section, Nothing, Nothing, FileName)
            ElseIf Value = Nothing Then
                ' Value = Nothing compares values, so an empty string also removes the key instead
                ' of writing key=.
                RetBuffer = WriteProfile(Section, key, Nothing, FileName)
            Else
                ' PlusWQ adds only the quotes that are missing, so a value already in double
                ' quotes is written as it is.
                RetBuffer = WriteProfile(Section, key, PlusWQ(CStr(Value)), FileName)
            End If
        Else
            If key = Nothing Then
                RetBuffer = WriteProfile(Section, Nothing, Nothing, FileName)
            ElseIf Value = Nothing Then
                RetBuffer = WriteProfile(Section, key, Nothing, FileName)
            Else
                ' CStr gives the text that is written, so 5 is written as 5 and True as True.
                RetBuffer = WriteProfile(Section, key, CStr(Value), FileName)
            End If
        End If

        '正常系
        If (RetBuffer <> Nothing) Then
            Return True
        End If

        ' RetBuffer <> Nothing tests against 0, so a 0 from kernel32 or from a failed file write
        ' ends here as False.
        Return False
    End Function

    '------------------------------------------------------------------------------
    '
    '概要     INIファイルから値を取得する
    '引数     Section    セクション名
    '         key        項目名
    '         DefValue   値が存在しない場合の初期値
    '         buffer     値を格納する変数
    '         FileName   INIファイル名
    '戻り値   値はbufferへ代入される
    '
    Function GetINIValue(ByVal Section As String, ByVal key As String, ByVal DefValue As Object, ByRef buffer As Object, ByVal FileName As String) As Boolean
        Dim SectBuffer As String = ""
        Dim FindBuffer As String = ""
        Dim RetLen As Integer = 0
        '
        GetINIValue = False
        ' The buffer holds 1024 characters, so a longer value is cut to 1023.
        SectBuffer = Space(1024)
        ' The default is passed as text; a Nothing default becomes "".
        FindBuffer = CStr(DefValue)
        '
        RetLen = ProfileString(Section, key, FindBuffer, SectBuffer, Len(SectBuffer), FileName)
        'エラー

        If RetLen = 0 Then
            ' The conversion follows the type the caller's variable already holds, so set it to an
            ' Integer or Boolean before the call to get that type back. An unset variable gets a
            ' string. Empty text gives 0 or False; other text that CInt or CBool cannot parse
            ' throws, and nothing here catches it.
            Select Case VarType(buffer)
                ' Also reached when the key exists with an empty value, since that too gives a
                ' length of 0; the default is then used and False returned.
                Case VariantType.Short, VariantType.Integer
                    ' Example: a default of 7, quoted or not, with an Integer buffer gives 7, and
                    ' a default of "" gives 0.
                    buffer = If(CutQuote(FindBuffer) = "", 0, CInt(CutQuote(FindBuffer)))
                Case VariantType.String
                    buffer = CutQuote(FindBuffer)
                Case VariantType.Boolean
                    ' AndAlso keeps CBool from seeing empty text, so "" gives False.
                    buffer = CutQuote(FindBuffer) <> "" AndAlso CBool(CutQuote(FindBuffer))
                Case Else

                    buffer = CutQuote(FindBuffer)
            End Select
            'エラー
            Return False
        Else
            ' Cuts the text to the returned length, then at the first null if one remains within
            ' it.
            SectBuffer = Left(SectBuffer, RetLen)
            RetLen = InStr(SectBuffer, vbNullChar)

            If RetLen Then
                SectBuffer = Left(SectBuffer, RetLen - 1)
            End If
            '
            '値を設定
            '
            Select Case VarType(buffer)
                Case VariantType.Short, VariantType.Integer
                    ' Text that is not a number makes CInt throw, and nothing here catches it.
                    buffer = CInt(CutQuote(SectBuffer))
                Case VariantType.String
                    buffer = CutQuote(SectBuffer)
                Case VariantType.Boolean
                    ' CBool likewise throws on text it cannot read as a Boolean.
                    buffer = CBool(CutQuote(SectBuffer))
                Case Else

                    buffer = CutQuote(SectBuffer)
            End Select
            'TRUE
            Return True
        End If
    End Function

    '%CutQuote   UnQuoteした文字列を返す
    '
    '概要     文字列から引用符(" と ')を削除する
    '引数     BaseString 引用符で括られた文字列
    '戻り値   引用符が削除された文字列
    Private Function CutQuote(ByVal BaseString As String) As String
        On Error Resume Next
        Dim Work As String = ""
        Dim tempindex As Integer = 0
        Work = BaseString
        ' Empty input comes back at once.
        If Work = "" Then
            Return Work
        End If

        ' Each pass removes the first double quote wherever it stands, and the three branches
        ' differ only in how they cut. So every double quote goes, not just the outer pair: "a"b"
        ' becomes ab.
        Do While InStr(1, Work, Chr(34), CompareMethod.Text)

            tempindex = InStr(1, Work, Chr(34), CompareMethod.Text)

            If tempindex = 1 Then
                Work = Mid(Work, 2)

                GoTo Continue_0
            End If

            If tempindex = Len(Work) Then
                Work = Left(Work, Len(Work) - 1)

                GoTo Continue_0
            End If
            Work = Left(Work, tempindex - 1) & Mid(Work, tempindex + 1)
Continue_0:
        Loop

        ' Every single quote then goes the same way, so a value such as it's reads back as its.
        Do While InStr(1, Work, "'", CompareMethod.Text)
            tempindex = InStr(1, Work, "'", CompareMethod.Text)

            If tempindex = 1 Then
                Work = Mid(Work, 2)

                GoTo Continue_1
            End If

            If tempindex = Len(Work) Then
                Work = Left(Work, Len(Work) - 1)

                GoTo Continue_1
            End If
            Work = Left(Work, tempindex - 1) & Mid(Work, tempindex + 1)
Continue_1:
        Loop
        CutQuote = Work
    End Function

    '%　PlusWQ  WQを付加した文字列を返す
    '
    '概要     文字列をダブルクォーテーションで括る
    '引数     BaseString 対象の文字列
    '戻り値   ダブルクォーテーションで括られた文字列
    Private Function PlusWQ(ByVal BaseString As String) As String
        On Error Resume Next
        Dim Work As String = ""

        Work = BaseString

        ' Empty text becomes a pair of double quotes.
        If Len(Work) = 0 Then
            PlusWQ = Chr(34) & Chr(34)
            Exit Function
        End If

        ' Each end gets a quote only if it lacks one: abc becomes "abc", and "abc becomes "abc" as
        ' well.
        If Left(Work, 1) <> Chr(34) Then
            Work = Chr(34) & Work
        End If

        If Right(Work, 1) <> Chr(34) Then
            Work = Work & Chr(34)
        End If
        PlusWQ = Work
    End Function

    '%DeleteKey False 失敗 / True 成功
    '
    '概要     サブキーにある指定された名前の値を消去する
    '戻り値  True=成功 False=失敗
    '引数    KeyName   削除する値の名前
    '

    Public Function DeleteKey(ByVal KeyName As String) As Boolean
        ' With Resume Next a failing call is skipped rather than raised, so the GetValue check
        ' below decides the result.
        On Error Resume Next
        Dim strKeyCur As String = ""

        Dim strBuff As String = ""
        Dim rk As RegistryKey = Nothing
        Dim vBuff As Object = Nothing
        'サブキーを指定する
        '指定しないと基と異なるキー郡を削除する可能性（またはエラーを起こす可能性）が有る。
        If mstrSubKey = "" Then
            Return False
        End If

        strBuff = KeyName
        ' One leading and one trailing backslash are stripped, so \Name\ becomes Name.
        If "\" = Left(strBuff, 1) Then
            strBuff = Mid(strBuff, 2)
        End If

        If "\" = Right(strBuff, 1) Then
            strBuff = Left(strBuff, Len(strBuff) - 1)
        End If

        strKeyCur = strBuff
        strBuff = ""
        ' Only HKEY_CURRENT_USER and HKEY_LOCAL_MACHINE are opened, for writing; for other HKEY
        ' values rk stays Nothing.
        Select Case mhkHKey
            Case REGTOPKEY.HKEY_CURRENT_USER
                rk = Registry.CurrentUser.OpenSubKey(mstrSubKey, True)
                If rk Is Nothing Then DeleteKey = False : Exit Function
            Case REGTOPKEY.HKEY_LOCAL_MACHINE
                rk = Registry.LocalMachine.OpenSubKey(mstrSubKey, True)
                If rk Is Nothing Then DeleteKey = False : Exit Function

        End Select
        If rk IsNot Nothing Then
            Dim strBase As String()
            strBase = rk.GetValueNames()
            If strBase IsNot Nothing Then
                Dim cnt As Integer
                For cnt = 0 To (strBase.Length - 1)
                    ' Names are matched without case through LCase, and the caller's spelling is
                    ' passed to DeleteValue.
                    If (LCase(strKeyCur) = LCase(strBase(cnt))) Then
                        rk.DeleteValue(strKeyCur)
                        rk.Close()
                        rk = Nothing
                        ' GetValue reopens the key through HKEY and SubKey and returns True only
                        ' if the value can still be read, so True there means the delete did not
                        ' take.
                        If GetValue(strKeyCur, "", vBuff) = True Then
                            DeleteKey = False
                            Exit Function
                        Else
                            Exit For
                        End If
                    End If
                Next cnt
            End If
        End If
        ' Also reached when no value matched or HKEY was another top key, and both count as
        ' success.
        If rk IsNot Nothing Then rk.Close()
        '正常終了 
        DeleteKey = True
        Exit Function
    End Function

    '%SetValue True成功 False失敗
    '
    '概要     指定されたキーのサブキーに値を設定する
    '戻り値   成功:True  失敗:False
    '引数     KeyName   値の名前
    '         NewValue  設定する値
    Public Function SetValue(ByVal KeyName As String, ByVal NewValue As Object) As Boolean
        ' Any error from here on, such as denied access when creating a key under
        ' HKEY_LOCAL_MACHINE, jumps to ErrHandler and returns False.
        On Error GoTo ErrHandler
        Dim strKeyString As String = ""

        'レジストリキーが設定されていない

        If (Me.HKEY = 0) Then
            SetValue = False
            Exit Function
        End If

        '指定されたサブキーがない
        If ("" = mstrSubKey) Then
            SetValue = False
            Exit Function
        End If

        ' strKeyString only checks that HKEY is one of the two handled top keys; the key itself is
        ' opened below.
        Select Case Me.HKEY
            Case REGTOPKEY.HKEY_CURRENT_USER
                strKeyString = "HKEY_CURRENT_USER\" & mstrSubKey
            Case REGTOPKEY.HKEY_LOCAL_MACHINE
                strKeyString = "HKEY_LOCAL_MACHINE\" & mstrSubKey
        End Select
        ' Other top keys are not written.
        If strKeyString = "" Then Return False
        ' CreateSubKey creates the key path if it is missing; SetValue picks the value kind from
        ' the type of NewValue. The key is closed at once, so that another process reads the new
        ' value (Mono's Registry.SetValue leaves its keys open and cached).
        Using rkSet As RegistryKey = If(Me.HKEY = REGTOPKEY.HKEY_LOCAL_MACHINE, Registry.LocalMachine, Registry.CurrentUser).CreateSubKey(mstrSubKey)
            ' Example: an Integer 5 is stored as a DWORD and a String as a string value; an empty
            ' KeyName sets the key's default value.
            rkSet.SetValue(KeyName, NewValue)
        End Using

        '正常終了
        SetValue = True
        Exit Function

ErrHandler:
        Return False
    End Function

    '%GetValue True成功 False失敗
    '
    '概要     指定されたキーのサブキーにある値を取得する
    '戻り値   Valueの値は取得値となる  成功:True  失敗:False
    '引数     KeyName   値の名前
    '         DefValue  デフォルト値
    '         Value     値を格納する変数
    '
    Public Function GetValue(Optional ByVal KeyName As String = "", Optional ByVal DefValue As Object = "", Optional ByRef Value As Object = Nothing) As Boolean
        On Error Resume Next
        Dim strKeyString As String = ""
        ' Value gets the default first, so every False return leaves DefValue in it.
        Value = DefValue

        'レジストリキーが設定されていない

        If (Me.HKEY = 0) Then
            GetValue = False
            Exit Function
        End If

        '指定されたサブキーがない
        If ("" = mstrSubKey) Then
            GetValue = False
            Exit Function
        End If
        '
        Select Case Me.HKEY
            Case REGTOPKEY.HKEY_CURRENT_USER
                strKeyString = "HKEY_CURRENT_USER\" & mstrSubKey
            Case REGTOPKEY.HKEY_LOCAL_MACHINE
                strKeyString = "HKEY_LOCAL_MACHINE\" & mstrSubKey
        End Select
        ' Other top keys are not read.
        If strKeyString = "" Then Return False

        ' A missing key or value leaves tobject Nothing. The key is opened and closed here, so
        ' that a value another process wrote since is read (Mono's Registry.GetValue keeps its
        ' keys open and cached).
        Dim tobject As Object = Nothing
        Using rkGet As RegistryKey = If(Me.HKEY = REGTOPKEY.HKEY_LOCAL_MACHINE, Registry.LocalMachine, Registry.CurrentUser).OpenSubKey(mstrSubKey)
            ' An empty KeyName reads the default value; a DWORD comes back as an Integer and a
            ' string value as a String.
            If rkGet IsNot Nothing Then tobject = rkGet.GetValue(KeyName, Nothing)
        End Using

        If tobject Is Nothing Then    'MODIFY 09/10/19     (例外対応）
            Return False
        Else
            Value = tobject
            Return True
        End If
    End Function

    'APIアクセスなしでサブキーを削除する
    Public Function DeleteSubKey(ByVal KeyName As String) As Boolean
        Dim strKeyPath As String = ""
        Dim strBuff As String = ""
        'レジストリキーが設定されていない

        If ("" = mstrSubKey) Then
            DeleteSubKey = False
            Exit Function
        End If

        strBuff = KeyName
        If Left(strBuff, 1) = "\" Then
            strBuff = Mid(strBuff, 2)
        End If

        If Right(strBuff, 1) = "\" Then
            strBuff = Left(strBuff, Len(strBuff) - 1)
        End If

        ' Example: SubKey Software\App and KeyName \Cache\ give the path Software\App\Cache.
        strKeyPath = mstrSubKey & "\" & strBuff

        ' For any HKEY other than these two, nothing is deleted and the method still returns True.
        Select Case mhkHKey
            Case REGTOPKEY.HKEY_CURRENT_USER
                Dim rk As RegistryKey
                ' This first open only checks that the key exists; a missing key gives False.
                rk = Registry.CurrentUser.OpenSubKey(strKeyPath, False)               'デフォルトのユーザ
                If rk Is Nothing Then
                    DeleteSubKey = False
                    Exit Function
                End If

                rk.Close()
                ' DeleteSubKeyTree removes the key with all its subkeys and values. Errors from
                ' it, such as denied access, are not caught here and reach the caller.
                Registry.CurrentUser.DeleteSubKeyTree(strKeyPath)
                rk = Nothing
                ' Reopening confirms the key is gone; finding it still there gives False.
                rk = Registry.CurrentUser.OpenSubKey(strKeyPath, False)
                If rk IsNot Nothing Then
                    rk.Close()
                    DeleteSubKey = False
                    Exit Function
                End If

            Case REGTOPKEY.HKEY_LOCAL_MACHINE
                Dim rk2 As RegistryKey
                rk2 = Registry.LocalMachine.OpenSubKey(strKeyPath, False)
                If rk2 Is Nothing Then
                    DeleteSubKey = False
                    Exit Function
                End If

                rk2.Close()
                Registry.LocalMachine.DeleteSubKeyTree(strKeyPath)
                rk2 = Nothing
                rk2 = Registry.LocalMachine.OpenSubKey(strKeyPath, False)
                If rk2 IsNot Nothing Then
                    rk2.Close()
                    DeleteSubKey = False
                    Exit Function
                End If
        End Select

        '正常終了
        DeleteSubKey = True
    End Function

    'カプセル化プロパティ
    Public Property HKEY() As REGTOPKEY
        Get
            Return mhkHKey
        End Get

        Set(ByVal Value As REGTOPKEY)
            ' Any REGTOPKEY value is accepted, including 0; the methods check it when they use it.
            mhkHKey = Value
        End Set
    End Property

    'カプセル化プロパティ
    Public Property SubKey() As String
        Get
            Return mstrSubKey
        End Get

        Set(ByVal Value As String)
            Dim strBuff As String = ""
            strBuff = Value
            ' Empty text is ignored, and so is Nothing, which VB compares equal to "". The old
            ' SubKey then stays, so SubKey cannot be cleared through this setter.
            If "" = strBuff Then
                Exit Property
            End If

            '先頭に\があれば除去
            If "\" = Left(strBuff, 1) Then
                ' One leading and one trailing backslash are removed: \Software\App\ becomes
                ' Software\App.
                strBuff = Mid(strBuff, 2)
            End If

            '末尾に\があれば除去
            If "\" = Right(strBuff, 1) Then
                strBuff = Left(strBuff, Len(strBuff) - 1)
            End If
            ' The registry calls take this as a path relative to the top key, and DeleteSubKey
            ' joins it to KeyName with a backslash.
            mstrSubKey = strBuff
        End Set
    End Property

End Class
