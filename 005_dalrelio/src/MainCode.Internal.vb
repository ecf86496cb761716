' Provides shared helpers for the browser module: start-up cleanup of stale registry entries and
' temp files, URL splitting, content-type lookup, toolbar and favorites enabling, page-title
' extraction and command-line building. The pclsREG registry object is shared, so each method sets
' HKEY and SubKey before reading. The HET and HEU temp files named in GetPageTitle live in
' pstrTempDir. ClearRegistory deletes those files once they are 24 hours old. GetURLParam returns
' its parts through ByRef arguments and leaves untouched any argument that its path does not
' assign.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32.Registry
Imports Microsoft.Win32.RegistryKey
Imports Microsoft.Win32
Imports System.Windows.Forms

Partial Module MainCode

	' レジストリ関連
	Public Const REGSUBKEY_PROC As String = "Software\Evdeza\DalreLio\Proc"
	''' <summary>
	''' Value names under this key start with an eight-digit year-month-day stamp, which
	''' ClearRegistory reads to expire entries.
	''' </summary>
	Public Const REGSUBKEY_TEMP As String = "Software\Evdeza\DalreLio\Temp"

	' ツールバー関連
	Public Const TB_HTTP_PREV As String = "TB_HTTP_PREV"
	''' <summary>
	''' Keys into the toolbar window's TB.Items collection; UnEnabledControl switches all eight of
	''' them together.
	''' </summary>
	Public Const TB_HTTP_NEXT As String = "TB_HTTP_NEXT"
	Public Const TB_HTTP_FAV As String = "TB_HTTP_FAV"
	Public Const TB_HTTP_RELOAD As String = "TB_HTTP_RELOAD"
	Public Const TB_PUBLIC_SETUP As String = "TB_PUBLIC_SETUP"
	Public Const TB_PUBLIC_HELP As String = "TB_PUBLIC_HELP"
	Public Const TB_HTTP_HIST As String = "TB_HTTP_HIST"
	Public Const TB_HTTP_RSS As String = "TB_HTTP_RSS"


    ' その他

#Region "内部処理"

	''' <summary>
	''' Runs with On Error Resume Next, so an unparsable name or a failed delete skips that
	''' statement and the sweep carries on.
	''' </summary>
	Private Sub ClearRegistory()

		Dim i As Integer
		Dim intHandle As Integer
		Dim intResult As Integer

		' エラートラップ設定
		On Error Resume Next

		' 起動プロセスのチェック
		pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
		pclsREG.SubKey = REGSUBKEY_PROC
		Dim strValueNames() As String = pclsREG.GetValueNames
		' The Proc value names are numeric window handles; an entry is deleted when FindWindowEx
		' finds no child window under that handle, which includes a handle whose window is gone.
		For i = 0 To UBound(strValueNames)
			' 配列の終端に空文字が入る
			If strValueNames(i) = "" Then Exit For
			' 系統監視用の文字列を除外
			intHandle = Val(strValueNames(i))
			' Val returns 0 for a name that does not start with digits, so non-handle entries are
			' kept.
			If intHandle = 0 Then Continue For
            intResult = FindWindowEx(CInt(strValueNames(i)), 0, Nothing, Nothing)
			If intResult = 0 Then
				' 存在しないワークを削除
				pclsREG.DeleteKey(strValueNames(i))
			End If
		Next i
		Array.Clear(strValueNames, 0, strValueNames.Length)

		' 2日経過した一時ファイル情報を削除。
		pclsREG.SubKey = REGSUBKEY_TEMP
		strValueNames = pclsREG.GetValueNames
		For i = 0 To UBound(strValueNames)
			If strValueNames(i) = "" Then Exit For
			' The first eight characters become "yyyy/mm/dd" for parsing; an entry is removed once
			' more than two calendar days separate its stamp from today.
			If DateDiff(DateInterval.Day, ParseDateTimeExact(Left(strValueNames(i), 4) & "/" & Mid(strValueNames(i), 5, 2) & "/" & Mid(strValueNames(i), 7, 2)), Now()) > 2 Then
				pclsREG.DeleteKey(strValueNames(i))
			End If
		Next i

		Dim strFileList() As String
		Dim j As Integer

		strFileList = New String() {}
		j = 0
		strFileList = pclsFS.GetFileList(pstrTempDir, "HET*")
		For j = 0 To strFileList.Length - 1
			If strFileList(j) = "" Then Exit For
			' Get SystemDirectoryでは、24時間アクセスのない一時ファイルは削除するとなっているので、そのように実装
			If DateDiff(DateInterval.Hour, Now(), FileDateTime(strFileList(j))) <= -24 Then
				pclsFS.DeleteFile(strFileList(j), clsFileSystem.FILEDELETEMODE.NoMessage)
			End If
		Next
		Array.Clear(strFileList, 0, strFileList.Length)

		strFileList = pclsFS.GetFileList(pstrTempDir, "HEU*")
		For j = 0 To strFileList.Length - 1
			If strFileList(j) = "" Then Exit For
			If DateDiff(DateInterval.Hour, Now(), FileDateTime(strFileList(j))) <= -24 Then
				pclsFS.DeleteFile(strFileList(j), clsFileSystem.FILEDELETEMODE.NoMessage)
			End If
		Next

	End Sub

#End Region

	Public Function GetURLParam(ByVal Mode As Byte, ByRef URL As String, ByRef Protcol As Integer, ByRef Domain As String, ByRef PortNo As Integer, _
		ByRef UserName As String, ByRef Password As String, ByRef RemoteDir As String, ByRef FileName As String, ByRef Query As String, ByRef ErrMes As String) As Boolean

		' Pickup from Hidemaru DC URLParam.bas & Base64_decode.bas
		' Protcol = -1:サポート対象外
		' Proctol = 3:ファイル
		' FileNameは元のURLを指定しても、資源名を記述してもいずれも失敗した

		Dim sTemp As String
		Dim posColon As Integer
		Dim prot As String = ""
		Dim auth As String

		' 初期化
		On Error Resume Next
		ErrMes = ""
		sTemp = URL
		If Len(sTemp) = 0 Then
			ErrMes = "URLの指定がおかしいです。"
			Return False
		End If

		' プロトコル
		posColon = InStr(1, sTemp, ":", CompareMethod.Text)
		If posColon = 0 Then
			Select Case Mode
				Case 0
					Protcol = 0
					PortNo = 80
				Case 1
					Protcol = -1
					PortNo = 0
			End Select
			GoTo TO_CONT
		End If
		' The scheme is the text before the first colon and is compared in lower case.
		prot = Microsoft.VisualBasic.Left(sTemp, posColon - 1)

		Select Case LCase(prot)
			Case "http"
				If sTemp Like "http://[a-z]:\*" Then
					Protcol = 3
					PortNo = 80
					Return True
				End If
				Protcol = 0
				PortNo = 80
			Case "https"
				Protcol = 2
				PortNo = 443
			Case "ftp"
				Protcol = 1
				PortNo = 21
			Case "file"
				Protcol = 3
				PortNo = 80
				Return True
			Case "rtsp"
				Protcol = 4
				PortNo = 554
			Case "mms"
				Protcol = 5
				PortNo = 1755
			Case Else
				Protcol = -1
				PortNo = 0
		End Select
		' Skips the colon and the two characters after it, which the code assumes are "//".
		sTemp = Microsoft.VisualBasic.Mid(sTemp, posColon + 3)

TO_CONT:

		If Len(sTemp) = 0 Then
			ErrMes = "URLの指定がおかしいです。"
			Return False
		End If

		' パス部分を切り出し
		posColon = InStr(1, sTemp, "/", CompareMethod.Text)
		' A slash in the first position means the host is empty and the URL is rejected; with no
		' slash, the whole remainder is the host.
		Select Case posColon
			Case 0
				prot = sTemp
				sTemp = ""
			Case 1
				ErrMes = "URLの指定がおかしいです。"
				Return False
			Case Else
				prot = Microsoft.VisualBasic.Left(sTemp, posColon - 1)
				sTemp = Microsoft.VisualBasic.Mid(sTemp, posColon + 1)
		End Select

		' ユーザー名/パスワード認証部分(前半)を抽出
		posColon = InStr(1, prot, "@", CompareMethod.Text)
		' A leading "@" is dropped with no credentials; otherwise the text before "@" is split at
		' its first colon into UserName and Password.
		If posColon = 1 Then
			prot = Microsoft.VisualBasic.Mid(prot, 2)
		Else
			If posColon <> 0 Then
				auth = Microsoft.VisualBasic.Left(prot, posColon - 1)
				prot = Microsoft.VisualBasic.Mid(prot, posColon + 1)

				If prot = "" Then
					ErrMes = "URLの指定がおかしいです。"
					Return False
				End If

				' ユーザー名/パスワード認証部分(後半)を抽出
				posColon = InStr(1, auth, ":", CompareMethod.Text)
				Select Case posColon
					Case 0
						UserName = auth
					Case 1
						UserName = ""
						Password = Microsoft.VisualBasic.Mid(auth, 2)
					Case Else
						UserName = Microsoft.VisualBasic.Left(auth, posColon - 1)
						Password = Microsoft.VisualBasic.Mid(auth, posColon + 1)
				End Select
			End If
		End If

		' ポート名の抽出
		posColon = InStr(1, prot, ":", CompareMethod.Text)
		If posColon <> 0 Then
			' A trailing colon, or text after the colon that does not start with a digit, restores
			' the scheme's default port. HTTPS (2) has no case here, so its port stays as set by
			' the scheme.
			If Len(prot) = posColon Then
				' ":"がきて文字列が終わっている場合
				Select Case Protcol
					Case 0
						PortNo = 80
					Case 1
						PortNo = 21
					Case 4
						PortNo = 554
					Case 5
						PortNo = 1755
				End Select
			Else
				If Mid(prot, posColon + 1, 1) Like "[0-9]" Then
					' ポート指定がある場合の値確定
					PortNo = CInt(Mid(prot, posColon + 1))
				Else
					' 適当な":"がある場合やポート番号以外が
					' 入力されている場合の値確定
					' cgi-bin/pe_asp.cgi?stk1=1&stk2=2:3
					Select Case Protcol
						Case 0
							PortNo = 80
						Case 1
							PortNo = 21
						Case 4
							PortNo = 554
						Case 5
							PortNo = 1755
					End Select
				End If
			End If
			' The port text is cut off the host; a host left empty (":80" alone) is rejected.
			prot = Microsoft.VisualBasic.Left(prot, posColon - 1)
			If Len(prot) = 0 Then
				ErrMes = "URLの指定がおかしいです。"
				Return False
			End If
		End If

		Domain = prot

		' With no path, the directory defaults to "/" and FileName and Query are not assigned.
		If Len(sTemp) = 0 Then
			RemoteDir = "/"
			Return True
		End If

		' URLパラメータのある場合
        posColon = InStr(1, sTemp, "?", CompareMethod.Text)
		If posColon <> 0 Then
			Query = Microsoft.VisualBasic.Mid(sTemp, posColon + 1)
			sTemp = Microsoft.VisualBasic.Left(sTemp, posColon - 1)
			If Len(sTemp) = 0 Then
				Return True
			End If
		End If

		' アンカーが存在する場合
		posColon = InStr(1, sTemp, "#", CompareMethod.Text)
		If posColon <> 0 Then
			sTemp = Microsoft.VisualBasic.Left(sTemp, posColon - 1)
			If Len(sTemp) = 0 Then
				Return True
			End If
		End If

		' When the path holds a dot, the text after the last slash is the file name. "dir/a.html"
		' gives FileName "a.html" and RemoteDir "/dir".
		posColon = InStr(1, sTemp, ".", CompareMethod.Text)
		If posColon <> 0 Then
			posColon = InStrRev(sTemp, "/", , CompareMethod.Binary)
			Select Case posColon
				Case 0
					FileName = sTemp
					RemoteDir = "/"
					Return True
				Case 1
					FileName = Microsoft.VisualBasic.Mid(sTemp, 2)
					RemoteDir = "/"
					Return True
				Case Else
					FileName = Microsoft.VisualBasic.Mid(sTemp, posColon + 1)
					RemoteDir = "/" & Microsoft.VisualBasic.Left(sTemp, posColon - 1)
					Return True
			End Select
		End If

		' 拡張子が含まれないファイルであってもFileNameは/の後ろに設定する188-193
		If Microsoft.VisualBasic.Right(sTemp, 1) = "/" Then
			FileName = ""
			RemoteDir = "/" & Microsoft.VisualBasic.Left(sTemp, Len(sTemp) - 1)
		Else
			posColon = InStrRev(sTemp, "/", , CompareMethod.Binary)
			If posColon = 0 Then
				FileName = sTemp
				RemoteDir = "/"
			Else
				FileName = Microsoft.VisualBasic.Mid(sTemp, posColon + 1)
				RemoteDir = "/" & Microsoft.VisualBasic.Left(sTemp, posColon - 1)
			End If
		End If

		Return True

	End Function

	''' <summary>
	''' Takes the extension from the last dot to the end, including the dot, and looks up the
	''' "Content Type" value under that HKEY_CLASSES_ROOT subkey. It falls back to a fixed list for
	''' three archive types, and returns "" when there is no dot or no match.
	''' </summary>
	Public Function GetContextType(ByVal URL As String) As String

		Dim strExt As String = ""
		Dim strContenotType As String = ""
		Dim pos As Integer

		' レジストリアクセスのための初期処理(HKEY_CLASSES_ROOT直下のサブキーに登録されている)
		pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CLASSES_ROOT

		' 拡張子の抽出—
		pos = InStrRev(URL, ".", , CompareMethod.Binary)
		' The lookup relies on HKEY being HKEY_CLASSES_ROOT, which was set just above on the
		' shared registry object.
		If pos = 0 Then
			Return ""
		End If
		strExt = Microsoft.VisualBasic.Mid(URL, pos)

		' "HKEY_CLASSES_ROOT\を抜いた場合"で抽出する場合と処理が1行だけ異なる
		pclsREG.SubKey = strExt
		pclsREG.GetValue("Content Type", "", strContenotType)

		' 規定値が取得できた場合はその値を返す
		If strContenotType <> "" Then
			Return strContenotType
		End If

		Select Case LCase(strExt)
			Case ".lzh"
				strContenotType = "application/lzhArchive"
				Return strContenotType
			Case ".zip"
				strContenotType = "application/zipArchive"
				Return strContenotType
			Case ".rar"
				strContenotType = "application/parArchive"
				Return strContenotType
		End Select

		Return ""

	End Function

	''' <summary>
	''' Mode 0 disables and Mode 1 enables the eight toolbar items and the favorites window
	''' controls. Mode 1 also enables the address bar and search box, which Mode 0 does not touch.
	''' Other values do nothing.
	''' </summary>
	Public Sub UnEnabledControl(ByVal Mode As Integer)

		Dim frmTemp As Form = Nothing

		' エラートラップ設定
		On Error Resume Next
		Select Case Mode
			Case 0
                frmTemp = GetFormObject(0, "ToolbarWin")
				' The form is looked up before its field is used; if the toolbar window is
				' missing, the sub exits and the favorites window is left unchanged.
				If frmTemp Is Nothing Then Exit Sub
				With pfrmToolbarWin
					With .TB
						.Items(TB_HTTP_PREV).Enabled = False
						.Items(TB_HTTP_NEXT).Enabled = False
						.Items(TB_HTTP_RELOAD).Enabled = False
						.Items(TB_HTTP_FAV).Enabled = False
						.Items(TB_HTTP_HIST).Enabled = False
						.Items(TB_HTTP_RSS).Enabled = False
						.Items(TB_PUBLIC_SETUP).Enabled = False
						.Items(TB_PUBLIC_HELP).Enabled = False
					End With
				End With
                frmTemp = GetFormObject(0, "FavWin")
				If frmTemp Is Nothing Then Exit Sub
				With pfrmFavWin
					.Enabled = False
					.AddKey.Enabled = False
					.EditKey.Enabled = False
					.ReloadKey.Enabled = False
				End With

			Case 1
                frmTemp = GetFormObject(0, "ToolbarWin")
				If frmTemp Is Nothing Then Exit Sub
				With pfrmToolbarWin
					.AddressBar.Enabled = True
					.SearchBox.Enabled = True
					With .TB
						.Items(TB_HTTP_PREV).Enabled = True
						.Items(TB_HTTP_NEXT).Enabled = True
						.Items(TB_HTTP_RELOAD).Enabled = True
						.Items(TB_HTTP_FAV).Enabled = True
						.Items(TB_HTTP_HIST).Enabled = True
						.Items(TB_HTTP_RSS).Enabled = True
						.Items(TB_PUBLIC_SETUP).Enabled = True
						.Items(TB_PUBLIC_HELP).Enabled = True
					End With
				End With
                frmTemp = GetFormObject(0, "FavWin")
				If frmTemp Is Nothing Then Exit Sub
				With pfrmFavWin
					.Enabled = True
					.AddKey.Enabled = True
					.EditKey.Enabled = True
					.ReloadKey.Enabled = True
				End With
		End Select

	End Sub

	''' <summary>
	''' 3001 switches the toolbar progress bar to a marquee while busy, and 3002 switches it back to
	''' block style; other codes are ignored.
	''' </summary>
	Public Sub IconMove(ByVal Mode As Integer)

        If Not GetFormObject(0, "ToolbarWin") Is Nothing Then
            Select Case Mode
                Case 3001
                    pfrmToolbarWin.HPBar.Style = ProgressBarStyle.Marquee
                Case 3002
                    pfrmToolbarWin.HPBar.Style = ProgressBarStyle.Blocks
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Reads a cached page or the given file and returns the text between "&lt;title ...&gt;" and
    ''' "&lt;/title&gt;", with characters that are illegal in Windows file names replaced. It
    ''' returns "" when the file or either tag is missing.
    ''' </summary>
    Public Function GetPageTitle(ByVal ParentHwnd As Integer, ByVal FileName As String) As String

        Dim strHETFilename As String = ""
        Dim strHEUFilename As String = ""
        Dim strReferer As String = ""
        Dim strInputStream As String = ""
        Dim strParseString As String = ""
        Dim pos1 As Integer

        ' エラートラップ設定
        On Error Resume Next

        ' The first caller's handle is kept and reused, so every later call reads the same HET/HEU
        ' pair.
        If HM_HWnd_Tempfile = 0 Then
            HM_HWnd_Tempfile = ParentHwnd
            InfoErrorLog("GetPageTitle HM_HWnd_Tempfile=" & HM_HWnd_Tempfile)
        End If
        ' ファイル名の設定
        strHETFilename = pstrTempDir & "\HET" & HM_HWnd_Tempfile & ".tmp"
        strHEUFilename = pstrTempDir & "\HEU" & HM_HWnd_Tempfile & ".tmp"
        InfoErrorLog("GetPageTitle strHETFilename=" & strHETFilename)

        ' 取得対象（strInputStream）ファイルの特定
        strReferer = pstrReferer
        ' When CheckTempURL accepts the HEU file for the current referer, the cached HET file is
        ' parsed instead of FileName.
        If CheckTempURL(strHEUFilename, strReferer) = True Then
            If pclsFS.CheckFile(strHETFilename) = False Then Return ""
            Dim ENCODE As System.Text.Encoding = pclsFS.CheckFileCode(strHETFilename)
            ' When no encoding is detected, the file is read as Shift-JIS.
            If ENCODE Is Nothing Then
                strInputStream = pclsFS.TextFileReadAll(strHETFilename, clsFileSystem.FILEENCODETYPE.SHIFTJIS)
            Else
                strInputStream = pclsFS.TextFileReadAll(strHETFilename, ENCODE.CodePage)
            End If
        Else
            If pclsFS.CheckFile(FileName) = False Then Return ""
            Dim ENCODE As System.Text.Encoding = pclsFS.CheckFileCode(FileName)
            If ENCODE Is Nothing Then
                strInputStream = pclsFS.TextFileReadAll(FileName, clsFileSystem.FILEENCODETYPE.SHIFTJIS)
            Else
                strInputStream = pclsFS.TextFileReadAll(FileName, ENCODE.CodePage)
            End If
        End If
        strParseString = strInputStream

        ' タイトルタグの検索
        pos1 = 0
        Dim pos2 As Integer = 0
        ' パース対象文字列中のタイトルタグの位置検索
        pos1 = InStr(1, strParseString, "<title", CompareMethod.Text)
        If pos1 = 0 Then
            Return ""
        End If
        ' パース対象文字列中のタイトル開始要素の位置検索
        pos2 = InStr(pos1, strParseString, ">", CompareMethod.Text)
        If pos2 = 0 Then
            Return ""
        End If
        ' タイトル要素の切り出し
        strParseString = Mid(strParseString, pos2 + 1)

        ' 抽出文字列の検索
        pos2 = 0
        pos2 = InStr(1, strParseString, "</title>", CompareMethod.Text)
        If pos2 = 0 Then
            Return ""
        End If

        ' 抽出と内容の矯正
        strParseString = Mid(strParseString, 1, pos2 - 1)
        ' タブ→スペース
        strParseString = strParseString.Replace(vbTab, " ")
        ' 改行文字の削除
        strParseString = strParseString.Replace(vbCr, "")
        strParseString = strParseString.Replace(vbLf, "")

        ' 全角の禁止文字変換
        strParseString = strParseString.Replace("\", "￥")
        strParseString = strParseString.Replace("/", "／")
        strParseString = strParseString.Replace(":", "：")
        strParseString = strParseString.Replace("*", "＊")
        strParseString = strParseString.Replace("?", "？")
        ' Double quotes become Chr(-1449), so the title has no quote character left.
        strParseString = strParseString.Replace("""", Chr(-1449))
        strParseString = strParseString.Replace("<", "＜")
        strParseString = strParseString.Replace(">", "＞")
        strParseString = Trim(strParseString)

        Return strParseString

    End Function

    ''' <summary>
    ''' Builds a comma-separated argument string whose first field names the operation. In every
    ''' form the HMHandle is the eighth field: SHOWIMAGE pads with empty fields so that it lines up
    ''' with the GET layout. Unknown commands return "".
    ''' </summary>
    Public Function MakeSYROZOCommandLine(ByVal Command As MSCC, ByVal URL As String, ByVal SaveFilename As String, ByVal AgentName As String, ByVal RefererURL As String, ByVal Key As String, ByVal HMHandle As Integer, ByVal RSSFlg As Boolean, ByVal QueryString As String) As String

        Dim strResult As String = ""

        Select Case Command
            Case MSCC.HTTP_GET
                ' The reload request is used up here, so only the next GET after pbolWantReload is
                ' set becomes "/regethttp".
                If pbolWantReload Then
                    Call InfoErrorLog("reload at MakeSYROZOCommandLine")
                    strResult = "/regethttp"
                    pbolWantReload = False
                Else
                    strResult = "/gethttp"
                End If
                ' URL and referer are quoted and passed through ConvMacro with "," and Chr(1),
                ' because fields are split on commas. Result shape:
                ' /gethttp,"url",file,"agent","ref",key,0,handle,rssflag.
                strResult = strResult & ",""" & ConvMacro(URL, ",", Chr(1)) & """," & SaveFilename & ",""" & AgentName & """,""" & ConvMacro(RefererURL, ",", Chr(1)) & """," & Key & ",0," & HMHandle
                If RSSFlg = True Then
                    strResult = strResult & ",1"
                Else
                    strResult = strResult & ",0"
                End If
                Return strResult
            Case MSCC.HTTP_POST
                strResult = "/posthttp,""" & ConvMacro(URL, ",", Chr(1)) & """," & SaveFilename & ",""" & AgentName & """,""" & ConvMacro(RefererURL, ",", Chr(1)) & """," & Key
                ' The QueryString value itself is not added; it only decides whether the method
                ' field reads "get" or "post".
                If QueryString = "" Then
                    strResult = strResult & ",get"
                Else
                    strResult = strResult & ",post"
                End If
                strResult = strResult & "," & HMHandle
                Return strResult
            Case MSCC.SHOWIMAGE
                strResult = "/showimage,""" & ConvMacro(URL, ",", Chr(1)) & """," & SaveFilename & ",,,,," & HMHandle
                Return strResult
            Case Else
                Return ""
        End Select

    End Function

    ''' <summary>
    ''' Removes every double quote, then every single quote, anywhere in the string, not just at the
    ''' ends. "\"it's\"" becomes "its".
    ''' </summary>
    Public Function CutQuote(ByVal BaseString As String) As String

        Dim strSource As String = ""
        Dim pos As Integer

        strSource = BaseString
        If strSource = "" Then Return ""

        ' Each pass deletes exactly one character, so the loop ends once no quote is left.
        Do
            pos = InStr(1, strSource, """", CompareMethod.Text)
            If pos = 0 Then Exit Do
            ' ダブルクォーテーションの除去
            If pos = 1 Then
                ' 1文字目にダブルクォーテーションが見つかった場合
                strSource = Mid(strSource, 2)
            ElseIf pos = Len(strSource) Then
                ' 終端にダブルクォーテーションが見つかった場合
                strSource = Left(strSource, Len(strSource) - 1)
            Else
                ' 2文字目以降終端より1文字前の位置にダブルクォーテーションが見つかった場合
                strSource = Mid(strSource, 1, pos - 1) & Mid(strSource, pos + 1)
            End If
        Loop
        ' A string made only of double quotes becomes empty here and skips the single-quote pass.
        If strSource = "" Then Return ""

        Do
            pos = InStr(1, strSource, "'", CompareMethod.Text)
            If pos = 0 Then Exit Do
            ' シングルクォーテーションの除去
            If pos = 1 Then
                ' 1文字目にシングルクォーテーションが見つかった場合
                strSource = Mid(strSource, 2)
            ElseIf pos = Len(strSource) Then
                ' 終端にシングルクォーテーションが見つかった場合
                strSource = Mid(strSource, 1, Len(strSource) - 1)
            Else
                ' 2文字目以降終端より1文字前の位置にシングルクォーテーションが見つかった場合
                strSource = Mid(strSource, 1, pos - 1) & Mid(strSource, pos + 1)
            End If
        Loop

        Return strSource

    End Function

End Module
