'** TKFP Light　Windows95～  for HM8.4
Partial Module MainCode

	'* メインメモリーデータ ***********************************************

	Public Structure ENV
		''' <summary>
		''' Settings are held as plain fields with no defaults, so a fresh ENV has empty strings,
		''' zeros and False until it is filled.
		''' </summary>
		Dim MailAddress As String                       'メールアドレス
		Dim FolderViewOpt As Integer                    'フォルダビュー表示
		Dim ConnectOpt As Integer                       '接続時オプション
		Dim TransferBufferSize As Integer               '送受信バッファ
		Dim CACHE_Flg As Boolean                        'キャッシュの有効無効
		Dim CACHEKill_Flg As Boolean                    '終了時キャッシュ消し
		Dim ProxyUserName As String                     'プロキシユーザ名
		Dim ProxyPassword As String                     'プロキシパスワード
		Dim SeaURLOpt As Integer                        'URL開く時検索する
		Dim ImgShowOpt As Integer                       '画像を表示する
		Dim FirstFocusOpt As Integer                    '最初にフォーカスを移す場所
		Dim HttpTimeOutTime As Integer                  'ソケットタイムアウト時間
		Dim FavType As Integer                          'お気に入りモード
		Dim FavFilePath As String                       'お気に入りファイルパス
		Dim FavSubType As Integer                       'お気に入りモード（IE)
		Dim SearchSite As Integer                       '検索サイトを変える
		Dim SearchSiteOpt As Integer                    '検索サイトURL
		Dim SearchSiteURL As String                     '検索サイトURL
		Dim SearchSiteCharset As Integer                '検索サイト文字コード
		Dim RSSGetItemCount As Integer                  'RSS１回あたり取得アイテム数
		Dim RssItemViewOpt As Integer                   'RSS表示オプション
		Dim LogOpt As Integer                           'ログを記録する
		Dim ErrorLogOpt As Integer                      'エラーログを記録する
		Dim LogDir As String                            'ログ保存先
		Dim FavTreeFontName As String                   'お気に入りツリー（フォントタイプ）
		Dim FavTreeFontSize As Integer                  'お気に入りツリー（フォントサイズ）
		Dim FavTreeForeColor As Integer                 'お気に入りツリー（通常文字色）
		Dim FavTreeBackColor As Integer                 'お気に入りツリー（背景色）
		Dim FavTreeSelectBackColor As Integer           'お気に入りツリー（選択背景色）
		Dim FavTreeSelectForeColor As Integer           'お気に入りツリー（選択文字色）
		Dim FavTreeSelectBackColor2 As Integer          'お気に入りツリー（非アクティブ時選択背景色）
		Dim FavTreeSelectForeColor2 As Integer          'お気に入りツリー（非アクティブ時選択文字色）
		Dim FavTreeSelectedItem As String               'お気に入りツリー 選択アイテム
		Dim AgentName As String                         'エージェント名
		''' <summary>
		''' Dynamic array that is Nothing until it is ReDim'd, so give it a size before indexing it.
		''' </summary>
		Dim HTTPKeyValue() As Boolean                   'HTTPKeyValue
		Dim RSSReadOpt As Boolean                       'RSS読込設定
		Dim DBProxyOpt As Boolean                       'DBProxy読込設定
		Dim ProxyUserName2 As String                    'プロキシユーザ名2
		Dim ProxyPassword2 As String                    'プロキシパスワード2
		Dim SDProxyOpt As Boolean                       'SkyDriveProxyオプション
	End Structure

	''' <summary>
	''' Pairs a window handle with a form name, matching the two ways GetFormObject can look up a
	''' form.
	''' </summary>
	Public Structure FORMOBJECT
		Dim Handle As Integer
		Dim Name As String
	End Structure

	Public Enum FVM                     'FolderViewMode
		FAV
		HIS
		RSS
	End Enum

	' EnvValue.FavType: 0 a folder of .url files, 1 and 2 a bookmark file, 3 by EnvValue.FavSubType.
	Public Enum FAVTYPE
		HMNET
		IE
		FIREFOX
		AUTO
	End Enum

	' GetFormObject's first argument is a window handle; 0 finds the form by its name.
	Public Enum FORM_TYPE
		MDICHILD = 0
	End Enum

	Public Enum WindowsKind
		NAME_TOOLBARWIN = 0
	End Enum

	' DWin.Mode while a page is fetched (-1 once loaded).
	Public Enum DloadMode
		LOADING = 1
		CONVERTING = 2
	End Enum

	' EnvValue.FolderViewOpt: 0 list view, 1 tree.
	Public Enum FVOPTION
		LISTVIEW = 0
	End Enum

	' An FTP host's LoginOpt: 0 user and password, asked for when missing; 1 anonymous.
	Public Enum LOGINOPT
		AskPassword = 0
	End Enum

	' VB6 run-time constants (FormShowConstants, ShiftConstants).
	Public Const vbModeless As Integer = 0
	Public Const vbModal As Integer = 1
	Public Const vbShiftMask As Integer = 1

	Public Structure HTMLExpDLL
		Dim UrlType As String
		Dim DLLPath As String
	End Structure

	Public Enum MSCC                                               'サーバー通信コマンド
		HTTP_GET = 1
		HTTP_POST = 2
		SHOWIMAGE = 3
	End Enum

	'*** WinAPI 構造体・定数定義 ************************

	Public Structure POINTAPI
		''' <summary>
		''' Field order and 32-bit widths follow the Win32 POINT layout, which the API reads by
		''' position.
		''' </summary>
		Dim x As Integer
		Dim y As Integer
	End Structure


	Public Enum CPCM                                               'Encode/Decode
		ENCODE
		DECODE
	End Enum

	''' <summary>
	''' Fields are in the same order as the Win32 MENUITEMINFO structure, which is read by position,
	''' so keep this order; cbSize must hold the structure's size before the structure is passed to
	''' the API.
	''' </summary>
	Public Structure MENUITEMINFO
		Dim cbSize As Integer
		Dim fMask As Integer
		Dim FType As Integer
		Dim fState As Integer
		Dim wID As Integer
		Dim hSubMenu As Integer
		Dim hbmpChecked As Integer
		Dim hbmpUnChecked As Integer
		Dim dwItemData As Integer
		Dim dwTypeData As Integer
		Dim cch As Integer
	End Structure

	''' <summary>
	''' CheckURL fills this from a URL, keeping the remote folder and the file name apart; LocalSave
	''' joins them again.
	''' </summary>
	Public Structure URLParam
		Dim Protcol As Integer                  'プロトコル
		Dim Domain As String                    'サーバードメイン
		Dim PortNo As Integer                   'ポート番号
		Dim UserName As String                  'ユーザ名
		Dim Password As String                  'パスワード
		Dim RemoteDir As String                 'リモートディレクトリ
		Dim Filename As String                  'ファイル名
		Dim Query As String                     'クエリー
		Dim Fragment As String                  '#識別子
	End Structure

	'************************************************************************
	''' <summary>
	''' HM9.10から使用不可
	''' </summary>
	''' <param name="HostName"></param>
	''' <param name="SaveURL"></param>
	''' <param name="NewFileName"></param>
	''' <returns></returns>
	Public Function LocalSave(ByVal HostName As String, ByVal SaveURL As String, ByVal NewFileName As String) As Boolean
		' Returns False when sync is off and touches no files; True is returned only at the end,
		' after the copy steps have run.
		If pclsTKFP.SyncOpt = False Then
			LocalSave = False
			Exit Function
		End If

		Dim RootDir As String
		Dim SaveDir As String

		RootDir = pclsTKFP.SyncRootDir
		SaveDir = pclsTKFP.SyncSaveDir

		' One trailing "\" is cut from the local root and one trailing "/" from the remote save
		' folder, so later joins add exactly one separator and the length tests below compare like
		' with like.
		If Mid(RootDir, Len(RootDir), 1) = "\" Then
			RootDir = Left(RootDir, Len(RootDir) - 1)
		End If
		If Mid(SaveDir, Len(SaveDir), 1) = "/" Then
			SaveDir = Left(SaveDir, Len(SaveDir) - 1)
		End If

		Dim AutoBackupOpt As Boolean = False
		Dim AutoBackupFiles As Integer = 0
		Dim BackupOpt As Boolean = False
		Dim BackupPath As String = ""
		Dim BackupHowTo As Integer = 0
		Dim SeriesCount As Integer = 0
		Dim URLP As URLParam = Nothing
		Dim RemoteDir As String = ""
		Dim tDir As Integer = 0
		Dim Dir1 As String = ""
		Dim Dir2 As String = ""
		Dim tFilename As String = ""
		Dim tSeries As Boolean = False
		Dim tStr As String = ""

		' The major version is compared as a string: "8" to "11" take the detailed backup
		' handling, and any other value takes the simpler branch at the end.
		Select Case pclsHM.Major
			Case "8", "9", "10", "11"							  'HM8～11
				'■フォルダーとバックアップ設定を行う
				'バックアップタイプセット
				AutoBackupFiles = pclsHM.FileType_Backup(pclsHM.GetFileType(SaveURL))
				' Only 0, 1 and 3 are handled; 2 and any other value mean no backup. Case 1 reads
				' no series count, so SeriesCount stays 0.
				Select Case AutoBackupFiles
					Case 0		'バックアップしない
						BackupOpt = False
					Case 1		'拡張子別設定
						BackupOpt = True
						pclsHM.IntensiveBackup()
						BackupPath = pclsHM.BackupPath																		 '現在のバックアップ先セット
						BackupHowTo = pclsHM.BackupEnv(clsHidemaru.HM_BACKUPENV.HowTo)												 'バックアップ方法
						If pclsHM.BackupEnv(clsHidemaru.HM_BACKUPENV.MakeDir) <> 0 Then												 '（全てのファイル<フォーマットされたパスを作成する>がONの場合はファイルタイプ別処理へ）
						End If
					Case 3		'全てのファイル
						BackupOpt = True
						pclsHM.IntensiveBackup()
						BackupPath = pclsHM.BackupPath
						BackupHowTo = pclsHM.BackupEnv(clsHidemaru.HM_BACKUPENV.HowTo)												 'バックアップ方法
						AutoBackupOpt = pclsHM.BackupEnv(clsHidemaru.HM_BACKUPENV.MakeDir)											 '全てのファイル<フォーマットされたパスを作成する>
						SeriesCount = pclsHM.BackupEnv(clsHidemaru.HM_BACKUPENV.Series)												 '");ファイル(&S)"を最新に保つ世代数
					Case Else
						BackupOpt = False				'バックアップしない
				End Select

				'■アップ先のリモートディレクトリーを解析する
				CheckURL(SaveURL, URLP)
				' Example: RemoteDir "/pub/www" and Filename "index.html" give
				' "/pub/www/index.html"; the last "/" is at 9, so tFilename is "index.html" and
				' RemoteDir becomes "/pub/www".
				If URLP.Filename = "" Then
					RemoteDir = URLP.RemoteDir
				Else
					RemoteDir = URLP.RemoteDir & "/" & URLP.Filename
				End If
				tDir = InStrRev(RemoteDir, "/", , CompareMethod.Binary)
				tFilename = Mid(RemoteDir, tDir + 1)
				RemoteDir = Left(RemoteDir, tDir - 1)

				'■ルートディレクトリーと同じかサブディレクトリーか調べる
				If Len(RemoteDir) < Len(SaveDir) Then																	'リモートディレクトリー文字数がルートディレクトリー文字数
					LocalSave = False
					Exit Function
				ElseIf Len(RemoteDir) = Len(SaveDir) Then																'リモートディレクトリー文字数とルートパス文字数が同じばあい
					If LCase(RemoteDir) = LCase(SaveDir) Then							'リモートディレクトリー文字数とルートパス文字数が同じばあい
						RemoteDir = RootDir
						Dir1 = RemoteDir
					Else
						LocalSave = False
						Exit Function
					End If
				ElseIf LCase(RemoteDir) Like LCase(SaveDir) & "*" Then
					If Mid(RemoteDir, Len(SaveDir) + 1, 1) <> "/" Then
						LocalSave = False
						Exit Function
					End If

					''**********************************************************************************************************'
					RemoteDir = Mid(RemoteDir, Len(SaveDir) + 1)
					RemoteDir = ConvMacro(RemoteDir, "/", "\")
					If Left(RemoteDir, 1) = "\" Then
						RemoteDir = RootDir & RemoteDir
					Else
						RemoteDir = RootDir & "\" & RemoteDir
					End If
					Dir1 = RemoteDir
					'***********************************************************************************************************
				Else
					LocalSave = False
					Exit Function
				End If

				'Dir1の取得
				Select Case pclsHM.BackupType()
					Case 0
						Dir1 = RemoteDir
					Case 1
						If BackupPath = "" Then				 'エラー（現在のバックアップ先が定義されていません）
							BackupOpt = False
						Else
							Dir1 = BackupPath
						End If
					Case 2
						If BackupPath = "" Then				 'エラー（現在のバックアップ先が定義されていません）
							BackupOpt = False
						Else
							If "\" = Microsoft.VisualBasic.Right(RemoteDir, 1) Then
								Dir1 = RemoteDir & BackupPath
							Else
								Dir1 = RemoteDir & "\" & BackupPath
							End If
						End If
					Case 3
						If BackupPath = "" Then				 'エラー（現在のバックアップ先が定義されていません）
							BackupOpt = False
						Else
							' Example: BackupPath "D:\bak\" and RemoteDir "C:\site\www". The
							' trailing "\" is trimmed, Dir1 starts as "D:\bak\C", and Mid(...,4)
							' drops "C:\" to leave "site\www". The loop then adds one segment at a
							' time, giving "D:\bak\C\site\www". A drive letter followed by ":\" is
							' assumed at the start.
							tDir = 0
							Dir2 = RemoteDir
							If "\" = Microsoft.VisualBasic.Right(BackupPath, 1) Then
								BackupPath = Mid(BackupPath, 1, Len(BackupPath) - 1)
							End If
							Dir1 = BackupPath & "\" & UCase(Left(Dir2, 1))
							Dir2 = Mid(Dir2, 4)
							Do
								tDir = InStr(1, Dir2, "\")
								If tDir = 0 Then				 'RemoteDirにこれ以上\がないとき
									If Dir2 = "" Then
										Exit Do
									Else
										Dir1 = Dir1 & "\" & Dir2
										Exit Do
									End If
								Else
									Dir1 = Dir1 & "\" & Left(Dir2, tDir - 1)
									Dir2 = Mid(Dir2, tDir + 1)
								End If
							Loop Until Dir2 = ""
						End If
					Case Else
						Dir1 = RemoteDir
				End Select
				' Both the target folder and the backup folder are created before any copy. In
				' this branch that happens even when backup is off.
				If pclsFS.CheckFolder(RemoteDir) = False Then
					pclsFS.CreateFolder(RemoteDir)					'アップ先ルートディレクトリー チェック
				End If
				If pclsFS.CheckFolder(Dir1) = False Then
					pclsFS.CreateFolder(Dir1)					'アップ先ディレクトリーサブ先 チェック
				End If
				' When the backup shares the file's folder, its name must differ from the
				' original. With HowTo 0, "page.html" becomes "page.BAK", or "page.BAK001" when
				' AutoBackupFiles is 3, and "README" becomes "README.BAK". HowTo 1 and 2 append to
				' the whole name. An unknown HowTo leaves tStr empty.
				If LCase(RemoteDir) = LCase(Dir1) Then		 'バックアップ先が同じならば
					tDir = InStrRev(tFilename, ".", , CompareMethod.Binary)
					If tDir = 0 Then
						Select Case BackupHowTo
							Case 0				 '.bakファイル
								If AutoBackupFiles = 3 Then
									tStr = tFilename & ".BAK001"
								Else
									tStr = tFilename & ".BAK"
								End If
							Case 1				 '_old_ファイル
								If AutoBackupFiles = 3 Then
									tStr = tFilename & ".BAK001"
								Else
									tStr = tFilename & ".BAK"
								End If
							Case 2				 '~ファイル
								If AutoBackupFiles = 3 Then
									tStr = tFilename & "~001"
								Else
									tStr = tFilename & "~"
								End If
							Case Else
						End Select
					Else
						Select Case BackupHowTo
							Case 0				 '.bakファイル
								If AutoBackupFiles = 3 Then
									tStr = Left(tFilename, tDir) & "BAK001"
								Else
									tStr = Left(tFilename, tDir) & "BAK"
								End If
							Case 1				 '_old_ファイル
								If AutoBackupFiles = 3 Then
									tStr = tFilename & ".BAK001"
								Else
									tStr = tFilename & ".BAK"
								End If
							Case 2				 '~ファイル
								If AutoBackupFiles = 3 Then
									tStr = tFilename & "~001"
								Else
									tStr = tFilename & "~"
								End If
							Case Else
						End Select
					End If
				Else
					' In a separate backup folder, HowTo 0 without series keeps the original name.
					' The other cases build the same suffixes as when the folder is shared.
					tDir = InStrRev(tFilename, ".", , CompareMethod.Binary)
					Select Case BackupHowTo
						Case 0				 '.bakファイル
							If AutoBackupFiles = 3 Then
								tStr = Left(tFilename, tDir) & "BAK001"
							Else
								tStr = tFilename
							End If
						Case 1				 '_old_ファイル
							If AutoBackupFiles = 3 Then
								tStr = tFilename & ".BAK001"
							Else
								tStr = tFilename & ".BAK"
							End If
						Case 2				 '~ファイル
							If AutoBackupFiles = 3 Then
								tStr = tFilename & "~001"
							Else
								tStr = tFilename & "~"
							End If
						Case Else
					End Select
				End If

				'■アップロードする
				Dir2 = ""
				' Series rotation, e.g. SeriesCount 3 and tStr "page.BAK001". The last three
				' characters are cut, leaving base "…\page.BAK". At 3, an existing "page.BAK003"
				' is deleted; tSeries is cleared after that first pass whether or not it existed.
				' Then 002 is renamed to 003 and 001 to 002, and the current file is copied to
				' 001. With SeriesCount 0 the loop does not run.
				If AutoBackupFiles = 3 Then
					If pclsFS.CheckFile(RemoteDir & "\" & tFilename) = True Then	'バックアップがある場合
						If BackupOpt = True Then																'バックアップオプションがON
							If pclsFS.CheckFile(Dir1 & "\" & tStr) = True Then				 '同バックアップファイルがある場合
								tSeries = True
								For tDir = SeriesCount To 1 Step -1
									Dir2 = Dir1 & "\" & tStr
									Dir2 = Mid(Dir2, 1, Len(Dir2) - 3)
									If pclsFS.CheckFile(Dir2 & Format(tDir, "000")) = True Then
										If tSeries = True Then
											pclsFS.DeleteFile(Dir2 & Format(tDir, "000"), clsFileSystem.FILEDELETEMODE.NoMessage)
											tSeries = False
										Else
											pclsFS.Rename(Dir2 & Format(tDir, "000"), Dir2 & Format(tDir + 1, "000"))
										End If
									End If
									If tSeries = True Then
										tSeries = False
									End If
								Next
								' The old file is copied to the backup before it is deleted, and
								' only then is the new file copied into place, so a failure
								' partway through still leaves the backup.
								FileCopy(RemoteDir & "\" & tFilename, Dir1 & "\" & tStr)
								pclsFS.DeleteFile(RemoteDir & "\" & tFilename, clsFileSystem.FILEDELETEMODE.NoMessage)
								FileCopy(NewFileName, RemoteDir & "\" & tFilename)
							Else
								FileCopy(RemoteDir & "\" & tFilename, Dir1 & "\" & tStr)
								pclsFS.DeleteFile(RemoteDir & "\" & tFilename, clsFileSystem.FILEDELETEMODE.NoMessage)
								FileCopy(NewFileName, RemoteDir & "\" & tFilename)
							End If
						Else																						'バックアップオプションがOFF
							FileCopy(NewFileName, RemoteDir & "\" & tFilename)
						End If
					Else																'バックアップがない場合
						FileCopy(NewFileName, RemoteDir & "\" & tFilename)
					End If
				Else
					' Single-generation backup: any earlier backup with the same name is deleted
					' first, so only the latest old copy is kept.
					If pclsFS.CheckFile(RemoteDir & "\" & tFilename) = True Then	'バックアップがある場合
						If BackupOpt = True Then																'バックアップオプションがON
							If pclsFS.CheckFile(Dir1 & "\" & tStr) = True Then				 '同バックアップファイルがある場合
								pclsFS.DeleteFile(Dir1 & "\" & tStr, clsFileSystem.FILEDELETEMODE.NoMessage)
								FileCopy(RemoteDir & "\" & tFilename, Dir1 & "\" & tStr)
								pclsFS.DeleteFile(RemoteDir & "\" & tFilename, clsFileSystem.FILEDELETEMODE.NoMessage)
								FileCopy(NewFileName, RemoteDir & "\" & tFilename)
							Else
								FileCopy(RemoteDir & "\" & tFilename, Dir1 & "\" & tStr)
								pclsFS.DeleteFile(RemoteDir & "\" & tFilename, clsFileSystem.FILEDELETEMODE.NoMessage)
								FileCopy(NewFileName, RemoteDir & "\" & tFilename)
							End If
						Else																						'バックアップオプションがOFF
							FileCopy(NewFileName, RemoteDir & "\" & tFilename)
						End If
					Else																'バックアップがない場合
						FileCopy(NewFileName, RemoteDir & "\" & tFilename)
					End If
				End If
			Case Else
				'************************************************************************************************************************
				'■フォルダーを作成する
				'バックアップタイプセット
				AutoBackupFiles = pclsHM.FileType_Backup(pclsHM.GetFileType(SaveURL))
				If AutoBackupFiles = 0 Then
					BackupOpt = False
				Else
					BackupOpt = True
					If pclsHM.IntensiveBackup() Then										'一括バックアップ設定が有効
						BackupPath = pclsHM.BackupPath												'現在のバックアップ先セット
					End If
				End If

				'アップ先のリモートディレクトリーを解析する
				CheckURL(SaveURL, URLP)
				' The file name is re-appended as in the branch above so the split on the last
				' "/" works the same either way.
				If URLP.Filename = "" Then
					RemoteDir = URLP.RemoteDir
				Else
					RemoteDir = URLP.RemoteDir & "/" & URLP.Filename
				End If
				tDir = InStrRev(RemoteDir, "/", , CompareMethod.Binary)
				tFilename = Mid(RemoteDir, tDir + 1)
				RemoteDir = Left(RemoteDir, tDir - 1)

				'ルートディレクトリーと同じかサブディレクトリーか調べる
				If Len(RemoteDir) < Len(SaveDir) Then																	'リモートディレクトリー文字数がルートディレクトリー文字数
					LocalSave = False
					Exit Function														'より小さければダウンロード対象でないため登録なし
				ElseIf Len(RemoteDir) = Len(SaveDir) Then																'リモートディレクトリー文字数とルートパス文字数が同じばあい
					If LCase(RemoteDir) <> LCase(SaveDir) Then							'リモートディレクトリー文字数とルートパス文字数が同じばあい
						LocalSave = False
						Exit Function
					End If
					RemoteDir = RootDir
					Dir1 = RemoteDir
				ElseIf LCase(RemoteDir) Like LCase(SaveDir) & "*" Then
					If Mid(RemoteDir, Len(SaveDir) + 1, 1) <> "/" Then
						LocalSave = False
						Exit Function
					End If

					''**********************************************************************************************************'
					RemoteDir = Mid(RemoteDir, Len(SaveDir) + 1)
					RemoteDir = ConvMacro(RemoteDir, "/", "\")
					If Left(RemoteDir, 1) = "\" Then
						RemoteDir = RootDir & RemoteDir
					Else
						RemoteDir = RootDir & "\" & RemoteDir
					End If
					Dir1 = RemoteDir
					'***********************************************************************************************************
				Else
					LocalSave = False
					Exit Function
				End If

				' A non-empty BackupPath replaces the mapped folder as the backup target.
				' Otherwise the backup sits beside the file.
				If BackupPath <> "" Then
					Dir1 = BackupPath
				End If
				If pclsFS.CheckFolder(RemoteDir) = False Then
					pclsFS.CreateFolder(RemoteDir)					'アップ先ルートディレクトリー チェック
				End If

				' In the same folder the extension is replaced with lowercase "bak" ("page.html"
				' becomes "page.bak"), or ".bak" is appended when there is none. In another folder
				' the original name is kept.
				If LCase(RemoteDir) = LCase(Dir1) Then		 'バックアップ先が同じならば
					tDir = InStrRev(tFilename, ".", , CompareMethod.Binary)
					If tDir = 0 Then
						tStr = tFilename & ".bak"
					Else
						tStr = Left(tFilename, tDir) & "bak"
					End If
				Else
					tStr = tFilename
				End If

				'■アップロードする
				If pclsFS.CheckFile(RemoteDir & "\" & tFilename) Then			 'バックアップがある場合
					If BackupOpt Then													'バックアップオプションがON
						' Here the backup folder is created only when a backup is really written.
						If pclsFS.CheckFolder(Dir1) = False Then
							pclsFS.CreateFolder(Dir1)					'アップ先ディレクトリーサブ先 チェック
						End If
						If pclsFS.CheckFile(Dir1 & "\" & tStr) Then				 '同バックアップファイルがある場合
							pclsFS.DeleteFile(Dir1 & "\" & tStr, clsFileSystem.FILEDELETEMODE.NoMessage)
							FileCopy(RemoteDir & "\" & tFilename, Dir1 & "\" & tStr)
							pclsFS.DeleteFile(RemoteDir & "\" & tFilename, clsFileSystem.FILEDELETEMODE.NoMessage)
							FileCopy(NewFileName, RemoteDir & "\" & tFilename)
						Else
							FileCopy(RemoteDir & "\" & tFilename, Dir1 & "\" & tStr)
							pclsFS.DeleteFile(RemoteDir & "\" & tFilename, clsFileSystem.FILEDELETEMODE.NoMessage)
							FileCopy(NewFileName, RemoteDir & "\" & tFilename)
						End If
					Else																															 'バックアップオプションがOFF
						FileCopy(NewFileName, RemoteDir & "\" & tFilename)
					End If
				Else		'バックアップがない場合
					FileCopy(NewFileName, RemoteDir & "\" & tFilename)
				End If
		'************************************************************************************************************************'
		End Select
		' No errors are caught in this function, so exceptions from the file calls reach the
		' caller and no value is returned.
		LocalSave = True
	End Function

End Module
