' Declares the Shlwapi SHAutoComplete call with its flag constants. The flags are OR-ed into
' dwFlags and passed with an edit control's window handle to turn on shell auto-completion for
' URLs or file paths in that box.
Imports Microsoft.Win32

Module basOldFunction

	'********************************************************************************************
	Public Declare Function SHAutoComplete Lib "Shlwapi.dll" (ByVal hwndEdit As Integer, ByVal dwFlags As Integer) As Integer
	Public Const SHACF_URLHISTORY As Integer = &H2						'URLオートコンプリート用を呼ぶ
	Public Const SHACF_URLMRU As Integer = &H4							'URL履歴リストを呼ぶ
	''' <summary>
	''' Combines history and most-recently-used URL sources into one value.
	''' </summary>
	Public Const SHACF_URLALL As Integer = (SHACF_URLHISTORY Or SHACF_URLMRU)	'URL履歴リストを呼ぶ
	Public Const SHACF_DEFAULT As Integer = &H0							'デフォルト(すべてオン)
	Public Const SHACF_FILESYSTEM As Integer = &H1
	Public Const SHACF_USETAB As Integer = &H8							'まだ候補がある時は、[Tab] を入力すればその候補を補完する。ポップアップの表示中、候補があるときには、最初の候補を、ステータスバーにテキストで表示する
	Public Const SHACF_FILESYS_ONLY As Integer = &H10
	Public Const SHACF_AUTOSUGGEST_FORCE_ON As Integer = &H10000000		'自動的に候補を表示する
	Public Const SHACF_AUTOSUGGEST_FORCE_OFF As Integer = &H20000000	'【無効】自動的に候補が表示されなくなる。 候補を表示させたくないときとか。
	Public Const SHACF_AUTOAPPEND_FORCE_ON As Integer = &H40000000		'【無効】候補が一つのときに、自動的に補完する
	''' <summary>
	''' &amp;H80000000 sets the top bit, so as an Integer this value is negative.
	''' </summary>
	Public Const SHACF_AUTOAPPEND_FORCE_OFF As Integer = &H80000000	'【無効】候補が一つのときに、自動的に補完される。 ステータスバーには、候補が表示される。 [Tab]を入れた場合には、Windows2000にかかわらず、その候補を補完する。
	'********************************************************************************************
End Module
