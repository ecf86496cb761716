' Wraps two storage back ends: registry values and subkeys under a root chosen through HKEY and a
' path held in SubKey, and INI files read and written through the kernel32 profile-string API.
' HKEY and SubKey are shared state that the registry methods read, so set them first. SetValue and
' GetValue return False while either one is unset. DeleteKey and DeleteSubKey return False when
' SubKey is empty and return True without acting for any root other than the two they handle.
' GetKeyNames and GetValueNames ignore HKEY and always look under HKEY_CURRENT_USER. The INI
' methods take the file name on each call and keep no state. SetINIValue can wrap values in double
' quotes through PlusWQ, and GetINIValue strips quote characters through CutQuote before
' converting the text.
Imports Microsoft.Win32

Public Class clsRegistory
    '################################################################################
    ' 
    '    <<< クラス内定義ブロック >>>
    ' 
    '################################################################################
    'レジストリーメンバー
    Enum REGTOPKEY
        ''' <summary>
        ''' Only HKEY_CURRENT_USER and HKEY_LOCAL_MACHINE are handled by the registry methods; any
        ''' other member makes them skip the registry work.
        ''' </summary>
        HKEY_CLASSES_ROOT = &H80000000
        HKEY_CURRENT_USER = &H80000001
        HKEY_LOCAL_MACHINE = &H80000002
        HKEY_USERS = &H80000003
        HKEY_PERFORMANCE_DATA = &H80000004
        HKEY_CURRENT_CONFIG = &H80000005
        HKEY_DYN_DATA = &H80000006
    End Enum
    ''' <summary>
    ''' Root selected through the HKEY property; 0, which matches no member, means unset and makes
    ''' SetValue and GetValue return False.
    ''' </summary>
    Dim mhkHKey As REGTOPKEY = 0
    ''' <summary>
    ''' Path below the root, kept without a leading or trailing backslash by the SubKey setter;
    ''' while it is empty, the registry methods other than GetKeyNames and GetValueNames return
    ''' False.
    ''' </summary>
    Dim mstrSubKey As String = ""
    ''' <summary>
    ''' ANSI profile API used by SetINIValue; a null key name deletes the whole section and a null
    ''' string deletes the single key.
    ''' </summary>
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, _
                                                                       ByVal lpKeyName As String, _
                                                                       ByVal lpstring As String, _
                                                                       ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileSection Lib "kernel32" Alias "WritePrivateProfileSectionA" (ByVal lpAppName As String, _
                                                                        ByVal lpstring As String, _
                                                                        ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Fills the buffer with the section's key=value entries, each ended by a null character, and
    ''' returns the number of characters copied.
    ''' </summary>
    Private Declare Function GetPrivateProfileSection Lib "kernel32" Alias "GetPrivateProfileSectionA" (ByVal lpAppName As String, _
                                                                      ByVal lpReturnedString As String, _
                                                                      ByVal nSize As Integer, _
                                                                      ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Copies the key's value, or lpDefault when the key is absent, and returns the number of
    ''' characters copied without the terminating null.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" ( _
                                                                                                      ByVal lpApplicationName As String, _
                                                                                                      ByVal lpKeyName As String, _
                                                                                                      ByVal lpDefault As String, _
                                                                                                      ByVal lpReturnedString As String, _
                                                                                                      ByVal nSize As Integer, _
                                                                                                      ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Lists the names of the direct subkeys of HKEY_CURRENT_USER plus SubKey, whatever HKEY holds;
    ''' an absent key yields an empty array.
    ''' </summary>
    Public Function GetKeyNames() As String()
        Dim returnvalue() As String
        Dim strBuf As String = ""
        Dim lngCntr As Integer = 0
        Dim rkey As Microsoft.Win32.RegistryKey


        rkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(mstrSubKey, True)
        If rkey Is Nothing Then Return New String() {}


        lngCntr = rkey.SubKeyCount

        ' The array is sized from SubKeyCount before it is filled; with zero subkeys ReDim to -1
        ' yields an empty array.
        ReDim returnvalue(lngCntr - 1)
        lngCntr = 0

        For Each strBuf In rkey.GetSubKeyNames

            returnvalue(lngCntr) = strBuf
            lngCntr = lngCntr + 1
        Next
        rkey.Close()
        Return returnvalue
    End Function
    ''' <summary>
    ''' Same pattern as GetKeyNames, but for the value names of that key; a default value that has
    ''' been set appears as an empty name.
    ''' </summary>
    Public Function GetValueNames() As String()
        Dim returnvalue() As String
        Dim strBuf As String = ""
        Dim lngCntr As Integer = 0
        Dim rkey As Microsoft.Win32.RegistryKey


        rkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(mstrSubKey, True)
        If rkey Is Nothing Then Return New String() {}


        lngCntr = rkey.ValueCount

        ReDim returnvalue(lngCntr - 1)
        lngCntr = 0

        For Each strBuf In rkey.GetValueNames

            returnvalue(lngCntr) = strBuf
            lngCntr = lngCntr + 1
        Next
        rkey.Close()
        Return returnvalue
        '
    End Function
    '##########################################################################
    Public Function GetINIEnumSection _
                   (ByVal Section As String, _
                    ByRef Buffer As String, _
                    ByVal FileName As String) _
                    As Boolean

        Dim ret As Integer
        Dim BufferSize As Integer
        '
        Dim buf As String
        '
        ret = 0
        ' The buffer is as long as the file, which no single section's text can exceed;
        ' FileInfo.Length raises FileNotFoundException for a missing file, so that case throws
        ' instead of returning False.
        BufferSize = My.Computer.FileSystem.GetFileInfo(FileName).Length
        buf = Space(BufferSize)
        ret = GetPrivateProfileSection(Section, buf, Len(buf), FileName)
        ' 0 means the section is absent or has no entries; the two cases are not told apart.
        If ret = 0 Then
            Return False
        End If
        ' Keeps the entries separated by null characters, so a section holding a=1 and b=2 comes
        ' back as a=1 and b=2 joined by vbNullChar.
        buf = Microsoft.VisualBasic.Left(buf, ret)
        Buffer = buf
        Return True
        '
    End Function
    '##########################################################################
    Public Function SetINIValue _
                    (ByVal Section As String, _
                     ByVal key As String, _
                     ByVal Value As Object, _
                     ByVal FileName As String, _
                     ByVal WQFlg As Boolean) _
                    As Boolean
        ' WQFlg only decides whether PlusWQ wraps the value in double quotes; the two deletion
        ' cases behave the same in both branches.
        Dim ret As Integer = 0
        Dim buf1 As String
        Dim buf2 As String
        '
        If WQFlg = True Then
            ' VB string comparison treats Nothing and an empty string as equal, so an empty key
            ' name also deletes the entire section.
            If key = vbNullString Then              'キー名がNULLならセクション丸ごと削除
                buf1 = vbNullString
                buf2 = vbNullString
                ret = WritePrivateProfileString(Section, buf1, buf2, FileName)
            ElseIf Value Is Nothing Then            '値数がNULLならキー項目及び値を削除
                buf2 = vbNullString
                ret = WritePrivateProfileString(Section, key, _
                                                         buf2, FileName)
            Else
                ' A value of abc is written with double quotes around it, while a value that
                ' already starts and ends with a double quote is written unchanged.
                buf2 = PlusWQ(Value)
                ret = WritePrivateProfileString(Section, key, _
                                                         buf2, FileName)
            End If
        Else
            If key = vbNullString Then              'キー名がNULLならセクション丸ごと削除
                buf2 = vbNullString
                buf1 = vbNullString
                ret = WritePrivateProfileString(Section, buf2, buf1, FileName)
            ElseIf Value Is Nothing Then            '値数がNULLならキー項目及び値を削除
                buf2 = vbNullString
                ret = WritePrivateProfileString(Section, key, _
                                                         buf2, FileName)
            Else
                ' The Object value is converted implicitly to String, so Integer 5 is written as
                ' 5.
                buf2 = Value
                ret = WritePrivateProfileString(Section, key, _
                                                         buf2, FileName)
            End If
        End If
        '
        If ret = 0 Then
            ' WritePrivateProfileString returns 0 on failure, such as when the file can't be
            ' written.
            Return False
        End If
        Return True
        '
    End Function
    ''' <summary>
    ''' Reads one key from an INI file and converts it to the type that the caller's buffer already
    ''' holds; returns False only when the text read is empty.
    ''' </summary>
    Public Function GetINIValue _
                    (ByVal Section As String, _
                     ByVal key As String, _
                     ByVal DefValue As Object, _
                     ByRef buffer As Object, _
                     ByVal FileName As String) _
                     As Boolean
        '
        Dim buf As String = ""
        Dim DefBuf As String = ""
        Dim ret As Boolean = False
        Dim RetSZ As Integer = 0
        Dim FlgWQ As Boolean = False
        '受信バッファを確保する
        buf = Space(1024)
        ' DefValue is converted to String and handed to the API, which copies it into buf when the
        ' key is absent, so a missing key with a nonempty default still returns True.
        DefBuf = DefValue
        RetSZ = GetPrivateProfileString(Section, key, _
                                        DefBuf, buf, _
                                        Len(buf), FileName)
        '
        If RetSZ = 0 Then
            ' RetSZ is 0 only when the copied text is empty: a missing key with an empty default,
            ' or a key present with an empty value; in the second case DefBuf may be nonempty and
            ' is used, so key x= with default 5 and an Integer buffer sets buffer to 5.
            Select Case VarType(buffer)
                Case VariantType.String
                    buffer = CutQuote(DefBuf)
                Case VariantType.Boolean
                    ' An empty default gives False instead of calling CBool on an empty string.
                    buffer = CutQuote(DefBuf) <> "" AndAlso CBool(CutQuote(DefBuf))
                Case VariantType.Integer, VariantType.Short
                    ' An empty default gives 0 for Integer or Short buffers.
                    buffer = If(CutQuote(DefBuf) = "", 0, CInt(CutQuote(DefBuf)))
                ' Any other type, including a buffer that holds Nothing, receives the unquoted
                ' string.
                Case Else
                    buffer = CutQuote(DefBuf)
            End Select
            Return False
        End If
        'レスポンスサイズ取得
        buf = Left(buf, RetSZ)                      '不正なサイズを抑止
        RetSZ = InStr(buf, vbNullChar)
        If RetSZ Then buf = Left(buf, RetSZ - 1)    'NULLCHARを消す
        Select Case VarType(buffer)
            Case VariantType.String
                buffer = CutQuote(buf)
            Case VariantType.Boolean
                ' There is no error handler here, so text that CBool or CInt can't convert, such
                ' as abc for an Integer buffer, raises an exception to the caller.
                buffer = CBool(CutQuote(buf))
            Case VariantType.Integer, VariantType.Short
                buffer = CInt(CutQuote(buf))
            Case Else
                buffer = CutQuote(buf)
        End Select
        Return True
    End Function
    '##########################################################################
    Private Function CutQuote _
                     (ByVal BaseString As String) As String

        On Error Resume Next                                '異常なインデックス時は何もしない
        Dim buf As String = ""

        Dim Pointer As Integer = 0                          '(一時変数)ポインタ保持変数

        '   ---変数初期化---------------------------------------------------------------------
        CutQuote = ""
        Pointer = 0
        buf = BaseString
        '
        '   ---値を見て空ならリターン--------------------------------------------------------
        If buf = "" Then
            Return buf
        End If
        '
        '   ---""の削除-----------------------------------------------------------------------
        Do Until False
            ' Each pass removes the first double quote wherever it is, and the loop runs until
            ' none is left, so every double quote goes, not just the enclosing ones; the four
            ' branches differ only in how they splice around Pointer.
            Pointer = InStr(1, buf, """", CompareMethod.Text)
            '   [ひも付きの"文字列が無かった場合]
            If Pointer = 0 Then
                Exit Do
                '   [ひも付きの"文字列が先頭に存在していた場合]
            ElseIf (Pointer = 1) Then
                buf = Mid(buf, 2)
                '   [ひも付きの"文字列が末尾に存在していた場合]
            ElseIf (Pointer = Len(buf)) Then
                buf = Left(buf, Len(buf) - 1)
                '   [ひも付きの"文字列が中央に存在していた場合]
            Else
                buf = Left(buf, Pointer - 1) & Mid(buf, Pointer + 1)
            End If
        Loop
        '
        '   ---''の削除-----------------------------------------------------------------------
        Do Until False
            ' Same removal for single quotes, done after the double quotes, so it's in double
            ' quotes becomes its.
            Pointer = InStr(1, buf, "'", CompareMethod.Text)
            '   [ひも付きの'文字列が無かった場合]
            If Pointer = 0 Then
                Exit Do
                '   [ひも付きの'文字列が先頭に存在していた場合]
            ElseIf (Pointer = 1) Then
                buf = Mid(buf, 2)
                '   [ひも付きの'文字列が末尾に存在していた場合]
            ElseIf (Pointer = Len(buf)) Then
                buf = Left(buf, Len(buf) - 1)
                '   [ひも付きの'文字列が中央に存在していた場合]
            Else
                buf = Left(buf, Pointer - 1) & Mid(buf, Pointer + 1)
            End If
        Loop
        Return buf
        '
    End Function
    '##########################################################################
    Private Function PlusWQ _
                     (ByVal BaseString As String) As String

        On Error Resume Next                                '異常なインデックス時は何もしない
        Dim buf As String = ""
        '   ---初期設定-----------------------------------------------------------------------
        buf = BaseString
        '   [指定された文字列長さが０の場合]
        If Len(buf) = 0 Then
            ' Empty input becomes a pair of double quotes, so an empty value is written as two
            ' quotes instead of deleting the key.
            Return """" & """"
        End If
        '   [文字列に引用符[           "          ]が前後についていない場合追加]
        If ("""" = Left(buf, 1)) = False Then buf = """" & buf
        ' Each end is checked separately, so an input with only a leading double quote gets just a
        ' closing one added.
        If ("""" = Right(buf, 1)) = False Then buf = buf & """"
        '
        Return buf
        '
    End Function
    '##########################################################################
    Public Function DeleteKey _
                     (ByVal KeyName As String) As Boolean

        ' Errors are skipped, so a failing DeleteValue, such as for a value that does not exist,
        ' falls through to the GetValue check, and the method still returns True.
        On Error Resume Next
        Dim buf As String = ""
        Dim buf2 As String = ""
        Dim v As Object
        Dim rkey As Microsoft.Win32.RegistryKey
        v = Nothing
        ' The method deletes a value named KeyName under SubKey, not a subkey; DeleteSubKey
        ' removes subkeys.
        If mstrSubKey = "" Then Return False
        buf2 = KeyName
        ' Strips one leading and one trailing backslash, so a backslash-wrapped Count becomes
        ' Count.
        If "\" = Left(buf2, 1) Then buf2 = Mid(buf2, 2)
        If "\" = Right(buf2, 1) Then buf2 = Left(buf2, Len(buf2) - 1)
        buf = buf2
        buf2 = ""
        Select Case mhkHKey
            Case REGTOPKEY.HKEY_CURRENT_USER
                rkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(mstrSubKey, True)
                If rkey Is Nothing Then Return False
                rkey.DeleteValue(buf)
                rkey.Close()
                rkey = Nothing
                ' Confirms the removal through GetValue, which reads through the HKEY property; a
                ' value that can still be read makes the method return False.
                If GetValue(buf, buf2, v) Then Return False
            Case REGTOPKEY.HKEY_LOCAL_MACHINE
                rkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(mstrSubKey, True)
                If rkey Is Nothing Then Return False
                rkey.DeleteValue(buf)
                rkey.Close()
                rkey = Nothing
                If GetValue(buf, buf2, v) Then Return False
        End Select
        ' Roots other than the two handled reach this point without touching the registry, and
        ' they also return True.
        Return True

    End Function
    Public Function SetValue _
                     (ByVal KeyName As String, _
                      ByVal NewValue As Object) As Boolean

        On Error GoTo L0
        Dim regkey As String = ""
        ' Both the root and the path must be set; HKEY_CURRENT_USER with SubKey Software\App
        ' writes under HKEY_CURRENT_USER\Software\App.
        If HKEY = 0 Then Return False
        If mstrSubKey = "" Then Return False
        Select Case HKEY
            Case REGTOPKEY.HKEY_CURRENT_USER
                regkey = "HKEY_CURRENT_USER\" & mstrSubKey
            Case REGTOPKEY.HKEY_LOCAL_MACHINE
                regkey = "HKEY_LOCAL_MACHINE\" & mstrSubKey

        End Select
        ' My.Computer.Registry.SetValue creates the key path if it is absent and picks the
        ' registry type from the object's type; for a root not handled above, regkey stays empty,
        ' the call throws, and the handler returns False.
        My.Computer.Registry.SetValue(regkey, KeyName, NewValue)
        Return True
L0:
        Return False
    End Function
    Public Function GetValue _
                    (ByVal KeyName As String, _
                     ByVal DefValue As Object, _
                     ByRef Value As Object) As Boolean

        On Error Resume Next
        Dim regkey As String = ""
        Dim ret As Object
        ' Value is preset to DefValue, so every False return leaves the caller holding the
        ' default.
        Value = DefValue
        If HKEY = 0 Then Return False
        If mstrSubKey = "" Then Return False
        Select Case HKEY
            Case REGTOPKEY.HKEY_CURRENT_USER
                regkey = "HKEY_CURRENT_USER\" & mstrSubKey
            Case REGTOPKEY.HKEY_LOCAL_MACHINE
                regkey = "HKEY_LOCAL_MACHINE\" & mstrSubKey

        End Select
        ' Registry.GetValue gives Nothing when the key is missing and, with Nothing as the
        ' default, when the value is missing; errors are skipped and also leave ret as Nothing, so
        ' all these cases return False.
        ret = My.Computer.Registry.GetValue(regkey, KeyName, Nothing)
        If ret Is Nothing Then
            GetValue = False
            Exit Function
        End If
        Value = ret
        GetValue = True
    End Function
    ''' <summary>
    ''' Removes the subkey KeyName below SubKey together with all its descendants and reports
    ''' whether it is gone; there is no error handler, so a registry exception such as denied access
    ''' reaches the caller.
    ''' </summary>
    Public Function DeleteSubKey _
                    (ByVal KeyName As String) As Boolean

        Dim RegKey As Microsoft.Win32.RegistryKey
        Dim buf As String = ""
        Dim buf2 As String = ""
        If mstrSubKey = "" Then Return False
        buf2 = KeyName
        If "\" = Microsoft.VisualBasic.Left(buf2, 1) Then buf2 = Mid(buf2, 2)
        If "\" = Microsoft.VisualBasic.Right(buf2, 1) Then buf2 = Left(buf2, Microsoft.VisualBasic.Len(buf2) - 1)
        ' With SubKey Software\App and KeyName \Cache\, the path becomes Software\App\Cache.
        buf = mstrSubKey & "\" & buf2

        Select Case mhkHKey
            Case REGTOPKEY.HKEY_CURRENT_USER
                ' Opened read-only just to test that it exists; a missing subkey returns False
                ' without attempting the delete.
                RegKey = Registry.CurrentUser.OpenSubKey(buf, False)
                If RegKey Is Nothing Then Return False
                RegKey.Close()
                Registry.CurrentUser.DeleteSubKeyTree(buf)
                RegKey = Nothing
                ' Reopened after DeleteSubKeyTree to confirm it is gone; if it still opens, it is
                ' closed and the method returns False.
                RegKey = Registry.CurrentUser.OpenSubKey(buf, False)
                If Not (RegKey Is Nothing) Then RegKey.Close() : Return False
            Case REGTOPKEY.HKEY_LOCAL_MACHINE
                RegKey = Registry.LocalMachine.OpenSubKey(buf, False)
                If RegKey Is Nothing Then Return False
                RegKey.Close()
                Registry.LocalMachine.DeleteSubKeyTree(buf)
                RegKey = Nothing
                RegKey = Registry.LocalMachine.OpenSubKey(buf, False)
                If Not (RegKey Is Nothing) Then RegKey.Close() : Return False
        End Select
        ' Other roots reach this point without acting and return True.
        Return True
    End Function
    '##########################################################################
    Public Property HKEY() As REGTOPKEY
        Get
            Return mhkHKey
        End Get
        Set(ByVal Value As REGTOPKEY)
            mhkHKey = Value
        End Set
    End Property
    Public Property SubKey() As String
        Get
            Return mstrSubKey
        End Get
        Set(ByVal Value As String)
            Dim buf As String = ""
            buf = Value
            ' Empty assignments are ignored, so once SubKey is set it cannot be cleared back to
            ' empty; only one backslash is stripped from each end, so a backslash-wrapped
            ' Software\App becomes Software\App.
            If buf <> "" Then
                If ("\" = Left(buf, 1)) Then buf = Mid(buf, 2)

                If ("\" = Right(buf, 1)) Then buf = Left(buf, Len(buf) - 1)
                mstrSubKey = buf
            End If

        End Set
    End Property

End Class
