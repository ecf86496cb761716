' Gathers form helpers: layout sizes scaled by SIZEPARAM, reading a window title, listing nested
' controls, showing popup help, moving controls, measuring button text and keeping a form's
' position in the registry through the shared pclsREG. SetFormRect and SaveFormRect both use the
' subkey RegKey\FormName, so they need the same RegKey and Mode. Option Compare Text makes string
' comparisons in this class ignore case.
Option Compare Text
Option Strict Off
Option Explicit On
Public Class clsControl
	
	Private mintNodeIndex As Integer '現在チェック中のノード
	
	''' <summary>
	''' ALLPOINT covers left, top, width and height; LTPOINT covers only left and top.
	''' </summary>
	Public Enum SFRMODE
		ALLPOINT = 0
		LTPOINT = 1
	End Enum
	
	
	''' <summary>
	''' These are unscaled sizes set in New. Each property returns its value times SIZEPARAM through
	''' CInt, which rounds halves to even: at 1.5, BUTTONHEIGHT is 34.5, which becomes 34.
	''' </summary>
	Private mintFORMMARGIN As Integer
	Private mintFORMMARGIN_H As Integer
	Private mintFORMMARGIN_W As Integer
	Private mintBUTTONHEIGHT As Integer
	Private mintBUTTONWIDTH As Integer
	
	''' <summary>
	''' Scale factor, 1 after New. The properties read it on each call, so changing it changes all
	''' five at once.
	''' </summary>
	Public SIZEPARAM As Double
	
	Private Declare Ansi Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As Integer, ByVal lpString As String, ByVal cch As Integer) As Integer
	
	Public Sub New()

		'初期化ルーチン
		mintFORMMARGIN = 12
		mintFORMMARGIN_H = 6
		mintFORMMARGIN_W = 24
		mintBUTTONHEIGHT = 23
		mintBUTTONWIDTH = 88
		SIZEPARAM = 1
	End Sub
	
	'ウィンドウの文字列を取得する
	Public Function GetWindowTitle(ByVal AHandle As Object) As String
		Dim rstrTitle As String
		Dim lngLen As Integer
		
		rstrTitle = ""
		lngLen = 0
		
		' A 256-character buffer of NULs for the ANSI call to fill; the title ends at the first
		' NUL.
		rstrTitle = New String(Chr(0), 256)
		Try
			lngLen = GetWindowText(AHandle, rstrTitle, Len(rstrTitle))
		Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
			' No user32: the title of a window of this process.
			Dim ctlWindow As System.Windows.Forms.Control = System.Windows.Forms.Control.FromHandle(New IntPtr(CInt(AHandle)))
			' A NUL is appended so the trim below works as it does after the API call. If the
			' handle is not found, the buffer stays all NULs and the title comes back empty.
			If ctlWindow IsNot Nothing Then rstrTitle = ctlWindow.Text & Chr(0)
		End Try
		lngLen = InStr(1, rstrTitle, Chr(0))
		If lngLen Then
			GetWindowTitle = Left(rstrTitle, lngLen - 1)
		Else
			GetWindowTitle = ""
		End If
	End Function
	
	Public Function GetAllControls(ByVal top As System.Windows.Forms.Control) As System.Windows.Forms.Control()
		'すべてのコントロールを格納したコレクションを作成
		Dim controls As New System.Collections.ArrayList()
		'すべてのコントロールを調べる
		Dim c As System.Windows.Forms.Control
		' Walks depth first, adding each control before its children; top itself is not included.
		' Example: a form holding a panel that holds a button gives panel, button.
		For Each c In top.Controls
			'コレクションに追加
			controls.Add(c)
			'再帰する
			controls.AddRange(GetAllControls(c))
		Next c
		Return CType(controls.ToArray(GetType(System.Windows.Forms.Control)), System.Windows.Forms.Control())
	End Function 'GetAllControls
	'ポップアップヘルプを表示する
	Public Sub ShowPopupHelp(ByVal HP As System.Windows.Forms.HelpProvider, ByVal ctrl As System.Windows.Forms.Control)

		'カーソルの位置にポップアップを表示する
		Dim p As System.Drawing.Point = System.Windows.Forms.Control.MousePosition
		'クライアントエリアのどこにあるかを調べる
		'（ここではクライアントエリアにマウスカーソルがある時だけに表示）
		Dim pos As System.Drawing.Point = ctrl.PointToClient(p)
		' Inside the client area the popup opens at the cursor. Otherwise it opens below the
		' middle of the control, for example at client point (50, 20) for a 100 by 20 control,
		' converted to screen coordinates.
		If ctrl.ClientRectangle.Contains(pos) Then
			'カーソルの位置にポップアップ表示
			System.Windows.Forms.Help.ShowPopup(ctrl, HP.GetHelpString(ctrl), p)
		Else
			'カーソル位置はコントロールの下の真中あたりにする
			Dim pos2 As New System.Drawing.Point(CInt(ctrl.Size.Width / 2), ctrl.Size.Height)
			'コントロールの左上隅を原点としたスクリーン座標に変換
			Dim p2 As System.Drawing.Point = ctrl.PointToScreen(pos2)
			'ポップアップを表示する
			System.Windows.Forms.Help.ShowPopup(ctrl, HP.GetHelpString(ctrl), p2)
		End If
	End Sub
	
	Public ReadOnly Property BUTTONWIDTH() As Integer
		Get
			Return CInt(mintBUTTONWIDTH * SIZEPARAM)
		End Get
	End Property
	
	Public ReadOnly Property BUTTONHEIGHT() As Integer
		Get
			Return CInt(mintBUTTONHEIGHT * SIZEPARAM)
		End Get
	End Property
	
	Public ReadOnly Property FORMMARGIN_W() As Integer
		Get
			Return CInt(mintFORMMARGIN_W * SIZEPARAM)
		End Get
	End Property
	
	Public ReadOnly Property FORMMARGIN_H() As Integer
		Get
			Return CInt(mintFORMMARGIN_H * SIZEPARAM)
		End Get
	End Property
	
	Public ReadOnly Property FORMMARGIN() As Integer
		Get
			Return CInt(mintFORMMARGIN * SIZEPARAM)
		End Get
	End Property
	
	Public Sub SetFormRect(ByVal RegKey As String, ByRef AForm As System.Windows.Forms.Form, ByVal Mode As SFRMODE)
		Dim rstrSubKey As String
		Dim rlngLeft As Integer
		Dim rlngTop As Integer
		Dim rlngWidth As Integer
		Dim rlngHeight As Integer
		
		rstrSubKey = (RegKey & "\") & AForm.Name
		rlngLeft = 0
		rlngTop = 0
		rlngWidth = 0
		rlngHeight = 0
		
		pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
		pclsREG.SubKey = rstrSubKey
		
		Select Case Mode
			Case SFRMODE.ALLPOINT
				' Defaults are three quarters of the primary working area. Each form property goes
				' in GetValue's receiving argument and, passed ByRef, is written back. Size is
				' read first so the centred Left and Top defaults use it: a 1600 by 900 area with
				' nothing stored gives 1200 by 675 at 200, 112, since 112.5 rounds to even.
				rlngWidth = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width * 0.75
				rlngHeight = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height * 0.75
				pclsREG.GetValue("Width", rlngWidth, AForm.Width)
				pclsREG.GetValue("Height", rlngHeight, AForm.Height)
				rlngLeft = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - AForm.Width) / 2
				rlngTop = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - AForm.Height) / 2
				pclsREG.GetValue("Left", rlngLeft, AForm.Left)
				pclsREG.GetValue("Top", rlngTop, AForm.Top)
			Case SFRMODE.LTPOINT
				rlngLeft = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - AForm.Width) / 2
				rlngTop = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - AForm.Height) / 2
				pclsREG.GetValue("Left", rlngLeft, AForm.Left)
				pclsREG.GetValue("Top", rlngTop, AForm.Top)
		End Select
	End Sub
	
	Public Sub SaveFormRect(ByVal RegKey As String, ByRef AForm As System.Windows.Forms.Form, ByVal Mode As SFRMODE)
		Dim rstrSubKey As String
		
		rstrSubKey = (RegKey & "\") & AForm.Name
		
		pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
		pclsREG.SubKey = rstrSubKey
		
		Select Case Mode
			Case SFRMODE.ALLPOINT
				' Writes to the same subkey that SetFormRect reads.
				pclsREG.SetValue("Left", AForm.Left)
				pclsREG.SetValue("Top", AForm.Top)
				pclsREG.SetValue("Width", AForm.Width)
				pclsREG.SetValue("Height", AForm.Height)
			Case SFRMODE.LTPOINT
				pclsREG.SetValue("Left", AForm.Left)
				pclsREG.SetValue("Top", AForm.Top)
		End Select
	End Sub
	
	
	''' <summary>
	''' A value of -1 keeps the current one, so -1 cannot be set as a real coordinate or size.
	''' AControl is late bound, so any object with Location and Size works. Example: Move(c, -1, 10)
	''' changes only Y.
	''' </summary>
	Public Sub Move(ByVal AControl As Object, ByVal X As Integer, ByVal Y As Integer, Optional ByVal Width As Integer = -1, Optional ByVal Height As Integer = -1)
		
		Dim curloc As New System.Drawing.Point()
		Dim cursize As New System.Drawing.Size()
		
		curloc.X = AControl.Location.X
		If X <> -1 Then curloc.X = X
		curloc.Y = AControl.Location.Y
		If Y <> -1 Then curloc.Y = Y
		
		cursize.Width = AControl.Size.Width
		If Width <> -1 Then cursize.Width = Width
		cursize.Height = AControl.Size.Height
		If Height <> -1 Then cursize.Height = Height
		
		AControl.location = curloc
		AControl.size = cursize
		
	End Sub
	
	Public Function GetMaxButtonWidth(ByVal AForm As System.Windows.Forms.Form, ByVal DLabel As System.Windows.Forms.Label) As Integer
		Dim rcndControl As System.Windows.Forms.Control
		Dim rfrmLabel As System.Windows.Forms.Label
		Dim rlngMax As Integer
		rcndControl = Nothing
		rfrmLabel = Nothing
		rlngMax = 0
		
		rfrmLabel = DLabel
		' DLabel acts as a measuring label: with AutoSize on, its Width follows each button's
		' text. It keeps the last button's text afterwards.
		DLabel.AutoSize = True
		DLabel.Text = ""
		' Only buttons placed directly on AForm are measured, not buttons inside containers.
		For Each rcndControl In AForm.Controls
			If TypeOf rcndControl Is System.Windows.Forms.Button Then
				DLabel.Text = rcndControl.Text
				If rlngMax < (DLabel.Width + FORMMARGIN) Then
					rlngMax = DLabel.Width + FORMMARGIN
				End If
			End If
			rcndControl = Nothing
		Next 
		DLabel = rfrmLabel
		' At SIZEPARAM 1, text 80 wide gives 92, which exceeds BUTTONWIDTH 88 and is returned.
		' Text 70 wide gives 82, so the result is -1.
		If rlngMax > BUTTONWIDTH Then
			GetMaxButtonWidth = rlngMax
		Else
			GetMaxButtonWidth = -1
		End If
		
	End Function
	
	Public Function GetListViewSelectIndex(ByVal AListView As System.Windows.Forms.ListView) As Integer
		Dim rselIndices As System.Windows.Forms.ListView.SelectedIndexCollection
		Dim rintSelected As Integer
		rselIndices = Nothing
		rintSelected = -1
		
		rselIndices = AListView.SelectedIndices
		Dim i As Object
		' Returns the first entry of SelectedIndices, or -1 when nothing is selected.
		For Each i In rselIndices
			rintSelected = i
			GetListViewSelectIndex = rintSelected
			Exit For
		Next 
		GetListViewSelectIndex = rintSelected
		
	End Function
	
End Class
