Imports System.Text

''' <summary>
''' Shows one HTML form from pstrFormBuf(pintFWFormIndex) as Windows Forms controls on HTMLPanel.
''' Every control it creates gets a row in the hidden TagList and the same index in marrControls.
''' That shared row index is the only link between a control and its tag type, name and values.
''' Results go back through pintFWResult: 0 when closed, 1 after a submit, 2 after a location
''' button. The URL goes into pstrFWTrueURL and the POST query into pstrFWQueryString.
''' </summary>
Public Class FormWin

    ''' <summary>
    ''' Holds what SetDialogShowMode returned on load; FormClosing undoes the mode only when it was
    ''' 1.
    ''' </summary>
    Private mintHMWindowMode As Integer = 0

    ''' <summary>
    ''' TagList row of the default (Enter) button, or -1 when the form has none.
    ''' SetFirstFocusControl sets it; Enter in a text box and focus leaving a text area use it.
    ''' </summary>
    Public mintDBIndex As Integer = -1

    ''' <summary>
    ''' Rectangle of the editor window, read on load. It is clamped to at most 75% of the primary
    ''' screen and to at least 400 by 270, or it is a centred 75% area when the window cannot be
    ''' read. Its Width is the right-hand limit for wrapping labels, moving text boxes and drawing
    ''' rules. Its Height decides in SetFinalForm whether the page must scroll, and Left and Top
    ''' anchor the dialog 33 pixels in.
    ''' </summary>
    Public mrectHM As HMRECT = Nothing
    ''' <summary>
    ''' Runs parallel to the TagList rows: element i holds the control built for row i, and hidden
    ''' fields leave their element Nothing. The array has 501 slots (0 to 500), enlarged before a
    ''' longer form is built to one slot for each of its characters, as each row takes at least one.
    ''' </summary>
    Public marrControls(500) As Control

    ''' <summary>
    ''' Attributes of the form tag read most recently by GetFormParam. Every &lt;form&gt; tag met in
    ''' the buffer overwrites all three fields, so with several form tags the last one wins.
    ''' SetFinalForm makes Action absolute, and every submit uses it as the target.
    ''' </summary>
    Structure FORMPARAM
        Dim Action As String        'アクションURL
        ''' <summary>
        ''' Kept as written in the tag and compared in lower case at submit time. Only "post" sends
        ''' a POST; an empty or any other value takes the GET path.
        ''' </summary>
        Dim Method As String        'メソッド
        Dim FormName As String      'フォーム名
    End Structure

    ''' <summary>
    ''' Integer pixel rectangle, used both for the editor window bounds and for the fallback screen
    ''' area that FormWin_Load computes.
    ''' </summary>
    Structure HMRECT
        Dim Left As Integer
        Dim Top As Integer
        Dim Width As Integer
        Dim Height As Integer
    End Structure

    ''' <summary>
    ''' Chooses which type code and default caption SetButtonControl writes. MakeForm maps the type=
    ''' values of &lt;button&gt; and &lt;input&gt; onto these four cases, and IMAGE is only reached
    ''' from input type=image.
    ''' </summary>
    Private Enum BUTTON_TYPE
        BUTTON = 0
        SUBMIT = 1
        IMAGE = 2
        RESET = 3
    End Enum

    ''' <summary>
    ''' HTMLButton_Click reads the method and the action URL from here. SetFinalForm replaces Action
    ''' with the resolved URL once per build, and a GET submit appends the query to it before
    ''' returning it.
    ''' </summary>
    Public mFormValue As FORMPARAM

    ''' <summary>
    ''' First focusable form control found by SetFirstFocusControl, or Nothing when the form has
    ''' none. Timer3_Tick stops at once when it is Nothing, so such a form never starts the
    ''' automatic submit through Timer2.
    ''' </summary>
    Public mctlFirstControl As Control
    ''' <summary>
    ''' Type codes stored as text in TagList SubItems(1); handlers read them back with CInt, so
    ''' every row needs this column.
    ''' </summary>
    Private Const TAGTYPE = 100             '通常文字列タグ
    ''' <summary>
    ''' Link label. SubItems(4) holds the href of a real link. Labels split off when long text wraps
    ''' also get this code, but with only empty name and value columns.
    ''' </summary>
    Private Const TAGTYPE_A = 101           'ＡタグのHREF指定
    ''' <summary>
    ''' Also used for text areas, so submit reads .Text from every TextBox row of this type,
    ''' one-line or multi-line.
    ''' </summary>
    Private Const TAGTYPE_TEXT = 102        'textタグ
    Private Const TAGTYPE_RADIO = 103       'radioタグ
    Private Const TAGTYPE_CHECK = 104       'checkboxタグ
    ''' <summary>
    ''' The first submit or image row becomes AcceptButton and sets mintDBIndex. At submit, a submit
    ''' button's name and caption are sent only for the button that was pressed.
    ''' </summary>
    Private Const TAGTYPE_SUBMIT = 105      'submitタグ
    Private Const TAGTYPE_RESET = 106       'resetタグ
    ''' <summary>
    ''' Plain buttons act only when the tag carries location=. SubItems(4) then holds the word
    ''' location and SubItems(5) the URL.
    ''' </summary>
    Private Const TAGTYPE_BUTTON = 107      'ボタンタグ
    Private Const TAGTYPE_LIST = 108        'リストタグ
    ''' <summary>
    ''' Combo rows are the only rows whose text is the control name followed by the array index in
    ''' brackets.
    ''' </summary>
    Private Const TAGTYPE_COMBO = 109       'コンボボックス
    ''' <summary>
    ''' Hidden rows have the row text NONE and no control; the value to send sits in SubItems(3).
    ''' </summary>
    Private Const TAGTYPE_HIDDEN = 110      'hiddenタグ
    ''' <summary>
    ''' Sent at submit as name.x and name.y click coordinates instead of its caption.
    ''' </summary>
    Private Const TAGTYPE_IMAGEBUTTON = 111 'ImageButtonタグ

    ''' <summary>
    ''' Layout works in rows of this many pixels: a control on row n sits at n * 22, centred with
    ''' (22 - height) / 2. Scroll bar values are counted in these rows.
    ''' </summary>
    Private Const HTML_LINE_HIGHT = 22      '行間が「１」の時のピクセル数
    ''' <summary>
    ''' Pixels per character for size= and cols=; size=30 gives 180 pixels.
    ''' </summary>
    Private Const HTML_LINE_WIDTH = 6         '１文字の幅ピクセル数

    ''' <summary>
    ''' Control names are these prefixes plus the index in their own array, such as HTMLButton3.
    ''' HTMLButton_Click finds a button's TagList row by comparing its name with the row text.
    ''' </summary>
    Private Const TAGNAME_HTMLLABEL = "HTMLLabel"
    Private Const TAGNAME_HTMLHR = "HTMLHR"
    Private Const TAGNAME_HTMLRADIO = "HTMLRadio"
    Private Const TAGNAME_HTMLTEXT = "HTMLText"
    ''' <summary>
    ''' Radio groups live in these panels, one panel per HTML name. The panels also take the text
    ''' runs that SetTextControl places beside a radio.
    ''' </summary>
    Private Const TAGNAME_OPTPANEL = "OptPanel"
    Private Const TAGNAME_HTMLCHECK = "HTMLCheck"
    Private Const TAGNAME_HTMLBUTTON = "HTMLButton"
    Private Const TAGNAME_HTMLAREA = "HTMLArea"
    Private Const TAGNAME_HTMLList = "HTMLList"
    Private Const TAGNAME_HTMLCombo = "HTMLCombo"

    'クラス内変数
    Private mstrFormBuf As String = ""          'CROSS用HTML文字列
    ''' <summary>
    ''' intNowLine is the layout row being filled, and intEscLine is the first row below everything
    ''' placed so far. EscLine runs ahead of NowLine when a taller control, such as a text area,
    ''' list or wrapped label, sits on the current row. A line break moves NowLine to EscLine, or
    ''' one row down when the two are equal.
    ''' </summary>
    Private intNowLine As Integer = 0           'CROSS書き込み時の行数カウント
    ''' <summary>
    ''' Counts up once for every control created, so the Tab order follows the order of the tags in
    ''' the form buffer. It is reset to 0 before each build.
    ''' </summary>
    Private intTabIndex As Integer = 0          'TAB順番インデックス
    ''' <summary>
    ''' Set True after a radio or text box so the next radio or text run is placed beside it in the
    ''' radio panel; most other tags set it False.
    ''' </summary>
    Private bolRadioFlg As Boolean = False      '連続するラジオボタン指定フラグ（次の行に行くかを判定するのに使う）
    ''' <summary>
    ''' Holds the last tag MakeForm read. Text runs also pass it to SetTextControl, which reads it
    ''' only for links.
    ''' </summary>
    Private strTempTag As String = ""           '一時的なタグ格納用変数
    ''' <summary>
    ''' Panel of the radio group being laid out. It stays set until InitValue, and SetTextControl
    ''' checks it for every run of text.
    ''' </summary>
    Private ctlNowOP As Panel = Nothing         '一時的コントロール変数（ラジオボタンコントロール作成時に使用）
    ''' <summary>
    ''' Receives the index in whichever control array the last SetXxx routine extended. It is only
    ''' meaningful right after such a call and is unrelated to TagList row numbers.
    ''' </summary>
    Private intObjectIndex As Integer = 0       'オブジェクトインデックス
    ''' <summary>
    ''' Pixel x where the next control on the current row starts. Zero means the row is still empty,
    ''' and break tags and rules use that to decide whether to move down at all.
    ''' </summary>
    Private intNowCols As Integer = 0           '現在カラム位置
    ''' <summary>
    ''' Largest right edge, in pixels, that any control has reached so far. SetFinalForm makes
    ''' HTMLPanel this wide plus 8.
    ''' </summary>
    Private intMaxCols As Integer = 0           '最大カラム数
    Private intEscLine As Integer = 0           '退避用現在行数
    ''' <summary>
    ''' Raw type= attribute of the current input or button tag, compared in lower case. It is empty
    ''' when the tag has no type, and input tags treat that as text.
    ''' </summary>
    Private strType As String = ""               'タグの解析用
    ''' <summary>
    ''' Index of the radio panel created last. SetRadioControl sets it to the array length before
    ''' growing OptPanel by one slot.
    ''' </summary>
    Private intOPIndex As Integer = 0           'オプションパネル作成時のインデックス
    ''' <summary>
    ''' Records the Enabled state of the last reset button built. SetFinalForm reads it to decide
    ''' whether Escape should close the dialog instead of resetting.
    ''' </summary>
    Private bolResetKeyFlg As Boolean = False   'リセットボタンを操作不能にするか？

    '各コントロール用配列(1)
    Private arrctlHTMLLabel() As System.Windows.Forms.Label = Nothing
    Private arrctlHTMLHR() As System.Windows.Forms.Label = Nothing
    Private arrctlHTMLRadio() As System.Windows.Forms.RadioButton = Nothing
    Private arrctlHTMLText() As TextBox = Nothing
    Private arrctlOptPanel() As Panel = Nothing
    Private arrctlHTMLCheck() As CheckBox = Nothing
    Private arrctlHTMLButton() As Button = Nothing
    Private arrctlHTMLArea() As TextBox = Nothing
    Private arrctlHTMLList() As ListBox = Nothing
    Private arrctlHTMLCombo() As ComboBox = Nothing

    'SPANタグを取り除く
    Private Function CutSpanTag(ByVal BaseString As String) As String
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim strTemp As String = ""

        strTemp = BaseString
        ' Each pass removes the first opening span tag still left and then searches again from the
        ' start.
        Do
            i = InStr(1, LCase(strTemp), "<span", CompareMethod.Text)
            If i = 0 Then Exit Do
            j = InStr(i, LCase(strTemp), ">", CompareMethod.Text)
            strTemp = Mid(strTemp, 1, i - 1) & Mid(strTemp, j + 1)
        Loop
        ' Closing tags are removed in a second pass, after all opening tags are gone.
        Do
            i = InStr(1, LCase(strTemp), "</span>", CompareMethod.Text)
            If i = 0 Then Exit Do
            strTemp = Mid(strTemp, 1, i - 1) & Mid(strTemp, i + Len("</span>"))
        Loop
        CutSpanTag = strTemp
    End Function

    'FormDWin表示
    '（コントロールを作成する為のプロシージャをCall）
    Sub MakeForm(ByVal RefreshFlg As Boolean)
        Dim strTitleTemp As String = ""
        Dim intTempIndex As Integer = 0    '一時的なインデックス

        'フォーム作成とそれに必要な変数の初期化
        InitValue()
        SetDefSize()

        'ウインドウタイトルの設定
        strTitleTemp = Me.Text

        Cursor.Current = Cursors.WaitCursor
        'InitForm初期化
        InitFormControl()

        'CopyFormBuffer
        mstrFormBuf = pstrFormBuf(pintFWFormIndex)
        intNowLine = 0

        '文字コード変換
        mstrFormBuf = CutCrlf(mstrFormBuf, pintFWCharset)
        'SPANタグのカット
        mstrFormBuf = CutSpanTag(mstrFormBuf)

        intTabIndex = 0
        ' The progress range is set only on the first build, to the buffer length, so the bar's
        ' value can be the number of characters used up so far.
        If RefreshFlg = False Then
            'まいど変更するのも、もったいない
            pfrmFormDWin.PBar.Minimum = 0
            pfrmFormDWin.PBar.Maximum = Len(mstrFormBuf)
        End If

        If UBound(marrControls) < Len(mstrFormBuf) Then ReDim Preserve marrControls(Len(mstrFormBuf))
        ' Each pass removes either one tag or one run of text from the front of mstrFormBuf, and
        ' the SetXxx routines may remove more. The loop ends when the buffer is used up.
        Do Until mstrFormBuf = ""

            If RefreshFlg = False Then
                'プログレスダイアログのプログレスバー更新
                With pfrmFormDWin
                    .PBar.Value = .PBar.Maximum - Len(mstrFormBuf)
                    ' The loop only runs on a non-empty buffer, so Maximum is at least 1 here.
                    ' With Maximum 2000 and 500 characters left, Value is 1500 and the label shows
                    ' "75%".
                    .Label1.Text = CStr(Int(.PBar.Value / .PBar.Maximum * 100)) & "%"
                End With
                ' Lets the progress dialog repaint between items; input events are also handled
                ' here while the form is being built.
                Application.DoEvents()
            End If

            ' A '<' at the front marks a tag; anything else is text up to the next '<'.
            If Mid(mstrFormBuf, 1, 1) = "<" Then
                '１文字目が「<」つまり、タグの場合
                Dim intTagEnd As Integer = 0       'タグの最後の文字位置
                intTagEnd = GetHTMLTagEnd(mstrFormBuf)
                ' When no '>' follows, intTagEnd is one past the end, so the rest of the buffer is
                ' handled as this tag and the loop ends after it.
                If intTagEnd = 0 Then      '閉じのタグが出てこない場合
                    Exit Do
                End If
                ' Entity codes inside the tag are converted before matching. Attribute values read
                ' later therefore contain "&&" where the HTML had &amp;, and several routines turn
                ' that back into "&".
                strTempTag = CheckHTMLTag(Mid(mstrFormBuf, 1, intTagEnd))
                '使用済みフォームバッファの排除
                mstrFormBuf = Mid(mstrFormBuf, intTagEnd + 1)

                '各タグの種類で処理を変更
                If LCase(Mid(strTempTag, 1, 5)) = "<form" Then
                    'form tag
                    bolRadioFlg = False '行改行フラグセット
                    ' Every form tag overwrites mFormValue; the action is resolved against
                    ' pstrFWBaseURL later, in SetFinalForm.
                    GetFormParam(strTempTag, pstrFWBaseURL)                             'フォームパラメ－タの取得
                ElseIf LCase(Mid(strTempTag, 1, 4)) = "<br>" Or LCase(Mid(strTempTag, 1, 6)) = "<br />" Or LCase(Mid(strTempTag, 1, 5)) = "</tr>" Or LCase(Mid(strTempTag, 1, 4)) = "</p>" Or LCase(Mid(strTempTag, 1, 4)) = "<div" Or LCase(Mid(strTempTag, 1, 6)) = "</div>" Or LCase(Mid(strTempTag, 1, 4)) = "<dd>" Or LCase(Mid(strTempTag, 1, 4)) = "<em>" Or LCase(Mid(strTempTag, 1, 4)) = "<dt>" Then        'br tag
                    bolRadioFlg = False     '行改行フラグセット
                    If intNowCols <> 0 Then
                        If intNowLine = intEscLine Then
                            intNowLine = intEscLine + 1
                            intEscLine = intNowLine
                        Else
                            intNowLine = intEscLine
                        End If
                        intNowCols = 0         '改行の場合カラム数
                    End If
                ElseIf LCase(Mid(strTempTag, 1, 3)) = "<hr" Then                                'hrタグ
                    ' A rule always leaves the next item at column 0 of a new row.
                    SetHRControl(mstrFormBuf, strTempTag, ctlNowOP, arrctlHTMLHR, intObjectIndex, intTabIndex, bolRadioFlg, intNowCols, intMaxCols, intNowLine, intEscLine)
                ElseIf LCase(Mid(strTempTag, 1, 7)) = "<script" Then
                    bolRadioFlg = False         '行改行フラグセット
                    ' Drops everything up to and including the closing tag. If there is none, the
                    ' script or style body stays in the buffer and is read as text.
                    intTagEnd = CInt(InStr(1, LCase(mstrFormBuf), "</script>", CompareMethod.Text))
                    If intTagEnd <> 0 Then
                        mstrFormBuf = Mid(mstrFormBuf, intTagEnd + CInt(Len("</script>")))
                    End If
                ElseIf LCase(Mid(strTempTag, 1, 6)) = "<style" Then
                    bolRadioFlg = False         '行改行フラグセット
                    intTagEnd = CInt(InStr(1, LCase(mstrFormBuf), "</style>", CompareMethod.Text))
                    If intTagEnd <> 0 Then
                        mstrFormBuf = Mid(mstrFormBuf, intTagEnd + CInt(Len("</style>")))
                    End If
                ElseIf LCase(Mid(strTempTag, 1, 6)) = "<label" Then
                    ' A label tag acts only when a radio button is the newest row. Otherwise the
                    ' tag is dropped and its content is read as usual.
                    SetLabelText(mstrFormBuf, strTempTag, ctlNowOP, arrctlHTMLRadio, intObjectIndex, intTabIndex, bolRadioFlg, intNowCols, intMaxCols, intNowLine, intEscLine)
                ElseIf LCase(Mid(strTempTag, 1, 9)) = "<textarea" Then
                    ' The text area removes its content, up to and including the closing tag, from
                    ' the buffer.
                    SetAreaControl(mstrFormBuf, strTempTag, ctlNowOP, arrctlHTMLArea, intObjectIndex, intTabIndex, bolRadioFlg, intNowCols, intMaxCols, intNowLine, intEscLine)
                ElseIf LCase(Mid(strTempTag, 1, 7)) = "<button" Then        'buttonタグ
                    bolRadioFlg = False         '行改行フラグセット
                    '属性を取り出す
                    strType = GetTagElement(strTempTag, "type=")
                    ' A <button> with no type or an unknown type is built as a submit button. The
                    ' last argument True makes its caption come from the content up to </button>.
                    Select Case LCase(strType)
                        Case "submit"
                            SetButtonControl(mstrFormBuf, strTempTag, ctlNowOP, arrctlHTMLButton, intObjectIndex, intTabIndex, bolRadioFlg, intNowCols, intMaxCols, intNowLine, intEscLine, BUTTON_TYPE.SUBMIT, bolResetKeyFlg, True)
                        Case "reset"
                            SetButtonControl(mstrFormBuf, strTempTag, ctlNowOP, arrctlHTMLButton, intObjectIndex, intTabIndex, bolRadioFlg, intNowCols, intMaxCols, intNowLine, intEscLine, BUTTON_TYPE.RESET, bolResetKeyFlg, True)
                        Case "button"
                            SetButtonControl(mstrFormBuf, strTempTag, ctlNowOP, arrctlHTMLButton, intObjectIndex, intTabIndex, bolRadioFlg, intNowCols, intMaxCols, intNowLine, intEscLine, BUTTON_TYPE.BUTTON, bolResetKeyFlg, True)
                        Case Else
                            SetButtonControl(mstrFormBuf, strTempTag, ctlNowOP, arrctlHTMLButton, intObjectIndex, intTabIndex, bolRadioFlg, intNowCols, intMaxCols, intNowLine, intEscLine, BUTTON_TYPE.SUBMIT, bolResetKeyFlg, True)
                    End Select
                ElseIf LCase(Mid(strTempTag, 1, 7)) = "<input " Then          'inputタグ
                    '属性を取り出す
                    strType = GetTagElement(strTempTag, "type=")
                    ' Unknown input types become text boxes. type="file" creates nothing and only
                    ' ends the row grouping. Hidden fields get a TagList row but no control.
                    Select Case LCase(strType)
                        Case "file"                                           'input type="file" の処理
                            bolRadioFlg = False         '行改行フラグセット
                        Case "hidden"
                            ' Hidden fields add a row but do not move the layout.
                            SetHIDDENTag(strTempTag)
                        Case "text", ""          'input type="text" に対する処理（TextBoxコントロールの作成）
                            SetTextBoxControl(mstrFormBuf, strTempTag, ctlNowOP, arrctlHTMLText, intObjectIndex, intTabIndex, bolRadioFlg, intNowCols, intMaxCols, intNowLine, intEscLine, False, False)
                        Case "password"
                            SetTextBoxControl(mstrFormBuf, strTempTag, ctlNowOP, arrctlHTMLText, intObjectIndex, intTabIndex, bolRadioFlg, intNowCols, intMaxCols, intNowLine, intEscLine, False, True)
                        Case "submit"
                            SetButtonControl(mstrFormBuf, strTempTag, ctlNowOP, arrctlHTMLButton, intObjectIndex, intTabIndex, bolRadioFlg, intNowCols, intMaxCols, intNowLine, intEscLine, BUTTON_TYPE.SUBMIT, bolResetKeyFlg, False)
                        Case "image"
                            SetButtonControl(mstrFormBuf, strTempTag, ctlNowOP, arrctlHTMLButton, intObjectIndex, intTabIndex, bolRadioFlg, intNowCols, intMaxCols, intNowLine, intEscLine, BUTTON_TYPE.IMAGE, bolResetKeyFlg, False)
                        Case "reset"
                            SetButtonControl(mstrFormBuf, strTempTag, ctlNowOP, arrctlHTMLButton, intObjectIndex, intTabIndex, bolRadioFlg, intNowCols, intMaxCols, intNowLine, intEscLine, BUTTON_TYPE.RESET, bolResetKeyFlg, False)
                        Case "button"
                            SetButtonControl(mstrFormBuf, strTempTag, ctlNowOP, arrctlHTMLButton, intObjectIndex, intTabIndex, bolRadioFlg, intNowCols, intMaxCols, intNowLine, intEscLine, BUTTON_TYPE.BUTTON, bolResetKeyFlg, False)
                        Case "checkbox"
                            'チェックボックスコントロールの作成
                            SetCheckBoxControl(mstrFormBuf, strTempTag, ctlNowOP, arrctlHTMLCheck, intObjectIndex, intTabIndex, bolRadioFlg, intNowCols, intMaxCols, intNowLine, intEscLine)
                        Case "radio"            'radioボタン（オプトンボタン）コントロールの作成の場合
                            SetRadioControl(mstrFormBuf, strTempTag, ctlNowOP, arrctlHTMLRadio, intObjectIndex, intTabIndex, bolRadioFlg, intNowCols, intMaxCols, intNowLine, intEscLine, arrctlOptPanel, intOPIndex)
                        Case Else
                            SetTextBoxControl(mstrFormBuf, strTempTag, ctlNowOP, arrctlHTMLText, intObjectIndex, intTabIndex, bolRadioFlg, intNowCols, intMaxCols, intNowLine, intEscLine, False, False)
                    End Select
                ElseIf LCase(Mid(strTempTag, 1, 3)) = "<a " Then
                    ' A link becomes a label whose text runs to </a>; True selects the link
                    ' handling in SetTextControl.
                    SetTextControl(mstrFormBuf, strTempTag, ctlNowOP, arrctlHTMLLabel, intObjectIndex, intTabIndex, bolRadioFlg, intNowCols, intMaxCols, intNowLine, intEscLine, True)
                ElseIf LCase(Mid(strTempTag, 1, 7)) = "<select" Then    'セレクトタグの場合
                    bolRadioFlg = False         '行改行フラグセット
                    ' size greater than 1 builds a ListBox; size 1, 0, missing or non-numeric (Val
                    ' gives 0) builds a drop-down combo.
                    intTempIndex = CInt(Val(GetTagElement(strTempTag, "size=")))
                    If intTempIndex > 1 Then
                        'リストボックスコントロールの作成
                        SetListBoxControl(mstrFormBuf, strTempTag, ctlNowOP, arrctlHTMLList, intObjectIndex, intTabIndex, bolRadioFlg, intNowCols, intMaxCols, intNowLine, intEscLine)
                    Else
                        'コンボボックスの作成
                        SetComboBoxControl(mstrFormBuf, strTempTag, ctlNowOP, arrctlHTMLCombo, intObjectIndex, intTabIndex, bolRadioFlg, intNowCols, intMaxCols, intNowLine, intEscLine)
                    End If
                End If
            Else                      '１文字目が「<」でない=テキスト部分処理
                ' Text outside tags; the previous tag is passed along but only read when ATagFlg
                ' is True.
                SetTextControl(mstrFormBuf, strTempTag, ctlNowOP, arrctlHTMLLabel, intObjectIndex, intTabIndex, bolRadioFlg, intNowCols, intMaxCols, intNowLine, intEscLine, False)
            End If
        Loop
        ' From here on, a runtime error in the finishing steps moves on to the next statement
        ' instead of being raised.
        On Error Resume Next        '仮対応

        'フォーム作成後処理
        If intNowLine <> intEscLine Then intNowLine = intEscLine
        ' Rows are counted to EscLine so tall controls on the last row are included, plus two rows
        ' of bottom space. EscLine 10 gives an HTMLPanel of (10 + 2) * 22 = 264 pixels.
        intNowLine = intNowLine + 2

        ' Must run before SetFinalForm: it sets CancelButton to the first reset button, and
        ' SetFinalForm keeps that only while the last reset button parsed is enabled.
        SetFirstFocusControl()
        ' Sizes the panels and window from the widest edge and the row count, places the key
        ' buttons, sets CancelButton and the paging keys, and resolves the action URL.
        SetFinalForm(intMaxCols, intNowLine, bolResetKeyFlg, RefreshFlg)

        'ウインドウタイトルの設定
        Me.Text = strTitleTemp
        Cursor.Current = Cursors.Default
    End Sub

    '変数の初期化
    Private Sub InitValue()

        intNowLine = 0                      'CROSS書き込み時の行数カウント
        intTabIndex = 0                     'TAB順番インデックス
        bolRadioFlg = False                 '連続するラジオボタン指定フラグ（次の行に行くかを判定するのに使う）
        intObjectIndex = 0                  'オブジェクトインデックス
        intNowCols = 0                      '現在カラム位置
        intMaxCols = 0                      '最大カラム数
        intEscLine = 0                      '退避用現在行数
        intOPIndex = 0                      'オプションパネル作成時のインデックス
        bolResetKeyFlg = False              'リセットボタンを操作不能にするか？

        ' Cleared so that no text in the new form is attached to a radio panel of the previous
        ' one.
        ctlNowOP = Nothing                  '一時的コントロールの初期化
        arrctlHTMLLabel = Nothing           'ラベルコントロール配列の初期化
        arrctlHTMLHR = Nothing              'HTMLHRコントロール配列の初期化
        arrctlHTMLRadio = Nothing           'ラジオコントロール配列の初期化
        arrctlHTMLText = Nothing            'テキストコントロール配列の初期化
        arrctlOptPanel = Nothing            'オプションパネル配列の初期化
        arrctlHTMLCheck = Nothing           'CheckBoxコントロール配列の初期化
        arrctlHTMLButton = Nothing          'ボタンコントロール配列の初期化
        arrctlHTMLArea = Nothing            'テキストエリアコントロール配列の初期化
        arrctlHTMLList = Nothing            'リストボックス
        arrctlHTMLCombo = Nothing           'コンボボックス
    End Sub

    'input tag type=hiddenタグの処理
    Private Sub SetHIDDENTag(ByVal TempTag As String)
        Dim strName As String = ""          'パラメータの名前
        Dim strValue As String = ""         'パラメータの値
        Dim NowLI As System.Windows.Forms.ListViewItem = Nothing
        'フォームセクションのデフォルトの入力値を取得する
        Dim intFormIndex As String = CStr(pintFWFormIndex) & "_" & pstrReferer
        Dim strTempValue As String = ""

        'タグのnameを取得
        strName = GetTagElement(TempTag, "name=")

        'タグのvalueを取得
        strValue = GetTagElement(TempTag, "value=").Replace("&&", "&")

        '取得したパラメータをタグリストに登録する
        NowLI = TagList.Items.Add("NONE")
        NowLI.SubItems.Add(CStr(TAGTYPE_HIDDEN))
        NowLI.SubItems.Add(strName)
        NowLI.SubItems.Add(strValue)

        strTempValue = ""
        '入力値の初期値をセットする
        If NowLI.SubItems(2).Text <> "" Then
            ' The store is consulted only when the field has a name. An empty saved value keeps
            ' value=.
            strTempValue = basHTMLExp.GetFormValue(intFormIndex, NowLI.SubItems(2).Text)
        End If

        If strTempValue <> "" Then NowLI.SubItems(3).Text = strTempValue

        ' Hidden rows have no control; SetTextControl and InitFormControl test for Nothing when
        ' they scan marrControls.
        marrControls(NowLI.Index) = Nothing
    End Sub

    ''' <summary>
    ''' Ends the current row if it has content, then adds a 6-pixel bar and starts the next row at
    ''' column 0.
    ''' </summary>
    Private Sub SetHRControl(ByRef FormBuf As String, ByVal TempTag As String, ByRef NowOP As Panel, ByRef HTMLHR() As System.Windows.Forms.Label, ByRef ObjectIndex As Integer, ByRef TabIndex As Integer, ByRef RadioFlg As Boolean, ByRef NowCols As Integer, ByRef MaxCols As Integer, ByRef NowLine As Integer, ByRef EscLine As Integer)
        Dim NowLI As System.Windows.Forms.ListViewItem = Nothing

        ' A rule ends any radio grouping, so text after it is not placed beside a radio.
        RadioFlg = False

        'カラム位置
        If NowCols <> 0 Then
            If NowLine <> EscLine Then
                NowLine = EscLine
            Else
                NowLine = NowLine + 1
                EscLine = NowLine
            End If
        End If

        'HRコントロール作成
        If HTMLHR Is Nothing Then
            ' The new bar takes the next free slot. With three bars already made, ObjectIndex
            ' becomes 3 and the name ends in 3.
            ObjectIndex = 0
        Else
            ObjectIndex = HTMLHR.Length
        End If
        ReDim Preserve HTMLHR(ObjectIndex)
        HTMLHR(ObjectIndex) = New System.Windows.Forms.Label
        Me.HTMLPanel.Controls.Add(HTMLHR(ObjectIndex))
        With HTMLHR(ObjectIndex)
            .Name = TAGNAME_HTMLHR & ObjectIndex
            .Visible = True
            ' The bar spans the editor window width taken on load (mrectHM.Width), not the panel
            ' width.
            .SetBounds(0, NowLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - 6) / 2, Me.mrectHM.Width, 6)
            NowLI = Me.TagList.Items.Add(.Name)
            ' Keeps the row index and the marrControls index in step, as every control row must.
            Me.marrControls(NowLI.Index) = HTMLHR(ObjectIndex)
        End With
        ' The bar occupies its own row, so both row counters move one row past it.
        NowLine = NowLine + 1
        EscLine = NowLine
        NowCols = 0
    End Sub

    'label forが指定されている場合の処理
    Private Sub SetLabelText(ByRef FormBuf As String, ByVal TempTag As String, ByRef NowOP As Panel, ByRef HTMLRadio() As System.Windows.Forms.RadioButton, ByRef ObjectIndex As Integer, ByRef TabIndex As Integer, ByRef RadioFlg As Boolean, ByRef NowCols As Integer, ByRef MaxCols As Integer, ByRef NowLine As Integer, ByRef EscLine As Integer)
        Dim strForValue As String = ""     'Labelタグのfor=value
        Dim i As Integer = 0
        Dim j As Integer = 0
        'そのあぼーんパッチあて
        strForValue = GetTagElement(TempTag, "for=")
        ' With no rows yet there is no radio to attach the label to.
        If Me.TagList.Items.Count = 0 Then Exit Sub
        '       解析不充分な為
        Select Case CInt(Me.TagList.Items(Me.TagList.Items.Count - 1).SubItems(1).Text)
            Case TAGTYPE_RADIO
                If strForValue = "" Then
                    ' Finds the radio array slot whose name equals the newest row's text, that is,
                    ' the radio just made.
                    For i = 0 To Me.TagList.Items.Count - 1
                        If HTMLRadio(i).Name = Me.TagList.Items(Me.TagList.Items.Count - 1).Text Then Exit For
                    Next
                ElseIf strForValue = Me.TagList.Items(Me.TagList.Items.Count - 1).SubItems(4).Text Then
                    For i = 0 To Me.TagList.Items.Count - 1
                        If HTMLRadio(i).Name = Me.TagList.Items(Me.TagList.Items.Count - 1).Text Then Exit For
                    Next
                Else
                    Exit Sub
                End If
                If HTMLRadio.Length > i Then
                    ' Only text directly after the label tag is taken. When a tag follows instead,
                    ' nothing is consumed and the label content is parsed as usual.
                    If Mid(FormBuf, 1, 1) <> "<" Then
                        ' The text up to </label> is taken out of the buffer together with the
                        ' closing tag, and its entity codes are converted.
                        j = InStr(1, LCase(FormBuf), "</label>", CompareMethod.Text)
                        strForValue = Mid(FormBuf, 1, j - 1)
                        FormBuf = Mid(FormBuf, j + Len("</label>"))
                        strForValue = CheckHTMLTag(strForValue)
                        HTMLRadio(i).Text = strForValue
                        Me.DLabel.Text = ""
                        Me.DLabel.Text = strForValue
                        ' The radio's panel becomes the current radio panel, so text that follows
                        ' can still join it.
                        NowOP = CType(HTMLRadio(i).Parent, Panel)
                        If NowOP IsNot Nothing Then
                            ' Adds the same 55-pixel margin used for every measured caption in
                            ' this file.
                            If NowOP.Width < (HTMLRadio(i).Left + HTMLRadio(i).Width) Then NowOP.Width = (HTMLRadio(i).Left + HTMLRadio(i).Width + 55)
                        End If
                        ' The next item starts to the right of the radio, after the usual 55-pixel
                        ' margin and one more pixel. With Left 0 and Width 40, NowCols becomes 96.
                        NowCols = HTMLRadio(i).Left + HTMLRadio(i).Width + 55 + 1
                        If NowCols > MaxCols Then MaxCols = NowCols
                    End If
                End If
        End Select
    End Sub

    'textareaタグの処理
    Private Sub SetAreaControl(ByRef FormBuf As String, ByVal TempTag As String, ByRef NowOP As Panel, ByRef HTMLArea() As System.Windows.Forms.TextBox, ByRef ObjectIndex As Integer, ByRef TabIndex As Integer, ByRef RadioFlg As Boolean, ByRef NowCols As Integer, ByRef MaxCols As Integer, ByRef NowLine As Integer, ByRef EscLine As Integer)
        'フォームセクションのデフォルトの入力値を取得する
        Dim intFormIndex As String = CStr(pintFWFormIndex) & "_" & pstrReferer

        RadioFlg = False

        'Textareaコントロールの作成
        If HTMLArea Is Nothing Then
            ObjectIndex = 0
        Else
            ObjectIndex = HTMLArea.Length
        End If
        ReDim Preserve HTMLArea(ObjectIndex)
        HTMLArea(ObjectIndex) = New System.Windows.Forms.TextBox
        HTMLPanel.Controls.Add(HTMLArea(ObjectIndex))
        With HTMLArea(ObjectIndex)

            .Name = TAGNAME_HTMLAREA & ObjectIndex
            ' These two handlers clear and restore AcceptButton, so Enter types a line break
            ' inside the area instead of submitting.
            AddHandler .GotFocus, AddressOf HTMLArea_GotFocus
            AddHandler .LostFocus, AddressOf HTMLArea_LostFocus
            ' Tab order follows the tag order.
            .TabIndex = TabIndex
            TabIndex = TabIndex + 1
            .Visible = True
            .Multiline = True
            .ScrollBars = ScrollBars.Vertical
            ' Top is worked out from the default height, before rows= sets the real height. A tall
            ' area therefore grows downward from there, and the rows it covers are reserved
            ' through EscLine.
            .SetBounds(NowCols, NowLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - .Height) / 2, .Width, .Height)
            Dim NowLI As System.Windows.Forms.ListViewItem = Nothing
            NowLI = Me.TagList.Items.Add(.Name)
            Me.marrControls(NowLI.Index) = HTMLArea(ObjectIndex)
            ' Registered as TAGTYPE_TEXT, so submit and restore treat it like a one-line text box.
            NowLI.SubItems.Add(CStr(TAGTYPE_TEXT))
            ' The name goes to SubItems(2). Submit reads the control's Text, so no value column is
            ' stored.
            NowLI.SubItems.Add(GetTagElement(TempTag, "name="))
            Dim strTemp As String = ""
            strTemp = GetTagElement(TempTag, "cols=")
            ' Without cols= the width is 30 characters, 180 pixels.
            If strTemp = "" Then strTemp = "30"
            .Width = CInt(strTemp) * HTML_LINE_WIDTH                                            '幅の計算
            strTemp = GetTagElement(TempTag, "rows=")
            ' Without rows= the area is two text lines high.
            If strTemp = "" Then strTemp = "2"
            ' DLabel is AutoSize and hidden, so setting its Text resizes it, and its Width or
            ' Height gives the pixel size of that text in the dialog font. One full-width
            ' character makes DLabel.Height the height of one text line.
            DLabel.Text = "あ"
            ' The height is rows times one text line, and the width is cols times HTML_LINE_WIDTH
            ' (default 30, so 180 pixels). With rows=5 and a 12-pixel line, the box is 60 pixels
            ' high.
            .Height = CInt(strTemp) * Me.DLabel.Height
            ' Moves EscLine below the area so the next break lands under it. For a 60-pixel area
            ' on row 4, Int(60 / 22) = 2 and EscLine becomes 7.
            EscLine = CInt(Int(.Height / HTML_LINE_HIGHT) + NowLine + 1)
            ' The whole tag is searched for "disabled", so the word anywhere in it disables the
            ' area.
            If InStr(1, LCase(TempTag), "disabled", CompareMethod.Text) = 0 Then .Enabled = True Else .Enabled = False
            Dim pos As Integer = 0
            Dim strTempText1 As String = ""
            ' ReadOnly follows the same whole-tag search, for "readonly".
            If InStr(1, LCase(TempTag), "readonly", CompareMethod.Text) <> 0 Then .ReadOnly = True
            ' A saved non-empty value wins over the content between the tags.
            pos = InStr(1, LCase(FormBuf), "</textarea>", CompareMethod.Text)
            ' The content up to </textarea> is cut from the buffer together with its closing tag.
            ' CutCrlf kept the line breaks and tabs inside it.
            strTemp = Mid(FormBuf, 1, pos - 1)
            FormBuf = Mid(FormBuf, pos + Len("</textarea>"))
            strTempText1 = ""
            If NowLI.SubItems(2).Text <> "" Then
                strTempText1 = basHTMLExp.GetFormValue(intFormIndex, NowLI.SubItems(2).Text)
            End If
            If strTempText1 <> "" Then
                .Text = strTempText1
            Else
                ' Tag content is entity-converted and "&&" turned back into "&", because a TextBox
                ' shows its text literally.
                .Text = CheckHTMLTag(strTemp).Replace("&&", "&")
            End If
            ' The next control starts 6 pixels to the right of the area.
            NowCols = .Left + .Width + 6
            If NowCols > MaxCols Then MaxCols = NowCols
        End With
    End Sub

    'selectタグの場合のリストボックスコントロール作成処理
    Private Sub SetListBoxControl(ByRef FormBuf As String, ByVal TempTag As String, ByRef NowOP As Panel, ByRef HTMLList() As System.Windows.Forms.ListBox, ByRef ObjectIndex As Integer, ByRef TabIndex As Integer, ByRef RadioFlg As Boolean, ByRef NowCols As Integer, ByRef MaxCols As Integer, ByRef NowLine As Integer, ByRef EscLine As Integer)
        Dim i As Integer = 0
        Dim intListSize As Integer = 0
        Dim NowLI As System.Windows.Forms.ListViewItem = Nothing
        'フォームセクションのデフォルトの入力値を取得する
        Dim intFormIndex As String = CStr(pintFWFormIndex) & "_" & pstrReferer

        RadioFlg = False
        ' size= is read again here for the height; MakeForm has already checked that it is above
        ' 1.
        i = CInt(Val(GetTagElement(TempTag, "size=")))
        intListSize = i

        If HTMLList Is Nothing Then
            ObjectIndex = 0
        Else
            ObjectIndex = HTMLList.Length
        End If
        ReDim Preserve HTMLList(ObjectIndex)
        HTMLList(ObjectIndex) = New System.Windows.Forms.ListBox
        HTMLPanel.Controls.Add(HTMLList(ObjectIndex))
        With HTMLList(ObjectIndex)
            .Name = TAGNAME_HTMLList & ObjectIndex
            AddHandler .GotFocus, AddressOf HTMLList_GotFocus
            .TabIndex = TabIndex
            TabIndex = TabIndex + 1
            .Visible = True
            If i = 1 Then
                .SetBounds(NowCols, NowLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - .Height) / 2, .Width, .Height)
            Else
                .SetBounds(NowCols, NowLine * HTML_LINE_HIGHT, .Width, .Height)
            End If
            ' The row is added right after the control is placed, so its index matches the
            ' marrControls slot.
            NowLI = Me.TagList.Items.Add(.Name)
            Me.marrControls(NowLI.Index) = HTMLList(ObjectIndex)
            NowLI.SubItems.Add(CStr(TAGTYPE_LIST))
            NowLI.SubItems.Add(GetTagElement(TempTag, "name="))
            ' Provisional height of size rows of 22 pixels. It is replaced after the options by
            ' size text lines.
            .Height = i * HTML_LINE_HIGHT
            If InStr(1, LCase(TempTag), "disabled", CompareMethod.Text) = 0 Then .Enabled = True Else .Enabled = False
        End With
        Dim strItems As String = ""
        Dim strValue As String = ""
        Dim j As Integer = 0
        Dim strTempLabel As String = ""
        Dim strTempValue As String = ""
        Dim strRetValue As String = ""
        Dim strInitValue As String = ""
        ' Everything up to and including </select> leaves the buffer. The option loop reads only
        ' the copy kept in strItems.
        i = InStr(1, LCase(FormBuf), "</select>", CompareMethod.Text)
        strItems = Mid(FormBuf, 1, i + Len("</select>"))
        FormBuf = Mid(FormBuf, i + Len("</select>"))
        strValue = ""
        j = 0
        Do
            ' Each pass cuts from the next "<option" to the following '<', so strTempLabel holds
            ' the option tag and its text. "<option value=a>Apple</option>" gives "<option
            ' value=a>Apple".
            i = InStr(1, LCase(strItems), "<option", CompareMethod.Text)
            If i = 0 Then Exit Do
            strItems = Mid(strItems, i)
            i = InStr(2, strItems, "<", CompareMethod.Text)
            strTempLabel = Mid(strItems, 1, i - 1)
            strItems = Mid(strItems, i)
            strTempValue = GetTagElement(strTempLabel, "value=")
            strRetValue = strTempValue
            ' Builds SubItems(3) as the option values joined by Chr(1) in item order; the leading
            ' Chr(1) is cut after the loop. Options a, b, c give "a" Chr(1) "b" Chr(1) "c", and
            ' HTMLButton_Click splits this by SelectedIndex, so items and values must be added in
            ' step.
            strValue = strValue & Chr(1) & strTempValue

            strTempValue = GetTagElement(strTempLabel, "label=")
            ' label= wins over the option text, which runs from the end of the option tag to the
            ' next '<'.
            If strTempValue = "" Then
                i = InStr(1, strTempLabel, ">", CompareMethod.Text)
                strTempValue = Mid(strTempLabel, i + 1)
            End If

            HTMLList(ObjectIndex).Items.Add(CheckHTMLTag(strTempValue))
            ' DLabel measures the raw option text; j keeps the widest width seen so far.
            Me.DLabel.Text = strTempValue
            If j < Me.DLabel.Width Then j = Me.DLabel.Width

            strInitValue = ""
            If NowLI.SubItems(2).Text <> "" Then
                strInitValue = basHTMLExp.GetFormValue(intFormIndex, NowLI.SubItems(2).Text)
            End If
            ' A saved value selects the option whose value matches it, ignoring case. Without a
            ' saved value, "selected" in the option picks it. When several match, the last one
            ' wins.
            If strInitValue <> "" Then
                If LCase(strRetValue) = LCase(strInitValue) Then
                    HTMLList(ObjectIndex).SelectedIndex = HTMLList(ObjectIndex).Items.Count - 1
                End If
            ElseIf InStr(1, LCase(strTempLabel), "selected", CompareMethod.Text) <> 0 Then
                HTMLList(ObjectIndex).SelectedIndex = HTMLList(ObjectIndex).Items.Count - 1
            End If
            strRetValue = ""
        Loop
        'SubItems(3).dataを格納する
        If Chr(1) = Mid(strValue, 1, 1) Then strValue = Mid(strValue, 2)
        ' Stored as the fourth column, after the type code and the name.
        NowLI.SubItems.Add(strValue)
        ' Width is the widest measured option plus 55 pixels.
        HTMLList(ObjectIndex).Width = j + 55
        ' With nothing selected, the first option is chosen, so a submit always has an index to
        ' split by.
        If HTMLList(ObjectIndex).SelectedIndex = -1 Then
            HTMLList(ObjectIndex).SelectedIndex = 0
        End If
        NowCols = HTMLList(ObjectIndex).Left + HTMLList(ObjectIndex).Width + 1
        If NowCols > MaxCols Then MaxCols = NowCols

        ' One full-width character gives the height of one text line for the final list height.
        DLabel.Text = "あ"
        ' Height is size times one text line: size 4 with a 12-pixel line gives 48 pixels.
        HTMLList(ObjectIndex).Height = intListSize * Me.DLabel.Height
        If EscLine = NowLine Then
            EscLine = CInt(Int(HTMLList(ObjectIndex).Height / HTML_LINE_HIGHT) + NowLine + 1)
        Else
            NowLine = CInt(Int(HTMLList(ObjectIndex).Height / HTML_LINE_HIGHT) + NowLine + 1)
        End If
        NowLine = NowLine + i
    End Sub

    'セレクトタグの場合のコンボボックス作成処理
    Private Sub SetComboBoxControl(ByRef FormBuf As String, ByVal TempTag As String, ByRef NowOP As Panel, ByRef HTMLCombo() As System.Windows.Forms.ComboBox, ByRef ObjectIndex As Integer, ByRef TabIndex As Integer, ByRef RadioFlg As Boolean, ByRef NowCols As Integer, ByRef MaxCols As Integer, ByRef NowLine As Integer, ByRef EscLine As Integer)
        Dim NowLI As System.Windows.Forms.ListViewItem = Nothing
        Dim i As Integer = 0
        Dim strTempValue As String = ""
        Dim strItems As String = ""
        Dim strTempLabel As String = ""
        Dim strInitValue As String = ""
        Dim strValue As String = ""
        Dim intFormIndex As String = CStr(pintFWFormIndex) & "_" & pstrReferer
        Dim strRetValue As String = ""
        RadioFlg = False
        i = CInt(Val(GetTagElement(TempTag, "size=")))

        'コンボボックスコントロールの配列を作成
        If HTMLCombo Is Nothing Then
            ObjectIndex = 0
        Else
            ObjectIndex = HTMLCombo.Length
        End If
        ReDim Preserve HTMLCombo(ObjectIndex)
        HTMLCombo(ObjectIndex) = New System.Windows.Forms.ComboBox
        HTMLPanel.Controls.Add(HTMLCombo(ObjectIndex))

        With HTMLCombo(ObjectIndex)
            ' DropDownList allows only the listed options, so SelectedIndex always points into the
            ' value list.
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Name = TAGNAME_HTMLCombo & ObjectIndex
            AddHandler .GotFocus, AddressOf HTMLCombo_GotFocus
            .TabIndex = TabIndex
            TabIndex = TabIndex + 1
            .Visible = True

            ' Centred on the current row at its default height.
            .SetBounds(NowCols, NowLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - .Height) / 2, .Width, .Height)
            ' Only combo rows carry "(index)" in the row text, so this row text differs from
            ' .Name.
            NowLI = Me.TagList.Items.Add(.Name & "(" & ObjectIndex & ")")
            Me.marrControls(NowLI.Index) = HTMLCombo(ObjectIndex)
            NowLI.SubItems.Add(CStr(TAGTYPE_COMBO))
            NowLI.SubItems.Add(GetTagElement(TempTag, "name="))
            If InStr(1, LCase(TempTag), "disabled", CompareMethod.Text) = 0 Then .Enabled = True Else .Enabled = False
        End With
        Dim j As Integer = 0
        Dim intTempIndex As Integer = 0
        ' Takes the options up to </select> out of the buffer, as SetListBoxControl does.
        i = InStr(1, LCase(FormBuf), "</select>", CompareMethod.Text)
        strItems = Mid(FormBuf, 1, i + Len("</select>"))
        FormBuf = Mid(FormBuf, i + Len("</select>"))
        strValue = ""
        j = 0
        Do
            i = InStr(1, LCase(strItems), "<option", CompareMethod.Text)
            If i = 0 Then Exit Do
            strItems = Mid(strItems, i)
            i = InStr(2, strItems, "<", CompareMethod.Text)
            strTempLabel = Mid(strItems, 1, i - 1)
            strItems = Mid(strItems, i)
            strTempValue = GetTagElement(strTempLabel, "value=")
            strRetValue = strTempValue
            ' The value list is built in item order, so submit can split it by SelectedIndex. An
            ' option without value= adds an empty entry, which keeps the positions aligned.
            strValue = strValue & Chr(1) & strTempValue
            strTempValue = GetTagElement(strTempLabel, "label=")
            If strTempValue = "" Then
                i = InStr(1, strTempLabel, ">", CompareMethod.Text)
                strTempValue = Mid(strTempLabel, i + 1)
            End If
            HTMLCombo(ObjectIndex).Items.Add(CheckHTMLTag(strTempValue))
            Me.DLabel.Text = strTempValue
            If j < Me.DLabel.Width Then j = Me.DLabel.Width
            '入力値の初期値をセットする
            strInitValue = ""
            If NowLI.SubItems(2).Text <> "" Then
                strInitValue = basHTMLExp.GetFormValue(intFormIndex, NowLI.SubItems(2).Text)
            End If
            ' A saved value that matches an option value, ignoring case, wins. Otherwise the last
            ' option with "selected" is used, else the first.
            If strInitValue <> "" Then
                If LCase(strRetValue) = LCase(strInitValue) Then
                    HTMLCombo(ObjectIndex).SelectedIndex = HTMLCombo(ObjectIndex).Items.Count - 1
                End If
            End If
            ' Remembers the last option with "selected" anywhere in its tag or text. It is used
            ' only when no saved value matched.
            If InStr(1, LCase(strTempLabel), "selected", CompareMethod.Text) <> 0 Then intTempIndex = HTMLCombo(ObjectIndex).Items.Count - 1
            strRetValue = ""
        Loop
        If Chr(1) = Mid(strValue, 1, 1) Then strValue = Mid(strValue, 2)
        NowLI.SubItems.Add(strValue)
        HTMLCombo(ObjectIndex).Width = j + 55
        ' With no saved match and no selected option, intTempIndex is still 0 and the first option
        ' is shown.
        If HTMLCombo(ObjectIndex).SelectedIndex = -1 Then
            HTMLCombo(ObjectIndex).SelectedIndex = intTempIndex
        End If
        ' The next control starts one pixel to the right of the combo.
        NowCols = HTMLCombo(ObjectIndex).Left + HTMLCombo(ObjectIndex).Width + 1
        If NowCols > MaxCols Then MaxCols = NowCols

    End Sub

    'inputタグのラジオボタンコントロールへの設定を行う
    Private Sub SetRadioControl(ByRef FormBuf As String, ByVal TempTag As String, ByRef NowOP As Panel, ByRef HTMLRadio() As System.Windows.Forms.RadioButton, ByRef ObjectIndex As Integer, ByRef TabIndex As Integer, ByRef RadioFlg As Boolean, ByRef NowCols As Integer, ByRef MaxCols As Integer, ByRef NowLine As Integer, ByRef EscLine As Integer, ByRef OptPanel() As Panel, ByRef OPIndex As Integer)
        Dim NowLI As System.Windows.Forms.ListViewItem = Nothing
        Dim strTempText As String = ""

        'フォームセクションのデフォルトの入力値を取得する
        Dim intFormIndex As String = CStr(pintFWFormIndex) & "_" & pstrReferer
        Dim i As Integer = 0

        'ラジオボタンコントロールの作成
        If HTMLRadio Is Nothing Then
            ObjectIndex = 0
        Else
            ObjectIndex = HTMLRadio.Length
        End If
        ReDim Preserve HTMLRadio(ObjectIndex)
        HTMLRadio(ObjectIndex) = New System.Windows.Forms.RadioButton
        Me.HTMLPanel.Controls.Add(HTMLRadio(ObjectIndex))
        With HTMLRadio(ObjectIndex)
            .Name = TAGNAME_HTMLRADIO & ObjectIndex
            AddHandler .GotFocus, AddressOf HTMLRadio_GotFocus
            .TabIndex = TabIndex
            TabIndex = TabIndex + 1
            .Visible = True
            .AutoSize = True
            ' The id in SubItems(4) is what SetLabelText compares with for=.
            NowLI = Me.TagList.Items.Add(.Name)
            Me.marrControls(NowLI.Index) = HTMLRadio(ObjectIndex)
            NowLI.SubItems.Add(CStr(TAGTYPE_RADIO))
            NowLI.SubItems.Add(GetTagElement(TempTag, "name="))
            ' This value is what submit sends when the radio is checked.
            NowLI.SubItems.Add(GetTagElement(TempTag, "value=").Replace("&&", "&"))
            NowLI.SubItems.Add(GetTagElement(TempTag, "id="))
        End With
        ' The caption is the text up to the next '<'. When a tag follows directly, the radio has
        ' no caption.
        i = InStr(1, LCase(FormBuf), "<", CompareMethod.Text)
        If i <> 1 Then
            strTempText = Mid(FormBuf, 1, i - 1)
            FormBuf = Mid(FormBuf, i)
            strTempText = CheckHTMLTag(strTempText)
            HTMLRadio(ObjectIndex).Text = strTempText
            DLabel.Text = ""
            DLabel.Text = strTempText
            HTMLRadio(ObjectIndex).Width = HTMLRadio(ObjectIndex).Width + 55
        End If

        '入力値の初期値をセットする
        strTempText = ""
        If NowLI.SubItems(2).Text <> "" Then                                        'パラメータ名がある場合
            strTempText = basHTMLExp.GetFormValue(intFormIndex, NowLI.SubItems(2).Text)
        End If
        ' A saved value checks the radio only when it equals value=, ignoring case. Without one,
        ' the checked attribute decides.
        If strTempText <> "" Then                                                   '初期値があるとき
            '入力値の初期値と同じかチェック
            If LCase(NowLI.SubItems(3).Text) = LCase(strTempText) Then HTMLRadio(ObjectIndex).Checked = True
        Else
            If InStr(1, LCase(TempTag), "checked", CompareMethod.Text) <> 0 Then HTMLRadio(ObjectIndex).Checked = True
        End If

        'タグに指定されているdisable属性を設定する
        If InStr(1, LCase(TempTag), "disabled", CompareMethod.Text) <> 0 Then
            HTMLRadio(ObjectIndex).Enabled = False
            HTMLRadio(ObjectIndex).BackColor = System.Drawing.SystemColors.Control
        End If

        '横に配置する場合
        With HTMLRadio(ObjectIndex)
            'かぶるパラメータがあるかを検索する
            Dim bolSameGroupFlg As Boolean = False
            ' Windows Forms radio buttons exclude each other within one parent container, so each
            ' HTML name gets its own OptPanel. A new radio joins the panel of the nearest earlier
            ' TagList row with the same SubItems(2) name, whatever that row's type.
            bolSameGroupFlg = False
            For i = Me.TagList.Items.Count - 2 To 0 Step -1
                If Me.TagList.Items(i).SubItems(2).Text = NowLI.SubItems(2).Text Then
                    bolSameGroupFlg = True
                    Exit For
                End If
            Next
            Dim ctlTempControl As Control = Nothing
            If bolSameGroupFlg = True Then
                '直前のコントロールのIDを取得
                NowOP = CType(marrControls(i).Parent, Panel)
                ' Finds the last control already inside that panel, searching back from the row
                ' before this one; it is the anchor for placing the new radio.
                For i = Me.TagList.Items.Count - 2 To 0 Step -1
                    If CType(marrControls(i).Parent, Panel) Is NowOP Then
                        If ctlTempControl Is Nothing Then
                            ctlTempControl = marrControls(i)
                            Exit For
                        End If
                    End If
                Next

                ' Reparenting moves the radio out of HTMLPanel into the group panel, so it
                ' excludes only the radios of its own name.
                .Parent = NowOP
                '含まれているパネル内に全てを収めることが出来ない場合には、
                '次の行に設定する
                If RadioFlg = True Then
                    'HTMLPanelに設定した場合を計算に入れる
                    If (ctlTempControl.Left + ctlTempControl.Width + .Width) > MaxCols Then                  '最大の横幅を超えた場合
                        .SetBounds(0, ctlTempControl.Top + HTML_LINE_HIGHT, .Width, .Height)
                    Else
                        .SetBounds(ctlTempControl.Left + ctlTempControl.Width + 1, ctlTempControl.Top, .Width, .Height)
                    End If
                Else
                    ' After anything that cleared RadioFlg, the radio starts a new line inside the
                    ' panel, one row under the anchor control.
                    .SetBounds(0, ctlTempControl.Top + HTML_LINE_HIGHT, .Width, .Height)
                End If
                ' The panel grows in width and height so the radio stays inside it; each wrapped
                ' line adds about one row.
                If NowOP.Width < (.Left + .Width + 55) Then
                    NowOP.Width = (.Left + .Width)
                End If
                If NowOP.Height < (.Top + .Height) Then
                    NowOP.Height = (.Top + .Height)
                End If
            Else
                ' A new name starts a new panel at column 0 of the current row, one row high, with
                ' the radio at its top-left corner.
                If OptPanel Is Nothing Then
                    OPIndex = 0
                Else
                    OPIndex = OptPanel.Length
                End If
                ReDim Preserve OptPanel(OPIndex)
                OptPanel(OPIndex) = New System.Windows.Forms.Panel
                HTMLPanel.Controls.Add(OptPanel(OPIndex))
                With OptPanel(OPIndex)
                    NowOP = OptPanel(OPIndex)
                    .Name = TAGNAME_OPTPANEL & OPIndex
                    .Visible = True
                    ' The panel takes the page colour, and with no border it does not show as a
                    ' box.
                    .BackColor = PagePanel.BackColor
                    .BorderStyle = Windows.Forms.BorderStyle.None
                    NowCols = 0
                    ' The panel sits at the top of the current row, not centred, with its left
                    ' edge at column 0.
                    OptPanel(OPIndex).SetBounds(NowCols, NowLine * HTML_LINE_HIGHT, OptPanel(OPIndex).Width, OptPanel(OPIndex).Height)
                    HTMLRadio(ObjectIndex).Parent = NowOP
                    HTMLRadio(ObjectIndex).SetBounds(0, 0, HTMLRadio(ObjectIndex).Width, HTMLRadio(ObjectIndex).Height)
                    ' A new panel is one row high and 55 pixels wider than its first radio.
                    OptPanel(OPIndex).Width = HTMLRadio(ObjectIndex).Left + HTMLRadio(ObjectIndex).Width + 55
                    OptPanel(OPIndex).Height = HTML_LINE_HIGHT
                End With
            End If
            Dim intTempLine As Integer = 0
            ' Row of the panel's top edge, rounded to the nearest whole row.
            intTempLine = CInt(NowOP.Top / 22)
            ' Puts NowLine on the row below the whole radio panel. For a panel with Top 66 and
            ' Height 44: CInt(66 / 22) = 3, Int(44 / 22) = 2, so NowLine becomes 3 + 2 + 1 = 6.
            ' The literal 22 equals HTML_LINE_HIGHT.
            NowLine = CInt(Int(NowOP.Height / HTML_LINE_HIGHT) + intTempLine + 1)
            EscLine = NowLine
            NowCols = 0
            If NowCols > MaxCols Then MaxCols = NowCols
            ' RadioFlg True lets a following radio or text run sit beside this radio inside the
            ' same panel instead of starting a new row.
            RadioFlg = True
        End With
    End Sub

    'inputタグのチェックボックスコントロールへの設定処理
    Private Sub SetCheckBoxControl(ByRef FormBuf As String, ByVal TempTag As String, ByRef NowOP As Panel, ByRef HTMLCheck() As System.Windows.Forms.CheckBox, ByRef ObjectIndex As Integer, ByRef TabIndex As Integer, ByRef RadioFlg As Boolean, ByRef NowCols As Integer, ByRef MaxCols As Integer, ByRef NowLine As Integer, ByRef EscLine As Integer)
        Dim NowLI As System.Windows.Forms.ListViewItem = Nothing
        Dim strTempLabel As String = ""

        'フォームセクションのデフォルトの入力値を取得する
        Dim intFormIndex As String = CStr(pintFWFormIndex) & "_" & pstrReferer

        RadioFlg = False

        'Checkコントロールの作成
        If HTMLCheck Is Nothing Then
            ObjectIndex = 0
        Else
            ObjectIndex = HTMLCheck.Length
        End If
        ReDim Preserve HTMLCheck(ObjectIndex)
        HTMLCheck(ObjectIndex) = New System.Windows.Forms.CheckBox
        HTMLPanel.Controls.Add(HTMLCheck(ObjectIndex))
        With HTMLCheck(ObjectIndex)
            .Name = TAGNAME_HTMLCHECK & ObjectIndex
            AddHandler .GotFocus, AddressOf HTMLCheck_GotFocus
            .TabIndex = TabIndex
            TabIndex = TabIndex + 1
            .Visible = True
            .AutoSize = True
            ' Placed at the current column and centred on the row.
            .SetBounds(NowCols, NowLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - .Height) / 2, .Width, .Height)
            NowLI = Me.TagList.Items.Add(.Name)
            Me.marrControls(NowLI.Index) = HTMLCheck(ObjectIndex)
            NowLI.SubItems.Add(CStr(TAGTYPE_CHECK))
            NowLI.SubItems.Add(GetTagElement(TempTag, "name="))
            NowLI.SubItems.Add(GetTagElement(TempTag, "value=").Replace("&&", "&"))
            ' The id column mirrors the radio rows, so every row type keeps the same column order.
            NowLI.SubItems.Add(GetTagElement(TempTag, "id="))
            .Text = ""
            strTempLabel = GetTagElement(TempTag, "size=")
            If strTempLabel = "" Then strTempLabel = "3"
            ' Width before a caption is known: size= characters, default 3, so 18 pixels.
            .Width = CInt(strTempLabel) * HTML_LINE_WIDTH
            'フォームのデフォルトの入力値を取得する
            strTempLabel = ""
            strTempLabel = basHTMLExp.GetFormValue(intFormIndex, NowLI.SubItems(2).Text)
            Dim intPos As Integer
            ' A saved "on" or "off" sets the state directly. Any other saved value checks the box
            ' only when it equals value=, ignoring case. With nothing saved, the checked attribute
            ' decides.
            Select Case LCase(strTempLabel)
                Case "on"
                    .CheckState = CheckState.Checked
                Case "off"
                    .CheckState = CheckState.Unchecked
                Case Else
                    If strTempLabel = "" Then
                        If InStr(1, LCase(TempTag), "checked", CompareMethod.Text) = 0 Then
                            .CheckState = CheckState.Unchecked
                        Else
                            .CheckState = CheckState.Checked
                        End If
                    Else
                        If LCase(NowLI.SubItems(3).Text) = LCase(strTempLabel) Then
                            .CheckState = CheckState.Checked
                        Else
                            .CheckState = CheckState.Unchecked
                        End If
                    End If
            End Select
            'タグに指定されているdisable属性を設定する
            intPos = 0
            ' A disabled box is shown Indeterminate. Submit only sends boxes that are Checked, so
            ' a disabled box is never sent.
            If InStr(1, LCase(TempTag), "disabled", CompareMethod.Text) <> 0 Then
                .CheckState = CheckState.Indeterminate
                .Enabled = False
                .BackColor = System.Drawing.SystemColors.Control
            End If
            ' The text up to the next '<' becomes the caption. When a tag follows directly, the
            ' box keeps its size= width and has no caption.
            intPos = InStr(1, LCase(FormBuf), "<", CompareMethod.Text)
            If intPos <> 1 Then
                strTempLabel = Mid(FormBuf, 1, intPos - 1)
                FormBuf = Mid(FormBuf, intPos)
                strTempLabel = CheckHTMLTag(strTempLabel)
                .Text = strTempLabel
                Me.DLabel.Text = ""
                DLabel.Text = strTempLabel
                ' Width is the measured caption plus 56 pixels, leaving room for the box itself.
                .Width = DLabel.Width + 55 + 1
            End If
            ' The next control starts one pixel to the right of the checkbox.
            NowCols = .Left + .Width + 1
            If NowCols > MaxCols Then MaxCols = NowCols
        End With
    End Sub

    'inputタグのボタンコントロールへの設定処理
    Private Sub SetButtonControl(ByRef FormBuf As String, ByVal TempTag As String, ByRef NowOP As Panel, ByRef HTMLButton() As System.Windows.Forms.Button, ByRef ObjectIndex As Integer, ByRef TabIndex As Integer, ByRef RadioFlg As Boolean, ByRef NowCols As Integer, ByRef MaxCols As Integer, ByRef NowLine As Integer, ByRef EscLine As Integer, ByVal ButtonType As BUTTON_TYPE, ByRef ResetKeyFlg As Boolean, ByVal TAGButtonFlg As Boolean)
        Dim NowLI As System.Windows.Forms.ListViewItem = Nothing
        Dim strTempText As String = ""
        Dim pos As Integer = 0

        RadioFlg = False

        'buttonコントロールの作成
        If HTMLButton Is Nothing Then
            ObjectIndex = 0
        Else
            ObjectIndex = HTMLButton.Length
        End If
        ReDim Preserve HTMLButton(ObjectIndex)
        HTMLButton(ObjectIndex) = New System.Windows.Forms.Button
        HTMLPanel.Controls.Add(HTMLButton(ObjectIndex))
        With HTMLButton(ObjectIndex)
            .Name = TAGNAME_HTMLBUTTON & ObjectIndex
            ' Every HTML button shares one Click handler, which finds the button's row by
            ' comparing the control name with the row text.
            AddHandler .Click, AddressOf HTMLButton_Click
            AddHandler .GotFocus, AddressOf HTMLButton_GotFocus
            .TabIndex = TabIndex
            TabIndex = TabIndex + 1
            .Visible = True
            .BackColor = System.Drawing.SystemColors.Control
            .ForeColor = System.Drawing.SystemColors.ControlText
            .SetBounds(NowCols, NowLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - .Height) / 2, .Width, .Height)
            NowLI = Me.TagList.Items.Add(.Name)
            Me.marrControls(NowLI.Index) = HTMLButton(ObjectIndex)
            ' value= is the first caption choice for every button type.
            .Text = GetTagElement(TempTag, "value=")
            Select Case ButtonType
                Case BUTTON_TYPE.BUTTON                                         'button の場合
                    NowLI.SubItems.Add(CStr(TAGTYPE_BUTTON))
                    If TAGButtonFlg = True Then
                        pos = InStr(1, LCase(FormBuf), "</button>", CompareMethod.Text)
                        If pos <> 0 Then
                            strTempText = Mid(FormBuf, 1, pos - 1)
                            FormBuf = Mid(FormBuf, pos + Len("</button>"))
                            If strTempText <> "" Then .Text = CheckHTMLTag(strTempText)
                        End If
                        If .Text = "" Then .Text = "ボタン"
                    Else
                        If .Text = "" Then .Text = "ボタン"
                    End If

                Case BUTTON_TYPE.IMAGE                                          'image の場合
                    ' Image buttons fall back to alt= and then to a default caption, since no
                    ' image is drawn.
                    NowLI.SubItems.Add(CStr(TAGTYPE_IMAGEBUTTON))
                    If .Text = "" Then .Text = GetTagElement(TempTag, "alt=")
                    If .Text = "" Then .Text = "イメージボタン"

                Case BUTTON_TYPE.RESET                                          'reset の場合
                    NowLI.SubItems.Add(CStr(TAGTYPE_RESET))
                    If TAGButtonFlg = True Then
                        pos = InStr(1, LCase(FormBuf), "</button>", CompareMethod.Text)
                        If pos <> 0 Then
                            strTempText = Mid(FormBuf, 1, pos - 1)
                            FormBuf = Mid(FormBuf, pos + Len("</button>"))
                            If strTempText <> "" Then .Text = CheckHTMLTag(strTempText)
                        End If
                        If .Text = "" Then .Text = "リセット"
                    Else
                        If .Text = "" Then .Text = "リセット"
                    End If

                Case BUTTON_TYPE.SUBMIT                                         'submit の場合
                    NowLI.SubItems.Add(CStr(TAGTYPE_SUBMIT))
                    If TAGButtonFlg = True Then
                        pos = InStr(1, LCase(FormBuf), "</button>", CompareMethod.Text)
                        If pos <> 0 Then
                            strTempText = Mid(FormBuf, 1, pos - 1)
                            FormBuf = Mid(FormBuf, pos + Len("</button>"))
                            If strTempText <> "" Then .Text = CheckHTMLTag(strTempText)
                        End If
                        If .Text = "" Then .Text = "送信"
                    Else
                        If .Text = "" Then .Text = "送信"
                    End If

            End Select
            ' The name and value go to SubItems(2) and SubItems(3), after the type code, for every
            ' button type.
            NowLI.SubItems.Add(GetTagElement(TempTag, "name="))
            NowLI.SubItems.Add(GetTagElement(TempTag, "value=").Replace("&&", "&"))
            If ButtonType = BUTTON_TYPE.BUTTON Then
                Dim strTempption As String = ""
                strTempption = GetTagElement(TempTag, "location=")
                If strTempption <> "" Then
                    ' The word location in SubItems(4) is what the Click handler looks for; the
                    ' URL follows in SubItems(5).
                    NowLI.SubItems.Add("location")
                    NowLI.SubItems.Add(strTempption)
                    .Enabled = True
                Else
                    .Enabled = False
                End If
            End If
            If InStr(1, LCase(TempTag), "disabled", CompareMethod.Text) = 0 Then .Enabled = True Else .Enabled = False
            'ボタンコントロールのサイズとポジションを設定
            If ButtonType = BUTTON_TYPE.RESET Then ResetKeyFlg = .Enabled
            ' DLabel measures the caption in the dialog font.
            DLabel.Text = .Text
            ' Width is the measured caption plus 13 pixels; the next control starts 6 pixels to
            ' the right.
            .Width = DLabel.Width + 13
            NowCols = .Left + .Width + 6
            If NowCols > MaxCols Then MaxCols = NowCols
        End With
    End Sub

    'input tag typeがtext/passwordに対する処理(textタグを含む)
    Private Sub SetTextBoxControl(ByRef FormBuf As String, ByVal TempTag As String, ByRef NowOP As Panel, ByRef HTMLText() As TextBox, ByRef ObjectIndex As Integer, ByRef TabIndex As Integer, ByRef RadioFlg As Boolean, ByRef NowCols As Integer, ByRef MaxCols As Integer, ByRef NowLine As Integer, ByRef EscLine As Integer, ByVal MultiLineFlg As Boolean, ByVal PasswordFlg As Boolean)
        Dim NowLI As System.Windows.Forms.ListViewItem = Nothing
        Dim strTempText As String = ""
        'フォームセクションのデフォルトの入力値を取得する
        Dim intFormIndex As String = CStr(pintFWFormIndex) & "_" & pstrReferer

        ' RadioFlg True lets text that follows the box sit on the same row.
        RadioFlg = True

        'Textコントロールの作成
        If HTMLText Is Nothing Then
            ObjectIndex = 0
        Else
            ObjectIndex = HTMLText.Length
        End If
        ReDim Preserve HTMLText(ObjectIndex)
        HTMLText(ObjectIndex) = New System.Windows.Forms.TextBox
        HTMLPanel.Controls.Add(HTMLText(ObjectIndex))
        With HTMLText(ObjectIndex)
            .Name = TAGNAME_HTMLTEXT & ObjectIndex
            AddHandler .GotFocus, AddressOf HTMLText_GotFocus
            AddHandler .LostFocus, AddressOf HTMLText_LostFocus
            AddHandler .KeyPress, AddressOf HTMLText_KeyPress
            .TabIndex = TabIndex
            TabIndex = TabIndex + 1
            .Visible = True
            ' Placed at the current column and centred on the row.
            .SetBounds(NowCols, NowLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - .Height) / 2, .Width, .Height)
            NowLI = Me.TagList.Items.Add(.Name)
            Me.marrControls(NowLI.Index) = HTMLText(ObjectIndex)
            NowLI.SubItems.Add(CStr(TAGTYPE_TEXT))
            NowLI.SubItems.Add(GetTagElement(TempTag, "name="))

        End With

        strTempText = ""
        If NowLI.SubItems(2).Text <> "" Then
            strTempText = basHTMLExp.GetFormValue(intFormIndex, NowLI.SubItems(2).Text)
        End If
        If strTempText <> "" Then
            ' A saved value wins over value=.
            HTMLText(ObjectIndex).Text = strTempText
        Else
            ' value= is entity-converted and "&&" turned back into '&' for literal display.
            HTMLText(ObjectIndex).Text = CheckHTMLTag(GetTagElement(TempTag, "value=")).Replace("&&", "&")
        End If
        strTempText = GetTagElement(TempTag, "size=")
        If strTempText = "" Then strTempText = "30"
        ' Width is size= characters times 6 pixels: size=20 gives 120, and no size= gives 180.
        HTMLText(ObjectIndex).Width = CInt(strTempText) * HTML_LINE_WIDTH                                            '幅の計算
        Dim pos As Integer = 0
        Dim strTempChar As String = ""

        'テキストタグに指定されているdisable属性を設定する
        pos = 0
        ' Searched in the lower-cased tag, so any capitalisation counts.
        pos = InStr(1, LCase(TempTag), "disabled", CompareMethod.Text)

        If pos <> 0 Then
            ' The word only counts as the disabled attribute when a space or '=' comes right
            ' before it, so a value such as "isdisabled" leaves the box enabled. Only the first
            ' occurrence is tested. pos is at least 8 because the tag starts with "<input ", so
            ' pos - 1 is always a valid position.
            strTempChar = Mid(LCase(TempTag), pos - 1, 1)                '文字列検索の場合1オルジンのため

            If strTempChar = " " OrElse strTempChar = "=" Then
                HTMLText(ObjectIndex).Enabled = False
                HTMLText(ObjectIndex).BackColor = SystemColors.Control
                HTMLText(ObjectIndex).ReadOnly = True
            Else
                HTMLText(ObjectIndex).Enabled = True
                HTMLText(ObjectIndex).BackColor = SystemColors.Window
                HTMLText(ObjectIndex).ReadOnly = False
            End If
        End If
        strTempText = GetTagElement(TempTag, "maxlength")                 'maxlength=を調べる
        If strTempText <> "" Then HTMLText(ObjectIndex).MaxLength = CInt(strTempText)
        ' Password boxes show '*' for each character; submit still sends the real text.
        If PasswordFlg = True Then HTMLText(ObjectIndex).PasswordChar = "*"c
        ' A box that would pass the editor width moves to column 0 of the next row: at NowCols 300
        ' with width 180 and an editor 400 wide, 481 > 400 wraps.
        If HTMLText(ObjectIndex).Left + HTMLText(ObjectIndex).Width + 1 > Me.mrectHM.Width Then
            NowCols = 0
            NowLine = NowLine + 1
            EscLine = NowLine
            HTMLText(ObjectIndex).SetBounds(NowCols, NowLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - HTMLText(ObjectIndex).Height) / 2, HTMLText(ObjectIndex).Width, HTMLText(ObjectIndex).Height)
        End If
        ' The next control starts one pixel to the right of the box.
        NowCols = HTMLText(ObjectIndex).Left + HTMLText(ObjectIndex).Width + 1
        If NowCols > MaxCols Then MaxCols = NowCols
    End Sub

    'テキスト（HTMLタグ以外）へのコントロール作成
    '（前提ＣＲＯＳＳシートは見えるとは限らない）
    Private Sub SetTextControl(ByRef FormBuf As String, ByVal TempTag As String, ByRef NowOP As Panel, ByRef HTMLLabel() As System.Windows.Forms.Label, ByRef ObjectIndex As Integer, ByRef TabIndex As Integer, ByRef RadioFlg As Boolean, ByRef NowCols As Integer, ByRef MaxCols As Integer, ByRef NowLine As Integer, ByRef EscLine As Integer, ByVal ATagFlg As Boolean)
        Dim ctlControl As Control = Nothing
        Dim NowLI As System.Windows.Forms.ListViewItem = Nothing
        Dim paramFlg As Boolean = False
        ' Finds the last control in the open radio panel and the nearest radio in it. SeaTag's
        ' result, from the remaining buffer and that radio's name, decides whether the text joins
        ' the panel.
        If NowOP IsNot Nothing Then
            'あらかじめ最後のコントロールを求める
            ctlControl = Nothing
            ' Walks rows from the newest. ctlControl ends as the newest control in the panel, and
            ' NowLI as the nearest radio in it, which supplies the group name.
            For i As Integer = Me.TagList.Items.Count - 1 To 0 Step -1
                If marrControls(i) IsNot Nothing Then
                    If marrControls(i).Parent Is NowOP Then
                        If ctlControl Is Nothing Then ctlControl = marrControls(i)
                        If TypeOf marrControls(i) Is RadioButton Then
                            NowLI = Me.TagList.Items(i)
                            Exit For
                        End If
                    End If
                End If
            Next i
            paramFlg = SeaTag(FormBuf, NowLI.SubItems(2).Text)
        End If
        Dim strTempList As String = ""
        Dim intPos As Integer = 0
        Dim strTempText As String = ""
        Dim strTempText1 As String = ""

        strTempList = ""
        ' Only links read name=. A link with a name makes no label here; its content stays in the
        ' buffer and is read as plain text.
        If ATagFlg = True Then
            strTempList = GetTagElement(TempTag, "name=")
        End If
        'Labelコントロールの作成
        If paramFlg = True Then
            If "" = strTempList Then
                If HTMLLabel Is Nothing Then
                    ObjectIndex = 0
                Else
                    ObjectIndex = HTMLLabel.Length
                End If
                ReDim Preserve HTMLLabel(ObjectIndex)
                HTMLLabel(ObjectIndex) = New System.Windows.Forms.Label
                HTMLPanel.Controls.Add(HTMLLabel(ObjectIndex))
                With HTMLLabel(ObjectIndex)
                    .Name = TAGNAME_HTMLLABEL & ObjectIndex
                    AddHandler .Click, AddressOf HTMLLabel_Click
                    .TabIndex = TabIndex
                    TabIndex = TabIndex + 1
                    .Parent = CType(NowOP, Panel)
                    .Visible = True
                    .AutoSize = True
                    NowLI = Me.TagList.Items.Add(.Name)
                    Me.marrControls(NowLI.Index) = HTMLLabel(ObjectIndex)
                    If ATagFlg = True Then
                        NowLI.SubItems.Add(CStr(TAGTYPE_A))
                        NowLI.SubItems.Add("")
                        NowLI.SubItems.Add("")
                        NowLI.SubItems.Add(GetTagElement(TempTag, "href="))
                        ' Link text runs to </a>. Inner tags are removed by CutHTMLTag, and an
                        ' image inside shows its alt text. The href is kept in SubItems(4).
                        intPos = InStr(1, LCase(FormBuf), "</a>", CompareMethod.Text)
                        ' Without </a>, the link takes the rest of the buffer.
                        If intPos = 0 Then intPos = Len(FormBuf) + 1
                        strTempText = Mid(FormBuf, 1, intPos - 1)
                        FormBuf = Mid(FormBuf, intPos + Len("</a>"))
                        strTempText = CheckHTMLTag(CutHTMLTag(strTempText))
                    Else
                        NowLI.SubItems.Add(CStr(TAGTYPE))
                        NowLI.SubItems.Add("")
                        NowLI.SubItems.Add("")
                        intPos = InStr(1, LCase(FormBuf), "<", CompareMethod.Text)
                        If intPos = 0 Then
                            ' Without another '<', the text is the rest of the buffer, which ends
                            ' the build loop.
                            strTempText = FormBuf
                            FormBuf = ""
                        Else
                            strTempText = Mid(FormBuf, 1, intPos - 1)
                            FormBuf = Mid(FormBuf, intPos)
                        End If
                        strTempText = CheckHTMLTag(strTempText)
                        ' CutSpace removes every ASCII space, including those made from &nbsp; by
                        ' CheckHTMLTag, so "Yes&nbsp;please now" shows as "Yespleasenow".
                        ' Full-width spaces stay.
                        strTempText = CutSpace(strTempText)
                    End If
                    .Text = strTempText
                    ' After a radio or text box, the label goes beside the last control when the
                    ' total fits within the editor width. Otherwise it goes one row below, at the
                    ' panel's left edge.
                    If RadioFlg = True Then
                        If (ctlControl.Left + ctlControl.Width + .Width) > Me.mrectHM.Width Then                '最大の幅を超える場合
                            .SetBounds(0, ctlControl.Top + HTML_LINE_HIGHT, .Width, .Height)
                        Else
                            .SetBounds(ctlControl.Left + ctlControl.Width + 1, ctlControl.Top, .Width, .Height)
                        End If     '次の行に設定する
                    Else
                        ' Without RadioFlg, the label always starts a new line in the panel.
                        .SetBounds(0, ctlControl.Top + HTML_LINE_HIGHT, .Width, .Height)
                    End If
                    ' The panel grows to contain the label.
                    NowOP = CType(.Parent, Panel)
                    If NowOP.Width < (.Left + .Width) Then NowOP.Width = (.Left + .Width)
                    If NowOP.Height < (.Top + .Height) Then NowOP.Height = (.Top + .Height)
                End With
                ' The layout counters are left alone, because the panel's own placement already
                ' fixed NowLine.
                Exit Sub
            End If
        Else    'パラメータがついていない場合の処理
            If "" = strTempList Then
                If HTMLLabel Is Nothing Then
                    ObjectIndex = 0
                Else
                    ObjectIndex = HTMLLabel.Length
                End If
                ReDim Preserve HTMLLabel(ObjectIndex)
                HTMLLabel(ObjectIndex) = New System.Windows.Forms.Label
                HTMLPanel.Controls.Add(HTMLLabel(ObjectIndex))
                With HTMLLabel(ObjectIndex)
                    .Name = TAGNAME_HTMLLABEL & ObjectIndex
                    AddHandler .Click, AddressOf HTMLLabel_Click
                    .TabIndex = TabIndex
                    TabIndex = TabIndex + 1
                    .Visible = True
                    .AutoSize = True
                    NowLI = Me.TagList.Items.Add(.Name)

                    Me.marrControls(NowLI.Index) = HTMLLabel(ObjectIndex)
                    If ATagFlg = True Then
                        NowLI.SubItems.Add(CStr(TAGTYPE_A))
                        NowLI.SubItems.Add("")
                        NowLI.SubItems.Add("")
                        NowLI.SubItems.Add(GetTagElement(TempTag, "href="))
                        intPos = InStr(1, LCase(FormBuf), "</a>", CompareMethod.Text)
                        If intPos = 0 Then intPos = Len(FormBuf) + 1
                        strTempText = Mid(FormBuf, 1, intPos - 1)
                        FormBuf = Mid(FormBuf, intPos + Len("</a>"))
                        strTempText = CheckHTMLTag(CutHTMLTag(strTempText))
                        .Text = strTempText
                        ' The link label is placed at the current column and centred on the row
                        ' before its width is tested.
                        .SetBounds(NowCols, NowLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - .Height) / 2, .Width, .Height)
                        DLabel.Text = strTempText
                        ' When the text does not fit before mrectHM.Width - 55, it is split by
                        ' measuring ever longer prefixes with DLabel. If the row already has
                        ' content, the part that fits stays on this row, up to EscLine - NowLine
                        ' lines beside a taller control. The rest goes into a new label at column
                        ' 0 of the next row, broken into lines that each fit. With an editor 400
                        ' pixels wide, the limit is 345.
                        If NowCols + DLabel.Width > Me.mrectHM.Width - 55 Then
                            ' The row already has content, so the first part of the text is fitted
                            ' beside it.
                            If NowCols <> 0 Then
                                intPos = 1
                                strTempText1 = ""
                                For i As Integer = 1 To Len(strTempText)
                                    DLabel.Text = Mid(strTempText, 1, i)
                                    If NowCols + DLabel.Width > Me.mrectHM.Width - 55 Then
                                        If intPos = EscLine - NowLine Then
                                            strTempText1 = strTempText1 & Mid(strTempText, 1, i - 1)
                                            strTempText = Mid(strTempText, i)
                                            Exit For
                                        ElseIf EscLine = NowLine Then
                                            strTempText1 = strTempText1 & Mid(strTempText, 1, i - 1)
                                            strTempText = Mid(strTempText, i)
                                            Exit For
                                        Else
                                            strTempText1 = strTempText1 & Mid(strTempText, 1, i - 1) & vbNewLine
                                            strTempText = Mid(strTempText, i)
                                            ' Setting i to 0 restarts measuring at the first
                                            ' character of the remaining text, because Next adds 1
                                            ' before the next test.
                                            i = 0
                                            intPos = intPos + 1
                                        End If
                                    End If
                                Next
                                ' Text is left over after the lines that fit beside the row's
                                ' content. This label keeps the fitted part, and a new label below
                                ' takes the rest.
                                If strTempText <> "" Then
                                    .Text = strTempText1
                                    NowCols = 0
                                    ' Moves to the first free row, as a break tag would.
                                    If NowLine = EscLine Then
                                        NowLine = NowLine + 1
                                        EscLine = NowLine
                                    Else
                                        NowLine = EscLine
                                    End If
                                    ' A second label holds the remainder, with its own row, tab
                                    ' index and click handler.
                                    ObjectIndex = HTMLLabel.Length
                                    ReDim Preserve HTMLLabel(ObjectIndex)
                                    HTMLLabel(ObjectIndex) = New System.Windows.Forms.Label
                                    HTMLPanel.Controls.Add(HTMLLabel(ObjectIndex))
                                    With HTMLLabel(ObjectIndex)
                                        .Name = TAGNAME_HTMLLABEL & ObjectIndex
                                        AddHandler .Click, AddressOf HTMLLabel_Click
                                        .TabIndex = TabIndex
                                        TabIndex = TabIndex + 1
                                        .Visible = True
                                        .AutoSize = True
                                        NowLI = Me.TagList.Items.Add(.Name)

                                        Me.marrControls(NowLI.Index) = HTMLLabel(ObjectIndex)
                                        ' The continuation row is typed as a link but stores no
                                        ' href column.
                                        NowLI.SubItems.Add(CStr(TAGTYPE_A))
                                        NowLI.SubItems.Add("")
                                        NowLI.SubItems.Add("")
                                        .SetBounds(NowCols, NowLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - .Height) / 2, .Width, .Height)
                                        intPos = 1
                                        Dim strTempText2 As String = ""
                                        ' Same measuring from column 0: whenever a prefix passes
                                        ' the limit, the text before it becomes one line and
                                        ' measuring restarts on the rest.
                                        For i As Integer = 1 To Len(strTempText)
                                            DLabel.Text = Mid(strTempText, 1, i)
                                            If NowCols + DLabel.Width > Me.mrectHM.Width - 55 Then
                                                strTempText2 = strTempText2 & Mid(strTempText, 1, i - 1) & vbNewLine
                                                strTempText = Mid(strTempText, i)
                                                i = 0
                                                intPos = intPos + 1
                                            End If
                                        Next
                                        If strTempText <> "" Then
                                            strTempText2 = strTempText2 & strTempText
                                        End If
                                        strTempText = CheckHTMLTag(strTempText2)
                                        strTempText = CutHTMLTag(CheckHTMLTag(strTempText2))
                                        .Text = strTempText2
                                        ' vbNewLine is CR LF on Windows, so this finds the breaks
                                        ' inserted by the wrapping loop above.
                                        If InStr(1, strTempText2, vbCrLf) <> 0 Then
                                            ' A wrapped label takes the full usable width, the
                                            ' editor width minus 55, so the next item cannot sit
                                            ' beside it.
                                            .Width = Me.mrectHM.Width - 55
                                            ' Moves below the wrapped label: a 36-pixel label on
                                            ' row 5 gives Int(36 / 22) = 1, so NowLine becomes 7.
                                            NowLine = CInt(Int(.Height / HTML_LINE_HIGHT) + NowLine + 1)
                                            EscLine = NowLine
                                        End If
                                        NowCols = .Left + .Width + 1
                                        If NowCols > MaxCols Then MaxCols = NowCols
                                    End With
                                Else
                                    ' Everything fitted beside the row's content. The label takes
                                    ' the joined lines and the full usable width, and NowLine
                                    ' moves below it.
                                    strTempText1 = strTempText1 & strTempText
                                    .Text = strTempText1
                                    .Width = Me.mrectHM.Width - 55
                                    NowLine = CInt(Int(.Height / HTML_LINE_HIGHT) + NowLine + 1)
                                    NowCols = .Left + .Width + 1
                                    If NowCols > MaxCols Then MaxCols = NowCols
                                End If
                            Else
                                ' The row is empty, so the whole text is wrapped into one label
                                ' starting at column 0.
                                intPos = 1
                                Dim strTempText2 As String = ""
                                For i As Integer = 1 To Len(strTempText)
                                    DLabel.Text = Mid(strTempText, 1, i)
                                    If NowCols + DLabel.Width > Me.mrectHM.Width - 55 Then
                                        strTempText2 = strTempText2 & Mid(strTempText, 1, i - 1) & vbNewLine
                                        strTempText = Mid(strTempText, i)
                                        i = 0
                                        intPos = intPos + 1
                                    End If
                                Next
                                strTempText2 = strTempText2 & strTempText
                                .Text = strTempText2
                                .Width = Me.mrectHM.Width - 55

                                NowLine = CInt(Int(.Height / HTML_LINE_HIGHT) + NowLine + 1)
                                EscLine = NowLine
                                ' intPos counts the lines produced. Once the text has wrapped, the
                                ' next item starts at column 0 instead of beside the label.
                                If intPos > 1 Then
                                    NowCols = 0
                                Else
                                    NowCols = .Left + .Width + 1
                                End If
                                If NowCols > MaxCols Then MaxCols = NowCols
                            End If
                        Else
                            ' The text fits on the current row, and the next item follows one
                            ' pixel to its right.
                            .Text = strTempText
                            NowCols = .Left + .Width + 1
                            If NowCols > MaxCols Then MaxCols = NowCols
                        End If
                    Else
                        ' Plain text run: type code 100, with empty name and value columns.
                        NowLI.SubItems.Add(CStr(TAGTYPE))
                        NowLI.SubItems.Add("")
                        NowLI.SubItems.Add("")
                        intPos = InStr(1, LCase(FormBuf), "<", CompareMethod.Text)
                        If intPos = 0 Then
                            strTempText = FormBuf
                            FormBuf = ""
                        Else
                            strTempText = Mid(FormBuf, 1, intPos - 1)
                            FormBuf = Mid(FormBuf, intPos)
                        End If
                        strTempText = CheckHTMLTag(strTempText)
                        strTempText = CutSpace(strTempText)
                        .Text = strTempText
                        ' Centred on the current row before the width test.
                        .SetBounds(NowCols, NowLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - .Height) / 2, .Width, .Height)
                        DLabel.Text = strTempText
                        If NowCols + DLabel.Width > Me.mrectHM.Width - 55 Then
                            ' Same splitting as for links, but the continuation labels are plain
                            ' text rows.
                            If NowCols <> 0 Then
                                intPos = 1
                                strTempText1 = ""
                                For i As Integer = 1 To Len(strTempText)
                                    DLabel.Text = Mid(strTempText, 1, i)
                                    If NowCols + DLabel.Width > Me.mrectHM.Width - 55 Then
                                        If intPos = EscLine - NowLine Then
                                            strTempText1 = strTempText1 & Mid(strTempText, 1, i - 1)
                                            strTempText = Mid(strTempText, i)
                                            Exit For
                                        ElseIf EscLine = NowLine Then
                                            strTempText1 = strTempText1 & Mid(strTempText, 1, i - 1)
                                            strTempText = Mid(strTempText, i)
                                            Exit For
                                        Else
                                            strTempText1 = strTempText1 & Mid(strTempText, 1, i - 1) & vbNewLine
                                            strTempText = Mid(strTempText, i)
                                            i = 0
                                            intPos = intPos + 1
                                        End If
                                    End If
                                Next
                                If strTempText <> "" Then
                                    .Text = strTempText1
                                    NowCols = 0
                                    If NowLine = EscLine Then
                                        NowLine = NowLine + 1
                                        EscLine = NowLine
                                    Else
                                        NowLine = EscLine
                                    End If
                                    If HTMLLabel Is Nothing Then
                                        ObjectIndex = 0
                                    Else
                                        ObjectIndex = HTMLLabel.Length
                                    End If
                                    ReDim Preserve HTMLLabel(ObjectIndex)
                                    HTMLLabel(ObjectIndex) = New System.Windows.Forms.Label
                                    HTMLPanel.Controls.Add(HTMLLabel(ObjectIndex))
                                    HTMLLabel(ObjectIndex).Name = TAGNAME_HTMLLABEL & ObjectIndex
                                    AddHandler HTMLLabel(ObjectIndex).Click, AddressOf HTMLLabel_Click
                                    HTMLLabel(ObjectIndex).TabIndex = TabIndex
                                    TabIndex = TabIndex + 1
                                    HTMLLabel(ObjectIndex).Visible = True
                                    HTMLLabel(ObjectIndex).SetBounds(NowCols, NowLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - HTMLLabel(ObjectIndex).Height) / 2, .Width, .Height)
                                    NowLI = Me.TagList.Items.Add(HTMLLabel(ObjectIndex).Name)

                                    Me.marrControls(NowLI.Index) = HTMLLabel(ObjectIndex)
                                    NowLI.SubItems.Add(CStr(TAGTYPE))
                                    NowLI.SubItems.Add("")
                                    NowLI.SubItems.Add("")
                                    intPos = 1
                                    Dim strTempText2 As String = ""
                                    For i As Integer = 1 To Len(strTempText)
                                        DLabel.Text = Mid(strTempText, 1, i)
                                        If NowCols + DLabel.Width > Me.mrectHM.Width - 55 Then
                                            strTempText2 = strTempText2 & Mid(strTempText, 1, i - 1) & vbNewLine
                                            strTempText = Mid(strTempText, i)
                                            i = 0
                                            intPos = intPos + 1
                                        End If

                                    Next
                                    If strTempText <> "" Then
                                        strTempText2 = strTempText2 & strTempText
                                    End If
                                    HTMLLabel(ObjectIndex).Text = strTempText2
                                    ' Only a continuation label that really wrapped moves NowLine
                                    ' and EscLine below itself.
                                    If InStr(1, strTempText2, vbCrLf) <> 0 Then
                                        HTMLLabel(ObjectIndex).Width = Me.mrectHM.Width - 55
                                        NowLine = CInt(Int(HTMLLabel(ObjectIndex).Height / HTML_LINE_HIGHT) + NowLine + 1)
                                        EscLine = NowLine
                                    End If
                                    NowCols = HTMLLabel(ObjectIndex).Left + HTMLLabel(ObjectIndex).Width + 1
                                    If NowCols > MaxCols Then MaxCols = NowCols
                                Else
                                    ' All of the text fitted beside the row's content, so one
                                    ' label holds it at the full usable width.
                                    strTempText = strTempText1 & strTempText
                                    .Text = strTempText
                                    .Width = Me.mrectHM.Width - 55

                                    NowLine = CInt(Int(.Height / HTML_LINE_HIGHT) + NowLine + 1)
                                    NowCols = .Left + .Width + 1
                                    If NowCols > MaxCols Then MaxCols = NowCols
                                End If
                            Else
                                intPos = 1
                                Dim strTempText2 As String = ""
                                For i As Integer = 1 To Len(strTempText)
                                    DLabel.Text = Mid(strTempText, 1, i)
                                    If NowCols + DLabel.Width > Me.mrectHM.Width - 55 Then
                                        strTempText2 = strTempText2 & Mid(strTempText, 1, i - 1) & vbNewLine
                                        strTempText = Mid(strTempText, i)
                                        i = 0
                                        intPos = intPos + 1
                                    End If
                                Next
                                strTempText2 = strTempText2 & strTempText
                                .Text = strTempText2
                                .Width = Me.mrectHM.Width - 55
                                NowLine = CInt(Int(.Height / HTML_LINE_HIGHT) + NowLine + 1)
                                EscLine = NowLine
                                If intPos > 1 Then
                                    NowCols = 0
                                Else
                                    NowCols = .Left + .Width + 1
                                End If
                                If NowCols > MaxCols Then MaxCols = NowCols
                            End If
                        Else
                            ' The text fits on one row and is shown unchanged.
                            .Text = strTempText
                            ' CR LF can only reach plain text from inside a <pre> block, because
                            ' CutCrlf drops line breaks everywhere else. Such text moves NowLine
                            ' and EscLine below the label and ends the row.
                            If InStr(1, strTempText, vbCrLf) = 0 Then
                                NowCols = .Left + .Width + 1
                                If NowCols > MaxCols Then MaxCols = NowCols
                            Else
                                NowCols = .Left + .Width + 1
                                NowLine = CInt(Int(.Height / HTML_LINE_HIGHT) + NowLine + 1)
                                EscLine = NowLine
                                If NowCols > MaxCols Then MaxCols = NowCols
                                NowCols = 0
                            End If
                        End If
                    End If
                End With
            End If
        End If
    End Sub

    'フォーム作成後の処理
    Private Sub SetFinalForm(ByVal MaxCols As Integer, ByVal NowLine As Integer, ByVal ResetKeyFlg As Boolean, ByVal RefreshFlg As Boolean)
        '   最大ピクセル位置に合わせてインクスターンスのサイズを設定
        '最大に合わせてパネルをセット
        HTMLPanel.Width = MaxCols + 8
        PagePanel.Width = HTMLPanel.Width + 34
        ' When the page panel plus margins is narrower than 300 pixels, the window width becomes
        ' 300 plus three margins instead.
        If (PagePanel.Width + pclsCONTROL.FORMMARGIN_W) < 300 Then
            Me.Width = 300 + (pclsCONTROL.FORMMARGIN * 3)
        Else
            Me.Width = PagePanel.Width + (pclsCONTROL.FORMMARGIN * 3)
        End If
        ' The page panel is then stretched to the final client width, minus the margins.
        PagePanel.Width = Me.ClientRectangle.Width - pclsCONTROL.FORMMARGIN_W
        '   HTMLPanelの縦サイズをセットする（行数の情報を画面情報に合わせて）
        Dim LargeChange As Integer = 0
        ' One 22-pixel row per counted line: 15 rows give 330 pixels.
        HTMLPanel.Height = NowLine * HTML_LINE_HIGHT
        ' The content fits when HTMLPanel is no taller than the editor height minus 66 pixels.
        ' Otherwise the window takes the editor height and scrolls.
        If HTMLPanel.Height > (mrectHM.Height - 66) Then
            Me.Height = mrectHM.Height
            ' With scrolling, the key panel is centred at the bottom of the client area, the
            ' divider sits above it, and the page panel fills the space left.
            KeyPanel.SetBounds(CInt((Me.Width - KeyPanel.Width) / 2), Me.ClientRectangle.Height - (KeyPanel.Height + 8), KeyPanel.Width, KeyPanel.Height)
            HRLine.SetBounds(8, KeyPanel.Top - (HRLine.Height + 8), Me.Width - HTML_LINE_HIGHT, HRLine.Height)
            PagePanel.Height = HRLine.Top - (PagePanel.Top + 8)
            VScrollBar.Enabled = True
            VScrollBar.Minimum = 0
            ' A Windows Forms scroll bar only reaches Maximum - LargeChange + 1, so Maximum is set
            ' to the number of hidden rows plus LargeChange - 1. Values count rows of
            ' HTML_LINE_HIGHT pixels, not pixels.
            VScrollBar.Maximum = CInt(CInt(HTMLPanel.Height - PagePanel.Height) / HTML_LINE_HIGHT + VScrollBar.LargeChange - 1)
            VScrollBar.SmallChange = 1
            LargeChange = CInt(PagePanel.Height / HTML_LINE_HIGHT / 2)
            ' Swaps the old LargeChange for the new one so the last reachable value stays equal to
            ' the hidden row count. With HTMLPanel 660 and PagePanel 220 pixels high, 20 rows are
            ' hidden and LargeChange becomes CInt(220 / 22 / 2) = 5. Maximum then ends at 20 + 5 -
            ' 1 = 24, whose last value is 20.
            VScrollBar.Maximum = VScrollBar.Maximum + LargeChange - VScrollBar.LargeChange
            VScrollBar.LargeChange = LargeChange
        Else
            ' Everything fits. The page panel shows the whole content, and the divider, keys and
            ' window height follow it from the top down.
            PagePanel.Height = HTMLPanel.Height
            HRLine.SetBounds(pclsCONTROL.FORMMARGIN, PagePanel.Top + PagePanel.Height + pclsCONTROL.FORMMARGIN_H, Me.ClientRectangle.Width - pclsCONTROL.FORMMARGIN_W, HRLine.Height)
            KeyPanel.SetBounds(pclsCONTROL.FORMMARGIN, HRLine.Top + HRLine.Height + pclsCONTROL.FORMMARGIN_H, PagePanel.Width, KeyPanel.Height)
            ' The window height adds the title bar and two border widths to the client layout.
            Me.Height = KeyPanel.Top + KeyPanel.Height + pclsCONTROL.FORMMARGIN + pclsSYS.GetFormTitleHeight() + (pclsSYS.GetFormBorderSize(clsSystem.GFBSM.HEIGHT) * 2)
            VScrollBar.Enabled = False          '全てがスクリーンに描画できた場合
            VScrollBar.Minimum = 0
            ' The range is reset so only the value 0 can be reached.
            VScrollBar.Maximum = 0 + VScrollBar.LargeChange - 1
        End If
        If RefreshFlg = False Then
            ' Only the first build moves the window 33 pixels right of and below the editor's
            ' top-left corner; a refresh keeps its place.
            Me.SetBounds(mrectHM.Left + 33, mrectHM.Top + 33, Me.Width, Me.Height)
        End If
        ' Escape closes the dialog when the form has no reset button or the last reset button is
        ' disabled.
        If ResetKeyFlg = False Or Me.CancelButton Is Nothing Then
            CancelButton = CloseKey
        End If
        ' The action is resolved against pstrFWBaseURL once per build; GetFormParam already put
        ' the base URL there when action= was missing.
        mFormValue.Action = CombineUrl(pstrFWBaseURL, mFormValue.Action)     'action urlの第二引数がアンカーポイントでない時のみ実行
        ' One form hides paging. With several forms, Previous is off on the first and Next is off
        ' on the last.
        If pintFWMaxFormCount = 1 Then
            PreKey.Enabled = False
            NextKey.Enabled = False
            PreKey.Visible = False
            NextKey.Visible = False
            KeyPanel.Left = PagePanel.Left
            KeyPanel.Width = PagePanel.Width
            ' With one form, only Close and the save option remain, both centred.
            CloseKey.Left = CInt((KeyPanel.Width - CloseKey.Width) / 2)
            SaveOpt.Left = CInt((KeyPanel.Width - SaveOpt.Width) / 2)
        Else
            PreKey.Visible = True
            NextKey.Visible = True
            KeyPanel.Left = PagePanel.Left
            KeyPanel.Width = PagePanel.Width
            ' Next is centred, Previous sits to its left and Close to its right, one margin apart.
            NextKey.Left = CInt((KeyPanel.Width - NextKey.Width) / 2)
            PreKey.Left = NextKey.Left - (pclsCONTROL.FORMMARGIN_H + PreKey.Width)
            CloseKey.Left = NextKey.Left + NextKey.Width + pclsCONTROL.FORMMARGIN_H
            SaveOpt.Left = CInt((KeyPanel.Width - SaveOpt.Width) / 2)
            If pintFWFormIndex = 0 Then
                PreKey.Enabled = False
                NextKey.Enabled = True
            Else
                If pintFWFormIndex = pintFWMaxFormCount - 1 Then
                    PreKey.Enabled = True
                    NextKey.Enabled = False
                Else
                    PreKey.Enabled = True
                    NextKey.Enabled = True
                End If
            End If
        End If
    End Sub

    '一般的なスペースをカットする
    Private Function CutSpace(ByVal BaseString As String) As String
        Return BaseString.Replace(" ", "")
    End Function

    'HTMLタグを取り除く（IMGタグはalt属性の文字列に置き換える）
    Function CutHTMLTag(ByVal BaseString As String) As String
        Dim strTempText As String = ""
        Dim strTempText1 As String = ""
        Dim strTempText2 As String = ""
        Dim i As Integer = 0
        Dim j As Integer = 0

        strTempText = BaseString

        Do
            'IMGタグを詳しく判定
            i = InStr(1, LCase(strTempText), "<img ", CompareMethod.Binary)
            If i = 0 Then Exit Do
            j = InStr(i + 1, strTempText, ">", CompareMethod.Binary)
            If j = 0 Then Exit Do
            ' The tag is at the very start. When it is the whole string it is replaced by its alt
            ' text alone; otherwise the alt text is joined to what follows.
            If i = 1 Then                                                            'HTMLタグの場合
                If j = Len(strTempText) Then
                    strTempText = GetTagElement(strTempText, "alt=")
                    If strTempText = "" Then
                        strTempText = " IMG "
                    End If
                Else                        'テキストを旧セル修正
                    Dim strTempText3 As String = Mid(strTempText, 1, j)
                    strTempText1 = Mid(strTempText, j + 1)
                    strTempText = GetTagElement(strTempText3, "alt=")
                    If strTempText = "" Then
                        strTempText = " IMG "
                    End If
                    strTempText = strTempText & strTempText1
                End If
            Else                                                                        'テキストを削窓する場合
                ' The tag is inside the text. The tag without its '>' is read for alt=, and the
                ' text before and after it is kept.
                Dim strImgTemp As String = Mid(strTempText, i, j - i)
                strTempText1 = Mid(strTempText, 1, i - 1)
                strTempText2 = Mid(strTempText, j + 1)
                strTempText = GetTagElement(strImgTemp, "alt=")
                If strTempText = "" Then
                    strTempText = " IMG "
                End If
                strTempText = strTempText1 & strTempText & strTempText2
            End If
        Loop
        ' Removes the other tags. A '>' before the first '<' is the tail of some markup, so
        ' everything up to it is dropped. ">x<b>y" becomes "x<b>y" and then "xy".
        Do
            i = InStr(1, strTempText, "<", CompareMethod.Binary)
            If i = 0 Then Exit Do
            j = InStr(1, strTempText, ">", CompareMethod.Binary)
            ' An unclosed '<' stops the loop and stays in the text.
            If j = 0 Then Exit Do
            If j < i Then                                                            'HTMLタグの場合
                strTempText = Mid(strTempText, j + 1)
            Else
                If i <> 1 Then                                                        'テキストを旧セル修正
                    strTempText = Mid(strTempText, 1, i - 1) & Mid(strTempText, j + 1)
                Else
                    strTempText = Mid(strTempText, j + 1)
                End If
            End If
        Loop
        CutHTMLTag = strTempText
    End Function

    'フォームの変数をセット
    Sub GetFormParam(ByVal TagString As String, ByVal BaseURL As String)
        'action urlを取得する
        mFormValue.Action = GetTagElement(TagString, "action=")
        If mFormValue.Action = "" Then
            mFormValue.Action = BaseURL
        End If
        'methodを取得する
        mFormValue.Method = "GET"
        ' Method holds method= as written. Without the attribute it is empty, and submit then
        ' builds a GET URL.
        mFormValue.Method = GetTagElement(TagString, "method=")
        'フォーム名の取得
        mFormValue.FormName = GetTagElement(TagString, "name=")
    End Sub

    'htmlタグの内、特殊文字記号を置き換える
    Function CheckHTMLTag(ByVal BaseString As String) As String
        ' &amp; becomes "&&" because Label and Button text shows "&&" as one ampersand, while a
        ' single '&' would underline the next letter as a mnemonic. Only these nine entities are
        ' converted; numeric references stay as written.
        Return BaseString.Replace("&nbsp;", " ").Replace("&raquo;", ">>").Replace("&quot;", """").Replace("&lt;", "<").Replace("&gt;", ">").Replace("&amp;", "&&").Replace("&copy;", "(C)").Replace("&reg;", "(R)").Replace("&trade;", "TM")
    End Function

    '次のタグの終わりの座標を返す
    Function GetHTMLTagEnd(ByVal BaseString As String) As Integer
        Dim i As Integer = 0
        Dim bolFigu As Boolean = False
        Dim intFiguPos As Integer = 0
        Dim strTemp As String = ""

        'プログラム中のコメントタグ<!-- -->の場合それを判定する
        strTemp = ""
        strTemp = Mid(BaseString, 1, 4)
        If "<!--" = strTemp Then
            i = InStr(1, BaseString, "-->", CompareMethod.Binary)
            If i <> 0 Then Return i + 2
        End If
        '通常のインプットタグの判断
        '<input value= のように" ,'等が出てきた場合の処理を行う()図Ｄの左中のタグ判定
        For i = 1 To Len(BaseString)
            Select Case Mid(BaseString, i, 1)
                Case ">"                    '閉じ括弧の場合
                    If bolFigu = True Then                                          '" 内の場合は外にいくまで無視
                        '<input value=' >' >といった標記がされていた時の対策
                    Else                    'input value=' は無効 とい判定
                        Exit For
                    End If
                Case """"                   '文字列開始の場合('"'は標記に使わない)
                    If bolFigu = True Then
                        bolFigu = False                                             ' " ...  ...  " の最後の" を判定
                        intFiguPos = i
                    Else                    '新しい
                        ' A '"' opens a quoted part only when it comes more than two characters
                        ' after the last closing quote; nearer quotes are passed over.
                        If intFiguPos + 2 < i Then
                            bolFigu = True
                        End If
                    End If
            End Select
        Next
        ' After Exit For, i is the position of the '>'; after a full loop it is Len + 1.
        Return i
    End Function

    '改行文字、タブを取り除く
    Private Function CutCrlf(ByVal BaseString As String, ByVal Charset As Integer) As String
        Dim s() As Byte = Nothing
        Dim ChBuffer() As Byte = Nothing
        Dim encEncoding As System.Text.Encoding = Nothing
        Dim bolTextArea As Boolean = False
        Dim baseStr As String = ""
        Dim ls As Integer = 0
        Dim lc As Integer = 0
        ' Charset 1 to 4 choose a code page; any other value falls back to the same page as 1. The
        ' same code page turns the kept bytes back into a string.
        Select Case Charset
            Case 1
                encEncoding = System.Text.Encoding.GetEncoding(932)
            Case 2
                encEncoding = System.Text.Encoding.GetEncoding(51932)
            Case 3
                encEncoding = System.Text.Encoding.GetEncoding(65001)
            Case 4
                encEncoding = System.Text.Encoding.GetEncoding(50220)
            Case Else
                encEncoding = System.Text.Encoding.GetEncoding(932)
        End Select
        ' The tests below look at single ASCII bytes: 9 tab, 10 LF, 13 CR and &H3C '<'.
        s = pclsSYS.StringToBytes(BaseString, CType(encEncoding.CodePage, clsSystem.STRINGENCODETYPE))

        ' Twice the input length leaves room for the extra byte each lone CR or LF gains inside a
        ' textarea.
        ReDim ChBuffer(s.Length * 2)
        bolTextArea = False
        baseStr = ""
        ls = 0
        lc = 0

        For i As Integer = 0 To UBound(s)
            Select Case s(i)
                ' Tabs survive only in textarea and pre text.
                Case 9
                    If bolTextArea = True Then ChBuffer(lc) = s(i) : lc = lc + 1   'テキストエリアの場合タブも残す
                Case 13
                    ' A CR not followed by LF gets one added, so "a", CR, "b" becomes "a", CR, LF,
                    ' "b".
                    If bolTextArea = True Then
                        ChBuffer(lc) = &HD : lc = lc + 1
                        If s(i + 1) <> &HA Then ChBuffer(lc) = 10 : lc = lc + 1
                    End If
                Case 10
                    If bolTextArea = True Then
                        ' An LF not preceded by CR gets a CR written first.
                        If s(i - 1) <> &HD Then ChBuffer(lc) = 13 : lc = lc + 1
                        ChBuffer(lc) = 10
                        lc = lc + 1
                    End If
                Case Else
                    ' A '<' starts a new baseStr, so it always holds the text from the latest '<'
                    ' onward.
                    If s(i) = &H3C Then
                        baseStr = ""
                        baseStr = baseStr & Chr(s(i))
                    Else
                        baseStr = baseStr & Chr(s(i))
                    End If
                    ChBuffer(lc) = s(i)
                    lc = lc + 1
            End Select
            ' baseStr holds the bytes since the last '<'. The flag is True only while that text
            ' began with "<textarea" or "<pre", so it lasts from the tag up to the next '<',
            ' normally the closing tag.
            If "<textarea" = LCase(Mid(baseStr, 1, 9)) Then
                bolTextArea = True
            ElseIf "<pre" = LCase(Mid(baseStr, 1, 4)) Then
                bolTextArea = True
            Else
                bolTextArea = False
            End If
        Next
        ' An empty or all-whitespace input leaves lc at 0. ReDim to -1 then gives an empty array
        ' and an empty result.
        ReDim Preserve ChBuffer(lc - 1)
        ' Only the bytes written, lc of them, are decoded.
        Return System.Text.Encoding.GetEncoding(encEncoding.CodePage).GetString(ChBuffer)
    End Function

    'HTMLフォームの表示
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        Me.VScrollBar.Visible = True
        pfrmFormDWin = New FormDWin
        pfrmFormDWin.ShowDialog()
    End Sub

    'フォーム処理完了
    Private Sub FormWin_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Clears the global reference, so the rest of the program sees the window as gone.
        pfrmFormWin = Nothing
        'pfrmFormWinが開放された状態にする
    End Sub

    'フォーム終了処理
    Private Sub FormWin_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Saves the window position in the current user's registry before closing.
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = "Software\Evdeza\DalreLio\WinSize"
        pclsREG.SetValue("FW_TOP", Me.Top)
        pclsREG.SetValue("FW_LEFT", Me.Left)

        If mintHMWindowMode = 1 Then
            pclsHM.SetDialogShowMode(HM_HWnd, CInt(Me.Handle), False)
        End If
    End Sub

    'キーボードの処理
    Private Sub FormWin_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            'テキストエリアのスクロール、リストのスクロールではカーソルの上下を含めない()
            Case Keys.Up
                If TypeOf Me.ActiveControl Is ListBox Then                           'リストボックスの場合 
                ElseIf TypeOf Me.ActiveControl Is ComboBox Then                      'コンボボックスの場合
                ElseIf TypeOf Me.ActiveControl Is TextBox Then
                    If DirectCast(Me.ActiveControl, TextBox).Multiline = True Then
                    ElseIf VScrollBar.Value = 0 Then                                  '最上位行の場合
                    Else
                        VScrollBar.Value = VScrollBar.Value - 1
                        e.Handled = True
                    End If
                Else
                    If VScrollBar.Value = 0 Then        '最上位行の場合
                    Else
                        VScrollBar.Value = VScrollBar.Value - 1
                        e.Handled = True
                    End If
                End If
            Case Keys.Down
                If TypeOf Me.ActiveControl Is ListBox Then
                ElseIf TypeOf Me.ActiveControl Is ComboBox Then
                ElseIf TypeOf Me.ActiveControl Is TextBox Then
                    If DirectCast(Me.ActiveControl, TextBox).Multiline = True Then
                    ElseIf VScrollBar.Value = (VScrollBar.Maximum - VScrollBar.LargeChange + 1) Then           '最下位行の場合
                    Else
                        VScrollBar.Value = VScrollBar.Value + 1
                        e.Handled = True
                    End If
                Else
                    If VScrollBar.Value = (VScrollBar.Maximum - VScrollBar.LargeChange + 1) Then           '最下位行の場合
                    Else
                        VScrollBar.Value = VScrollBar.Value + 1
                        e.Handled = True
                    End If
                End If
            Case Keys.S                                                                 'チェックマーク反転
                If e.Shift = True And e.Alt = False And e.Control = False Then          'SHIFT + Sキー
                    Dim NowCtlE As Control = Me.ActiveControl
                    If SaveOpt.CheckState = CheckState.Checked Then
                        SaveOpt.CheckState = CheckState.Unchecked
                    Else
                        SaveOpt.CheckState = CheckState.Checked
                    End If
                    e.Handled = True
                    ' Focus returns to the control that had it before the toggle.
                    NowCtlE.Focus()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Prepares the window before the form is built: scale factor, top-most state, dialog mode,
    ''' TagList columns, default layout and the editor rectangle. The window starts at zero size,
    ''' and Timer1 starts the first build 10 ms later.
    ''' </summary>
    Private Sub FormWin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim rectScreen As HMRECT = Nothing      '表示面積
        'DLabelの幅を現在のスケールで設定するコードを組み込む
        If Me.ScaleLabel.Width <> 60 Then
            ' ScaleLabel is 60 pixels wide at design scale, so the ratio gives the display
            ' scaling: 75 pixels gives 1.25.
            pclsCONTROL.SIZEPARAM = Me.ScaleLabel.Width / 60
        End If

        'トップウインドウのチェック
        If pclsOF.IsTopMost(HM_HWnd) = True Then Me.TopMost = True
        mintHMWindowMode = -1       '初期化
        ' The returned mode is kept so FormClosing can undo it.
        mintHMWindowMode = pclsHM.SetDialogShowMode(HM_HWnd, CInt(Me.Handle), True)
        'ErrorLabelに文字列をセットする
        Me.ErrorLabel.Text = "　指定されたフォームは、" & pstrMyName & "で処理出来ないフォームです。"
        'listerのカラムを設定する
        With Me.TagList
            ' Column order defines SubItems: 0 object name, 1 type code, 2 name, 3 initial value,
            ' 4 to 6 extra parameters.
            .Columns.Add("オブジェクト名")
            .Columns.Add("タグタイプ")
            .Columns.Add("名前")
            .Columns.Add("初期値")
            .Columns.Add("パラメータ１")
            .Columns.Add("パラメータ２")
            .Columns.Add("パラメータ３")
        End With
        'DLabelの幅をセットする
        DLabel.Text = "あ"
        'フォームの初期化
        mintDBIndex = -1
        SetDefSize()
        ' The editor rectangle is kept within 75% of the primary screen, and not below 400 by 270.
        ' When the editor window cannot be read, a centred 75% area is used: a 1920 by 1080 screen
        ' gives 1440 by 810 at 240, 135.
        rectScreen.Width = Screen.PrimaryScreen.Bounds.Width * 75 \ 100
        rectScreen.Height = Screen.PrimaryScreen.Bounds.Height * 75 \ 100
        rectScreen.Left = (Screen.PrimaryScreen.Bounds.Width - rectScreen.Width) / 2
        rectScreen.Top = (Screen.PrimaryScreen.Bounds.Height - rectScreen.Height) / 2
        Dim rectTempSize As Rectangle = Nothing
        With Me.mrectHM
            'hmsdkmac2-origin.txtから修正
            If pclsHM.WindowRect(HM_HWnd, rectTempSize) = True Then                 '取得成功
                .Left = rectTempSize.Left : .Top = rectTempSize.Top
                .Width = rectTempSize.Width
                If .Width > rectScreen.Width Then .Width = rectScreen.Width     '幅がはみ出ていた場合
                If .Width < 400 Then .Width = 400                               'Form幅より、秀丸の窓幅が短い場合補正
                .Height = rectTempSize.Height
                If .Height > rectScreen.Height Then .Height = rectScreen.Height                 '高さ補正
                If .Height < 270 Then .Height = 270                               'Form幅より、秀丸の窓幅が短い場合補正
            Else
                .Left = rectScreen.Left : .Top = rectScreen.Top : .Width = rectScreen.Width : .Height = rectScreen.Height
            End If
        End With
        ' Width and height stay zero until SetFinalForm computes them.
        Me.Height = 0
        Me.Width = 0
        pclsHM.ShowCenter(Me)
        ' The first build starts from Timer1_Tick, after Load has returned.
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    'DefaultSizeを設定する
    Private Sub SetDefSize()
        With Me
            .Text = pstrReferer
            .Width = 300
            .Height = 200
            Me.VScrollBar.Minimum = 0
            ' Maximum = LargeChange - 1 leaves 0 as the only reachable value, so nothing scrolls
            ' until SetFinalForm sets a range.
            Me.VScrollBar.Maximum = 0 + Me.VScrollBar.LargeChange - 1
            Me.VScrollBar.Value = 0
            Me.ErrorPanel.Visible = False
            Me.SaveOpt.Enabled = True
            Dim CONSTClass As clsControl = pclsCONTROL


            '文字の大きさに合わせてボタン等の大きさのしゅとく

            .KeyPanel.Height = Me.SaveOpt.Height + CONSTClass.FORMMARGIN_H + CONSTClass.BUTTONHEIGHT
            Me.PreKey.Width = CONSTClass.BUTTONWIDTH : Me.NextKey.Width = CONSTClass.BUTTONWIDTH : Me.CloseKey.Width = CONSTClass.BUTTONWIDTH
            Me.PreKey.Height = CONSTClass.BUTTONHEIGHT : Me.NextKey.Height = CONSTClass.BUTTONHEIGHT : Me.CloseKey.Height = CONSTClass.BUTTONHEIGHT
            CONSTClass.Move(.KeyPanel, CONSTClass.FORMMARGIN, Me.ClientRectangle.Height - (CONSTClass.FORMMARGIN + KeyPanel.Height), Me.ClientRectangle.Width - CONSTClass.FORMMARGIN_W, -1)
            CONSTClass.Move(.HRLine, CONSTClass.FORMMARGIN, KeyPanel.Height - (CONSTClass.FORMMARGIN_H + HRLine.Height), KeyPanel.Width, -1)
            CONSTClass.Move(.PagePanel, CONSTClass.FORMMARGIN, CONSTClass.FORMMARGIN, Me.ClientRectangle.Width - CONSTClass.FORMMARGIN_W, Me.ClientRectangle.Height - (HRLine.Top + CONSTClass.FORMMARGIN_H * 3))
            CONSTClass.Move(.HTMLPanel, CONSTClass.FORMMARGIN, CONSTClass.FORMMARGIN, PagePanel.ClientRectangle.Width - CONSTClass.FORMMARGIN_W, PagePanel.ClientRectangle.Height - CONSTClass.FORMMARGIN_W)
            CONSTClass.Move(.VScrollBar, PagePanel.ClientRectangle.Width - Me.VScrollBar.Width, 0, -1, PagePanel.ClientRectangle.Height)
            CONSTClass.Move(.ErrorPanel, .PagePanel.Left, .PagePanel.Top, .PagePanel.Width, .PagePanel.Height)
            CONSTClass.Move(.NextKey, (Me.KeyPanel.ClientRectangle.Width - .NextKey.Width) / 2, Me.KeyPanel.ClientRectangle.Height - .NextKey.Height, -1, -1)
            CONSTClass.Move(.PreKey, .NextKey.Left - (.PreKey.Width + CONSTClass.FORMMARGIN_H), .NextKey.Top, -1, -1)
            CONSTClass.Move(.CloseKey, .NextKey.Left + .NextKey.Width + CONSTClass.FORMMARGIN_H, .NextKey.Top, -1, -1)
            CONSTClass.Move(.SaveOpt, (Me.KeyPanel.ClientRectangle.Width - .SaveOpt.Width) / 2, 0, -1, -1)
        End With
    End Sub

    Sub HTMLLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim strName As String = ""
        Dim strCurrentValue As String = ""
    End Sub

    'テキストボックスフォーカス時
    Sub HTMLText_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim HTMLText As TextBox = CType(sender, Windows.Forms.TextBox)
        ShowControl()
        HTMLText.SelectAll()
    End Sub

    'テキストボックスでのキー入力
    Sub HTMLText_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Enter (13) in a one-line box presses the default button directly, when the form has one.
        If Asc(e.KeyChar) = 13 Then
            If mintDBIndex <> -1 Then
                ' The text box keeps focus, so HTMLButton_Click sees a control that is not a
                ' button and sends no submit button name.
                HTMLButton_Click(marrControls(mintDBIndex), New System.EventArgs)
                e.Handled = True
            End If
        End If

    End Sub

    'テキストからフォーカスが離れた時
    Sub HTMLText_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If mintDBIndex = -1 Then
        Else
            On Error Resume Next
            ' Restores the default button, which a text area's focus handler may have cleared.
            Me.AcceptButton = CType(Me.marrControls(mintDBIndex), IButtonControl)
        End If
    End Sub

    'ラジオボタンフォーカス時
    Sub HTMLRadio_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ShowControl()
    End Sub

    'チェックボックスフォーカス時
    Sub HTMLCheck_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ShowControl()
    End Sub

    'ボタンフォーカス時
    Sub HTMLButton_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ShowControl()
    End Sub

    'テキストエリアフォーカス時
    Sub HTMLArea_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The whole content is selected on entry, as in one-line boxes.
        Dim HTMLArea As TextBox = CType(sender, Windows.Forms.TextBox)
        HTMLArea.SelectAll()
        ' Clears AcceptButton so Enter types a new line in the text area; HTMLArea_LostFocus puts
        ' it back.
        If mintDBIndex <> -1 Then
            Me.AcceptButton = Nothing
        End If
        ShowControl()
    End Sub

    'テキストエリアからフォーカスが離れた時
    Sub HTMLArea_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If mintDBIndex = -1 Then
        Else
            ' The first submit button becomes the default again once focus leaves the area.
            Me.AcceptButton = CType(Me.marrControls(mintDBIndex), IButtonControl)
        End If
    End Sub

    'リストボックスフォーカス時
    Sub HTMLList_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ShowControl()
    End Sub

    'コンボ 
    Sub HTMLCombo_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ShowControl()
    End Sub

    'Closeボタンを押下した場合実行
    Private Sub CloseKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseKey.Click
        ' Result 0 tells the caller nothing was submitted.
        pintFWResult = 0
        Me.Close()
    End Sub

    Private Sub VScrollBar_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles VScrollBar.Scroll
        Dim pos As Integer = 0
        ' Panel top is FORMMARGIN minus value rows: value 3 shifts it up 66 pixels. Both Scroll
        ' and ValueChanged move it, so key, wheel and code changes follow too.
        pos = Me.VScrollBar.Value * HTML_LINE_HIGHT
        Me.HTMLPanel.Top = 0 - (pos) + pclsCONTROL.FORMMARGIN
    End Sub

    Private Sub VScrollBar_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VScrollBar.ValueChanged
        Dim pos As Integer = 0
        pos = Me.VScrollBar.Value * HTML_LINE_HIGHT
        Me.HTMLPanel.Top = 0 - (pos) + pclsCONTROL.FORMMARGIN
    End Sub

    'preのボタンを押した場合実行
    Private Sub PreKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PreKey.Click
        ' Paging changes the index and rebuilds through Timer1, as on first load.
        If pintFWFormIndex <> 0 Then
            ' Previous moves only while an earlier form exists, then restarts the build for the
            ' new index through the timer.
            pintFWFormIndex = pintFWFormIndex - 1
            Me.Timer1.Interval = 10
            Me.Timer1.Enabled = True
        End If
    End Sub

    'nextボタンを押した場合実行
    Private Sub NextKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextKey.Click
        ' Next moves only while a later form exists, then restarts the build for the new index
        ' through the timer.
        If pintFWFormIndex <> pintFWMaxFormCount - 1 Then
            pintFWFormIndex = pintFWFormIndex + 1
            Me.Timer1.Interval = 10
            Me.Timer1.Enabled = True
        End If
    End Sub

    Private Sub PagePanel_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PagePanel.Resize
        Me.VScrollBar.Top = 0
        ' Keeps the scroll bar on the right edge, full height, whenever the page panel changes
        ' size.
        Me.VScrollBar.Left = Me.PagePanel.ClientRectangle.Width - Me.VScrollBar.Width
        Me.VScrollBar.Height = Me.PagePanel.ClientRectangle.Height
    End Sub

    'コントロールの表示（コントロールの下が見えない場合スクロールする）
    Private Sub ShowControl()

        Dim ctl As Control = Nothing
        Dim NowOP As Panel = Nothing
        Dim pos As Integer = 0

        ctl = Me.ActiveControl
        ' Focus on HTMLPanel itself needs no scrolling.
        If ctl.Name <> "HTMLPanel" Then
            If TypeOf ctl Is RadioButton Then
                NowOP = CType(ctl.Parent, Panel)
                ' Bottom edge of the radio relative to the visible page. It counts the panel
                ' offset and the scroll offset held in HTMLPanel.Top.
                pos = NowOP.Top + ctl.Top + ctl.Height + Me.HTMLPanel.Top
                If Me.PagePanel.Height < pos Then
                    If Me.PagePanel.Height < ctl.Height Then
                        Do
                            pos = NowOP.Top + ctl.Top + Me.HTMLPanel.Top
                            If pos > 0 Then Exit Do
                            If Me.VScrollBar.Value = (Me.VScrollBar.Maximum - Me.VScrollBar.LargeChange + 1) Then Exit Do '最下位行の場合
                            Me.VScrollBar.Value = Me.VScrollBar.Value + 1
                        Loop
                    Else
                        Do
                            pos = NowOP.Top + ctl.Top + ctl.Height + Me.HTMLPanel.Top
                            If Me.PagePanel.Height > pos Then Exit Do
                            If Me.VScrollBar.Value = (Me.VScrollBar.Maximum - Me.VScrollBar.LargeChange + 1) Then Exit Do '最下位行の場合
                            Me.VScrollBar.Value = Me.VScrollBar.Value + 1
                        Loop
                    End If
                Else
                    ' The radio's bottom is visible, so the view scrolls up while its top is at or
                    ' above the page's top edge.
                    Do
                        pos = NowOP.Top + ctl.Top + Me.HTMLPanel.Top
                        If pos > 0 Then Exit Do
                        If Me.VScrollBar.Value = 0 Then Exit Do '最上位行の場合
                        Me.VScrollBar.Value = Me.VScrollBar.Value - 1
                    Loop
                End If
            Else
                pos = ctl.Top + ctl.Height + Me.HTMLPanel.Top
                If Me.PagePanel.Height < pos Then
                    If Me.PagePanel.Height < ctl.Height Then
                        Do
                            pos = ctl.Top + Me.HTMLPanel.Top
                            If pos > 0 Then Exit Do
                            If Me.VScrollBar.Value = (Me.VScrollBar.Maximum - Me.VScrollBar.LargeChange + 1) Then Exit Do '最下位行の場合
                            Me.VScrollBar.Value = Me.VScrollBar.Value + 1
                        Loop
                    Else
                        ' The control fits in the page, so the view scrolls down until its bottom
                        ' is above the page's lower edge. A bottom at 250 on a 220-pixel page
                        ' takes two rows: 228, then 206.
                        Do
                            pos = ctl.Top + ctl.Height + Me.HTMLPanel.Top
                            If Me.PagePanel.Height > pos Then Exit Do
                            If Me.VScrollBar.Value = (Me.VScrollBar.Maximum - Me.VScrollBar.LargeChange + 1) Then Exit Do '最下位行の場合
                            Me.VScrollBar.Value = Me.VScrollBar.Value + 1
                        Loop
                    End If
                Else
                    ' The bottom is visible, so the view scrolls up while the top is not below the
                    ' page's top edge. A top at -30 becomes -8 after one row and 14 after two,
                    ' where the loop stops.
                    Do
                        pos = ctl.Top + Me.HTMLPanel.Top
                        If pos > 0 Then Exit Do
                        If Me.VScrollBar.Value = 0 Then Exit Do '最上位行の場合
                        Me.VScrollBar.Value = Me.VScrollBar.Value - 1
                    Loop
                End If
            End If
        End If
    End Sub

    'ボタンを押して場合実行
    Sub HTMLButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        '変数定義
        Dim HTMLButton As System.Windows.Forms.Button = Nothing
        Dim intFormIndex As String = ""
        Dim bolSubmitFlg As Boolean = False
        Dim strActiveCtlName As String = ""

        ' Same key the SetXxx routines use to read saved values.
        intFormIndex = CStr(pintFWFormIndex) & "_" & pstrReferer

        bolSubmitFlg = False

        'クロスシートの中でのコントロール参照の場合
        strActiveCtlName = Me.ActiveControl.Name
        If InStr(1, strActiveCtlName, TAGNAME_HTMLBUTTON, CompareMethod.Binary) <> 0 Then
            bolSubmitFlg = False
        Else
            bolSubmitFlg = True
        End If

        HTMLButton = CType(sender, Button)
        Dim strHTMLButtonName As String = HTMLButton.Name
        Dim i As Integer = 0
        Dim NowLI As System.Windows.Forms.ListViewItem = Nothing
        ' Finds the pressed button's row by comparing its name with the row text; button rows hold
        ' the bare control name.
        For i = 0 To Me.TagList.Items.Count - 1
            If strHTMLButtonName = Me.TagList.Items(i).Text Then
                NowLI = Me.TagList.Items(i)
                Exit For
            End If
        Next

        Dim strFormName As String = ""
        Dim strFormParam As String = ""
        Dim intParamIndex As Integer = 0

        Dim NowLI1 As System.Windows.Forms.ListViewItem = Nothing
        Dim NowCtl1 As System.Windows.Forms.Control = Nothing
        Dim intIndex As Integer = 0
        Dim strFormParamName As String = ""
        Dim strFormParamValue As String = ""
        Dim strFormValues() As String = Nothing
        Dim strOptSelectName As String = ""
        Dim HTMLCheck As CheckBox = Nothing
        Dim HTMLRadio As RadioButton = Nothing
        Dim HTMLOption As ComboBox = Nothing
        Dim HTMLList As ListBox = Nothing
        Dim HTMLText As TextBox = Nothing
        'Pointerが併設される場合は直前に行うこととする
        Select Case CInt(NowLI.SubItems(1).Text)
            Case TAGTYPE_SUBMIT, TAGTYPE_IMAGEBUTTON
                'フォームデータ(Hidden)の取得
                SaveFormValue(intFormIndex, "ActionURL", Me.mFormValue.Action)
                SaveFormValue(intFormIndex, "Method", Me.mFormValue.Method)
                strFormParam = ""
                strOptSelectName = ""
                ' Only "post", in any case, is sent as a POST. An empty or any other method builds
                ' a GET link.
                Select Case LCase(Me.mFormValue.Method)
                    Case "post"
                        ' Inside the loop, a statement that fails is passed over and the loop goes
                        ' on with the next row.
                        On Error Resume Next
                        ' Rows are walked in document order, so the query lists fields in page
                        ' order: a text field q followed by a checked box c gives "q=...&c=on&".
                        For intParamIndex = 0 To Me.TagList.Items.Count - 1
                            intIndex = intParamIndex
                            NowLI1 = Me.TagList.Items(intIndex)
                            NowCtl1 = CType(marrControls(intParamIndex), Control)
                            Select Case CInt(Me.TagList.Items(intIndex).SubItems(1).Text)
                                Case TAGTYPE_CHECK
                                    strFormParamName = NowLI1.SubItems(2).Text
                                    strFormParamValue = NowLI1.SubItems(3).Text
                                    HTMLCheck = CType(NowCtl1, CheckBox)
                                    If HTMLCheck.CheckState = CheckState.Checked Then
                                        If strFormParamValue = "" Then
                                            ' A checked box without value= sends "on", as browsers
                                            ' do.
                                            strOptSelectName = strOptSelectName & strFormParamName & "=on" & "&"
                                            SaveFormValue(intFormIndex, strFormParamName, "on")
                                        Else
                                            strOptSelectName = strOptSelectName & strFormParamName & "=" & pclsSYS.URLEncode(strFormParamValue, pintFWCharset) & "&"
                                            SaveFormValue(intFormIndex, strFormParamName, strFormParamValue)
                                        End If
                                    End If
                                    NowCtl1 = Nothing
                                    HTMLCheck = Nothing
                                Case TAGTYPE_RADIO
                                    strFormParamName = NowLI1.SubItems(2).Text
                                    strFormParamValue = NowLI1.SubItems(3).Text
                                    HTMLRadio = CType(NowCtl1, RadioButton)
                                    If HTMLRadio.Checked = True Then
                                        ' A checked radio without value= sends an empty value.
                                        If strFormParamValue = "" Then
                                            strOptSelectName = strOptSelectName & strFormParamName & "=" & "&"
                                            SaveFormValue(intFormIndex, strFormParamName, "")
                                        Else
                                            strOptSelectName = strOptSelectName & strFormParamName & "=" & pclsSYS.URLEncode(strFormParamValue, pintFWCharset) & "&"
                                            SaveFormValue(intFormIndex, strFormParamName, strFormParamValue)
                                        End If
                                    End If
                                    NowCtl1 = Nothing
                                    HTMLRadio = Nothing
                                Case TAGTYPE_COMBO
                                    strFormParamName = NowLI1.SubItems(2).Text
                                    strFormParamValue = NowLI1.SubItems(3).Text
                                    HTMLOption = CType(NowCtl1, ComboBox)
                                    intIndex = HTMLOption.SelectedIndex
                                    ' Splits the Chr(1)-joined option values stored at build time;
                                    ' their order matches the items, so "a" Chr(1) "b" Chr(1) "c"
                                    ' with SelectedIndex 2 sends "c".
                                    strFormValues = Split(strFormParamValue, Chr(1))
                                    strFormParamValue = strFormValues(intIndex)
                                    If strFormParamValue = "" Then
                                        strOptSelectName = strOptSelectName & strFormParamName & "=" & "&"
                                        SaveFormValue(intFormIndex, strFormParamName, "")
                                    Else
                                        strOptSelectName = strOptSelectName & strFormParamName & "=" & pclsSYS.URLEncode(strFormParamValue, pintFWCharset) & "&"
                                        SaveFormValue(intFormIndex, strFormParamName, strFormParamValue)
                                    End If
                                    NowCtl1 = Nothing
                                    HTMLOption = Nothing
                                Case TAGTYPE_LIST
                                    strFormParamName = NowLI1.SubItems(2).Text
                                    strFormParamValue = NowLI1.SubItems(3).Text
                                    HTMLList = CType(NowCtl1, ListBox)
                                    intIndex = HTMLList.SelectedIndex
                                    strFormValues = Split(strFormParamValue, Chr(1))
                                    strFormParamValue = strFormValues(intIndex)
                                    If strFormParamValue = "" Then
                                        strOptSelectName = strOptSelectName & strFormParamName & "=" & "&"
                                        SaveFormValue(intFormIndex, strFormParamName, "")
                                    Else
                                        strOptSelectName = strOptSelectName & strFormParamName & "=" & pclsSYS.URLEncode(strFormParamValue, pintFWCharset) & "&"
                                        SaveFormValue(intFormIndex, strFormParamName, strFormParamValue)
                                    End If
                                    NowCtl1 = Nothing
                                    HTMLList = Nothing
                                Case TAGTYPE_SUBMIT
                                    HTMLButton = CType(NowCtl1, Button)
                                    strFormParamName = NowLI1.SubItems(2).Text
                                    strFormParamValue = HTMLButton.Text
                                    If strFormParamName = "" Then
                                    Else
                                        If bolSubmitFlg = True Then                            'クロスシート内のボタンも処理する場合
                                        Else
                                            ' Only the pressed button's own row adds its name and
                                            ' caption, and only when the form has a default
                                            ' button.
                                            If intParamIndex = NowLI.Index Then                                    'コントロールがpointerの先にある場合
                                                If strFormParamName = NowLI.SubItems(2).Text And mintDBIndex <> -1 Then                          'Click
                                                    strOptSelectName = strOptSelectName & strFormParamName & "=" & pclsSYS.URLEncode(strFormParamValue, pintFWCharset) & "&"
                                                    SaveFormValue(intFormIndex, strFormParamName, strFormParamValue)
                                                End If
                                            End If
                                        End If
                                    End If
                                    NowCtl1 = Nothing
                                    HTMLButton = Nothing
                                Case TAGTYPE_IMAGEBUTTON
                                    HTMLButton = CType(NowCtl1, Button)
                                    strFormParamName = NowLI1.SubItems(2).Text
                                    strFormParamValue = HTMLButton.Text
                                    If strFormParamName = "" Then
                                    Else
                                        'Clickを仮設定
                                        If intParamIndex = NowLI.Index Then                                    'コントロールがpointerの先にある場合
                                            If strFormParamName = NowLI.SubItems(2).Text And mintDBIndex <> -1 Then                          'Click
                                                ' The pressed image button sends name.x=0 and
                                                ' name.y=0 as a click position.
                                                strOptSelectName = strOptSelectName & strFormParamName & ".x=0&" & strFormParamName & ".y=0&"
                                                SaveFormValue(intFormIndex, strFormParamName & ".x", "0")
                                                SaveFormValue(intFormIndex, strFormParamName & ".y", "0")
                                            End If
                                        End If
                                    End If
                                    NowCtl1 = Nothing
                                    HTMLButton = Nothing
                                ' Text boxes and text areas are always sent, even when empty.
                                Case TAGTYPE_TEXT
                                    HTMLText = CType(NowCtl1, TextBox)
                                    strFormParamName = NowLI1.SubItems(2).Text
                                    strFormParamValue = HTMLText.Text
                                    strOptSelectName = strOptSelectName & strFormParamName & "=" & pclsSYS.URLEncode(strFormParamValue, pintFWCharset) & "&"
                                    SaveFormValue(intFormIndex, strFormParamName, strFormParamValue)
                                    NowCtl1 = Nothing
                                    HTMLText = Nothing
                                Case TAGTYPE_HIDDEN
                                    strFormParamName = NowLI1.SubItems(2).Text
                                    strFormParamValue = NowLI1.SubItems(3).Text
                                    ' Hidden fields are sent only when they have a name. Values
                                    ' are URL-encoded in the form's charset; names are sent as
                                    ' they are.
                                    If strFormParamName <> "" Then
                                        strOptSelectName = strOptSelectName & strFormParamName & "=" & pclsSYS.URLEncode(strFormParamValue, pintFWCharset) & "&"
                                        SaveFormValue(intFormIndex, strFormParamName, strFormParamValue)
                                    End If
                            End Select
                        Next
                        On Error GoTo 0
                        ' POST returns the action URL and the encoded query separately.
                        pstrFWTrueURL = Me.mFormValue.Action
                        ' Drops the trailing '&': "q=1&r=2&" becomes "q=1&r=2".
                        If "&" = Strings.Right(strOptSelectName, 1) Then strOptSelectName = Mid(strOptSelectName, 1, Len(strOptSelectName) - 1)
                        pstrFWQueryString = strOptSelectName                         'クエリの設定
                        ' Result 1 tells the caller that the form was submitted.
                        pintFWResult = 1
                        Me.Close()
                    Case Else
                        On Error Resume Next
                        ' GET builds the same pairs as the POST branch and then appends them to
                        ' the action URL.
                        For intParamIndex = 0 To Me.TagList.Items.Count - 1
                            intIndex = intParamIndex
                            NowLI1 = Me.TagList.Items(intIndex)
                            NowCtl1 = marrControls(intParamIndex)
                            Select Case CInt(Me.TagList.Items(intIndex).SubItems(1).Text)
                                Case TAGTYPE_CHECK
                                    HTMLCheck = CType(NowCtl1, CheckBox)
                                    strFormParamName = NowLI1.SubItems(2).Text
                                    strFormParamValue = NowLI1.SubItems(3).Text
                                    If HTMLCheck.CheckState = CheckState.Checked Then
                                        If strFormParamValue = "" Then
                                            strOptSelectName = strOptSelectName & strFormParamName & "=on" & "&"
                                            SaveFormValue(intFormIndex, strFormParamName, "on")
                                        Else
                                            strOptSelectName = strOptSelectName & strFormParamName & "=" & pclsSYS.URLEncode(strFormParamValue, pintFWCharset) & "&"
                                            SaveFormValue(intFormIndex, strFormParamName, strFormParamValue)
                                        End If
                                    End If
                                    NowCtl1 = Nothing
                                    HTMLCheck = Nothing
                                Case TAGTYPE_RADIO
                                    HTMLRadio = CType(NowCtl1, RadioButton)
                                    strFormParamName = NowLI1.SubItems(2).Text
                                    strFormParamValue = NowLI1.SubItems(3).Text
                                    If HTMLRadio.Checked = True Then
                                        If strFormParamValue = "" Then
                                            strOptSelectName = strOptSelectName & strFormParamName & "=" & "&"
                                            SaveFormValue(intFormIndex, strFormParamName, "")
                                        Else
                                            strOptSelectName = strOptSelectName & strFormParamName & "=" & pclsSYS.URLEncode(strFormParamValue, pintFWCharset) & "&"
                                            SaveFormValue(intFormIndex, strFormParamName, strFormParamValue)
                                        End If
                                    End If
                                    NowCtl1 = Nothing
                                    HTMLRadio = Nothing
                                Case TAGTYPE_COMBO
                                    HTMLOption = CType(NowCtl1, ComboBox)
                                    strFormParamName = NowLI1.SubItems(2).Text
                                    strFormParamValue = NowLI1.SubItems(3).Text
                                    intIndex = HTMLOption.SelectedIndex
                                    strFormValues = Split(strFormParamValue, Chr(1))
                                    strFormParamValue = strFormValues(intIndex)
                                    If strFormParamValue = "" Then
                                        strOptSelectName = strOptSelectName & strFormParamName & "=" & "&"
                                        SaveFormValue(intFormIndex, strFormParamName, "")
                                    Else
                                        strOptSelectName = strOptSelectName & strFormParamName & "=" & pclsSYS.URLEncode(strFormParamValue, pintFWCharset) & "&"
                                        SaveFormValue(intFormIndex, strFormParamName, strFormParamValue)
                                    End If
                                    NowCtl1 = Nothing
                                    HTMLOption = Nothing
                                Case TAGTYPE_LIST
                                    HTMLList = CType(NowCtl1, ListBox)
                                    strFormParamName = NowLI1.SubItems(2).Text
                                    strFormParamValue = NowLI1.SubItems(3).Text
                                    intIndex = HTMLList.SelectedIndex
                                    strFormValues = Split(strFormParamValue, Chr(1))
                                    strFormParamValue = strFormValues(intIndex)
                                    If strFormParamValue = "" Then
                                        strOptSelectName = strOptSelectName & strFormParamName & "=" & "&"
                                        SaveFormValue(intFormIndex, strFormParamName, "")
                                    Else
                                        strOptSelectName = strOptSelectName & strFormParamName & "=" & pclsSYS.URLEncode(strFormParamValue, pintFWCharset) & "&"
                                        SaveFormValue(intFormIndex, strFormParamName, strFormParamValue)
                                    End If
                                    NowCtl1 = Nothing
                                    HTMLList = Nothing
                                Case TAGTYPE_SUBMIT
                                    HTMLButton = CType(NowCtl1, Button)
                                    strFormParamName = NowLI1.SubItems(2).Text
                                    strFormParamValue = HTMLButton.Text
                                    If strFormParamName = "" Then
                                    Else
                                        If bolSubmitFlg = True Then                            'クロスシート内のボタンも処理する場合
                                        Else
                                            If intParamIndex = NowLI.Index Then                                    'コントロールがpointerの先にある場合
                                                If strFormParamName = NowLI.SubItems(2).Text And mintDBIndex <> -1 Then                          'Click
                                                    strOptSelectName = strOptSelectName & strFormParamName & "=" & pclsSYS.URLEncode(strFormParamValue, pintFWCharset) & "&"
                                                    SaveFormValue(intFormIndex, strFormParamName, strFormParamValue)
                                                End If
                                            End If
                                        End If
                                    End If
                                    NowCtl1 = Nothing
                                    HTMLButton = Nothing

                                Case TAGTYPE_IMAGEBUTTON
                                    HTMLButton = CType(NowCtl1, Button)
                                    strFormParamName = NowLI1.SubItems(2).Text
                                    strFormParamValue = HTMLButton.Text
                                    If strFormParamName = "" Then
                                    Else
                                        'Clickを仮設定
                                        If intIndex = NowLI.Index Then                                    'コントロールがpointerの先にある場合
                                            If strFormParamName = NowLI.SubItems(2).Text Then                          'Click
                                                strOptSelectName = strOptSelectName & strFormParamName & ".x=0&" & strFormParamName & ".y=0&"
                                                SaveFormValue(intFormIndex, strFormParamName & ".x", "0")
                                                SaveFormValue(intFormIndex, strFormParamName & ".y", "0")
                                            End If
                                        End If
                                    End If
                                    NowCtl1 = Nothing
                                    HTMLButton = Nothing
                                Case TAGTYPE_TEXT
                                    HTMLText = CType(NowCtl1, TextBox)
                                    strFormParamName = NowLI1.SubItems(2).Text
                                    strFormParamValue = HTMLText.Text
                                    strOptSelectName = strOptSelectName & strFormParamName & "=" & pclsSYS.URLEncode(strFormParamValue, pintFWCharset) & "&"
                                    SaveFormValue(intFormIndex, strFormParamName, strFormParamValue)
                                    NowCtl1 = Nothing
                                    HTMLText = Nothing
                                Case TAGTYPE_HIDDEN
                                    strFormParamName = NowLI1.SubItems(2).Text
                                    strFormParamValue = NowLI1.SubItems(3).Text
                                    If strFormParamName = "" Then
                                    Else
                                        strOptSelectName = strOptSelectName & strFormParamName & "=" & pclsSYS.URLEncode(strFormParamValue, pintFWCharset) & "&"
                                        SaveFormValue(intFormIndex, strFormParamName, strFormParamValue)
                                    End If
                            End Select
                        Next
                        On Error GoTo 0
                        ' Joins the query to the action with nothing after a trailing '&', with
                        ' '?' when the action has none, else with '&'. Action "act" and query
                        ' "q=a&" give "act?q=a". With no fields, an action without '?' ends in a
                        ' bare '?'.
                        If "&" = Strings.Right(Me.mFormValue.Action, 1) Then
                            Me.mFormValue.Action = Me.mFormValue.Action & strOptSelectName
                        Else
                            If InStr(1, Me.mFormValue.Action, "?", CompareMethod.Binary) = 0 Then
                                Me.mFormValue.Action = Me.mFormValue.Action & "?" & strOptSelectName
                            Else
                                Me.mFormValue.Action = Me.mFormValue.Action & "&" & strOptSelectName
                            End If
                        End If
                        If "&" = Strings.Right(Me.mFormValue.Action, 1) Then
                            Me.mFormValue.Action = Mid(Me.mFormValue.Action, 1, Len(Me.mFormValue.Action) - 1)
                        End If
                        ' The full URL carries the query, so the separate query string is emptied.
                        pstrFWTrueURL = Me.mFormValue.Action
                        pstrFWQueryString = ""
                        pintFWResult = 1
                        Me.Close()
                End Select
            Case TAGTYPE_RESET                                      'reset の場合
                strOptSelectName = ""
                strFormParamValue = ""
                ' Reset rebuilds the form, so fields go back to saved values where the store has
                ' them, else to the page defaults.
                Me.MakeForm(True)
            Case TAGTYPE_BUTTON                                     'button の場合
                strOptSelectName = ""
                strFormParamValue = ""
                On Error Resume Next
                ' A plain button only acts with a location= URL; it is resolved against the base
                ' URL and returned with result 2.
                If "location" = NowLI.SubItems(4).Text Then
                    Dim strLocation As String = ""
                    strLocation = NowLI.SubItems(5).Text
                    If strLocation = "" Then
                        'オプションがついていな場合
                        MsgBox("このボタンは、" & pstrMyName & "では処理する事が出来ません。", MsgBoxStyle.Information, pstrMyName)
                    Else
                        ' location= is resolved against the page's base URL before it is returned.
                        pstrFWTrueURL = CombineUrl(pstrFWBaseURL, strLocation)
                        pintFWResult = 2
                        Me.Close()
                    End If
                End If
                On Error GoTo 0
        End Select
    End Sub

    ''' <summary>
    ''' Writes only while the save option is checked. Values with CR LF go through ConvMacro with
    ''' "\n" before being written.
    ''' </summary>
    Private Sub SaveFormValue(ByVal Section As String, ByVal key As String, ByVal Value As String)
        If SaveOpt.CheckState = CheckState.Checked Then
            If InStr(1, Value, vbCrLf, CompareMethod.Text) <> 0 Then
                'true  = CRLFで渡す
                pclsREG.SetINIValue(Section, key, ConvMacro(Value, vbCrLf, "\n"), pstrFormFilename, True)
            Else
                pclsREG.SetINIValue(Section, key, Value, pstrFormFilename, True)
            End If
        End If
    End Sub

    '初回タイマー処理
    Private Sub Timer3_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer3.Tick
        ' Runs once: it focuses the first form control, then starts Timer2 when pstrFWSubmitName
        ' asks for an automatic submit. Runtime errors here move on to the next statement.
        On Error Resume Next
        Timer3.Enabled = False
        If mctlFirstControl Is Nothing Then Exit Sub
        ' Focus must be set before Timer2 runs, since Timer2 then moves focus to the chosen
        ' button.
        Me.ActiveControl = mctlFirstControl
        ' An empty or "0" pstrFWSubmitName means no automatic submit; anything else starts Timer2
        ' to press a submit button.
        Select Case pstrFWSubmitName
            Case "", "0"
            Case Else
                Timer2.Interval = 5
                Timer2.Enabled = True
        End Select
    End Sub

    'パラメータとコンボボックスの表示名を比較する
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Dim i As Integer = 0
        Dim bolNameFlg As Boolean = False
        Timer2.Enabled = False
        i = -1
        bolNameFlg = False
        ' One or two digits with a first digit of 1 to 9 (1 to 99) are tried first as a button
        ' name, then as the position among submit and image buttons, so "2" means the second one.
        ' Any other value is matched only as a name, ignoring case. Row 0 is never checked.
        If Len(pstrFWSubmitName) = 1 Then
            If (CInt(Val(Mid(pstrFWSubmitName, 1, 1))) >= 1 And CInt(Val(Mid(pstrFWSubmitName, 1, 1))) <= 9) Then
                bolNameFlg = True
            Else
                bolNameFlg = False
            End If
        ElseIf Len(pstrFWSubmitName) = 2 Then
            If (CInt(Val(Mid(pstrFWSubmitName, 1, 1))) >= 1 And CInt(Val(Mid(pstrFWSubmitName, 1, 1))) <= 9) Then
                If (CShort(Val(Mid(pstrFWSubmitName, 2, 1))) >= 0 And CShort(Val(Mid(pstrFWSubmitName, 2, 1))) <= 9) Then
                    bolNameFlg = True
                Else
                    bolNameFlg = False
                End If
            Else
                bolNameFlg = False
            End If
        Else
            bolNameFlg = False
        End If
        Dim NowLI As System.Windows.Forms.ListViewItem = Nothing
        Dim strTempSubmitBtnStr As String = ""
        Dim intRetValue As Integer = -1
        Dim j As Integer = 0
        Dim intCont As Integer = 0
        Dim intCount As Integer = 0
        If bolNameFlg = True Then
            ' Rows after row 0 are searched for a submit or image button whose name matches,
            ' ignoring case.
            For j = 1 To Me.TagList.Items.Count - 1
                NowLI = Me.TagList.Items(j)
                Select Case CInt(NowLI.SubItems(1).Text)
                    Case TAGTYPE_SUBMIT, TAGTYPE_IMAGEBUTTON
                        If LCase(NowLI.SubItems(2).Text) = LCase(pstrFWSubmitName) Then
                            strTempSubmitBtnStr = NowLI.Text
                            intCont = InStr(1, strTempSubmitBtnStr, "(", CompareMethod.Text)
                            If intCont <> 0 Then
                                strTempSubmitBtnStr = Mid(strTempSubmitBtnStr, intCont + 1)
                                intRetValue = CInt(Mid(strTempSubmitBtnStr, 1, InStr(1, strTempSubmitBtnStr, ")", CompareMethod.Text) - 1))
                            Else
                                ' Button rows have no bracket, so the index is cut from the name.
                                ' Len("HTML_Button") is 11, and Mid("HTMLButton3", 11) is "3".
                                intRetValue = CInt(Mid(strTempSubmitBtnStr, Len("HTML_Button")))
                            End If
                            Exit For
                        Else
                            intCount = j
                        End If
                End Select
                NowLI = Nothing
            Next j
            ' No name matched, so the number is taken as a position, counting submit and image
            ' buttons from row 1.
            If intRetValue = -1 Then
                NowLI = Nothing
                intCont = 0
                For j = 1 To Me.TagList.Items.Count - 1
                    NowLI = Me.TagList.Items(j)
                    Select Case CInt(NowLI.SubItems(1).Text)
                        Case TAGTYPE_SUBMIT, TAGTYPE_IMAGEBUTTON
                            intCont = intCont + 1
                            If intCont = CInt(pstrFWSubmitName) Then
                                strTempSubmitBtnStr = NowLI.Text
                                intCont = InStr(1, strTempSubmitBtnStr, "(", CompareMethod.Text)
                                If intCont <> 0 Then
                                    strTempSubmitBtnStr = Mid(strTempSubmitBtnStr, intCont + 1)
                                    intRetValue = CInt(Mid(strTempSubmitBtnStr, 1, InStr(1, strTempSubmitBtnStr, ")", CompareMethod.Text) - 1))
                                Else
                                    intRetValue = CInt(Mid(strTempSubmitBtnStr, Len("HTML_Button")))
                                End If
                                Exit For
                            Else
                                intCount = j
                            End If
                    End Select
                    NowLI = Nothing
                Next j
            End If
        Else
            For j = 1 To Me.TagList.Items.Count - 1
                NowLI = Me.TagList.Items(j)
                Select Case CInt(NowLI.SubItems(1).Text)
                    Case TAGTYPE_SUBMIT, TAGTYPE_IMAGEBUTTON
                        If LCase(NowLI.SubItems(2).Text) = LCase(pstrFWSubmitName) Then
                            strTempSubmitBtnStr = NowLI.Text
                            intCont = InStr(1, strTempSubmitBtnStr, "(", CompareMethod.Text)
                            If intCont <> 0 Then
                                strTempSubmitBtnStr = Mid(strTempSubmitBtnStr, intCont + 1)
                                intRetValue = CInt(Mid(strTempSubmitBtnStr, 1, InStr(1, strTempSubmitBtnStr, ")", CompareMethod.Text) - 1))
                            Else
                                ' The prefix length plus one is also 11, so the same digits are
                                ' cut.
                                intRetValue = CInt(Mid(strTempSubmitBtnStr, Len(TAGNAME_HTMLBUTTON) + 1))
                            End If
                            Exit For
                        Else
                            intCount = j
                        End If
                End Select
                NowLI = Nothing
            Next
        End If
        ' j still holds the matching row, because Exit For left the loop there, so marrControls(j)
        ' is the button.
        If intRetValue <> -1 Then
            Dim TempButton As Button = Nothing
            TempButton = CType(marrControls(j), Button)
            ' Focusing first makes the button the active control, so HTMLButton_Click treats it as
            ' pressed and can send its name. DoEvents lets the focus change take effect.
            TempButton.Focus()
            Application.DoEvents()
            HTMLButton_Click(TempButton, New System.EventArgs)
        End If
    End Sub

    'フォームコントロールの初期化
    Private Sub InitFormControl()
        ' Disposes the previous form's controls and empties marrControls and TagList, so the next
        ' build starts at row 0. Runtime errors are passed over.
        On Error Resume Next
        Dim NowLI As System.Windows.Forms.ListViewItem = Nothing
        Dim i As Integer = 0
        Dim OPPanel As Panel = Nothing
        '現在のtaglistとclsFORMｽﾄﾗｸﾁｬのtaglistが異なっている時
        If Me.TagList.Items.Count <> 0 Then
            ' Removes the last form's controls. Radios come out of their panels, and empty panels
            ' go. HTMLPanel is cleared at the end, and marrControls and TagList are emptied so row
            ' indices restart at 0.
            For i = 0 To UBound(Me.marrControls)
                ' Stops at the last row, since marrControls can be longer than TagList.
                If Me.TagList.Items.Count = i Then Exit For
                NowLI = Me.TagList.Items(i)
                Select Case CInt(NowLI.SubItems(1).Text)
                    Case TAGTYPE_COMBO, TAGTYPE_LIST, TAGTYPE_TEXT, TAGTYPE_BUTTON, TAGTYPE_CHECK, TAGTYPE_RESET, TAGTYPE_SUBMIT, TAGTYPE_HIDDEN, TAGTYPE_IMAGEBUTTON
                    Case TAGTYPE_RADIO
                        If Me.marrControls(i) Is Nothing Then Exit Select
                        ' A radio is removed from its panel, and a panel left empty is removed
                        ' from HTMLPanel and disposed.
                        OPPanel = CType(Me.marrControls(i).Parent, Panel)
                        OPPanel.Controls.Remove(Me.marrControls(i))
                        Me.marrControls(i).Dispose()
                        Me.marrControls(i) = Nothing
                        If OPPanel.Controls.Count = 0 Then
                            HTMLPanel.Controls.Remove(OPPanel)
                            OPPanel.Dispose()
                        End If
                End Select
                If Me.marrControls(i) Is Nothing Then Exit For
                HTMLPanel.Controls.Remove(Me.marrControls(i))
                Me.marrControls(i).Dispose()
                Me.marrControls(i) = Nothing
            Next
            ' Disposing a child takes it out of HTMLPanel.Controls, so the loop runs from the end
            ' to keep the remaining indices valid.
            For i = HTMLPanel.Controls.Count - 1 To 0 Step -1
                HTMLPanel.Controls(i).Dispose()
            Next
            HTMLPanel.Controls.Clear()
        End If
        ' Every slot is set to Nothing, and the array keeps its length.
        Array.Clear(Me.marrControls, 0, Me.marrControls.Length)
        Me.TagList.Items.Clear()
    End Sub

    '初期にフォーカスを設定するコントロールを取得する
    Private Sub SetFirstFocusControl()
        ' Walks the rows once to choose the first focus, the default button and the cancel button.
        Dim TextControl As Boolean = False
        Dim SubmitControl As Boolean = False
        Dim ResetControl As Boolean = False
        Dim ButtonIndex As Integer = -1
        Dim i As Integer = 0

        ' Cleared first, so a form without such controls keeps nothing from the previous build.
        Me.AcceptButton = Nothing : Me.mctlFirstControl = Nothing
        ' The first field or button becomes the first focus. The first submit or image button is
        ' AcceptButton and sets mintDBIndex, and the first reset button is CancelButton. Without a
        ' submit button, the first plain button becomes AcceptButton.
        For i = 0 To Me.TagList.Items.Count - 1
            Select Case CShort(Me.TagList.Items(i).SubItems(1).Text)
                Case TAGTYPE_TEXT, TAGTYPE_RADIO, TAGTYPE_CHECK, TAGTYPE_LIST, TAGTYPE_COMBO             '基本コントロールの設定
                    If TextControl = False Then Me.mctlFirstControl = marrControls(i) : TextControl = True

                Case TAGTYPE_SUBMIT, TAGTYPE_IMAGEBUTTON
                    If TextControl = False Then Me.mctlFirstControl = marrControls(i) : TextControl = True
                    If SubmitControl = False Then
                        Me.AcceptButton = CType(marrControls(i), IButtonControl)
                        mintDBIndex = i
                        SubmitControl = True
                    End If

                Case TAGTYPE_RESET
                    If TextControl = False Then Me.mctlFirstControl = marrControls(i) : TextControl = True
                    If ResetControl = False Then Me.CancelButton = CType(marrControls(i), IButtonControl) : ResetControl = True
                Case TAGTYPE_BUTTON
                    If ButtonIndex = -1 Then ButtonIndex = i
                    If TextControl = False Then Me.mctlFirstControl = marrControls(i) : TextControl = True
            End Select
            '終了判定
            If TextControl = True And SubmitControl = True And ResetControl = True Then Exit For
        Next
        If SubmitControl = False And ButtonIndex <> -1 Then
            Me.AcceptButton = CType(marrControls(ButtonIndex), System.Windows.Forms.IButtonControl)
        End If
    End Sub

    'スクロールHTMLPanel
    Private Sub HTMLPanel_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles HTMLPanel.MouseWheel
        ' Static, so it keeps its value from one wheel event to the next.
        Static flgEndScrl As Boolean
        Dim intNext As Integer = 0
        Dim intSbScr As Integer = 0
        Dim intScrZ As Integer = 0

        On Error Resume Next

        ' One wheel notch (Delta 120) moves six rows up, and -120 six rows down. The static flag
        ' stops repeated steps at the bottom until a normal step happens.
        intNext = CInt(-(e.Delta / 20 * VScrollBar.SmallChange))
        intSbScr = VScrollBar.Value + intNext

        ' A step past the top stops at Minimum, and nothing happens when the bar is already there.
        If intSbScr < VScrollBar.Minimum Then
            If VScrollBar.Value = VScrollBar.Minimum Then Exit Sub
            VScrollBar.Value = VScrollBar.Minimum
        ElseIf intSbScr > (VScrollBar.Maximum - VScrollBar.LargeChange) Then
            If flgEndScrl = True Then Exit Sub
            ' A step past the bottom sets Value to Maximum - LargeChange once. The flag then
            ' blocks further steps down until a step inside the range clears it.
            intScrZ = intSbScr + VScrollBar.LargeChange
            If intScrZ >= VScrollBar.Maximum Then
                VScrollBar.Value = VScrollBar.Maximum - VScrollBar.LargeChange
                flgEndScrl = True
                Exit Sub
            End If
        Else
            ' Inside the range, the value moves by the step and the end flag is cleared.
            VScrollBar.Value = VScrollBar.Value + intNext
            flgEndScrl = False
        End If


        Exit Sub
    End Sub

End Class
