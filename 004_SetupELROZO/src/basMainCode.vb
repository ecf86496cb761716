''' <summary>
''' Registers or unregisters a module file named on the command line and reports the result in a
''' message box. Main joins the arguments into one string. If that string contains "/uninstall" in
''' any case, the path is the text after the first space; otherwise the whole string is the path.
''' CutQuote strips the surrounding quotes, pclsFS checks that the file exists, and pclsCOM tries
''' COM registration first and assembly registration second. Each failed check shows an error and
''' ends the process.
''' </summary>
Module basMainCode
    Public pclsCOM As New COMCls
    Public pclsFS As New clsFileSystem

    '------------------------------------------------------------------------
    ' WEB整形モジュールの登録 and 抹消
    '------------------------------------------------------------------------
    Sub Main()
        Dim intPos As Integer
        Dim strCmdLine As String = ""
        Dim strModuleName As String = ""
        Dim strMsg As String = ""
        Dim strTitle As String = ""
        Dim strTemp As String = ""
        intPos = 0

        ' Runtime errors anywhere in Main are skipped, and execution continues with the next
        ' statement instead of stopping.
        On Error Resume Next
        ' 文字列を設定する
        strTitle = My.Application.Info.Description
        ' コマンドライン引数を確認する
        For Each strTemp In My.Application.CommandLineArgs
            ' The arguments are rejoined with single spaces, so a path containing spaces becomes
            ' one string again; the leading space added here is removed by the Trim below.
            strCmdLine = strCmdLine & " " & strTemp
        Next

        strCmdLine = Trim(strCmdLine)

        ' 抹消処理
        If InStr(1, LCase(strCmdLine), "/uninstall") <> 0 Then
            ' This assumes the switch comes first, for example "/uninstall C:\a b.dll" gives "C:\a
            ' b.dll"; with no space at all, the command line is rejected.
            intPos = InStr(1, strCmdLine, " ")
            If intPos = 0 Then
                strMsg = "コマンドラインの指定方法がおかしいです。"
                MsgBox(strMsg, MsgBoxStyle.Critical, strTitle)
                End
            End If

            strModuleName = Mid(strCmdLine, intPos + 1)
            strModuleName = CutQuote(strModuleName)
            If strModuleName = "" Then
                strMsg = "コマンドラインにWEB整形モジュールのファイル名をフルパスで指定してください。"
                MsgBox(strMsg, MsgBoxStyle.Critical, strTitle)
                End
            End If

            If pclsFS.CheckFile(strModuleName) = False Then
                strMsg = strModuleName & vbCrLf & "指定されたWEB整形モジュールを見つけることが出来ませんでした。"
                MsgBox(strMsg, MsgBoxStyle.Critical, strTitle)
                End
            End If

            ' UnRegisterASM is tried only when UnRegisterCOM returns False, so the error appears
            ' only when both fail.
            If pclsCOM.UnRegisterCOM(strModuleName) = False Then
                If pclsCOM.UnRegisterASM(strModuleName) = False Then
                    strMsg = strModuleName & vbCrLf & "指定されたWEB整形モジュールの登録抹消に失敗しました。"
                    MsgBox(strMsg, MsgBoxStyle.Critical, strTitle)
                    End
                End If
            End If
            strMsg = strModuleName & vbCrLf & "指定されたWEB整形モジュールをレジストリから登録抹消しました。"
            MsgBox(strMsg, MsgBoxStyle.Information, strTitle)
            Exit Sub
        End If


        ' 登録処理
        strModuleName = strCmdLine

        ' In register mode the whole joined command line is treated as the module path.
        strModuleName = CutQuote(strModuleName)
        If strModuleName = "" Then
            strMsg = "コマンドラインにWEB整形モジュールのファイル名をフルパスで指定してください。"
            MsgBox(strMsg, MsgBoxStyle.Critical, strTitle)
            End
        End If

        If pclsFS.CheckFile(strModuleName) = False Then
            strMsg = strModuleName & vbCrLf & "指定されたWEB整形モジュールを見つけることが出来ませんでした。"
            MsgBox(strMsg, MsgBoxStyle.Critical, strTitle)
            End
        End If

        If pclsCOM.RegisterCOM(strModuleName) = False Then
            If pclsCOM.RegisterASM(strModuleName) = False Then
                strMsg = strModuleName & vbCrLf & "指定されたWEB整形モジュールの登録に失敗しました。"
                MsgBox(strMsg, MsgBoxStyle.Critical, strTitle)
                End
            End If
        End If

        strMsg = strModuleName & vbCrLf & "指定されたWEB整形モジュールをレジストリに登録しました。"
        MsgBox(strMsg, MsgBoxStyle.Information, strTitle)
    End Sub

    '-------------------------------------------------------------------------------
    '    機能: 先頭の「"」および末尾の「"」を除外する
    '
    ' 引き数: BaseString -- 変換対象の文字列
    '
    '   戻値: 加工された文字列
    '
    '-------------------------------------------------------------------------------
    Function CutQuote(ByVal BaseString As String) As String
        Dim strTempData As String = ""

        strTempData = BaseString

        ' Chr(&H22) is the double quote, and each end is checked separately, so """C:\x.dll"
        ' becomes "C:\x.dll", a lone quote becomes "", and an empty string passes through
        ' unchanged.
        If "" & Chr(&H22) & "" = Mid(strTempData, 1, 1) Then
            strTempData = Mid(strTempData, 2)
        End If
        If "" & Chr(&H22) & "" = Microsoft.VisualBasic.Right(strTempData, 1) Then
            strTempData = Mid(strTempData, 1, Len(strTempData) - 1)
        End If
        CutQuote = strTempData
    End Function
End Module
