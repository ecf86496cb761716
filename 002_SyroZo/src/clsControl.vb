' Helpers for Windows Forms layout: standard sizes that scale together, walking controls, placing
' popup help, reading a window title, and saving or restoring a form's bounds. The four size
' properties multiply fixed base pixel values by the public SIZEPARAM, so changing SIZEPARAM
' rescales BUTTONWIDTH, BUTTONHEIGHT and both margins at once, and GetMaxButtonWidth compares
' against those scaled values. SaveFormRect and SetFormRect work as a pair on pclsREG, writing and
' reading values named Left, Top, Width and Height under the current-user subkey RegKey\FormName.
' A form saved with LTPOINT stores no size, so only ALLPOINT brings Width and Height back.
Imports System
Imports System.Collections.Generic

Imports System.Runtime.InteropServices

Public Class clsControl

  ' *** ‹éŒ`‚Ì‹­§ˆÚ“®ƒ‚[ƒh
  '     ¥ ‘SÀ•WŒÅ’è
  '     ¥ ¶ã’¸“_ÀWŒÅ’è
  Public Enum SFRMODE
    ''' <summary>
    ''' ALLPOINT saves and restores position and size; LTPOINT saves and restores only the top-left
    ''' position.
    ''' </summary>
    ALLPOINT = 0
    LTPOINT = 1
  End Enum

  Private mintNodeIndex As Integer
  ''' <summary>
  ''' Base margins and button sizes in pixels at SIZEPARAM = 1; read them through the matching
  ''' properties, which apply the scale.
  ''' </summary>
  Private mintFORMMARGIN As Integer = 12
  Private mintFORMMARGIN_H As Integer = 6
  Private mintFORMMARGIN_W As Integer = 24

  Private mintBUTTONHEIGHT As Integer = 21
  Private mintBUTTONWIDTH As Integer = 88

  ''' <summary>
  ''' Scale factor used by every size property; the Double product is converted back to Integer on
  ''' return with round-to-even, e.g. BUTTONHEIGHT at 1.5 is 21 * 1.5 = 31.5, which gives 32.
  ''' </summary>
  Public SIZEPARAM As Double = 1

  ''' <summary>
  ''' ANSI variant of the Win32 call: it copies the title into the preallocated string, and the
  ''' length argument caps how many characters it may write.
  ''' </summary>
  Private Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As Integer, ByVal lpString As String, ByVal cch As Integer) As Integer

  ''' <summary>
  ''' Depth-first, pre-order walk: each child is added before its own descendants, and top itself is
  ''' not included. E.g. a form holding a Panel that contains a Button yields {Panel, Button}, and a
  ''' control with no children yields an empty array.
  ''' </summary>
  Public Function GetAllControls(ByVal top As Control) As Control()
    Dim res As New ArrayList

    For Each node As Control In top.Controls
      res.Add(node)
      res.AddRange(GetAllControls(node))
    Next

    Return DirectCast(res.ToArray(GetType(Control)), Control())
  End Function

  ''' <summary>
  ''' Chooses where the help text appears: at the mouse pointer when it is over ctrl's client area,
  ''' otherwise at the bottom centre of ctrl.
  ''' </summary>
  Public Sub ShowPopupHelp(ByVal HP As HelpProvider, ByVal ctrl As Control)
    Dim ptMouse As Point = Control.MousePosition
    '     • [Œ»İW
    Dim ptControl As Point = ctrl.PointToClient(ptMouse)
    '     • Œ»İW‚Æ’²”õw•ñ‚Ì—L–³‚ğ”½“]
    Dim isClctHlp As Boolean = ctrl.ClientRectangle.Contains(ptControl)

    ' Outside the client area the anchor is (Width / 2, Height) in client coordinates, e.g. (50,
    ' 20) for a 100 x 20 control. It is converted to screen coordinates because ShowPopup takes a
    ' screen point, which Control.MousePosition already is.
    If isClctHlp Then
      '     • Œ»İˆÊ’u‚É•\¦
      Help.ShowPopup(ctrl, HP.GetHelpString(ctrl), ptMouse)
    Else
      '     • ‘ÎÛƒRƒ“ƒgƒ[ƒ‹‚Ì‰º’[ƒZƒ“ƒ^[‚É•\¦
      '       ¥ Œ»ÛAW
      Dim ptControlS As Point = New Point(ctrl.Size.Width / 2, ctrl.Size.Height)
      '       ¥ Œ»ÛAWE  ƒXƒNƒŠ[ƒ“À•W‚Ö•ÏŠ·
      Dim ptZoomS As Point = ctrl.PointToScreen(ptControlS)
      '     • •\¦
      Help.ShowPopup(ctrl, HP.GetHelpString(ctrl), ptZoomS)
    End If
  End Sub

  '-----------------------------------------------------
  ' Function >> BUTTONWIDTH
  ' Func Type >> プロパティ・Integer
  ' func which is to take >> 標準ボタンの幅を取得する
  '-----------------------------------------------------
  Public ReadOnly Property BUTTONWIDTH() As Integer
    Get
      ' With SIZEPARAM = 1.25 this returns 88 * 1.25 = 110.
      Return mintBUTTONWIDTH * SIZEPARAM ' ----- 標準ボタンの幅を返す

    End Get
  End Property


  '-----------------------------------------------------
  ' Function >> BUTTONHEIGHT
  ' Func Type >> プロパティ・Integer
  ' func which is to take >> 標準ボタンの高さを取得する
  '-----------------------------------------------------
  Public ReadOnly Property BUTTONHEIGHT() As Integer
    Get
      Return mintBUTTONHEIGHT * SIZEPARAM ' ----- 標準ボタンの高さを返す

    End Get
  End Property


  '-----------------------------------------------------
  ' Function >> FORMMARGIN_W
  ' Func Type >> プロパティ・Integer
  ' func which is to take >> 標準フォーム余白-横幅の取得
  '-----------------------------------------------------
  Public ReadOnly Property FORMMARGIN_W() As Integer
    Get
      Return mintFORMMARGIN_W * SIZEPARAM ' ----- 標準フォーム余白-横幅を返す

    End Get
  End Property

  '-----------------------------------------------------
  ' Function >> FORMMARGIN_H
  ' Func Type >> プロパティ・Integer
  ' func which is to take >> 標準フォーム余白-縦幅の取得
  '-----------------------------------------------------
  Public ReadOnly Property FORMMARGIN_H() As Integer
    Get
      Return mintFORMMARGIN_H * SIZEPARAM ' ----- 標準フォーム余白-縦幅を返す

    End Get
  End Property

  '-----------------------------------------------------
  ' Function >> FORMMARGIN
  ' Func Type >> プロパティ・Integer
  ' func which is to take >> 標準フォーム余白幅の取得
  '-----------------------------------------------------
  Public ReadOnly Property FORMMARGIN() As Integer
    Get
      ' All four margin and size properties follow the same rule, so a SIZEPARAM change never
      ' needs the base fields touched.
      Return mintFORMMARGIN * SIZEPARAM ' ----- 標準フォーム余白幅を返す

    End Get
  End Property

  '-----------------------------------------------------
  ' Function >> GetMaxButtonWidth
  ' Func Type >> ファンクション・Integer
  ' func which is to take >> 標準ボタンより幅の長いボタンが存在する場合、最大幅を返す
  ' Argument >> AForm:対象Form
  '             DLabel:サイズ設定用ラベル
  ' Return >> 最大幅（標準ボタン幅以下の場合は-1）
  '-----------------------------------------------------
  Public Function GetMaxButtonWidth(ByVal AForm As Form, ByVal DLabel As Label) As Integer
    Dim dVal As Control = Nothing
    Dim intMaxW As Integer = 0
    Dim dL As Label = Nothing

    intMaxW = 0
    dL = DLabel
    ' The label serves as a ruler: with AutoSize on, setting its Text resizes it to fit, and its
    ' Width plus FORMMARGIN is the width a button needs. The label is left holding the last
    ' button's text.
    DLabel.AutoSize = True
    DLabel.Text = ""
    ' Only direct children of AForm are scanned; buttons inside panels or group boxes are not
    ' measured, whereas GetAllControls would reach them.
    For Each dVal In AForm.Controls
      If (TypeOf dVal Is Button) Then
        DLabel.Text = dVal.Text
        If (intMaxW < DLabel.Width + FORMMARGIN()) Then
          intMaxW = DLabel.Width + FORMMARGIN()
        End If
      End If
      dVal = Nothing

    Next
    DLabel = dL

    ' Returns a width only when some button needs more than the scaled standard width, e.g. a
    ' label width of 95 plus a margin of 12 gives 107 > 88. Otherwise it returns -1, including for
    ' a form without buttons, so callers keep BUTTONWIDTH.
    If (intMaxW > BUTTONWIDTH()) Then
      Return intMaxW
    Else
      Return -1
    End If

  End Function


  '-----------------------------------------------------
  ' Function >> GetWindowTitle
  ' Func Type >> Function・String
  ' func which is to take >> ウィンドウタイトル名を取得する
  ' Argument >> AHandle:対象ハンドル
  ' Return >> タイトル
  '-----------------------------------------------------
  Public Function GetWindowTitle(ByVal AHandle As Object) As String
    Dim ret As String = ""
    Dim lngRet As Integer = 0
    ' Buffer of 256 null characters; the title is whatever comes before the first null left in it.
    ret = New String(vbNullChar, 256)
    lngRet = GetWindowText(AHandle, ret, ret.Length)
    ' E.g. a title of Main leaves nulls from position 5, so InStr returns 5 and Left keeps 4
    ' characters. A zero result converts to False and gives an empty string.
    lngRet = InStr(1, ret, vbNullChar, CompareMethod.Text)
    If (lngRet) Then
      Return Left(ret, lngRet - 1)
    Else
      Return ""
    End If

  End Function


  '-----------------------------------------------------
  ' Function >> SetFormRect
  ' Func Type >> •
  ' Function・sub
  '-----------------------------------------------------
  Public Sub SetFormRect(ByVal RegKey As String, ByRef AForm As Form, ByVal Mode As SFRMODE)
    ' Values live under RegKey\FormName, so two forms with the same Name share one stored
    ' rectangle.
    Dim lngS1 As String = RegKey & "\" & AForm.Name
    Dim lngL As Integer = 0
    Dim lngT As Integer = 0
    Dim lngW As Integer = 0
    Dim lngH As Integer = 0

    Const LEFT As String = "Left"
    Const TOP As String = "Top"
    Const WIDTH As String = "Width"
    Const HEIGHT As String = "Height"

    '* レジストリキーセット
    pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
    pclsREG.SubKey = lngS1


    Select Case Mode
      Case SFRMODE.ALLPOINT
        ' The default size is three quarters of the primary screen's working area, e.g. a working
        ' width of 1920 gives 1440.
        lngW = CInt(Screen.PrimaryScreen.WorkingArea.Width * 0.75)
        lngH = CInt(Screen.PrimaryScreen.WorkingArea.Height * 0.75)
        pclsREG.GetValue(WIDTH, lngW, AForm.Width)
        pclsREG.GetValue(HEIGHT, lngH, AForm.Height)
        ' The centring default uses AForm.Width and Height as they stand after the two size calls
        ' above, e.g. a working width of 1920 and a form width of 800 give (1920 - 800) / 2 = 560.
        lngL = CInt((Screen.PrimaryScreen.WorkingArea.Width - AForm.Width) / 2)
        lngT = CInt((Screen.PrimaryScreen.WorkingArea.Height - AForm.Height) / 2)
        pclsREG.GetValue(LEFT, lngL, AForm.Left)
        pclsREG.GetValue(TOP, lngT, AForm.Top)


      ' LTPOINT touches only Left and Top, so the form keeps whatever size it already has.
      Case SFRMODE.LTPOINT
        lngL = CInt((Screen.PrimaryScreen.WorkingArea.Width - AForm.Width) / 2)
        lngT = CInt((Screen.PrimaryScreen.WorkingArea.Height - AForm.Height) / 2)
        pclsREG.GetValue(LEFT, lngL, AForm.Left)
        pclsREG.GetValue(TOP, lngT, AForm.Top)


    End Select
  End Sub

  '-----------------------------------------------------
  ' Function >> SaveFormRect
  ' Func Type >> Function・String
  '-----------------------------------------------------
  Public Sub SaveFormRect(ByVal RegKey As String, ByRef AForm As Form, ByVal Mode As SFRMODE)
    ' Must be called with the same RegKey and form Name as SetFormRect. The literal value names
    ' written here must stay equal to the constants SetFormRect reads.
    Dim lngRet As String = RegKey & "\" & AForm.Name
    '* レジストリキーセット
    pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
    pclsREG.SubKey = lngRet

    Select Case Mode
      Case SFRMODE.ALLPOINT
        pclsREG.SetValue("Left", AForm.Left)
        pclsREG.SetValue("Top", AForm.Top)
        pclsREG.SetValue("Width", AForm.Width)
        pclsREG.SetValue("Height", AForm.Height)

      Case SFRMODE.LTPOINT
        pclsREG.SetValue("Left", AForm.Left)
        pclsREG.SetValue("Top", AForm.Top)

    End Select

  End Sub

  '-----------------------------------------------------
  ' Function >> Move
  ' Func Type >> Function・String
  '-----------------------------------------------------
  Public Sub Move(ByVal AControl As Object, _
                  ByVal X As Integer, _
                  ByVal Y As Integer, _
                  ByVal Width As Integer, _
                  ByVal Height As Integer)
    ' Passing -1 for any argument keeps the control's current value, so -1 cannot be used as a
    ' real coordinate or size. E.g. Move(btn, -1, 40, 100, -1) keeps X and Height and sets Y = 40
    ' and Width = 100. AControl is Object, so member access is late-bound: any object with
    ' Location and Size properties works, and a missing member fails only at run time.
    Dim DPoint As New Point
    Dim DSize As New Size
    DPoint.X = CInt(AControl.Location.X)
    If X <> -1 Then
      DPoint.X = X
    End If

    DPoint.Y = CInt(AControl.Location.Y)
    If Y <> -1 Then
      DPoint.Y = Y
    End If
    DSize.Width = CInt(AControl.Size.Width)
    If Width <> -1 Then
      DSize.Width = Width
    End If
    DSize.Height = CInt(AControl.Size.Height)
    If Height <> -1 Then
      DSize.Height = Height
    End If
    AControl.location = DPoint
    AControl.size = DSize
  End Sub

  '-----------------------------------------------------
  ' Function >> GetListViewSelectIndex
  ' Func Type >> ファンクション・Integer
  ' func which is to take >> リストビューから選択されているインデックスを取得する
  ' Argument >> AListView
  ' Return >> 選択インデックス（未選択時は-1）
  '-----------------------------------------------------
  Public Function GetListViewSelectIndex(ByVal AListView As ListView) As Integer
    Dim num As Integer = 0
    Dim slc As ListView.SelectedIndexCollection = Nothing
    Dim dVal As Integer = -1

    ' Returns the first index the collection yields. If nothing is selected, the loop body never
    ' runs and dVal keeps its initial -1.
    slc = AListView.SelectedIndices
    For Each dVal In slc
      num = dVal
      Return num
    Next

    Return dVal

  End Function


End Class
