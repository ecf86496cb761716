' Keeps two most-recent-first lists for the toolbar window: typed search terms and visited
' addresses. Each list lives in a module array, in numbered registry values and in a combo box.
' Each Set routine merges a new entry into its array and rewrites the registry values. The
' matching Load routine reads those values back into the array and the combo box, so Set must run
' before Load for a new entry to show. StartInetSearch drives both pairs: it builds the search
' URL, records the term, records the URL and then sends command 4113 to HMT_HWnd.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Module basToolbarWindowFunction
	
	
	''' <summary>
	''' Address history with the most recent entry at index 0. Slots run 0 to 50, but the loader
	''' fills at most 0 to 49, and the first empty slot marks the end.
	''' </summary>
	Private parrstrHistory(50) As String
	''' <summary>
	''' Search-term history, with the same layout and end rule as parrstrHistory.
	''' </summary>
	Private parrstrSeaHistory(50) As String
	
	Public Sub ToolbarWinInit()

	End Sub
	''' <summary>
	''' Places a toolbar window inside the editor's window: GWL_STYLE (-16) set to WS_CHILD, then
	''' SetParent. Without user32 the framework's window layer reparents a window of this process.
	''' </summary>
	Public Sub SetToolbarParent(ByVal AForm As Form, ByVal ParentHwnd As Integer)
		Try
			SetWindowLong(AForm.Handle.ToInt32, -16, &H40000000)
			SetParent(AForm.Handle.ToInt32, ParentHwnd)
		Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
			' Control.FromHandle yields Nothing unless the handle belongs to a control of this
			' process, so in the fallback any other parent is left alone.
			If Control.FromHandle(New IntPtr(ParentHwnd)) Is Nothing Then Exit Sub
			' XplatUI is not public, so its static SetParent is found and called through
			' reflection, with both handles passed as IntPtr.
			GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUI").GetMethod("SetParent", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, New Object() {AForm.Handle, New IntPtr(ParentHwnd)})
		End Try
	End Sub
	Public Sub LoadSeaHistory()
		Dim rstrKey As String
		Dim lngI As Integer
		Dim rstrValue As String
		rstrKey = ""
		lngI = 0
		rstrValue = ""
		
		' Leaves the list untouched when GetFormObject returns Nothing, before pfrmToolbarWin is
		' used.
		If GetFormObject(WindowsKind.NAME_TOOLBARWIN, "ToolbarWin") Is Nothing Then Exit Sub
		
		Array.Clear(parrstrSeaHistory, 0, parrstrSeaHistory.Length)
		' The typed text is kept here and put back after the items are cleared and reloaded, so
		' rebuilding the list does not lose what was entered.
		rstrKey = pfrmToolbarWin.SearchBox.Text
		
		pfrmToolbarWin.SearchBox.Items.Clear()
		pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
		pclsREG.SubKey = "Software\Evdeza\DalreLio\HTTP\_SeaHistory"
		' Values are named "0" to "49", and reading stops at the first empty one; SetSearchHistory
		' also stops writing at its first empty slot, so there are no gaps.
		For lngI = 0 To 49
			pclsREG.GetValue(CStr(lngI), "", rstrValue)
			If rstrValue = "" Then Exit For
			parrstrSeaHistory(lngI) = rstrValue
			pfrmToolbarWin.SearchBox.Items.Add(rstrValue)
			rstrValue = ""
		Next 
		If rstrKey <> "" Then
			pfrmToolbarWin.SearchBox.Text = rstrKey
		End If
	End Sub
	Public Sub SetSearchHistory(ByVal NewKey As String)
		Dim arrstrWork(50) As String
		Dim rstrWork As String
		Dim llngCnt As Integer
		Dim llngCnt2 As Integer
		rstrWork = ""
		llngCnt = 0
		llngCnt2 = 0
		' The old list is copied aside and the live array is cleared, then the array is rebuilt
		' with NewKey first.
		Call Array.Copy(parrstrSeaHistory, arrstrWork, parrstrSeaHistory.Length)
		Array.Clear(parrstrSeaHistory, 0, parrstrSeaHistory.Length)
		rstrWork = Join(arrstrWork, ",")
		
		' InStr runs on the comma-joined list with text comparison, so this is a case-insensitive
		' substring test. With no match, every old entry shifts down one slot; otherwise old
		' entries equal to NewKey (ignoring case) are dropped. Example: list b, a with NewKey "A"
		' gives A, b.
		If InStr(1, rstrWork, NewKey, CompareMethod.Text) = 0 Then
			parrstrSeaHistory(0) = NewKey
			For llngCnt = 0 To arrstrWork.Length - 2
				parrstrSeaHistory(llngCnt + 1) = arrstrWork(llngCnt)
			Next 
		Else
			parrstrSeaHistory(0) = NewKey
			llngCnt2 = 1
			For llngCnt = 0 To arrstrWork.Length - 2
				If LCase(arrstrWork(llngCnt)) <> LCase(NewKey) Then
					parrstrSeaHistory(llngCnt2) = arrstrWork(llngCnt)
					llngCnt2 = llngCnt2 + 1
				End If
			Next 
		End If
		
		pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
		pclsREG.SubKey = "Software\Evdeza\DalreLio\HTTP"
		' The whole subkey is deleted first so values from a longer earlier list do not survive.
		' The array is then written as values "0", "1", and so on, up to its first empty slot.
		pclsREG.DeleteSubKey("_SeaHistory")
		
		pclsREG.SubKey = "Software\Evdeza\DalreLio\HTTP\_SeaHistory"
		For llngCnt = 0 To UBound(parrstrHistory)
			If parrstrSeaHistory(llngCnt) = "" Then Exit For
			pclsREG.SetValue(CStr(llngCnt), parrstrSeaHistory(llngCnt))
		Next llngCnt
	End Sub
	
	
	
	Public Sub StartInetSearch(ByVal SearchString As String)
		Dim rstrURL As String
		
		rstrURL = ""
		' An empty term does nothing: no URL is built, no history is recorded and no command is
		' sent.
		If SearchString = "" Then Exit Sub
		
		GetFormObject(WindowsKind.NAME_TOOLBARWIN, "ToolbarWin")
		BreakHttpLoadFile()
		' With SearchSiteOpt 1, the user's URL template is used, with %1 replaced by the term
		' encoded using code SearchSiteCharset + 1. Otherwise a built-in site chosen by SearchSite
		' is used with encoding code 3, and unlisted values fall back to the same URL as case 1.
		If EnvValue.SearchSiteOpt = 1 Then
			rstrURL = pclsSYS.URLEncode(SearchString, EnvValue.SearchSiteCharset + 1)
			rstrURL = ConvMacro(EnvValue.SearchSiteURL, "%1", rstrURL)
		Else
			Select Case EnvValue.SearchSite
				Case 1
					rstrURL = pclsSYS.URLEncode(SearchString, 3)
					rstrURL = "https://search.yahoo.co.jp/search?p=" & rstrURL
				Case 3 'Excite
					rstrURL = pclsSYS.URLEncode(SearchString, 3)
					rstrURL = "https://websearch.excite.co.jp/?q=" & rstrURL
				Case 5 '楽天
					rstrURL = pclsSYS.URLEncode(SearchString, 3)
					rstrURL = "https://websearch.rakuten.co.jp/WebIS?enc=UTF-8&qt=" & rstrURL
				Case 7 'bing
					rstrURL = pclsSYS.URLEncode(SearchString, 3)
					rstrURL = "https://www.bing.com/search?q=" & rstrURL
				Case Else
					rstrURL = pclsSYS.URLEncode(SearchString, 3)
					rstrURL = "https://search.yahoo.co.jp/search?p=" & rstrURL
			End Select
		End If
		' The history is written and then reloaded, so the search box list shows the new term at
		' the top while keeping its text.
		SetSearchHistory(SearchString)
		LoadSeaHistory()
		
		Call InfoErrorLog("TBBAS:SIS:AC")
		' The address bar text is set before LoadToolbarHistory, which saves and restores that
		' text, so the new URL stays shown after the list reloads.
		pfrmToolbarWin.AddressBar.Text = rstrURL
		Call SetToolbarHistory(pfrmToolbarWin.AddressBar.Text)
		Call LoadToolbarHistory()
		Call pclsHM.SendCommand(HMT_HWnd, 4113, 0)
	End Sub
	'履歴セット
	Public Sub LoadToolbarHistory()
		Dim rstrKey As String
		Dim lngI As Integer
		Dim rstrValue As String
		rstrKey = ""
		lngI = 0
		rstrValue = ""
		
		If GetFormObject(WindowsKind.NAME_TOOLBARWIN, "ToolbarWin") Is Nothing Then Exit Sub
		
		' Uses the same load pattern as LoadSeaHistory, but reads the _History subkey into
		' parrstrHistory and the address bar list.
		Array.Clear(parrstrHistory, 0, parrstrHistory.Length)
		rstrKey = pfrmToolbarWin.AddressBar.Text
		
		pfrmToolbarWin.AddressBar.Items.Clear()
		pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
		pclsREG.SubKey = "Software\Evdeza\DalreLio\HTTP\_History"
		For lngI = 0 To 49
			pclsREG.GetValue(CStr(lngI), "", rstrValue)
			If rstrValue = "" Then Exit For
			parrstrHistory(lngI) = rstrValue
			pfrmToolbarWin.AddressBar.Items.Add(rstrValue)
			rstrValue = ""
		Next 
		Call InfoErrorLog("TBBAS:LTH:AC")
		If rstrKey <> "" Then
			pfrmToolbarWin.AddressBar.Text = rstrKey
		End If
	End Sub
	Public Sub SetToolbarHistory(ByVal NewURL As String)
		Dim arrstrWork(50) As String
		Dim rstrWork As String
		Dim llngCnt As Integer
		Dim llngCnt2 As Integer
		rstrWork = ""
		llngCnt = 0
		llngCnt2 = 0
		' Merges NewURL into the list exactly as SetSearchHistory merges a search term.
		Call Array.Copy(parrstrHistory, arrstrWork, parrstrHistory.Length)
		Array.Clear(parrstrHistory, 0, parrstrHistory.Length)
		rstrWork = Join(arrstrWork, ",")
		
		If InStr(1, rstrWork, NewURL, CompareMethod.Text) = 0 Then
			parrstrHistory(0) = NewURL
			For llngCnt = 0 To arrstrWork.Length - 2
				parrstrHistory(llngCnt + 1) = arrstrWork(llngCnt)
			Next 
		Else
			parrstrHistory(0) = NewURL
			llngCnt2 = 1
			For llngCnt = 0 To arrstrWork.Length - 2
				If LCase(arrstrWork(llngCnt)) <> LCase(NewURL) Then
					parrstrHistory(llngCnt2) = arrstrWork(llngCnt)
					llngCnt2 = llngCnt2 + 1
				End If
			Next 
		End If
		
		' From here on registry errors are ignored, so a failure while clearing or writing does
		' not stop the remaining steps.
		On Error Resume Next
		
		pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
		pclsREG.SubKey = "Software\Evdeza\DalreLio\HTTP\_History"
		Dim parrValueNames() As String
		' Old values are removed one by one by name rather than by deleting the subkey, stopping
		' at the first empty name.
		parrValueNames = pclsREG.GetValueNames()
		If Not parrValueNames Is Nothing Then
			For llngCnt = 0 To parrValueNames.Length - 1
				If parrValueNames(llngCnt) = "" Then Exit For 'URLがないというのは履歴がない場合
				pclsREG.DeleteKey(parrValueNames(llngCnt))
			Next llngCnt
		End If
		
		pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
		pclsREG.SubKey = "Software\Evdeza\DalreLio\HTTP\_History"
		For llngCnt = 0 To UBound(parrstrHistory)
			' Writing ends at the first empty slot by leaving the sub.
			If parrstrHistory(llngCnt) = "" Then Exit Sub
			pclsREG.SetValue(CStr(llngCnt), parrstrHistory(llngCnt))
		Next llngCnt
		
		
		On Error GoTo 0
	End Sub
	
End Module
