' Builds a Windows Forms dialog from the HTML of one stored form. MakeForm normalises the source
' with CutCrlf, then consumes it one tag or text run at a time. It creates labels, text boxes,
' radios, check boxes, lists and buttons on the form window's HTML panel, laid out in 22-pixel
' rows. Each such control, and each hidden input, gets a TagList row whose sub-items hold type
' code, name, value and extras, while marrControls holds the control at the same index, so the two
' must stay aligned. Saved field values come back from an INI file through GetFormValue, and at
' the end MakeForm picks default controls and sizes the window.
Option Strict Off
Option Explicit On

''' <summary>
''' The tag list below is partial. MakeForm also handles links, line-breaking tags, select, label,
''' button and hidden inputs, and it skips script and style blocks.
''' </summary>
Module basHTMLExp
	'する基本タグ
	'＜Form～＞＜/Form＞
	'＜HR～＞
	'＜INPUT type="radio"～＞
	'＜INPUT type="text"～＞
	'＜INPUT type="password"～＞
	'＜INPUT type="checkbox"～＞
	'＜INPUT type="button"～＞
	'＜INPUT type="submit"～＞
	'＜INPUT type="file"～＞
	'＜INPUT type="reset"～＞
	'＜TEXTAREA～＞＜/TEXTAREA＞

	Private Const TAGTYPE As Integer = 100
	''' <summary>
	''' Type codes are stored as decimal text in TagList sub-item 1 and read back with CInt or
	''' CShort. Codes 101 to 111 mark control kinds, and the bare base value 100 marks a plain text
	''' label. Rows made for hr get no type sub-item at all, so GetLastTagType's count check returns
	''' 0 for them.
	''' </summary>
	Private Const TAGTYPE_A As Integer = TAGTYPE + 1
	Private Const TAGTYPE_TEXT As Integer = TAGTYPE + 2
	Private Const TAGTYPE_RADIO As Integer = TAGTYPE + 3
	Private Const TAGTYPE_CHECK As Integer = TAGTYPE + 4
	Private Const TAGTYPE_SUBMIT As Integer = TAGTYPE + 5
	Private Const TAGTYPE_RESET As Integer = TAGTYPE + 6
	Private Const TAGTYPE_BUTTON As Integer = TAGTYPE + 7
	Private Const TAGTYPE_LIST As Integer = TAGTYPE + 8
	Private Const TAGTYPE_COMBO As Integer = TAGTYPE + 9
	Private Const TAGTYPE_HIDDEN As Integer = TAGTYPE + 10
	Private Const TAGTYPE_IMAGEBUTTON As Integer = TAGTYPE + 11

	''' <summary>
	''' Every layout row is 22 pixels. A control of height h on row n is placed at y = n*22 +
	''' (22-h)/2, so a 20-pixel text box on row 3 lands at 66 + 1 = 67. The width constant is the
	''' thickness of hr rules, which gives y = n*22 + 8.
	''' </summary>
	Private Const HTML_LINE_HIGHT As Integer = 22
	Private Const HTML_LINE_WIDTH As Integer = 6
	''' <summary>
	''' Control names are one of these prefixes plus the index in that kind's array, such as
	''' HTMLText0 and HTMLText1. The same name becomes the TagList row text, and the label branch
	''' finds a radio by comparing its Name with that text.
	''' </summary>
	Private Const TAGNAME_HTMLLABEL As String = "HTMLLabel"
	Private Const TAGNAME_HTMLHR As String = "HTMLHR"
	Private Const TAGNAME_HTMLRADIO As String = "HTMLRadio"
	Private Const TAGNAME_HTMLTEXT As String = "HTMLText"
	Private Const TAGNAME_OPTPANEL As String = "OptPanel"
	Private Const TAGNAME_HTMLCHECK As String = "HTMLCheck"
	Private Const TAGNAME_HTMLBUTTON As String = "HTMLButton"
	Private Const TAGNAME_HTMLAREA As String = "HTMLArea"
	Private Const TAGNAME_HTMLList As String = "HTMLList"
	Private Const TAGNAME_HTMLCombo As String = "HTMLCombo"


	''' <summary>
	''' RefreshFlg True rebuilds in place: the progress display on pfrmFormDWin is not touched and
	''' the window keeps its position. False drives the progress bar and moves the window near
	''' mrectHM's top-left. The source is pstrFormBuf(pintFWFormIndex), so that index,
	''' pintFWCharset, pstrReferer and pstrFWBaseURL must be set before the call.
	''' </summary>
	Public Sub MakeForm(ByVal RefreshFlg As Boolean)
		Dim stdMyCaption As String
		Dim objFrmOjb As System.Windows.Forms.Form
		Dim objLVItem As System.Windows.Forms.ListViewItem
		Dim intIndex As Integer
		Dim objDelOpt As System.Windows.Forms.Panel

		Dim pstrSource As String
		Dim pintLine, pintTabIndex As Integer
		Dim pstrBaseURL As String
		Dim IsOption As Boolean
		Dim pstrTemp As String
		Dim objOpt As System.Windows.Forms.Panel

		Dim ctlLastCon As System.Windows.Forms.Control
		Dim intObjCount, pintXPos, pintWidth1, intToLine As Integer
		Dim sType As String
		Dim intOptYSize As Integer
		Dim IsCancelbtn As Boolean
		Dim pstrNOptName As String
		Dim pstrNOptValue As String
		Dim pstrNOptString As String
		Dim pstrOptValue As String

		' These per-kind arrays only grow within one call, with one ReDim Preserve per new
		' control, and their lengths supply the name suffixes. After the call the controls are
		' reached only through HTMLPanel, the option panels and marrControls.
		Dim lblHTML() As System.Windows.Forms.Label
		Dim lblHR() As System.Windows.Forms.Label
		Dim optHTML() As System.Windows.Forms.RadioButton
		Dim txtHTML() As System.Windows.Forms.TextBox
		Dim panOption() As System.Windows.Forms.Panel
		Dim chkHTML() As System.Windows.Forms.CheckBox
		Dim cmdHTML() As System.Windows.Forms.Button
		Dim txtArea() As System.Windows.Forms.TextBox
		Dim listHTML() As System.Windows.Forms.ListBox
		Dim comboHTML() As System.Windows.Forms.ComboBox

		Dim IsToHR As Boolean
		Dim pintPXPos As Integer
		Dim intLast As Integer
		Dim intOptStringLen As Integer
		Dim pstrtran As String
		Dim pstrSpace As String
		Dim pstrOptBuf As String
		Dim pstrSaveValue As String

		Dim IsNewOpt As Boolean
		Dim IsDefaultbtn As Boolean
		Dim IsCancelSet As Boolean
		Dim pintOp As Integer
		Dim pintOpH As Integer

		' Errors are ignored while the previous build is torn down, because hr rows have no type
		' sub-item to convert. On Error GoTo 0 further down restores normal error handling before
		' parsing starts.
		On Error Resume Next
		InfoErrorLog("HTMLExp:MakeForm(" & RefreshFlg & ")(" & (GetTickCount - pintTickCount) & ")")
		' Without the form window nothing is cleared or built.
		objFrmOjb = GetFormObject(0, "FormWin")
		If objFrmOjb Is Nothing Then
			Exit Sub
		End If

		'Formのデフォルトサイズ適用
		SetDefSize()

		' SetDefSize has just set the caption to pstrReferer. It is saved here and put back at the
		' end of the method.
		stdMyCaption = pfrmFormWin.Text

		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

		'まず、クリア
		If pfrmFormWin.TagList.Items.Count <> 0 Then

			' TagList row i and marrControls(i) describe the same tag, so both are walked
			' together. The loop ends at the last row, or at the first non-hidden row whose
			' control slot is already empty.
			For intIndex = 0 To UBound(pfrmFormWin.marrControls)
				If pfrmFormWin.TagList.Items.Count = intIndex Then
					Exit For
				End If

				objLVItem = pfrmFormWin.TagList.Items.Item(intIndex)
				Select Case CInt(objLVItem.SubItems(1).Text)
					'ラジオボタンの場合は、グルーピングに対応するため特別扱い
					Case TAGTYPE_RADIO
						If pfrmFormWin.marrControls(intIndex) Is Nothing Then
							Exit For
						Else
							' A radio sits inside its group's option panel rather than directly on
							' HTMLPanel, so it is removed from its parent. The panel itself is
							' removed and disposed once its last child is gone.
							objDelOpt = pfrmFormWin.marrControls(intIndex).Parent
							objDelOpt.Controls.Remove(pfrmFormWin.marrControls(intIndex))
							pfrmFormWin.marrControls(intIndex).Dispose()
							pfrmFormWin.marrControls(intIndex) = Nothing

							If objDelOpt.Controls.Count = 0 Then
								pfrmFormWin.HTMLPanel.Controls.Remove(objDelOpt)
								objDelOpt.Dispose()
							End If
						End If

					' Hidden inputs keep Nothing in their slot, so there is nothing to dispose.
					Case TAGTYPE_HIDDEN
					Case Else

						If pfrmFormWin.marrControls(intIndex) Is Nothing Then
							Exit For
						Else
							pfrmFormWin.HTMLPanel.Controls.Remove(pfrmFormWin.marrControls(intIndex))
							pfrmFormWin.marrControls(intIndex).Dispose()
							pfrmFormWin.marrControls(intIndex) = Nothing
						End If

				End Select
			Next
		End If
		' Clearing every slot and the list here means the new build starts at index 0 with empty
		' slots, wherever the loop above stopped.
		System.Array.Clear(pfrmFormWin.marrControls, 0, pfrmFormWin.marrControls.Length)

		pfrmFormWin.TagList.Items.Clear()
		On Error GoTo 0

		'まず、パラメータ取得
		pstrSource = ""
		pintLine = 0
		pintTabIndex = 0
		pstrBaseURL = ""
		IsOption = False

		'パラメータセット
		pstrSource = pstrFormBuf(pintFWFormIndex)
		pintLine = 0

		' CutCrlf drops tabs and line breaks except inside textarea and pre content. The parser
		' below therefore sees tags and text without those control characters.
		pstrSource = CutCrlf(pstrSource, pintFWCharset)

		pintTabIndex = 0
		If RefreshFlg = False Then
			'プログレスバー
			pfrmFormDWin.PBar.Minimum = 0
			' The bar counts consumed characters. With 2000 characters of which 1500 are left,
			' Value is 500 and the label shows 25%.
			pfrmFormDWin.PBar.Maximum = Len(pstrSource)
		End If

		' This is the INI section for saved values: the form index, an underscore, then the
		' referer. Form 2 of referer R reads section 2_R, so the same form on another page or at
		' another position keeps separate values.
		pstrBaseURL = pintFWFormIndex & "_" & pstrReferer

		pstrTemp = ""
		' objOpt is the current radio-group panel. Once set it stays set for the rest of the
		' parse, and later links and text consult it to decide whether they belong inside the
		' group.
		objOpt = Nothing
		ctlLastCon = Nothing

		intObjCount = 0
		' Layout state for the main panel. pintXPos is the next free x on the current row, and
		' pintLine is the current row. intToLine is the first row below anything tall already
		' placed (textarea, list, wrapped label). pintWidth1 is the widest right edge seen and
		' becomes the panel width.
		pintXPos = 0
		pintWidth1 = 0
		intToLine = 0

		sType = ""
		intOptYSize = 0
		IsCancelbtn = False

		pstrNOptName = ""
		pstrNOptValue = ""
		pstrNOptString = ""
		pstrOptValue = ""

		lblHTML = Nothing
		lblHR = Nothing
		optHTML = Nothing
		txtHTML = Nothing
		panOption = Nothing
		chkHTML = Nothing
		cmdHTML = Nothing
		txtArea = Nothing
		listHTML = Nothing
		comboHTML = Nothing

		IsToHR = False
		pintPXPos = 0
		intLast = 0
		intOptStringLen = 0

		pstrtran = ""
		pstrSpace = ""
		pstrOptBuf = ""
		pstrSaveValue = ""

		' Each pass consumes one tag or one run of text from the front of pstrSource, and the loop
		' ends when nothing is left.
		Do
			If RefreshFlg = False Then
				With pfrmFormDWin
					.PBar.Value = .PBar.Maximum - Len(pstrSource)
					.Label1.Text = CStr(Int(.PBar.Value / .PBar.Maximum * 100)) & "%"
				End With
				' DoEvents lets the progress window repaint during a long parse.
				System.Windows.Forms.Application.DoEvents()
			End If

			If pstrSource = "" Then
				Exit Do
			End If

			'以下はＨＴＭＬタグ
			If Mid(pstrSource, 1, 1) = "<" Then
				'タグを切り出し

				pintPXPos = GetHTMLTagEnd(pstrSource)
				If pintPXPos = 0 Then
					'エラーとする
					Exit Do
				Else
					' The tag text is entity-decoded before matching. Everything up to and
					' including its closing > is removed from the source.
					pstrTemp = CheckHTMLTag(Mid(pstrSource, 1, pintPXPos))
					pstrSource = Mid(pstrSource, pintPXPos + 1)
				End If

				' Select Case True takes the first branch whose prefix matches the lowercased tag.
				' A tag matching no branch is simply dropped.
				Select Case True
					Case LCase(Mid(pstrTemp, 1, 5)) = "<form"
						IsOption = False
						' The form's action, method and name go to mFormValue, and a later <form
						' tag overwrites them.
						GetFormParam(pstrTemp, pstrFWBaseURL)

					' The prefix includes a space, so a bare <a> without attributes is not a link.
					' Its text is later laid out as plain text.
					Case LCase(Mid(pstrTemp, 1, 3)) = "<a "
						''リンクの場合、ラジオ、チェックの隣にあると表示がおかしくなってしまう
						''なので、その場合ラベルに変化させる必要がある。
						IsToHR = False

						' When a radio-group panel exists, this finds the newest control inside it
						' (ctlLastCon, used as the placement anchor). It also finds the newest
						' radio, whose TagList row gives the group name.
						If objOpt Is Nothing = False Then
							ctlLastCon = Nothing
							For intIndex = pfrmFormWin.TagList.Items.Count - 1 To 0 Step -1
								If (pfrmFormWin.marrControls(intIndex) Is Nothing = False) Then
									If pfrmFormWin.marrControls(intIndex).Parent Is objOpt Then
										If ctlLastCon Is Nothing Then
											ctlLastCon = pfrmFormWin.marrControls(intIndex)
										End If
										If TypeOf pfrmFormWin.marrControls(intIndex) Is System.Windows.Forms.RadioButton Then

											objLVItem = pfrmFormWin.TagList.Items.Item(intIndex)
											Exit For
										End If
									End If
								End If
							Next
							'ラジオの後にリンクがあったら、変わる
							IsToHR = SeaTag(pstrSource, objLVItem.SubItems(2).Text)
						End If

						' The link joins the radio group only when name= followed by the newest
						' radio's name still appears later in the source. Otherwise it is laid out
						' on the main panel.
						If IsToHR Then
							' Anchors that carry a name attribute create no label. Their inner
							' text stays in the source and is laid out later as plain text.
							If ("" = GetTagElement(pstrTemp, "name=")) Then
								If lblHTML Is Nothing Then
									intObjCount = 0
								Else
									intObjCount = lblHTML.Length
								End If
								ReDim Preserve lblHTML(intObjCount)
								lblHTML(intObjCount) = New System.Windows.Forms.Label ' load new control
								pfrmFormWin.HTMLPanel.Controls.Add(lblHTML(intObjCount))

								With lblHTML(intObjCount)
									.Name = TAGNAME_HTMLLABEL & intObjCount
									AddHandler lblHTML(intObjCount).Click, AddressOf pfrmFormWin.HTMLLabel_Click
									' Tab order follows creation order. hr labels, hidden inputs,
									' and the reset and button variants of <button> take no
									' TabIndex from this counter.
									.TabIndex = pintTabIndex

									pintTabIndex = pintTabIndex + 1
									.Visible = True
									' Setting Parent moves the label from HTMLPanel into the group
									' panel, so the coordinates below are relative to that panel.
									.Parent = objOpt
									.AutoSize = True

									'リストビューにタグの情報を登録する
									'タグ名
									objLVItem = pfrmFormWin.TagList.Items.Add(.Name)
									pfrmFormWin.marrControls(objLVItem.Index) = lblHTML(intObjCount)
									' Link rows have type 101, empty name and value, and the href
									' in sub-item 4.
									objLVItem.SubItems.Add(CStr(TAGTYPE_A)) 'タグタイプ
									objLVItem.SubItems.Add("") 'タグでの名前
									objLVItem.SubItems.Add("") 'タグでの値
									objLVItem.SubItems.Add(GetTagElement(pstrTemp, "href=")) '関連URL

									' The caption is everything up to the next </a>, or the rest
									' of the source if there is none, and that text is consumed.
									' Nested tags are stripped, with img becoming its alt text.
									intLast = InStr(1, LCase(pstrSource), "</a>", CompareMethod.Text)
									If intLast = 0 Then
										intLast = Len(pstrSource) + 1
									End If
									pstrtran = Mid(pstrSource, 1, intLast - 1)
									pstrSource = Mid(pstrSource, intLast + Len("</a>"))

									'中のデータを確認
									pstrtran = CutHTMLTag(pstrtran)
									pstrtran = CheckHTMLTag(pstrtran)
									.Text = pstrtran

									' After a text input or a radio (IsOption), the label
									' continues the row of ctlLastCon if it fits within
									' mrectHM.Width; otherwise it starts a new row in the panel.
									' Without IsOption it always starts a new row.
									If IsOption Then
										If ctlLastCon.Left + ctlLastCon.Width + .Width > pfrmFormWin.mrectHM.Width Then
											.SetBounds(0, ctlLastCon.Top + HTML_LINE_HIGHT, .Width, .Height)
										Else
											.SetBounds(ctlLastCon.Left + ctlLastCon.Width + 1, ctlLastCon.Top, .Width, .Height)
										End If
									Else
										.SetBounds(0, ctlLastCon.Top + HTML_LINE_HIGHT, .Width, .Height)
									End If

									' The group panel grows to enclose the label and never shrinks
									' here.
									objOpt = .Parent
									If objOpt.Width < .Left + .Width Then
										objOpt.Width = .Left + .Width
									End If
									If objOpt.Height < .Top + .Height Then
										objOpt.Height = .Top + .Height
									End If
								End With
							End If
						Else
							IsOption = False
							If ("" = GetTagElement(pstrTemp, "name=")) Then
								If lblHTML Is Nothing Then
									intObjCount = 0
								Else
									intObjCount = lblHTML.Length
								End If
								ReDim Preserve lblHTML(intObjCount)
								lblHTML(intObjCount) = New System.Windows.Forms.Label ' load new control
								pfrmFormWin.HTMLPanel.Controls.Add(lblHTML(intObjCount))

								With lblHTML(intObjCount)
									.Name = TAGNAME_HTMLLABEL & intObjCount
									AddHandler lblHTML(intObjCount).Click, AddressOf pfrmFormWin.HTMLLabel_Click
									.TabIndex = pintTabIndex
									pintTabIndex = pintTabIndex + 1
									.Visible = True
									.AutoSize = True

									'リストビューにタグの情報を登録する
									'タグ名
									objLVItem = pfrmFormWin.TagList.Items.Add(.Name)
									pfrmFormWin.marrControls(objLVItem.Index) = lblHTML(intObjCount)
									objLVItem.SubItems.Add(CStr(TAGTYPE_A)) 'タグタイプ
									objLVItem.SubItems.Add("") 'タグでの名前
									objLVItem.SubItems.Add("") 'タグでの値
									objLVItem.SubItems.Add(GetTagElement(pstrTemp, "href=")) '関連URL

									'------------------------------------------
									intLast = InStr(1, LCase(pstrSource), "</a>", CompareMethod.Text)
									If intLast = 0 Then
										intLast = Len(pstrSource) + 1
									End If
									pstrtran = Mid(pstrSource, 1, intLast - 1)
									pstrSource = Mid(pstrSource, intLast + Len("</a>"))

									'中のデータを確認
									pstrtran = CutHTMLTag(pstrtran)
									pstrtran = CheckHTMLTag(pstrtran)
									'----------------------------------------
									.Text = pstrtran
									' The label is placed on the current row, vertically centred.
									' DLabel's Width, read after its Text is set, then serves as
									' the caption's pixel width for the wrap test against
									' mrectHM.Width minus 55.
									.SetBounds(pintXPos, pintLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - .Height) / 2, .Width, .Height)
									pfrmFormWin.DLabel.Text = pstrtran
									If pintXPos + pfrmFormWin.DLabel.Width > pfrmFormWin.mrectHM.Width - 55 Then
										If pintXPos <> 0 Then
											intLast = 1
											pstrSpace = ""
											' A prefix grows one character at a time until it
											' overflows. If no tall neighbour shares the row
											' (intToLine = pintLine), or the rows beside the tall
											' control are used up (intLast = intToLine -
											' pintLine), the text is cut there and the rest moves
											' to a new label. Otherwise a CRLF is inserted,
											' intIndex resets to 0 so the scan restarts on the
											' remainder, and wrapping continues beside the tall
											' control. Example: on row 3 with intToLine 6, two
											' CRLFs are inserted, the third overflow cuts, and the
											' rest starts on row 6.
											For intIndex = 1 To Len(pstrtran)

												pfrmFormWin.DLabel.Text = Mid(pstrtran, 1, intIndex)
												If pintXPos + pfrmFormWin.DLabel.Width > pfrmFormWin.mrectHM.Width - 55 Then
													If intLast = intToLine - pintLine Then
														'現在の位置でオーバー。
														pstrSpace = pstrSpace & Mid(pstrtran, 1, intIndex - 1)
														pstrtran = Mid(pstrtran, intIndex)
														Exit For
													Else
														If intToLine = pintLine Then
															pstrSpace = pstrSpace & Mid(pstrtran, 1, intIndex - 1)
															pstrtran = Mid(pstrtran, intIndex)
															Exit For
														End If
														pstrSpace = String.Concat(pstrSpace, Mid(pstrtran, 1, intIndex - 1), vbCrLf)
														pstrtran = Mid(pstrtran, intIndex)
														intIndex = 0
														intLast = intLast + 1

													End If
												End If
											Next

											' Some text is left over. The first label keeps the
											' wrapped part, and the rest starts at x 0 on the next
											' free row, which is intToLine if tall controls
											' reserved rows and otherwise the row after the
											' current one.
											If pstrtran <> "" Then

												.Text = pstrSpace
												pintXPos = 0
												If pintLine = intToLine Then
													pintLine = pintLine + 1
													intToLine = pintLine
												Else
													pintLine = intToLine
												End If

												' load new control
												intObjCount = lblHTML.Length
												ReDim Preserve lblHTML(intObjCount)
												lblHTML(intObjCount) = New System.Windows.Forms.Label
												pfrmFormWin.HTMLPanel.Controls.Add(lblHTML(intObjCount))

												With lblHTML(intObjCount)
													.Name = TAGNAME_HTMLLABEL & intObjCount
													AddHandler lblHTML(intObjCount).Click, AddressOf pfrmFormWin.HTMLLabel_Click
													.TabIndex = pintTabIndex
													pintTabIndex = pintTabIndex + 1
													.Visible = True
													.AutoSize = True

													objLVItem = pfrmFormWin.TagList.Items.Add(.Name)
													pfrmFormWin.marrControls(objLVItem.Index) = lblHTML(intObjCount)
													objLVItem.SubItems.Add(CStr(TAGTYPE_A))
													objLVItem.SubItems.Add("")
													objLVItem.SubItems.Add("")

													.SetBounds(pintXPos, pintLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - .Height) / 2, .Width, .Height)

													intLast = 1
													pstrSpace = ""
													' From x 0 the remainder is wrapped with a CRLF each
													' time the prefix overflows, and nothing is cut off
													' this time.
													For intIndex = 1 To Len(pstrtran)

														pfrmFormWin.DLabel.Text = Mid(pstrtran, 1, intIndex)
														If pintXPos + pfrmFormWin.DLabel.Width > pfrmFormWin.mrectHM.Width - 55 Then
															pstrSpace = String.Concat(pstrSpace, Mid(pstrtran, 1, intIndex - 1), vbCrLf)
															pstrtran = Mid(pstrtran, intIndex)
															intIndex = 0
															intLast = intLast + 1
														End If
													Next
													If pstrtran <> "" Then
														pstrSpace = pstrSpace & pstrtran
													End If

													pstrtran = CheckHTMLTag(pstrSpace)
													pstrtran = CutHTMLTag(CheckHTMLTag(pstrSpace))
													.Text = pstrSpace
													' A multi-line label takes the full wrap width and
													' moves the current row below it. For example, a
													' 26-pixel label on row 4 gives Int(26/22) + 4 + 1 =
													' 6.
													If InStr(1, pstrSpace, vbCrLf, CompareMethod.Binary) <> 0 Then
														.Width = pfrmFormWin.mrectHM.Width - 55
														pintLine = CInt(Int(.Height / HTML_LINE_HIGHT) + pintLine + 1)

														intToLine = pintLine
													End If

													pintXPos = .Left + .Width + 1
													If pintXPos > pintWidth1 Then
														pintWidth1 = pintXPos
													End If

												End With
											Else
												' The whole caption fit into the rows beside the
												' tall control. It takes the full width and the
												' current row moves below its height.
												pstrSpace = pstrSpace & pstrtran
												.Text = pstrSpace
												.Width = pfrmFormWin.mrectHM.Width - 55

												pintLine = CInt(Int(.Height / HTML_LINE_HIGHT) + pintLine + 1)

												pintXPos = .Left + .Width + 1
												If pintXPos > pintWidth1 Then
													pintWidth1 = pintXPos
												End If
											End If

										Else
											' Starting at x 0, the whole caption is wrapped with
											' CRLFs from the left edge and the row advances below
											' it. If it wrapped (intLast above 1), the next item
											' starts at x 0 on the new row.
											intLast = 1
											pstrSpace = ""
											For intIndex = 1 To Len(pstrtran)

												pfrmFormWin.DLabel.Text = Mid(pstrtran, 1, intIndex)
												If pintXPos + pfrmFormWin.DLabel.Width > pfrmFormWin.mrectHM.Width - 55 Then
													pstrSpace = String.Concat(pstrSpace, Mid(pstrtran, 1, intIndex - 1), vbCrLf)
													pstrtran = Mid(pstrtran, intIndex)
													intIndex = 0
													intLast = intLast + 1
												End If
											Next
											pstrSpace = pstrSpace & pstrtran
											.Text = pstrSpace

											.Width = pfrmFormWin.mrectHM.Width - 55

											pintLine = CInt(Int(.Height / HTML_LINE_HIGHT) + pintLine + 1)

											intToLine = pintLine

											If intLast > 1 Then
												pintXPos = 0
											Else
												pintXPos = .Left + .Width + 1
											End If
											If pintXPos > pintWidth1 Then
												pintWidth1 = pintXPos
											End If

										End If

									Else
										' The caption fits on the current row, so the next item
										' follows one pixel to its right.
										.Text = pstrtran

										pintXPos = .Left + .Width + 1
										If pintXPos > pintWidth1 Then
											pintWidth1 = pintXPos
										End If

									End If
								End With
							End If
						End If

					' Line-breaking tags, which here include <em>. A break only acts when
					' something is already on the row (pintXPos not 0), so repeated breaks never
					' create blank rows. It moves to the next row, or to intToLine when a tall
					' control has reserved rows.
					Case LCase(Mid(pstrTemp, 1, 4)) = "<br>" Or LCase(Mid(pstrTemp, 1, 6)) = "<br />" Or _
						LCase(Mid(pstrTemp, 1, 5)) = "</tr>" Or LCase(Mid(pstrTemp, 1, 4)) = "</p>" Or _
						LCase(Mid(pstrTemp, 1, 4)) = "<div" Or LCase(Mid(pstrTemp, 1, 6)) = "</div>" Or _
						LCase(Mid(pstrTemp, 1, 4)) = "<dd>" Or LCase(Mid(pstrTemp, 1, 4)) = "<em>" Or _
						LCase(Mid(pstrTemp, 1, 4)) = "<dt>"
						'ここで、XPOS,を確認してみるか？リンクで終わっている時はなにもしない
						'また、リンクが続く場合も、なにもしない
						IsOption = False

						If pintXPos <> 0 Then
							If pintLine = intToLine Then
								pintLine = intToLine + 1
								intToLine = pintLine
							Else
								pintLine = intToLine
							End If
							pintXPos = 0
						End If

					Case LCase(Mid(pstrTemp, 1, 3)) = "<hr"
						IsOption = False
						'余白の確認
						If pintXPos <> 0 Then
							'次のラインを確認
							If pintLine <> intToLine Then
								pintLine = intToLine
							Else
								pintLine = pintLine + 1
								intToLine = pintLine
							End If
						End If

						If lblHR Is Nothing Then
							intObjCount = 0
						Else
							intObjCount = lblHR.Length
						End If
						ReDim Preserve lblHR(intObjCount)
						lblHR(intObjCount) = New System.Windows.Forms.Label ' load new control
						pfrmFormWin.HTMLPanel.Controls.Add(lblHR(intObjCount))

						With lblHR(intObjCount)
							.Name = TAGNAME_HTMLHR & intObjCount

							.Visible = True
							' The rule spans mrectHM.Width and sits in the middle of its own row.
							' The next item then starts at x 0 on the row after it.
							.SetBounds(0, pintLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - HTML_LINE_WIDTH) / 2, pfrmFormWin.mrectHM.Width, HTML_LINE_WIDTH)

							'リストビューにタグの情報を登録する
							'タグ名
							objLVItem = pfrmFormWin.TagList.Items.Add(.Name)
							' hr rows get only a name, with no type sub-item, and keep their label
							' in marrControls.
							pfrmFormWin.marrControls(objLVItem.Index) = lblHR(intObjCount)

						End With
						pintLine = pintLine + 1
						intToLine = pintLine
						pintXPos = 0

					' Script and style content is skipped up to the closing tag. If there is no
					' closing tag, only the opening tag is consumed and the content is laid out as
					' text.
					Case LCase(Mid(pstrTemp, 1, 7)) = "<script"
						IsOption = False
						intLast = InStr(1, LCase(pstrSource), "</script>", CompareMethod.Text)
						If intLast <> 0 Then
							pstrSource = Mid(pstrSource, intLast + Len("</script>"))
						End If

					Case LCase(Mid(pstrTemp, 1, 6)) = "<style"
						IsOption = False
						intLast = InStr(1, LCase(pstrSource), "</style>", CompareMethod.Text)
						If intLast <> 0 Then
							pstrSource = Mid(pstrSource, intLast + Len("</style>"))
						End If

					' A label only acts when the last registered row is a radio, and it replaces
					' that radio's caption with the label's text. Without for, the radio whose
					' Name equals the newest row's text is used. With for, that radio is used only
					' when for equals its id in sub-item 4.
					Case LCase(Mid(pstrTemp, 1, 6)) = "<label"
						pstrtran = GetTagElement(pstrTemp, "for=")
						Select Case GetLastTagType()
							Case TAGTYPE_RADIO

								' optHTML.Length serves as the not-found index. The caption is
								' changed only when a match leaves intIndex below it.
								intIndex = optHTML.Length
								If pstrtran = "" Then
									'直前のタグを確認
									For intIndex = 0 To pfrmFormWin.TagList.Items.Count - 1
										If optHTML(intIndex).Name = pfrmFormWin.TagList.Items.Item(pfrmFormWin.TagList.Items.Count - 1).Text Then
											Exit For
										End If
									Next
								Else
									'if for<>"" and for=　name then
									If pstrtran = pfrmFormWin.TagList.Items.Item(pfrmFormWin.TagList.Items.Count - 1).SubItems(4).Text Then
										For intIndex = 0 To pfrmFormWin.TagList.Items.Count - 1
											If optHTML(intIndex).Name = pfrmFormWin.TagList.Items.Item(pfrmFormWin.TagList.Items.Count - 1).Text Then
												Exit For
											End If
										Next
									End If
								End If

								If optHTML.Length > intIndex Then
									' Only plain text directly after <label> is used, up to
									' </label>. Content that starts with a tag leaves the radio
									' unchanged and flows on normally.
									If Mid(pstrSource, 1, 1) <> "<" Then
										intLast = InStr(1, LCase(pstrSource), "</label>", CompareMethod.Text)
										pstrtran = Mid(pstrSource, 1, intLast - 1)
										pstrSource = Mid(pstrSource, intLast + Len("</label>"))
										'中のデータを確認
										pstrtran = CheckHTMLTag(pstrtran)

										optHTML(intIndex).Text = pstrtran
										pfrmFormWin.DLabel.Text = ""
										pfrmFormWin.DLabel.Text = pstrtran
										' 最後のオブジェクトだったら、オプションのサイズを直す
										objOpt = optHTML(intIndex).Parent
										If Not objOpt Is Nothing Then
											If objOpt.Width < optHTML(intIndex).Left + optHTML(intIndex).Width Then
												' Both the panel width and the next x allow 55
												' pixels beyond the radio's bounds.
												objOpt.Width = optHTML(intIndex).Left + optHTML(intIndex).Width + 55
											End If
										End If
										pintXPos = optHTML(intIndex).Left + optHTML(intIndex).Width + 55 + 1
										If pintXPos > pintWidth1 Then
											pintWidth1 = pintXPos
										End If
									End If
								End If
						End Select

					' The prefix requires a trailing space. The type attribute decides the
					' control, and a missing or unknown type gives a text box.
					Case LCase(Mid(pstrTemp, 1, 7)) = "<input "
						sType = GetTagElement(pstrTemp, "type=")
						Select Case LCase(sType)
							' text, password and a missing type become a TextBox registered as
							' type 102.
							Case "text", "", "password"

								IsOption = True 'オプションが続く可能性が高い場合

								If txtHTML Is Nothing Then
									intObjCount = 0
								Else
									intObjCount = txtHTML.Length
								End If
								ReDim Preserve txtHTML(intObjCount)
								txtHTML(intObjCount) = New System.Windows.Forms.TextBox ' load new control
								pfrmFormWin.HTMLPanel.Controls.Add(txtHTML(intObjCount))

								With txtHTML(intObjCount)
									.Name = TAGNAME_HTMLTEXT & intObjCount
									AddHandler txtHTML(intObjCount).GotFocus, AddressOf pfrmFormWin.HTMLText_GotFocus
									AddHandler txtHTML(intObjCount).LostFocus, AddressOf pfrmFormWin.HTMLText_LostFocus
									AddHandler txtHTML(intObjCount).KeyPress, AddressOf pfrmFormWin.HTMLText_KeyPress

									.TabIndex = pintTabIndex
									pintTabIndex = pintTabIndex + 1
									.Visible = True
									.SetBounds(pintXPos, pintLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - .Height) / 2, .Width, .Height)

									'リストビューにタグの情報を登録する
									'タグ名
									objLVItem = pfrmFormWin.TagList.Items.Add(.Name)
									pfrmFormWin.marrControls(objLVItem.Index) = txtHTML(intObjCount)
									objLVItem.SubItems.Add(CStr(TAGTYPE_TEXT)) 'タグタイプ
									objLVItem.SubItems.Add(GetTagElement(pstrTemp, "name=")) 'タグでの名前
									pstrtran = ""

									' A saved value from the INI section wins over the value
									' attribute. An empty name skips the lookup.
									If Not (objLVItem.SubItems(2).Text = "") Then
										pstrtran = GetFormValue(pstrBaseURL, objLVItem.SubItems(2).Text)
									Else
										'変更なし
									End If

									If pstrtran <> "" Then
										.Text = pstrtran
									Else
										' CheckHTMLTag turns &amp; into && for mnemonic-aware
										' labels. A TextBox shows text literally, so && is folded
										' back to a single &.
										.Text = CheckHTMLTag(GetTagElement(pstrTemp, "value=")).Replace("&&", "&")
									End If

									pstrtran = GetTagElement(pstrTemp, "size=")
									If pstrtran = "" Then
										pstrtran = "30"
									End If
									' The width is 6 pixels per size unit, with 30 units by
									' default: size=10 gives 60 pixels and no size gives 180.
									.Width = CInt(pstrtran) * 6

									' The word disabled is searched anywhere in the lowercased tag
									' text, not only as an attribute name.
									If InStr(1, LCase(pstrTemp), "disabled", CompareMethod.Text) <> 0 Then
										.Enabled = False
										.BackColor = System.Drawing.SystemColors.Control
										.ReadOnly = True
									End If
									' GetTagElement appends the equals sign itself, so this
									' matches maxlength=.
									pstrtran = GetTagElement(pstrTemp, "maxlength")
									If pstrtran <> "" Then
										.MaxLength = CInt(pstrtran)
									End If
									If sType = "password" Then
										.PasswordChar = "*"c
									End If
									' A box that would cross mrectHM.Width moves to x 0 on a fresh
									' row.
									If .Left + .Width + 1 > pfrmFormWin.mrectHM.Width Then
										pintXPos = 0
										pintLine = pintLine + 1
										intToLine = pintLine
										.SetBounds(pintXPos, pintLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - .Height) / 2, .Width, .Height)
									End If

									' The next item follows one pixel to the right. pintWidth1
									' keeps the widest right edge for the final panel width.
									pintXPos = .Left + .Width + 1
									If pintXPos > pintWidth1 Then
										pintWidth1 = pintXPos
									End If
								End With

							' Radios take as caption the text up to the next tag. Each radio joins
							' the panel of the nearest earlier row with the same name, or opens a
							' new panel.
							Case "radio"

								If optHTML Is Nothing Then
									intObjCount = 0
								Else
									intObjCount = optHTML.Length
								End If
								ReDim Preserve optHTML(intObjCount)
								optHTML(intObjCount) = New System.Windows.Forms.RadioButton ' load new control
								pfrmFormWin.HTMLPanel.Controls.Add(optHTML(intObjCount))
								With optHTML(intObjCount)
									.Name = TAGNAME_HTMLRADIO & intObjCount
									AddHandler optHTML(intObjCount).GotFocus, AddressOf pfrmFormWin.HTMLRadio_GotFocus
									.TabIndex = pintTabIndex
									pintTabIndex = pintTabIndex + 1

									.Visible = True
									.AutoSize = True

									objLVItem = pfrmFormWin.TagList.Items.Add(.Name)
									pfrmFormWin.marrControls(objLVItem.Index) = optHTML(intObjCount)
									' Radio rows hold the name in sub-item 2, the value in 3 and
									' the id in 4. The label branch compares for against sub-item
									' 4.
									objLVItem.SubItems.Add(CStr(TAGTYPE_RADIO)) 'タグタイプ
									objLVItem.SubItems.Add(GetTagElement(pstrTemp, "name=")) 'タグでの名前
									objLVItem.SubItems.Add(GetTagElement(pstrTemp, "value=")) 'タグでの値
									objLVItem.SubItems.Add(GetTagElement(pstrTemp, "id=")) 'IDタグの値

									'次のタグまで読み込む
									intLast = InStr(1, LCase(pstrSource), "<", CompareMethod.Text)
									If intLast <> 1 Then
										pstrtran = Mid(pstrSource, 1, intLast - 1)
										pstrSource = Mid(pstrSource, intLast)
										'中のデータを確認
										pstrtran = CheckHTMLTag(pstrtran)
										.Text = pstrtran
										pfrmFormWin.DLabel.Text = ""
										pfrmFormWin.DLabel.Text = pstrtran
										.Width = .Width + 55
									End If

									pstrtran = ""

									If Not (objLVItem.SubItems(2).Text = "") Then
										pstrtran = GetFormValue(pstrBaseURL, objLVItem.SubItems(2).Text)
									Else
										'変更なし
									End If

									If pstrtran <> "" Then
										' A saved value equal to this radio's value, ignoring
										' case, checks it. With no saved value, the word checked
										' in the tag does.
										If LCase(objLVItem.SubItems(3).Text) = LCase(pstrtran) Then
											.Checked = True
										End If
									Else
										'はじめてなときなのか、ＨＴＭＬで指定されているのか
										'このう場合ＨＴＭＬでは省略されている可能性が高い。
										'でも見つけられなかった場合にする。
										If InStr(1, LCase(pstrTemp), "checked", CompareMethod.Text) <> 0 Then
											.Checked = True
										End If
									End If
									If InStr(1, LCase(pstrTemp), "disabled", CompareMethod.Text) <> 0 Then
										.Enabled = False
										.BackColor = System.Drawing.SystemColors.Control
									End If

									'同一名のものが、ないか調べる。
									IsToHR = False
									' This scans earlier rows, newest first, for the same name in
									' sub-item 2. The row at Count-1 is this radio itself and is
									' skipped.
									For intIndex = pfrmFormWin.TagList.Items.Count - 2 To 0 Step -1
										If pfrmFormWin.TagList.Items.Item(intIndex).SubItems(2).Text = objLVItem.SubItems(2).Text Then
											IsToHR = True
											Exit For
										End If
									Next

									If IsToHR Then
										' The radio joins that group: its panel becomes objOpt,
										' and the newest control in it becomes the placement
										' anchor.
										objOpt = pfrmFormWin.marrControls(intIndex).Parent

										ctlLastCon = Nothing
										For intIndex = pfrmFormWin.TagList.Items.Count - 2 To 0 Step -1
											If (pfrmFormWin.marrControls(intIndex) Is Nothing = False) Then
												If pfrmFormWin.marrControls(intIndex).Parent Is objOpt Then
													If ctlLastCon Is Nothing Then
														ctlLastCon = pfrmFormWin.marrControls(intIndex)
														Exit For
													End If
												End If
											End If
										Next

										.Parent = objOpt
										' After a text input or radio, the new radio goes right of
										' the anchor if that stays within pintWidth1; otherwise it
										' goes on the next row of the panel.
										If IsOption Then
											If ctlLastCon.Left + ctlLastCon.Width + .Width > pintWidth1 Then
												.SetBounds(0, ctlLastCon.Top + HTML_LINE_HIGHT, .Width, .Height)
											Else
												.SetBounds(ctlLastCon.Left + ctlLastCon.Width + 1, ctlLastCon.Top, .Width, .Height)
											End If
										Else
											.SetBounds(0, ctlLastCon.Top + HTML_LINE_HIGHT, .Width, .Height)
										End If

										If (objOpt.Width) < (.Left + .Width + 55) Then
											objOpt.Width = .Left + .Width
										End If
										If objOpt.Height < .Top + .Height Then
											objOpt.Height = .Top + .Height
										End If

									Else
										' This is the first radio of its name. A borderless panel
										' with the page background opens at x 0 on the current
										' row, one row tall, with the radio at its top-left and 55
										' pixels of extra width.
										If panOption Is Nothing Then
											intOptYSize = 0
										Else
											intOptYSize = panOption.Length
										End If
										ReDim Preserve panOption(intOptYSize)
										panOption(intOptYSize) = New System.Windows.Forms.Panel
										pfrmFormWin.HTMLPanel.Controls.Add(panOption(intOptYSize))

										With panOption(intOptYSize)
											objOpt = panOption(intOptYSize)
											.Name = TAGNAME_OPTPANEL & intOptYSize
											.Visible = True
											.BackColor = pfrmFormWin.PagePanel.BackColor
											.BorderStyle = System.Windows.Forms.BorderStyle.None
											pintXPos = 0 'Ｘの位置は一旦０に戻す。
										End With

										panOption(intOptYSize).SetBounds(pintXPos, pintLine * HTML_LINE_HIGHT, panOption(intOptYSize).Width, panOption(intOptYSize).Height)

										'ラジオボタンをここでいれる
										.Parent = objOpt
										.SetBounds(0, 0, .Width, .Height)

										panOption(intOptYSize).Width = .Left + .Width + 55
										panOption(intOptYSize).Height = HTML_LINE_HIGHT

									End If

									'オプションタグの次の位置を確認する。
									pintPXPos = CInt(objOpt.Top / HTML_LINE_HIGHT)
									' The current row moves below the whole group. A panel at top
									' 88 (row 4) that is 44 pixels tall gives 4 + 2 + 1 = 7, and
									' the next item starts at x 0.
									pintLine = CInt(Int(objOpt.Height / HTML_LINE_HIGHT) + pintPXPos + 1)
									intToLine = pintLine

									pintXPos = 0
									If pintXPos > pintWidth1 Then
										pintWidth1 = pintXPos
									End If
									' IsOption stays True, so a following link, text or radio
									' continues the group's row.
									IsOption = True
								End With

							Case "checkbox"

								IsOption = False
								If chkHTML Is Nothing Then
									intObjCount = 0
								Else
									intObjCount = chkHTML.Length
								End If
								ReDim Preserve chkHTML(intObjCount)
								chkHTML(intObjCount) = New System.Windows.Forms.CheckBox ' load new control
								pfrmFormWin.HTMLPanel.Controls.Add(chkHTML(intObjCount))
								With chkHTML(intObjCount)
									.Name = TAGNAME_HTMLCHECK & intObjCount
									AddHandler chkHTML(intObjCount).GotFocus, AddressOf pfrmFormWin.HTMLCheck_GotFocus
									.TabIndex = pintTabIndex
									pintTabIndex = pintTabIndex + 1

									.Visible = True
									.AutoSize = True
									.SetBounds(pintXPos, pintLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - .Height) / 2, .Width, .Height)

									objLVItem = pfrmFormWin.TagList.Items.Add(.Name)
									pfrmFormWin.marrControls(objLVItem.Index) = chkHTML(intObjCount)
									objLVItem.SubItems.Add(CStr(TAGTYPE_CHECK)) 'タグタイプ
									objLVItem.SubItems.Add(GetTagElement(pstrTemp, "name=")) 'タグでの名前
									objLVItem.SubItems.Add(GetTagElement(pstrTemp, "value=")) 'タグでの値
									objLVItem.SubItems.Add(GetTagElement(pstrTemp, "id=")) 'IDタグの値
									.Text = ""

									' The width is 6 pixels per size unit, 3 by default (18
									' pixels). It is replaced further down by the caption width
									' when text follows.
									pstrtran = GetTagElement(pstrTemp, "size=")
									If pstrtran = "" Then
										pstrtran = "3"
									End If
									.Width = CInt(pstrtran) * 6

									pstrtran = ""

									' Unlike the other inputs, the saved value is looked up even
									' when the name is empty. on and off set the state directly,
									' and an empty result falls back to the checked word in the
									' tag. Any other saved value checks the box only when it
									' equals the value attribute, ignoring case.
									pstrtran = GetFormValue(pstrBaseURL, objLVItem.SubItems(2).Text)

									Select Case LCase(pstrtran)
										Case "on"
											.CheckState = System.Windows.Forms.CheckState.Checked
										Case "off"
											.CheckState = System.Windows.Forms.CheckState.Unchecked
										Case Else
											If pstrtran = "" Then
												'はじめてなときなのか、ＨＴＭＬで指定されているのか
												'このう場合ＨＴＭＬでは省略されている可能性が高い。
												'でも見つけられなかった場合にする。
												If InStr(1, LCase(pstrTemp), "checked", CompareMethod.Text) = 0 Then
													.CheckState = System.Windows.Forms.CheckState.Unchecked
												Else
													.CheckState = System.Windows.Forms.CheckState.Checked
												End If
											Else
												If LCase(objLVItem.SubItems(3).Text) = LCase(pstrtran) Then
													.CheckState = System.Windows.Forms.CheckState.Checked
												Else
													.CheckState = System.Windows.Forms.CheckState.Unchecked
												End If
											End If
									End Select
									' A disabled box shows the indeterminate state, whatever was
									' restored above.
									If InStr(1, LCase(pstrTemp), "disabled", CompareMethod.Text) <> 0 Then
										.CheckState = System.Windows.Forms.CheckState.Indeterminate
										.Enabled = False
										.BackColor = System.Drawing.SystemColors.Control
									End If

									intLast = InStr(1, LCase(pstrSource), "<", CompareMethod.Text)
									If intLast <> 1 Then
										pstrtran = Mid(pstrSource, 1, intLast - 1)
										pstrSource = Mid(pstrSource, intLast)
										' 中のデータを確認
										pstrtran = CheckHTMLTag(pstrtran)
										.Text = pstrtran
										pfrmFormWin.DLabel.Text = ""
										pfrmFormWin.DLabel.Text = pstrtran
										' The width becomes the measured caption plus 56 pixels.
										.Width = pfrmFormWin.DLabel.Width + 55 + 1
									End If

									pintXPos = .Left + .Width + 1
									If pintXPos > pintWidth1 Then
										pintWidth1 = pintXPos
									End If

								End With

							' submit, image and reset inputs all become Buttons with type 105, 111
							' or 106. The caption falls back to alt for image, and to fixed
							' default words otherwise.
							Case "submit", "image", "reset"
								IsOption = False

								If cmdHTML Is Nothing Then
									intObjCount = 0
								Else
									intObjCount = cmdHTML.Length
								End If
								ReDim Preserve cmdHTML(intObjCount)
								cmdHTML(intObjCount) = New System.Windows.Forms.Button ' load new control
								pfrmFormWin.HTMLPanel.Controls.Add(cmdHTML(intObjCount))
								With cmdHTML(intObjCount)
									.Name = TAGNAME_HTMLBUTTON & intObjCount

									AddHandler cmdHTML(intObjCount).Click, AddressOf pfrmFormWin.HTMLButton_Click
									AddHandler cmdHTML(intObjCount).GotFocus, AddressOf pfrmFormWin.HTMLButton_GotFocus
									.TabIndex = pintTabIndex
									pintTabIndex = pintTabIndex + 1

									.Visible = True
									.BackColor = System.Drawing.SystemColors.Control
									.ForeColor = System.Drawing.SystemColors.ControlText
									.SetBounds(pintXPos, pintLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - .Height) / 2, .Width, .Height)

									objLVItem = pfrmFormWin.TagList.Items.Add(.Name)
									pfrmFormWin.marrControls(objLVItem.Index) = cmdHTML(intObjCount)
									Select Case LCase(sType)
										Case "submit"
											objLVItem.SubItems.Add(CStr(TAGTYPE_SUBMIT)) 'タグタイプ

										Case "image"
											objLVItem.SubItems.Add(CStr(TAGTYPE_IMAGEBUTTON)) 'タグタイプ

										Case "reset"
											objLVItem.SubItems.Add(CStr(TAGTYPE_RESET)) 'タグタイプ

									End Select
									' Only the name is registered; the value lives in the button's
									' Text.
									objLVItem.SubItems.Add(GetTagElement(pstrTemp, "name=")) 'タグでの名前
									.Text = GetTagElement(pstrTemp, "value=")
									Select Case LCase(sType)
										Case "submit"
											If .Text = "" Then
												.Text = "送信"
											End If
											If InStr(1, LCase(pstrTemp), "disabled", CompareMethod.Text) = 0 Then
												.Enabled = True
											Else
												.Enabled = False
											End If
										Case "image"
											If .Text = "" Then
												.Text = GetTagElement(pstrTemp, "alt=")
											End If
											If .Text = "" Then
												.Text = "イメージボタン"
											End If
											If InStr(1, LCase(pstrTemp), "disabled", CompareMethod.Text) = 0 Then
												.Enabled = True
											Else
												.Enabled = False
											End If
										Case "reset"
											If .Text = "" Then
												.Text = "リセット"
											End If
											If InStr(1, LCase(pstrTemp), "disabled", CompareMethod.Text) = 0 Then
												.Enabled = True
												' IsCancelbtn reflects the last reset input seen. At
												' the end it helps decide whether the reset button
												' or CloseKey becomes the cancel button.
												IsCancelbtn = True
											Else
												.Enabled = False
												IsCancelbtn = False
											End If
									End Select

									pfrmFormWin.DLabel.Text = .Text
									' The width is the measured caption plus 13 pixels, and
									' buttons leave a 6-pixel gap to the next item.
									.Width = pfrmFormWin.DLabel.Width + 13

									pintXPos = .Left + .Width + 6
									If pintXPos > pintWidth1 Then
										pintWidth1 = pintXPos
									End If

								End With

							Case "button"

								IsOption = False

								If cmdHTML Is Nothing Then
									intObjCount = 0
								Else
									intObjCount = cmdHTML.Length
								End If
								ReDim Preserve cmdHTML(intObjCount)
								cmdHTML(intObjCount) = New System.Windows.Forms.Button ' load new control
								pfrmFormWin.HTMLPanel.Controls.Add(cmdHTML(intObjCount))
								With cmdHTML(intObjCount)
									.Name = TAGNAME_HTMLBUTTON & intObjCount
									AddHandler cmdHTML(intObjCount).Click, AddressOf pfrmFormWin.HTMLButton_Click
									AddHandler cmdHTML(intObjCount).GotFocus, AddressOf pfrmFormWin.HTMLButton_GotFocus
									.TabIndex = pintTabIndex
									pintTabIndex = pintTabIndex + 1
									.Visible = True
									.BackColor = System.Drawing.SystemColors.Control
									.ForeColor = System.Drawing.SystemColors.ControlText
									.SetBounds(pintXPos, pintLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - .Height) / 2, .Width, .Height)
									objLVItem = pfrmFormWin.TagList.Items.Add(.Name)
									pfrmFormWin.marrControls(objLVItem.Index) = cmdHTML(intObjCount)
									objLVItem.SubItems.Add(CStr(TAGTYPE_BUTTON)) 'タグタイプ
									objLVItem.SubItems.Add(GetTagElement(pstrTemp, "name="))
									objLVItem.SubItems.Add("")
									.Text = GetTagElement(pstrTemp, "value=")

									If .Text = "" Then
										.Text = "ボタン"
									End If

									pfrmFormWin.DLabel.Text = .Text
									.Width = pfrmFormWin.DLabel.Width + 13

									' A location attribute is stored as two extra sub-items: the
									' word location and its URL. The disabled check that follows
									' decides Enabled in the end.
									pstrtran = GetTagElement(pstrTemp, "location=")
									If pstrtran <> "" Then
										objLVItem.SubItems.Add("location")
										objLVItem.SubItems.Add(pstrtran)
										.Enabled = True
									Else
										.Enabled = False
									End If

									If InStr(1, LCase(pstrTemp), "disabled", CompareMethod.Text) = 0 Then
										.Enabled = True
									Else
										.Enabled = False
									End If
									pintXPos = .Left + .Width + 6
									If pintXPos > pintWidth1 Then
										pintWidth1 = pintXPos
									End If

								End With

							' file inputs create nothing and only end the option context.
							Case "file"

								IsOption = False

							' Hidden inputs get a NONE row with name and value but no control. A
							' saved value replaces the value sub-item, and the Nothing slot keeps
							' marrControls aligned with TagList.
							Case "hidden"

								pstrNOptName = GetTagElement(pstrTemp, "name=")
								pstrNOptValue = GetTagElement(pstrTemp, "value=")

								objLVItem = pfrmFormWin.TagList.Items.Add("NONE")
								objLVItem.SubItems.Add(CStr(TAGTYPE_HIDDEN)) 'タグタイプ
								objLVItem.SubItems.Add(pstrNOptName)
								objLVItem.SubItems.Add(pstrNOptValue)

								pstrtran = ""

								If Not (objLVItem.SubItems(2).Text = "") Then
									pstrtran = GetFormValue(pstrBaseURL, objLVItem.SubItems(2).Text)
								Else
									'変更なし
								End If

								If pstrtran <> "" Then
									objLVItem.SubItems(3).Text = pstrtran
								End If

								pfrmFormWin.marrControls(objLVItem.Index) = Nothing

							' Any other input type is rendered exactly like a text input.
							Case Else
								IsOption = True 'オプションが続く可能性が高い場合

								If txtHTML Is Nothing Then
									intObjCount = 0
								Else
									intObjCount = txtHTML.Length
								End If
								ReDim Preserve txtHTML(intObjCount)
								txtHTML(intObjCount) = New System.Windows.Forms.TextBox ' load new control
								pfrmFormWin.HTMLPanel.Controls.Add(txtHTML(intObjCount))

								With txtHTML(intObjCount)
									.Name = TAGNAME_HTMLTEXT & intObjCount
									AddHandler txtHTML(intObjCount).GotFocus, AddressOf pfrmFormWin.HTMLText_GotFocus
									AddHandler txtHTML(intObjCount).LostFocus, AddressOf pfrmFormWin.HTMLText_LostFocus
									AddHandler txtHTML(intObjCount).KeyPress, AddressOf pfrmFormWin.HTMLText_KeyPress
									.TabIndex = pintTabIndex
									pintTabIndex = pintTabIndex + 1

									.Visible = True
									.SetBounds(pintXPos, pintLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - .Height) / 2, .Width, .Height)

									'リストビューにタグの情報を登録する
									'タグ名
									objLVItem = pfrmFormWin.TagList.Items.Add(.Name)
									pfrmFormWin.marrControls(objLVItem.Index) = txtHTML(intObjCount)
									objLVItem.SubItems.Add(CStr(TAGTYPE_TEXT)) 'タグタイプ
									objLVItem.SubItems.Add(GetTagElement(pstrTemp, "name=")) 'タグでの名前
									pstrtran = ""

									If Not (objLVItem.SubItems(2).Text = "") Then
										pstrtran = GetFormValue(pstrBaseURL, objLVItem.SubItems(2).Text)
									Else
										'変更なし
									End If

									If pstrtran <> "" Then
										.Text = pstrtran
									Else
										.Text = CheckHTMLTag(GetTagElement(pstrTemp, "value=")).Replace("&&", "&")
									End If

									pstrtran = GetTagElement(pstrTemp, "size=")
									If pstrtran = "" Then
										pstrtran = "30"
									End If
									.Width = CInt(pstrtran) * 6

									If InStr(1, LCase(pstrTemp), "disabled", CompareMethod.Text) <> 0 Then
										.Enabled = False
										.BackColor = System.Drawing.SystemColors.Control
										.ReadOnly = True
									End If
									pstrtran = GetTagElement(pstrTemp, "maxlength")
									If pstrtran <> "" Then
										.MaxLength = CInt(pstrtran)
									End If
									If sType = "password" Then
										.PasswordChar = "*"c
									End If
									If .Left + .Width + 1 > pfrmFormWin.mrectHM.Width Then
										pintXPos = 0
										pintLine = pintLine + 1
										intToLine = pintLine
										.SetBounds(pintXPos, pintLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - .Height) / 2, .Width, .Height)
									End If

									pintXPos = .Left + .Width + 1
									If pintXPos > pintWidth1 Then
										pintWidth1 = pintXPos
									End If
								End With
						End Select

					Case LCase(Mid(pstrTemp, 1, 9)) = "<textarea"
						IsOption = False
						If txtArea Is Nothing Then
							intObjCount = 0
						Else
							intObjCount = txtArea.Length
						End If
						ReDim Preserve txtArea(intObjCount)
						txtArea(intObjCount) = New System.Windows.Forms.TextBox ' load new control
						pfrmFormWin.HTMLPanel.Controls.Add(txtArea(intObjCount))

						With txtArea(intObjCount)
							.Name = TAGNAME_HTMLAREA & intObjCount
							AddHandler txtArea(intObjCount).GotFocus, AddressOf pfrmFormWin.HTMLArea_GotFocus
							AddHandler txtArea(intObjCount).LostFocus, AddressOf pfrmFormWin.HTMLArea_LostFocus
							.TabIndex = pintTabIndex
							pintTabIndex = pintTabIndex + 1

							.Visible = True

							' A multi-line box with a vertical scroll bar, registered with text
							' type 102 and its name only.
							.Multiline = True
							.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
							.SetBounds(pintXPos, pintLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - .Height) / 2, .Width, .Height)

							objLVItem = pfrmFormWin.TagList.Items.Add(.Name)
							pfrmFormWin.marrControls(objLVItem.Index) = txtArea(intObjCount)
							objLVItem.SubItems.Add(CStr(TAGTYPE_TEXT)) 'タグタイプ
							objLVItem.SubItems.Add(GetTagElement(pstrTemp, "name=")) 'タグでの名前

							pstrtran = GetTagElement(pstrTemp, "cols=")
							If pstrtran = "" Then
								pstrtran = "30"
							End If
							' cols gives 6 pixels per column, 30 by default. rows multiplies the
							' height DLabel takes for one full-width character, 2 rows by default.
							.Width = CInt(pstrtran) * 6

							pstrtran = GetTagElement(pstrTemp, "rows=")
							If pstrtran = "" Then
								pstrtran = "2"
							End If
							pfrmFormWin.DLabel.Text = "あ"
							.Height = CInt(pstrtran) * pfrmFormWin.DLabel.Height

							' intToLine reserves the rows the area covers, so a later line break
							' jumps below it while text can still continue beside it. A 60-pixel
							' area on row 2 gives Int(60/22) + 2 + 1 = 5.
							intToLine = CInt(Int(.Height / HTML_LINE_HIGHT) + pintLine + 1)

							If InStr(1, LCase(pstrTemp), "disabled", CompareMethod.Text) = 0 Then
								.Enabled = True
							Else
								.Enabled = False
							End If

							' This check runs last, so Enabled stays True only without readonly or disabled.
							If InStr(1, LCase(pstrTemp), "readonly", CompareMethod.Text) = 0 And InStr(1, LCase(pstrTemp), "disabled", CompareMethod.Text) = 0 Then
								.Enabled = True
							Else
								.Enabled = False
							End If

							' The content up to </textarea> is consumed and used as the default
							' text when nothing is saved.
							intLast = InStr(1, LCase(pstrSource), "</textarea>", CompareMethod.Text)
							pstrtran = Mid(pstrSource, 1, intLast - 1)
							pstrSource = Mid(pstrSource, intLast + Len("</textarea>"))

							pstrSaveValue = ""
							If Not (objLVItem.SubItems(2).Text = "") Then
								pstrSaveValue = GetFormValue(pstrBaseURL, objLVItem.SubItems(2).Text)
							Else
								'変更なし
							End If

							If pstrSaveValue <> "" Then
								.Text = pstrSaveValue
							Else
								.Text = CheckHTMLTag(pstrtran)
							End If

							pintXPos = .Left + .Width + 6
							If pintXPos > pintWidth1 Then
								pintWidth1 = pintXPos
							End If

						End With

					Case LCase(Mid(pstrTemp, 1, 7)) = "<select"
						IsOption = False
						' A size above 1 builds a ListBox. A missing size, or a size of 1 or less,
						' builds a ComboBox.
						intLast = CInt(Val(GetTagElement(pstrTemp, "size=")))
						If intLast > 1 Then
							If listHTML Is Nothing Then
								intObjCount = 0
							Else
								intObjCount = listHTML.Length
							End If
							ReDim Preserve listHTML(intObjCount)
							listHTML(intObjCount) = New System.Windows.Forms.ListBox ' load new control
							pfrmFormWin.HTMLPanel.Controls.Add(listHTML(intObjCount))

							With listHTML(intObjCount)
								.Name = TAGNAME_HTMLList & intObjCount
								AddHandler listHTML(intObjCount).GotFocus, AddressOf pfrmFormWin.HTMLList_GotFocus
								.TabIndex = pintTabIndex
								pintTabIndex = pintTabIndex + 1

								.Visible = True
								If intLast = 1 Then
									.SetBounds(pintXPos, pintLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - .Height) / 2, .Width, .Height)
								Else
									' Lists are placed at the top of their row rather than
									' centred.
									.SetBounds(pintXPos, pintLine * HTML_LINE_HIGHT, .Width, .Height)
								End If

								objLVItem = pfrmFormWin.TagList.Items.Add(.Name)
								pfrmFormWin.marrControls(objLVItem.Index) = listHTML(intObjCount)
								objLVItem.SubItems.Add(CStr(TAGTYPE_LIST)) 'タグタイプ
								objLVItem.SubItems.Add(GetTagElement(pstrTemp, "name=")) 'タグでの名前

								' This provisional height of 22 pixels per visible row is replaced
								' after the options are read.
								.Height = intLast * HTML_LINE_HIGHT

								If InStr(1, LCase(pstrTemp), "disabled", CompareMethod.Text) = 0 Then
									.Enabled = True
								Else
									.Enabled = False
								End If
								' pstrSpace receives the select content. Each pass of the loop
								' below cuts off one <option chunk, ending where the next tag
								' begins.
								intLast = InStr(1, LCase(pstrSource), "</select>", CompareMethod.Text)
								pstrSpace = Mid(pstrSource, 1, intLast + Len("</select>"))
								pstrSource = Mid(pstrSource, intLast + Len("</select>"))
								pstrNOptString = ""
								intOptStringLen = 0

								Do

									intLast = InStr(1, LCase(pstrSpace), "<option", CompareMethod.Text)
									If intLast = 0 Then
										Exit Do
									Else
										pstrSpace = Mid(pstrSpace, intLast)
									End If
									intLast = InStr(2, pstrSpace, "<", CompareMethod.Text)
									pstrOptBuf = Mid(pstrSpace, 1, intLast - 1)
									pstrSpace = Mid(pstrSpace, intLast)

									pstrtran = GetTagElement(pstrOptBuf, "value=")
									pstrOptValue = pstrtran

									' Option values are joined with Chr(1) separators, and the
									' leading separator is dropped after the loop. Values a, b, c
									' therefore end up in sub-item 3 as a, Chr(1), b, Chr(1), c.
									pstrNOptString = pstrNOptString & Chr(1) & pstrtran

									' A label attribute wins. Otherwise the text after the
									' option's > is the displayed item.
									pstrtran = GetTagElement(pstrOptBuf, "label=")
									If pstrtran = "" Then
										intLast = InStr(1, pstrOptBuf, ">", CompareMethod.Text)
										pstrtran = Mid(pstrOptBuf, intLast + 1)
									End If

									.Items.Add(CheckHTMLTag(pstrtran))

									pfrmFormWin.DLabel.Text = pstrtran
									' The widest item text, plus 55 pixels, decides the box width.
									If intOptStringLen < pfrmFormWin.DLabel.Width Then
										intOptStringLen = pfrmFormWin.DLabel.Width
									End If

									pstrSaveValue = ""

									If Not (objLVItem.SubItems(2).Text = "") Then
										pstrSaveValue = GetFormValue(pstrBaseURL, objLVItem.SubItems(2).Text)
									Else
										'変更なし
									End If

									' A saved value selects the matching option, ignoring case,
									' and a later match overrides an earlier one. Without a saved
									' value, the word selected in the chunk does.
									If pstrSaveValue <> "" Then
										If LCase(pstrOptValue) = LCase(pstrSaveValue) Then
											.SelectedIndex = .Items.Count - 1
										End If
									Else
										If InStr(1, LCase(pstrOptBuf), "selected", CompareMethod.Text) <> 0 Then
											.SelectedIndex = .Items.Count - 1
										End If
									End If
									pstrOptValue = ""
								Loop

								If Mid(pstrNOptString, 1, 1) = Chr(1) Then
									pstrNOptString = Mid(pstrNOptString, 2)
								End If

								objLVItem.SubItems.Add(pstrNOptString)

								.Width = intOptStringLen + 55
								' With nothing selected, the first item is selected.
								If .SelectedIndex = -1 Then
									.SelectedIndex = 0
								End If

								pintXPos = .Left + .Width + 1
								If pintXPos > pintWidth1 Then
									pintWidth1 = pintXPos
								End If

								pfrmFormWin.DLabel.Text = "あ"
								' The final height is the size times the height of one full-width
								' character in DLabel.
								.Height = CInt(Val(GetTagElement(pstrTemp, "size="))) * pfrmFormWin.DLabel.Height

								' If nothing tall shares this row, the rows below are reserved
								' through intToLine. Otherwise the current row itself moves below
								' the list.
								If pintLine = intToLine Then
									intToLine = CInt(Int(.Height / HTML_LINE_HIGHT) + pintLine + 1)
								Else
									pintLine = CInt(Int(.Height / HTML_LINE_HIGHT) + pintLine + 1)
								End If
							End With
							pintLine = pintLine + intLast
						Else

							If comboHTML Is Nothing Then
								intObjCount = 0
							Else
								intObjCount = comboHTML.Length
							End If
							ReDim Preserve comboHTML(intObjCount)
							comboHTML(intObjCount) = New System.Windows.Forms.ComboBox
							pfrmFormWin.HTMLPanel.Controls.Add(comboHTML(intObjCount))

							With comboHTML(intObjCount)
								.Name = TAGNAME_HTMLCombo & intObjCount
								AddHandler comboHTML(intObjCount).GotFocus, AddressOf pfrmFormWin.HTMLCombo_GotFocus
								.TabIndex = pintTabIndex
								pintTabIndex = pintTabIndex + 1

								.Visible = True
								.SetBounds(pintXPos, pintLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - .Height) / 2, .Width, .Height)

								' Combo rows append the array index in parentheses to the name,
								' for example HTMLCombo0(0).
								objLVItem = pfrmFormWin.TagList.Items.Add(.Name & "(" & intObjCount & ")")
								pfrmFormWin.marrControls(objLVItem.Index) = comboHTML(intObjCount)
								objLVItem.SubItems.Add(CStr(TAGTYPE_COMBO)) 'タグタイプ
								objLVItem.SubItems.Add(GetTagElement(pstrTemp, "name=")) 'タグでの名前

								If InStr(1, LCase(pstrTemp), "disabled", CompareMethod.Text) = 0 Then
									.Enabled = True
								Else
									.Enabled = False
								End If
								intLast = InStr(1, LCase(pstrSource), "</select>", CompareMethod.Text)
								pstrSpace = Mid(pstrSource, 1, intLast + Len("</select>"))
								pstrSource = Mid(pstrSource, intLast + Len("</select>"))
								pstrNOptString = ""
								intOptStringLen = 0

								Do
									intLast = InStr(1, LCase(pstrSpace), "<option", CompareMethod.Text)
									If intLast = 0 Then
										Exit Do
									Else
										pstrSpace = Mid(pstrSpace, intLast)
									End If
									intLast = InStr(2, pstrSpace, "<", CompareMethod.Text)
									pstrOptBuf = Mid(pstrSpace, 1, intLast - 1)
									pstrSpace = Mid(pstrSpace, intLast)

									pstrtran = GetTagElement(pstrOptBuf, "value=")
									pstrOptValue = pstrtran

									pstrNOptString = pstrNOptString & Chr(1) & pstrtran

									pstrtran = GetTagElement(pstrOptBuf, "label=")

									If pstrtran = "" Then
										intLast = InStr(1, pstrOptBuf, ">", CompareMethod.Text)
										pstrtran = Mid(pstrOptBuf, intLast + 1)
									End If

									.Items.Add(CheckHTMLTag(pstrtran))

									pfrmFormWin.DLabel.Text = pstrtran
									If intOptStringLen < pfrmFormWin.DLabel.Width Then
										intOptStringLen = pfrmFormWin.DLabel.Width
									End If

									pstrSaveValue = ""

									If Not (objLVItem.SubItems(2).Text = "") Then
										pstrSaveValue = GetFormValue(pstrBaseURL, objLVItem.SubItems(2).Text)
									End If

									If pstrSaveValue <> "" Then
										If LCase(pstrOptValue) = LCase(pstrSaveValue) Then
											.SelectedIndex = .Items.Count - 1
										End If
									Else
										If InStr(1, LCase(pstrOptBuf), "selected", CompareMethod.Text) <> 0 Then
											.SelectedIndex = .Items.Count - 1
										End If
									End If
									pstrOptValue = ""
								Loop

								If Mid(pstrNOptString, 1, 1) = Chr(1) Then
									pstrNOptString = Mid(pstrNOptString, 2)
								End If

								objLVItem.SubItems.Add(pstrNOptString)
								.Width = intOptStringLen + 55 'パネルの幅
								If .SelectedIndex = -1 Then
									.SelectedIndex = 0
								End If

								pintXPos = .Left + .Width + 1
								If pintXPos > pintWidth1 Then
									pintWidth1 = pintXPos
								End If

							End With
						End If

					' A <button> uses its inner text, up to </button> and entity-decoded, as the
					' caption in preference to value. A type other than submit, reset or button
					' creates nothing, so the inner text is later laid out as plain text.
					Case LCase(Mid(pstrTemp, 1, 7)) = "<button"
						IsOption = False

						sType = GetTagElement(pstrTemp, "type=")
						Select Case LCase(sType)
							Case "submit"
								If cmdHTML Is Nothing Then
									intObjCount = 0
								Else
									intObjCount = cmdHTML.Length
								End If
								ReDim Preserve cmdHTML(intObjCount)
								cmdHTML(intObjCount) = New System.Windows.Forms.Button ' load new control
								pfrmFormWin.HTMLPanel.Controls.Add(cmdHTML(intObjCount))

								With cmdHTML(intObjCount)
									.Name = TAGNAME_HTMLBUTTON & intObjCount
									AddHandler cmdHTML(intObjCount).Click, AddressOf pfrmFormWin.HTMLButton_Click
									AddHandler cmdHTML(intObjCount).GotFocus, AddressOf pfrmFormWin.HTMLButton_GotFocus
									.TabIndex = pintTabIndex
									pintTabIndex = pintTabIndex + 1

									.Visible = True
									.BackColor = System.Drawing.SystemColors.Control
									.ForeColor = System.Drawing.SystemColors.ControlText
									.SetBounds(pintXPos, pintLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - .Height) / 2, .Width, .Height)

									objLVItem = pfrmFormWin.TagList.Items.Add(.Name)
									pfrmFormWin.marrControls(objLVItem.Index) = cmdHTML(intObjCount)
									objLVItem.SubItems.Add(CStr(TAGTYPE_SUBMIT)) 'タグタイプ
									objLVItem.SubItems.Add(GetTagElement(pstrTemp, "name=")) 'タグでの名前
									objLVItem.SubItems.Add(GetTagElement(pstrTemp, "value=")) 'タグでの値
									.Text = GetTagElement(pstrTemp, "value=")
									intLast = InStr(1, LCase(pstrSource), "</button>", CompareMethod.Text)
									pstrtran = Mid(pstrSource, 1, intLast - 1)
									pstrSource = Mid(pstrSource, intLast + Len("</button>"))
									If Not pstrtran = "" Then
										.Text = CheckHTMLTag(pstrtran)
									End If

									If .Text = "" Then
										.Text = "送信"
									End If
									pfrmFormWin.DLabel.Text = .Text
									.Width = pfrmFormWin.DLabel.Width + 13
									If InStr(1, LCase(pstrTemp), "disabled", CompareMethod.Text) = 0 Then
										.Enabled = True
									Else
										.Enabled = False
									End If

									pintXPos = .Left + .Width + 6
									If pintXPos > pintWidth1 Then
										pintWidth1 = pintXPos
									End If
								End With
							Case "reset"
								If cmdHTML Is Nothing Then
									intObjCount = 0
								Else
									intObjCount = cmdHTML.Length
								End If
								ReDim Preserve cmdHTML(intObjCount)
								cmdHTML(intObjCount) = New System.Windows.Forms.Button ' load new control
								pfrmFormWin.HTMLPanel.Controls.Add(cmdHTML(intObjCount))

								With cmdHTML(intObjCount)
									.Name = TAGNAME_HTMLBUTTON & intObjCount
									AddHandler cmdHTML(intObjCount).Click, AddressOf pfrmFormWin.HTMLButton_Click
									AddHandler cmdHTML(intObjCount).GotFocus, AddressOf pfrmFormWin.HTMLButton_GotFocus
									.Visible = True
									.BackColor = System.Drawing.SystemColors.Control
									.ForeColor = System.Drawing.SystemColors.ControlText
									.SetBounds(pintXPos, pintLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - .Height) / 2, .Width, .Height)

									objLVItem = pfrmFormWin.TagList.Items.Add(.Name)
									pfrmFormWin.marrControls(objLVItem.Index) = cmdHTML(intObjCount)
									objLVItem.SubItems.Add(CStr(TAGTYPE_RESET)) 'タグタイプ
									objLVItem.SubItems.Add(GetTagElement(pstrTemp, "name=")) 'タグでの名前
									objLVItem.SubItems.Add(GetTagElement(pstrTemp, "value=")) 'タグでの値
									.Text = GetTagElement(pstrTemp, "value=")
									intLast = InStr(1, LCase(pstrSource), "</button>", CompareMethod.Text)
									pstrtran = Mid(pstrSource, 1, intLast - 1)
									pstrSource = Mid(pstrSource, intLast + Len("</button>"))

									If Not pstrtran = "" Then
										.Text = CheckHTMLTag(pstrtran)
									End If

									If .Text = "" Then
										.Text = "リセット"
									End If
									pfrmFormWin.DLabel.Text = .Text
									.Width = pfrmFormWin.DLabel.Width + 13
									If InStr(1, LCase(pstrTemp), "disabled", CompareMethod.Text) = 0 Then
										.Enabled = True
									Else
										.Enabled = False
									End If
									pintXPos = .Left + .Width + 6
									If pintXPos > pintWidth1 Then
										pintWidth1 = pintXPos
									End If

								End With

							Case "button"

								If cmdHTML Is Nothing Then
									intObjCount = 0
								Else
									intObjCount = cmdHTML.Length
								End If
								ReDim Preserve cmdHTML(intObjCount)
								cmdHTML(intObjCount) = New System.Windows.Forms.Button ' load new control
								pfrmFormWin.HTMLPanel.Controls.Add(cmdHTML(intObjCount))

								With cmdHTML(intObjCount)
									.Name = TAGNAME_HTMLBUTTON & intObjCount
									AddHandler cmdHTML(intObjCount).Click, AddressOf pfrmFormWin.HTMLButton_Click
									AddHandler cmdHTML(intObjCount).GotFocus, AddressOf pfrmFormWin.HTMLButton_GotFocus
									.Visible = True
									.BackColor = System.Drawing.SystemColors.Control
									.ForeColor = System.Drawing.SystemColors.ControlText
									.SetBounds(pintXPos, pintLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - .Height) / 2, .Width, .Height)

									objLVItem = pfrmFormWin.TagList.Items.Add(.Name)
									pfrmFormWin.marrControls(objLVItem.Index) = cmdHTML(intObjCount)
									objLVItem.SubItems.Add(CStr(TAGTYPE_BUTTON)) 'タグタイプ
									objLVItem.SubItems.Add(GetTagElement(pstrTemp, "name=")) 'タグでの名前
									objLVItem.SubItems.Add(GetTagElement(pstrTemp, "value=")) 'タグでの値
									.Text = GetTagElement(pstrTemp, "value=")
									intLast = InStr(1, LCase(pstrSource), "</button>", CompareMethod.Text)
									pstrtran = Mid(pstrSource, 1, intLast - 1)
									pstrSource = Mid(pstrSource, intLast + Len("</button>"))

									If Not pstrtran = "" Then
										.Text = CheckHTMLTag(pstrtran)
									End If

									If .Text = "" Then
										.Text = "ボタン"
									End If
									pfrmFormWin.DLabel.Text = .Text
									.Width = pfrmFormWin.DLabel.Width + 13
									If InStr(1, LCase(pstrTemp), "disabled", CompareMethod.Text) = 0 Then
										.Enabled = True
									Else
										.Enabled = False
									End If
									pintXPos = .Left + .Width + 6
									If pintXPos > pintWidth1 Then
										pintWidth1 = pintXPos
									End If
								End With
						End Select
				End Select
			Else
				'上記以外は文字のはずなので、その上に表示する
				If objOpt Is Nothing = False Then
					' Plain text while a radio panel exists. This finds the newest control in the
					' panel and the newest radio. The text joins the panel only when name=
					' followed by the group name, with or without quotes, still appears later in
					' the source, the same test SeaTag makes.
					ctlLastCon = Nothing
					For intIndex = pfrmFormWin.TagList.Items.Count - 1 To 0 Step -1
						If (pfrmFormWin.marrControls(intIndex) Is Nothing = False) Then
							If pfrmFormWin.marrControls(intIndex).Parent Is objOpt Then
								If ctlLastCon Is Nothing Then
									ctlLastCon = pfrmFormWin.marrControls(intIndex)
								End If
								If TypeOf pfrmFormWin.marrControls(intIndex) Is System.Windows.Forms.RadioButton Then
									objLVItem = pfrmFormWin.TagList.Items.Item(intIndex)
									Exit For
								End If
							End If
						End If
					Next
					IsToHR = False
					If InStr(1, LCase(pstrSource), "name=" & objLVItem.SubItems(2).Text) <> 0 Then
						IsToHR = True
					Else
						If InStr(1, LCase(pstrSource), "name=""" & objLVItem.SubItems(2).Text & """") <> 0 Then
							IsToHR = True
						End If
					End If
				End If

				If IsToHR Then
					If lblHTML Is Nothing Then
						intObjCount = 0
					Else
						intObjCount = lblHTML.Length
					End If
					ReDim Preserve lblHTML(intObjCount)
					lblHTML(intObjCount) = New System.Windows.Forms.Label ' load new control
					pfrmFormWin.HTMLPanel.Controls.Add(lblHTML(intObjCount))

					With lblHTML(intObjCount)
						.Name = TAGNAME_HTMLLABEL & intObjCount
						AddHandler lblHTML(intObjCount).Click, AddressOf pfrmFormWin.HTMLLabel_Click
						.TabIndex = pintTabIndex
						pintTabIndex = pintTabIndex + 1
						.Parent = objOpt
						.Visible = True
						.Parent = objOpt
						.AutoSize = True

						''リストビューにタグの情報を登録する
						'タグ名
						objLVItem = pfrmFormWin.TagList.Items.Add(.Name)
						pfrmFormWin.marrControls(objLVItem.Index) = lblHTML(intObjCount)
						' Plain text rows use the base type 100 with empty name and value.
						objLVItem.SubItems.Add(CStr(TAGTYPE)) 'タグタイプ
						objLVItem.SubItems.Add("") 'タグでの名前
						objLVItem.SubItems.Add("") 'タグでの値

						' The text run ends at the next <, or takes the rest of the source.
						intLast = InStr(1, LCase(pstrSource), "<", CompareMethod.Text)
						If intLast = 0 Then
							pstrtran = pstrSource
							pstrSource = ""
						Else
							pstrtran = Mid(pstrSource, 1, intLast - 1)
							pstrSource = Mid(pstrSource, intLast)
						End If

						'中のデータを確認
						pstrtran = CheckHTMLTag(pstrtran)
						' CutSpace removes every ASCII space, including those produced from
						' &nbsp;, so a b shows as ab. Full-width spaces stay.
						pstrtran = CutSpace(pstrtran)
						.Text = pstrtran

						' Placement inside the group follows the link case: next to ctlLastCon
						' when IsOption is set and it fits, otherwise on the next panel row.
						If IsOption Then
							If ctlLastCon.Left + ctlLastCon.Width + .Width > pfrmFormWin.mrectHM.Width Then
								'改行
								.SetBounds(0, ctlLastCon.Top + HTML_LINE_HIGHT, .Width, .Height)
							Else
								'同じ行
								.SetBounds(ctlLastCon.Left + ctlLastCon.Width + 1, ctlLastCon.Top, .Width, .Height)
							End If
						Else
							.SetBounds(0, ctlLastCon.Top + HTML_LINE_HIGHT, .Width, .Height)
						End If

						objOpt = .Parent
						If objOpt.Width < .Left + .Width Then
							objOpt.Width = .Left + .Width
						End If
						If objOpt.Height < .Top + .Height Then
							objOpt.Height = .Top + .Height
						End If
					End With
				Else
					If lblHTML Is Nothing Then
						intObjCount = 0
					Else
						intObjCount = lblHTML.Length
					End If
					ReDim Preserve lblHTML(intObjCount)
					lblHTML(intObjCount) = New System.Windows.Forms.Label ' load new control
					pfrmFormWin.HTMLPanel.Controls.Add(lblHTML(intObjCount))

					With lblHTML(intObjCount)
						.Name = TAGNAME_HTMLLABEL & intObjCount
						AddHandler lblHTML(intObjCount).Click, AddressOf pfrmFormWin.HTMLLabel_Click
						.TabIndex = pintTabIndex
						pintTabIndex = pintTabIndex + 1
						.Visible = True
						.AutoSize = True
						.SetBounds(pintXPos, pintLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - .Height) / 2, .Width, .Height)

						''リストビューにタグの情報を登録する
						'タグ名
						objLVItem = pfrmFormWin.TagList.Items.Add(.Name)
						pfrmFormWin.marrControls(objLVItem.Index) = lblHTML(intObjCount)
						objLVItem.SubItems.Add(CStr(TAGTYPE)) 'タグタイプ
						objLVItem.SubItems.Add("") 'タグでの名前
						objLVItem.SubItems.Add("") 'タグでの値

						intLast = InStr(1, LCase(pstrSource), "<", CompareMethod.Text)
						If intLast = 0 Then
							pstrtran = pstrSource
							pstrSource = ""
						Else
							pstrtran = Mid(pstrSource, 1, intLast - 1)
							pstrSource = Mid(pstrSource, intLast)
						End If

						'中のデータを確認
						pstrtran = CheckHTMLTag(pstrtran)
						pstrtran = CutSpace(pstrtran)
						.Text = pstrtran

						pfrmFormWin.DLabel.Text = pstrtran
						' The wrapping here matches the link case above. Text wraps beside tall
						' controls, is cut when the reserved rows run out, and the rest continues
						' in a new label from x 0.
						If pintXPos + pfrmFormWin.DLabel.Width > pfrmFormWin.mrectHM.Width - 55 Then
							If pintXPos <> 0 Then
								intLast = 1
								pstrSpace = ""

								For intIndex = 1 To Len(pstrtran)

									pfrmFormWin.DLabel.Text = Mid(pstrtran, 1, intIndex)

									If pintXPos + pfrmFormWin.DLabel.Width > pfrmFormWin.mrectHM.Width - 55 Then
										If intLast = intToLine - pintLine Then
											'現在の位置でオーバー。
											pstrSpace = pstrSpace & Mid(pstrtran, 1, intIndex - 1)
											pstrtran = Mid(pstrtran, intIndex)
											Exit For
										Else

											If intToLine = pintLine Then
												pstrSpace = pstrSpace & Mid(pstrtran, 1, intIndex - 1)
												pstrtran = Mid(pstrtran, intIndex)
												Exit For
											End If
											pstrSpace = String.Concat(pstrSpace, Mid(pstrtran, 1, intIndex - 1), vbCrLf)
											pstrtran = Mid(pstrtran, intIndex)
											intIndex = 0
											intLast = intLast + 1
										End If
									End If
								Next

								If pstrtran <> "" Then

									.Text = pstrSpace
									pintXPos = 0
									If pintLine = intToLine Then
										pintLine = pintLine + 1
										intToLine = pintLine
									Else
										pintLine = intToLine
									End If

									' load new control
									If lblHTML Is Nothing Then
										intObjCount = 0
									Else
										intObjCount = lblHTML.Length
									End If
									ReDim Preserve lblHTML(intObjCount)
									lblHTML(intObjCount) = New System.Windows.Forms.Label
									pfrmFormWin.HTMLPanel.Controls.Add(lblHTML(intObjCount))

									lblHTML(intObjCount).Name = TAGNAME_HTMLLABEL & intObjCount
									AddHandler lblHTML(intObjCount).Click, AddressOf pfrmFormWin.HTMLLabel_Click
									lblHTML(intObjCount).TabIndex = pintTabIndex
									pintTabIndex = pintTabIndex + 1
									lblHTML(intObjCount).Visible = True
									' .Width and .Height still refer to the With target, which is
									' the first label, so the new label starts with that label's
									' size.
									lblHTML(intObjCount).SetBounds(pintXPos, pintLine * HTML_LINE_HIGHT + (HTML_LINE_HIGHT - lblHTML(intObjCount).Height) / 2, .Width, .Height)

									objLVItem = pfrmFormWin.TagList.Items.Add(lblHTML(intObjCount).Name)
									pfrmFormWin.marrControls(objLVItem.Index) = lblHTML(intObjCount)
									objLVItem.SubItems.Add(CStr(TAGTYPE))
									objLVItem.SubItems.Add("")
									objLVItem.SubItems.Add("")

									intLast = 1
									pstrSpace = ""
									For intIndex = 1 To Len(pstrtran)

										pfrmFormWin.DLabel.Text = Mid(pstrtran, 1, intIndex)
										If pintXPos + pfrmFormWin.DLabel.Width > pfrmFormWin.mrectHM.Width - 55 Then
											pstrSpace = String.Concat(pstrSpace, Mid(pstrtran, 1, intIndex - 1), vbCrLf)
											pstrtran = Mid(pstrtran, intIndex)
											intIndex = 0
											intLast = intLast + 1
										End If
									Next
									If pstrtran <> "" Then
										pstrSpace = pstrSpace & pstrtran
									End If

									lblHTML(intObjCount).Text = pstrSpace
									If InStr(1, pstrSpace, vbCrLf, CompareMethod.Binary) <> 0 Then
										lblHTML(intObjCount).Width = pfrmFormWin.mrectHM.Width - 55
										pintLine = CInt(Int(lblHTML(intObjCount).Height / HTML_LINE_HIGHT) + pintLine + 1)

										intToLine = pintLine
									End If

									pintXPos = lblHTML(intObjCount).Left + lblHTML(intObjCount).Width + 1
									If pintXPos > pintWidth1 Then
										pintWidth1 = pintXPos
									End If
								Else
									pstrSpace = pstrSpace & pstrtran
									.Text = pstrSpace
									.Width = pfrmFormWin.mrectHM.Width - 55

									pintLine = CInt(Int(.Height / HTML_LINE_HIGHT) + pintLine + 1)

									pintXPos = .Left + .Width + 1
									If pintXPos > pintWidth1 Then
										pintWidth1 = pintXPos
									End If
								End If
							Else
								intLast = 1
								pstrSpace = ""
								For intIndex = 1 To Len(pstrtran)

									pfrmFormWin.DLabel.Text = Mid(pstrtran, 1, intIndex)
									If pintXPos + pfrmFormWin.DLabel.Width > pfrmFormWin.mrectHM.Width - 55 Then
										pstrSpace = String.Concat(pstrSpace, Mid(pstrtran, 1, intIndex - 1), vbCrLf)
										pstrtran = Mid(pstrtran, intIndex)
										intIndex = 0
										intLast = intLast + 1
									End If
								Next
								pstrSpace = pstrSpace & pstrtran
								.Text = pstrSpace
								.Width = pfrmFormWin.mrectHM.Width - 55

								pintLine = CInt(Int(.Height / HTML_LINE_HIGHT) + pintLine + 1)

								intToLine = pintLine

								If intLast > 1 Then
									pintXPos = 0
								Else
									pintXPos = .Left + .Width + 1
								End If
								If pintXPos > pintWidth1 Then
									pintWidth1 = pintXPos
								End If
							End If
						Else
							' Only text from pre content can hold CRLF at this point, since
							' CutCrlf removes other breaks. In that case the row advances below
							' the label and the next item starts at x 0.
							.Text = pstrtran
							If InStr(1, pstrtran, vbCrLf, CompareMethod.Binary) = 0 Then
								pintXPos = .Left + .Width + 1
								If pintXPos > pintWidth1 Then
									pintWidth1 = pintXPos
								End If
							Else
								pintXPos = .Left + .Width + 1
								pintLine = CInt(Int(.Height / HTML_LINE_HIGHT) + pintLine + 1)
								intToLine = pintLine
								If pintXPos > pintWidth1 Then
									pintWidth1 = pintXPos
								End If
								pintXPos = 0
							End If
						End If
					End With
				End If
			End If

		Loop While pstrSource <> ""
		'パラメータの修正
		IsNewOpt = False
		IsDefaultbtn = False
		IsCancelSet = False
		pintOp = -1
		pfrmFormWin.AcceptButton = Nothing
		pfrmFormWin.mctlFirstControl = Nothing

		' Errors are ignored for the rest of the method.
		On Error Resume Next
		' The final height covers any reserved rows plus two spare rows.
		If pintLine <> intToLine Then
			pintLine = intToLine
		End If
		pintLine = pintLine + 2 '余白
		' This pass walks the rows in document order. The first row of any input kind (textareas
		' included) is stored as mctlFirstControl. The first submit or image button becomes
		' AcceptButton, with its row in mintDBIndex, and the first reset becomes CancelButton. The
		' loop stops once all three are found.
		For intIndex = 0 To pfrmFormWin.TagList.Items.Count - 1
			Select Case CShort(pfrmFormWin.TagList.Items.Item(intIndex).SubItems(1).Text)
				Case TAGTYPE_TEXT, TAGTYPE_RADIO, TAGTYPE_CHECK, TAGTYPE_LIST, TAGTYPE_COMBO
					If Not IsNewOpt Then
						pfrmFormWin.mctlFirstControl = pfrmFormWin.marrControls(intIndex)
						IsNewOpt = True
					End If
				Case TAGTYPE_SUBMIT, TAGTYPE_IMAGEBUTTON
					If Not IsNewOpt Then
						pfrmFormWin.mctlFirstControl = pfrmFormWin.marrControls(intIndex)
						IsNewOpt = True
					End If
					If Not IsDefaultbtn Then
						pfrmFormWin.AcceptButton = pfrmFormWin.marrControls(intIndex)
						pfrmFormWin.mintDBIndex = intIndex
						IsDefaultbtn = True
					End If
				Case TAGTYPE_RESET
					If Not IsNewOpt Then
						pfrmFormWin.mctlFirstControl = pfrmFormWin.marrControls(intIndex)
						IsNewOpt = True
					End If
					If Not IsCancelSet Then
						pfrmFormWin.CancelButton = pfrmFormWin.marrControls(intIndex)
						IsCancelSet = True
					End If
				Case TAGTYPE_BUTTON
					If pintOp = -1 Then
						pintOp = intIndex
					End If
					If Not IsNewOpt Then
						pfrmFormWin.mctlFirstControl = pfrmFormWin.marrControls(intIndex)
						IsNewOpt = True
					End If
			End Select
			If IsNewOpt And IsDefaultbtn And IsCancelSet Then
				Exit For
			End If
		Next

		' Without a submit or image button, the first plain button becomes AcceptButton.
		If Not IsDefaultbtn And pintOp <> -1 Then
			pfrmFormWin.AcceptButton = pfrmFormWin.marrControls(pintOp)
		End If
		' Widths derive from the widest row: the HTML panel is that width plus 8, and the page
		' panel is the HTML panel plus 34. The window is at least 300 pixels wide.
		pfrmFormWin.HTMLPanel.Width = pintWidth1 + 8
		pfrmFormWin.PagePanel.Width = pfrmFormWin.HTMLPanel.Width + 34
		If pfrmFormWin.PagePanel.Width + pclsCONTROL.FORMMARGIN_W < 300 Then
			pfrmFormWin.Width = 300
		Else
			pfrmFormWin.Width = pfrmFormWin.PagePanel.Width + pclsCONTROL.FORMMARGIN * 3
		End If

		' PagePanel is then refit to the window's client width minus the margins.
		pfrmFormWin.PagePanel.Width = pfrmFormWin.ClientRectangle.Width - pclsCONTROL.FORMMARGIN_W
		pintOpH = 0
		' The content height is 22 pixels per row, so 30 rows give 660 pixels.
		pfrmFormWin.HTMLPanel.Height = pintLine * HTML_LINE_HIGHT
		' Content taller than mrectHM.Height minus 66 gets a full-height window with a scroll bar
		' counted in rows.
		If pfrmFormWin.HTMLPanel.Height > pfrmFormWin.mrectHM.Height - 66 Then
			pfrmFormWin.Height = pfrmFormWin.mrectHM.Height
			' KeyPanel is centred at the bottom, 8 pixels up. HRLine goes 8 pixels above it, and
			' PagePanel fills the space down to HRLine.
			pfrmFormWin.KeyPanel.SetBounds((pfrmFormWin.Width - pfrmFormWin.KeyPanel.Width) / 2, pfrmFormWin.ClientRectangle.Height - (pfrmFormWin.KeyPanel.Height + 8), pfrmFormWin.KeyPanel.Width, pfrmFormWin.KeyPanel.Height)

			pfrmFormWin.HRLine.SetBounds(8, pfrmFormWin.KeyPanel.Top - (pfrmFormWin.HRLine.Height + 8), pfrmFormWin.Width - HTML_LINE_HIGHT, pfrmFormWin.HRLine.Height)
			pfrmFormWin.PagePanel.Height = pfrmFormWin.HRLine.Top - (pfrmFormWin.PagePanel.Top + 8)

			pfrmFormWin.VScrollBar.Enabled = True
			pfrmFormWin.VScrollBar.Minimum = 0
			' Scroll units are rows, and the largest reachable value is Maximum - LargeChange + 1,
			' which here equals the hidden row count. LargeChange then becomes half the visible
			' rows, and Maximum shifts by the difference so that the reachable value is unchanged.
			' Example with panels of 880 and 440 pixels and LargeChange 5: 20 hidden rows and
			' Maximum 24, then Maximum 29 with LargeChange 10, still reaching 20.
			pfrmFormWin.VScrollBar.Maximum = ((pfrmFormWin.HTMLPanel.Height - pfrmFormWin.PagePanel.Height) / HTML_LINE_HIGHT) + pfrmFormWin.VScrollBar.LargeChange - 1
			pfrmFormWin.VScrollBar.SmallChange = 1
			pintOpH = pfrmFormWin.PagePanel.Height / HTML_LINE_HIGHT / 2
			pfrmFormWin.VScrollBar.Maximum = pfrmFormWin.VScrollBar.Maximum + pintOpH - pfrmFormWin.VScrollBar.LargeChange
			pfrmFormWin.VScrollBar.LargeChange = pintOpH
		Else
			' For short content the page panel is exactly the content height. The window shrinks
			' to fit the key panel, title bar and two borders, and the scroll range allows only 0.
			pfrmFormWin.PagePanel.Height = pfrmFormWin.HTMLPanel.Height

			pfrmFormWin.HRLine.SetBounds(pclsCONTROL.FORMMARGIN, pfrmFormWin.PagePanel.Top + pfrmFormWin.PagePanel.Height + pclsCONTROL.FORMMARGIN_H, pfrmFormWin.ClientRectangle.Width - pclsCONTROL.FORMMARGIN_W, pfrmFormWin.HRLine.Height)
			pfrmFormWin.KeyPanel.SetBounds(pclsCONTROL.FORMMARGIN, pfrmFormWin.HRLine.Top + pfrmFormWin.HRLine.Height + pclsCONTROL.FORMMARGIN_H, pfrmFormWin.PagePanel.Width, pfrmFormWin.KeyPanel.Height)

			pfrmFormWin.Height = pfrmFormWin.KeyPanel.Top + pfrmFormWin.KeyPanel.Height + pclsCONTROL.FORMMARGIN + pclsSYS.GetFormTitleHeight() + pclsSYS.GetFormBorderSize(clsSystem.GFBSM.HEIGHT) * 2

			pfrmFormWin.VScrollBar.Enabled = False
			pfrmFormWin.VScrollBar.Minimum = 0
			pfrmFormWin.VScrollBar.Maximum = 0 + pfrmFormWin.VScrollBar.LargeChange - 1

		End If

		If Not RefreshFlg Then
			' Only the first build positions the window, 33 pixels inside mrectHM's top-left
			' corner.
			pfrmFormWin.SetBounds(pfrmFormWin.mrectHM.Left + 33, pfrmFormWin.mrectHM.Top + 33, pfrmFormWin.Width, pfrmFormWin.Height)
		End If
		' CloseKey becomes the cancel button unless the last reset input was enabled and a reset
		' row has set CancelButton.
		If Not IsCancelbtn Or pfrmFormWin.CancelButton Is Nothing Then
			pfrmFormWin.CancelButton = pfrmFormWin.CloseKey
		End If

		'Send-URLの作成
		pfrmFormWin.mFormValue.Action = CombineUrl(pstrFWBaseURL, pfrmFormWin.mFormValue.Action)

		' With one form, the previous and next keys are hidden and disabled. Otherwise next is
		' centred, previous sits to its left and close to its right, and the key that has nowhere
		' to go is disabled. With three forms, index 0 disables previous and index 2 disables
		' next.
		If pintFWMaxFormCount = 1 Then
			pfrmFormWin.PreKey.Enabled = False
			pfrmFormWin.NextKey.Enabled = False
			pfrmFormWin.PreKey.Visible = False
			pfrmFormWin.NextKey.Visible = False

			pfrmFormWin.KeyPanel.Left = pfrmFormWin.PagePanel.Left
			pfrmFormWin.KeyPanel.Width = pfrmFormWin.PagePanel.Width
			pfrmFormWin.CloseKey.Left = (pfrmFormWin.KeyPanel.Width - pfrmFormWin.CloseKey.Width) / 2
			pfrmFormWin.SaveOpt.Left = (pfrmFormWin.KeyPanel.Width - pfrmFormWin.SaveOpt.Width) / 2
		Else
			pfrmFormWin.PreKey.Visible = True
			pfrmFormWin.NextKey.Visible = True
			pfrmFormWin.KeyPanel.Left = pfrmFormWin.PagePanel.Left
			pfrmFormWin.KeyPanel.Width = pfrmFormWin.PagePanel.Width
			pfrmFormWin.NextKey.Left = (pfrmFormWin.KeyPanel.Width - pfrmFormWin.NextKey.Width) / 2
			pfrmFormWin.PreKey.Left = pfrmFormWin.NextKey.Left - (pclsCONTROL.FORMMARGIN_H + pfrmFormWin.PreKey.Width)
			pfrmFormWin.CloseKey.Left = pfrmFormWin.NextKey.Left + pfrmFormWin.NextKey.Width + pclsCONTROL.FORMMARGIN_H
			pfrmFormWin.SaveOpt.Left = (pfrmFormWin.KeyPanel.Width - pfrmFormWin.SaveOpt.Width) / 2
			If pintFWFormIndex = 0 Then
				'先頭は前が無い
				pfrmFormWin.PreKey.Enabled = False
				pfrmFormWin.NextKey.Enabled = True
			ElseIf pintFWFormIndex = pintFWMaxFormCount - 1 Then
				'最終は次がない
				pfrmFormWin.PreKey.Enabled = True
				pfrmFormWin.NextKey.Enabled = False
			Else
				pfrmFormWin.PreKey.Enabled = True
				pfrmFormWin.NextKey.Enabled = True
			End If
		End If

		pfrmFormWin.Text = stdMyCaption
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
	End Sub

	''' <summary>
	''' Removes every ASCII space; other whitespace is left as it is.
	''' </summary>
	Private Function CutSpace(ByVal BaseString As String) As String
		CutSpace = BaseString.Replace(" ", "")
	End Function

	''' <summary>
	''' Type of the newest TagList item, or 0 when there is none or it has no type subitem.
	''' </summary>
	Private Function GetLastTagType() As Integer
		Dim intCount As Integer = pfrmFormWin.TagList.Items.Count
		If intCount = 0 Then
			Return 0
		End If
		' hr rows are the ones registered without a type sub-item.
		If pfrmFormWin.TagList.Items.Item(intCount - 1).SubItems.Count < 2 Then
			Return 0
		End If
		Return CInt(pfrmFormWin.TagList.Items.Item(intCount - 1).SubItems(1).Text)
	End Function

	''' <summary>
	''' Turns markup into display text in two passes. First each img tag is replaced by its alt
	''' text, or " IMG " when it has none; then every remaining &lt;...&gt; is removed. For example,
	''' Go &lt;b&gt;now&lt;/b&gt; becomes Go now.
	''' </summary>
	Private Function CutHTMLTag(ByVal BaseString As String) As String
		Dim pstrBuf As String
		Dim pstrNewBuf As String
		Dim pstrNextBuf As String
		Dim intReturn As Integer
		Dim intReturn2 As Integer

		pstrBuf = BaseString

		While True
			' The img search ignores case, but the alt lookup reads the original text. The loop
			' repeats until no img tag with a following > remains.
			intReturn = InStr(1, LCase(pstrBuf), "<img ")
			If intReturn = 0 Then
				Exit While
			End If
			intReturn2 = InStr(intReturn + 1, pstrBuf, ">")
			If intReturn2 = 0 Then
				Exit While
			End If
			' An img at the very start is split off together with its >, and one that makes up the
			' whole string is replaced outright.
			If intReturn = 1 Then
				If intReturn2 = Len(pstrBuf) Then
					pstrBuf = GetTagElement(pstrBuf, "alt=")
					If pstrBuf = "" Then
						pstrBuf = " IMG "
					End If
				Else
					Dim IMGTag As String = Mid(pstrBuf, 1, intReturn2)
					pstrNextBuf = Mid(pstrBuf, intReturn2 + 1)
					pstrBuf = GetTagElement(IMGTag, "alt=")
					If pstrBuf = "" Then
						pstrBuf = " IMG "
					End If

					pstrBuf = pstrBuf & pstrNextBuf
				End If
			Else
				' An img in the middle keeps the text before and after it. The slice passed to
				' GetTagElement leaves out the closing >.
				Dim IMGTag As String = Mid(pstrBuf, intReturn, intReturn2 - intReturn)
				pstrNewBuf = Mid(pstrBuf, 1, intReturn - 1)
				pstrNextBuf = Mid(pstrBuf, intReturn2 + 1)

				pstrBuf = GetTagElement(IMGTag, "alt=")
				If pstrBuf = "" Then
					pstrBuf = " IMG "
				End If
				pstrBuf = pstrNewBuf & pstrBuf & pstrNextBuf
			End If
		End While

		While True
			intReturn = InStr(1, pstrBuf, "<", CompareMethod.Binary)
			If intReturn = 0 Then
				Exit While
			End If
			' Both searches start at the beginning. A > before the first < drops everything up to
			' it, text included: ab>cd<b>e becomes cd<b>e and then cde. The loop stops when either
			' character is missing, so an unclosed < is kept.
			intReturn2 = InStr(1, pstrBuf, ">", CompareMethod.Binary)
			If intReturn2 = 0 Then
				Exit While
			End If
			If intReturn2 < intReturn Then
				pstrBuf = Mid(pstrBuf, intReturn2 + 1)
			ElseIf intReturn <> 1 Then
				pstrBuf = Mid(pstrBuf, 1, intReturn - 1) & Mid(pstrBuf, intReturn2 + 1)
			Else
				pstrBuf = Mid(pstrBuf, intReturn2 + 1)
			End If
		End While
		CutHTMLTag = pstrBuf
	End Function

	''' <summary>
	''' action defaults to the given base URL and method to GET. The name may stay empty.
	''' </summary>
	Private Sub GetFormParam(ByVal TagString As String, ByVal BaseURL As String)
		pfrmFormWin.mFormValue.Action = GetTagElement(TagString, "action=")
		If pfrmFormWin.mFormValue.Action = "" Then
			'URLがないときは、ベースをセットする
			pfrmFormWin.mFormValue.Action = BaseURL
		End If

		pfrmFormWin.mFormValue.Method = GetTagElement(TagString, "method=")
		If pfrmFormWin.mFormValue.Method = "" Then pfrmFormWin.mFormValue.Method = "GET"

		pfrmFormWin.mFormValue.FormName = GetTagElement(TagString, "name=")

	End Sub

	''' <summary>
	''' Replaces a fixed set of named entities in the order shown. &amp;amp; becomes &amp;&amp;
	''' because WinForms labels and buttons treat a single &amp; as a mnemonic marker. Since
	''' &amp;lt; is handled before &amp;amp;, &amp;amp;lt; comes out as &amp;&amp;lt; rather than
	''' &lt;, and numeric entities are left unchanged.
	''' </summary>
	Private Function CheckHTMLTag(ByVal BaseString As String) As String
		'特殊タグのチェック
		CheckHTMLTag = BaseString.Replace("&nbsp;", " ") _
		  .Replace("&raquo;", ">>") _
		  .Replace("&quot;", """") _
		  .Replace("&lt;", "<") _
		  .Replace("&gt;", ">") _
		  .Replace("&amp;", "&&") _
		  .Replace("&copy;", "(C)") _
		  .Replace("&reg;", "(R)") _
		  .Replace("&trade;", "TM")
	End Function

	''' <summary>
	''' Returns the 1-based position of the &gt; that closes the tag at the start of the string. A
	''' comment ends at its --&gt;, and other tags end at the first &gt; outside double quotes. With
	''' no closing &gt; it returns one past the end, so the caller consumes the rest of the source.
	''' </summary>
	Private Function GetHTMLTagEnd(ByVal BaseString As String) As Integer
		Dim pintPosition As Integer
		Dim pintPosition2 As Integer
		Dim IsOpen As Boolean
		Dim pintStart As Integer

		If Mid(BaseString, 1, 4) = "<!--" Then
			pintPosition = InStr(1, BaseString, "-->")
			If pintPosition <> 0 Then
				GetHTMLTagEnd = pintPosition + 2
				Exit Function
			End If
		End If

		pintPosition2 = Len(BaseString)
		For pintPosition = 1 To pintPosition2
			Select Case Mid(BaseString, pintPosition, 1)
				Case ">"
					If IsOpen = False Then
						GetHTMLTagEnd = pintPosition
						Exit Function
					End If

				Case """"
					If IsOpen Then
						IsOpen = False
						pintStart = pintPosition
					Else
						' A quote opens a quoted run only when it comes more than two characters
						' after the last closing quote (pintStart, 0 at first). So in <a x="1"">
						' the stray third quote does not hide the final >.
						If pintStart + 2 < pintPosition Then
							IsOpen = True
						End If
					End If
			End Select
		Next
		' After a complete loop, the For variable holds Len + 1.
		GetHTMLTagEnd = pintPosition
	End Function

	Private Function CutCrlf(ByVal BaseString As String, ByVal Charset As Integer) As String
		Dim pbytSource() As Byte
		Dim pbytDest() As Byte
		Dim IsTextArea As Boolean
		Dim pstrTemp As String
		Dim pintLoopIndex As Integer
		Dim pintRet As Integer

		Dim datacode As System.Text.Encoding

		' The charset code selects a well-known Windows code page: 1 is Shift_JIS (932), 2 EUC-JP
		' (51932), 3 UTF-8 (65001) and 4 ISO-2022-JP (50220). Any other code falls back to 932,
		' and the same encoding decodes the result.
		Select Case Charset
			Case 1
				datacode = System.Text.Encoding.GetEncoding(932)
			Case 2
				datacode = System.Text.Encoding.GetEncoding(51932)
			Case 3
				datacode = System.Text.Encoding.GetEncoding(65001)
			Case 4
				datacode = System.Text.Encoding.GetEncoding(50220)
			Case Else
				datacode = System.Text.Encoding.GetEncoding(932)
		End Select

		pbytSource = pclsSYS.StringToBytes(BaseString, CType(datacode.CodePage, clsSystem.STRINGENCODETYPE))

		' The buffer has room for twice the input, which is enough even if every byte were a lone
		' CR or LF that gains its partner.
		ReDim pbytDest(pbytSource.Length * 2)

		IsTextArea = False
		pstrTemp = ""
		pintRet = 0
		pintLoopIndex = 0

		For pintLoopIndex = 0 To UBound(pbytSource)
			'改行文字をチェック
			Select Case pbytSource(pintLoopIndex)
				Case System.Windows.Forms.Keys.Tab
					If IsTextArea Then
						pbytDest(pintRet) = pbytSource(pintLoopIndex)
						pintRet += 1
					End If
				' Inside textarea or pre content a CR is kept, and a lone CR gets an LF after it;
				' outside, both are dropped. An LF likewise gets a CR before it unless one
				' precedes it, so CR, LF and CRLF all become CRLF.
				Case 13
					If IsTextArea Then
						pbytDest(pintRet) = 13
						pintRet += 1
						' Is Lf
						If pbytSource(pintLoopIndex + 1) <> 10 Then
							pbytDest(pintRet) = 10
							pintRet += 1
						End If
					End If

				Case 10
					If IsTextArea Then
						' Is Cr
						If pbytSource(pintLoopIndex - 1) <> 13 Then
							pbytDest(pintRet) = 13
							pintRet += 1
						End If
						pbytDest(pintRet) = 10
						pintRet += 1
					End If

				Case Else
					' pstrTemp collects the bytes since the last <, skipping the dropped control
					' bytes. Only its first nine characters matter, for the check below.
					If pbytSource(pintLoopIndex) = Asc("<") Then
						pstrTemp = ""
						pstrTemp = pstrTemp & Chr(pbytSource(pintLoopIndex))
					Else
						pstrTemp = pstrTemp & Chr(pbytSource(pintLoopIndex))
					End If
					pbytDest(pintRet) = pbytSource(pintLoopIndex)
					pintRet += 1
			End Select

			' The flag is recomputed after every byte and applies to the next one. It holds from
			' just after <textarea or <pre is read until the next < byte, which is normally the
			' closing tag.
			If "<textarea" = LCase(Mid(pstrTemp, 1, 9)) Then
				IsTextArea = True
			ElseIf "<pre" = LCase(Mid(pstrTemp, 1, 4)) Then
				IsTextArea = True
			Else
				IsTextArea = False
			End If
		Next

		' The array is trimmed to the bytes written; an empty input yields an empty array.
		ReDim Preserve pbytDest(pintRet - 1)

		Return System.Text.Encoding.GetEncoding(datacode.CodePage).GetString(pbytDest)
	End Function

	''' <summary>
	''' Resets the window before a build: caption to pstrReferer, size 300 by 200, scroll range of
	''' only 0, and the error panel hidden. It then stacks the key panel at the bottom and the page
	''' panel above it, with the HTML panel and scroll bar inside. Next is centred, with previous to
	''' its left and close to its right.
	''' </summary>
	Private Sub SetDefSize()
		pfrmFormWin.Text = pstrReferer
		pfrmFormWin.Width = 300
		pfrmFormWin.Height = 200

		pfrmFormWin.VScrollBar.Minimum = 0
		' Setting Maximum to LargeChange - 1 makes the largest reachable value 0.
		pfrmFormWin.VScrollBar.Maximum = 0 + pfrmFormWin.VScrollBar.LargeChange - 1
		pfrmFormWin.VScrollBar.Value = 0
		pfrmFormWin.ErrorPanel.Visible = False
		pfrmFormWin.SaveOpt.Enabled = True
		With pclsCONTROL

			pfrmFormWin.KeyPanel.Height = pfrmFormWin.SaveOpt.Height + .FORMMARGIN_H + .BUTTONHEIGHT
			pfrmFormWin.PreKey.Width = .BUTTONWIDTH
			pfrmFormWin.NextKey.Width = .BUTTONWIDTH
			pfrmFormWin.CloseKey.Width = .BUTTONWIDTH
			pfrmFormWin.PreKey.Height = .BUTTONHEIGHT
			pfrmFormWin.NextKey.Height = .BUTTONHEIGHT
			pfrmFormWin.CloseKey.Height = .BUTTONHEIGHT

			.Move(pfrmFormWin.KeyPanel, .FORMMARGIN, pfrmFormWin.ClientRectangle.Height - (.FORMMARGIN + pfrmFormWin.KeyPanel.Height), pfrmFormWin.ClientRectangle.Width - .FORMMARGIN_W, -1)
			.Move(pfrmFormWin.HRLine, .FORMMARGIN, pfrmFormWin.KeyPanel.Height - (.FORMMARGIN_H + pfrmFormWin.HRLine.Height), pfrmFormWin.KeyPanel.Width, -1)
			.Move(pfrmFormWin.PagePanel, .FORMMARGIN, .FORMMARGIN, pfrmFormWin.ClientRectangle.Width - .FORMMARGIN_W, pfrmFormWin.ClientRectangle.Height - (pfrmFormWin.HRLine.Top + .FORMMARGIN_H * 3))
			.Move(pfrmFormWin.HTMLPanel, .FORMMARGIN, .FORMMARGIN, pfrmFormWin.PagePanel.ClientRectangle.Width - .FORMMARGIN_W, pfrmFormWin.PagePanel.ClientRectangle.Height - .FORMMARGIN_W)
			.Move(pfrmFormWin.VScrollBar, pfrmFormWin.PagePanel.ClientRectangle.Width - pfrmFormWin.VScrollBar.Width, 0, -1, pfrmFormWin.PagePanel.ClientRectangle.Height)
			.Move(pfrmFormWin.ErrorPanel, pfrmFormWin.PagePanel.Left, pfrmFormWin.PagePanel.Top, pfrmFormWin.PagePanel.Width, pfrmFormWin.PagePanel.Height)

			.Move(pfrmFormWin.NextKey, (pfrmFormWin.KeyPanel.ClientRectangle.Width - pfrmFormWin.NextKey.Width) / 2, pfrmFormWin.KeyPanel.ClientRectangle.Height - pfrmFormWin.NextKey.Height, -1, -1)
			.Move(pfrmFormWin.PreKey, pfrmFormWin.NextKey.Left - (pfrmFormWin.PreKey.Width + .FORMMARGIN_H), pfrmFormWin.NextKey.Top, -1, -1)
			.Move(pfrmFormWin.CloseKey, pfrmFormWin.NextKey.Left + pfrmFormWin.NextKey.Width + .FORMMARGIN_H, pfrmFormWin.NextKey.Top, -1, -1)
			.Move(pfrmFormWin.SaveOpt, (pfrmFormWin.KeyPanel.ClientRectangle.Width - pfrmFormWin.SaveOpt.Width) / 2, 0, -1, -1)

		End With

	End Sub

	''' <summary>
	''' Reads key from Section of the INI file pstrFormFilename, with an empty default. Callers
	''' treat an empty result as no saved value, so a saved empty string falls back to the HTML
	''' default. ConvMacro runs only when the text holds the two characters \n; any other value is
	''' returned unchanged.
	''' </summary>
	Public Function GetFormValue(ByVal Section As String, ByVal key As String) As String
		Dim pstrBuffer As String

		With pclsREG
			pstrBuffer = ""

			'プロセス単位で、同一名ならば、前記が優先される問題
			'なしとする、書き込む時に、前記にも保存する方法を検討する。
			Call .GetINIValue(Section, key, "", pstrBuffer, pstrFormFilename)
			If pstrBuffer = "" Then
				GetFormValue = ""
			Else
				Dim pintReturn As Integer
				pintReturn = InStr(1, pstrBuffer, "\n", CompareMethod.Binary)
				If pintReturn <> 0 Then
					pstrBuffer = ConvMacro(pstrBuffer, "\n", vbCrLf)
				End If
				GetFormValue = pstrBuffer
			End If
		End With

	End Function

	''' <summary>
	''' True when name= followed by SeaTagName appears in the lowercased source, either unquoted or
	''' in double quotes. It is a prefix test, so name=ab also matches name=abc, and the name itself
	''' is compared as given.
	''' </summary>
	Public Function SeaTag(ByVal HTMLSource As String, ByVal SeaTagName As String) As Boolean
		Dim pstr1, pstr2 As String
		pstr1 = "name=" & SeaTagName
		pstr2 = "name=""" & SeaTagName & """"

		If InStr(1, LCase(HTMLSource), pstr1) <> 0 Then
			SeaTag = True
		Else
			If InStr(1, LCase(HTMLSource), pstr2) <> 0 Then
				SeaTag = True
			Else
				SeaTag = False
			End If
		End If
	End Function

	''' <summary>
	''' Returns one attribute value. ElementName is lowercased and gets = appended if missing, then
	''' its first occurrence in the lowercased tag is used. A quoted value runs to the next quote;
	''' an unquoted one runs to the first space after the attribute, else to &gt;, else to the end.
	''' Both go through CutQuote, so with name=q size=5&gt; the name is q.
	''' </summary>
	Public Function GetTagElement(ByVal Tag As String, ByVal ElementName As String) As String
		Dim strElement As String
		Dim intElementLen As Integer
		Dim strReturn As String
		Dim sngReturn As Integer
		Dim sngLast As Integer

		strElement = ""
		intElementLen = 0
		strReturn = ""
		sngReturn = 0
		sngLast = 0

		strElement = LCase(ElementName)
		If "=" <> Right(strElement, 1) Then
			strElement = strElement & "="
		End If

		intElementLen = Len(strElement)

		' This is a plain substring search, so asking for name= also hits username= if that comes
		' first. When nothing matches, the result is an empty string.
		sngReturn = InStr(1, LCase(Tag), strElement)
		If sngReturn = 0 Then
			'なし
			GetTagElement = ""
		Else
			If Mid(Tag, sngReturn + intElementLen, 1) = """" Then
				' The slice starts at the opening quote and stops before the closing one, so for
				' value="a b" CutQuote receives "a b. An opening quote with no closing quote gives
				' an empty result.
				sngLast = InStr(sngReturn + intElementLen + 1, Tag, """")
				If sngLast <> 0 Then
					strReturn = CutQuote(Mid(Tag, sngReturn + intElementLen, sngLast - (sngReturn + intElementLen)))
				End If
			Else
				sngLast = InStr(sngReturn, Tag, " ")
				If sngLast <> 0 Then
					strReturn = CutQuote(Mid(Tag, sngReturn + intElementLen, sngLast - (sngReturn + intElementLen)))
				Else
					sngLast = InStr(sngReturn, Tag, ">")
					If sngLast <> 0 Then
						strReturn = CutQuote(Mid(Tag, sngReturn + intElementLen, sngLast - (sngReturn + intElementLen)))
					Else
						strReturn = CutQuote(Mid(Tag, sngReturn + intElementLen))
					End If
				End If
			End If
			GetTagElement = strReturn
		End If
	End Function

	''' <summary>
	''' Finds the first HEDLL entry, starting at index 1, whose UrlType pattern matches URL with
	''' Like. It strips that entry's DLLPath to the bare file name and creates the COM object
	''' &lt;name&gt;.extend. Returns True only when the object exists: no match returns False
	''' silently, while a failed creation is logged and reported in a message box.
	''' </summary>
	Public Function SearchURL(ByRef URL As String, ByRef DllObject As Object) As Boolean
		Dim pstrDllFileName As String
		Dim pintLoopL As Integer
		Dim pstrCmpURL As String

		pstrDllFileName = ""
		pintLoopL = 0
		pstrCmpURL = ""
		For pintLoopL = 1 To UBound(HEDLL)
			If URL Like HEDLL(pintLoopL).UrlType Then
				pstrCmpURL = HEDLL(pintLoopL).DLLPath
				Exit For
			End If
		Next

		If pstrCmpURL = "" Then
			DllObject = Nothing
			SearchURL = False
		Else
			' Slashes count as separators only for the search. Because the replacement keeps the
			' length, the position also fits the original path: lib/abc.dll gives abc and the
			' ProgID abc.extend.
			pintLoopL = InStrRev(Replace(pstrCmpURL, "/", "\"), "\")
			pstrDllFileName = Mid(pstrCmpURL, pintLoopL + 1)
			pintLoopL = InStrRev(pstrDllFileName, ".")
			pstrDllFileName = Left(pstrDllFileName, pintLoopL - 1)

			Try
				DllObject = CreateObject(pstrDllFileName & ".extend")
			Catch
				DllObject = Nothing
			End Try
			InfoErrorLog("HE:SU(HIT:" & pstrDllFileName & ".elrozo)")
			If DllObject Is Nothing Then
				InfoErrorLog("HE:SU(CreateObject:NG)")
				MsgBox("　WEB整形モジュールのロードに失敗しました。", MsgBoxStyle.Critical, pstrMyName)
				SearchURL = False
			Else
				InfoErrorLog("HE:SU(CreateObject:OK)")
				SearchURL = True
			End If
		End If
	End Function

	''' <summary>
	''' True only when the file exists and its first line, trimmed and compared without case, equals
	''' NowURL. A file with no CRLF is compared whole, and Shift_JIS is used when encoding detection
	''' returns nothing.
	''' </summary>
	Public Function CheckTempURL(ByVal HEUFile As String, ByVal NowURL As String) As Boolean
		Dim BaseURL As String
		Dim pintReturn As Integer
		Dim datacode As System.Text.Encoding

		BaseURL = ""
		If pclsFS.CheckFile(HEUFile) = False Then
			CheckTempURL = False
		Else

			datacode = pclsFS.CheckFileCode(HEUFile)
			If datacode Is Nothing Then
				BaseURL = pclsFS.TextFileReadAll(HEUFile, clsFileSystem.FILEENCODETYPE.SHIFTJIS)
			Else
				BaseURL = pclsFS.TextFileReadAll(HEUFile, CType(datacode.CodePage, clsFileSystem.FILEENCODETYPE))
			End If

			pintReturn = InStr(1, BaseURL, vbCrLf, CompareMethod.Binary)
			If pintReturn <> 0 Then
				BaseURL = Left(BaseURL, pintReturn - 1)
			End If

			If LCase(Trim(NowURL)) <> LCase(Trim(BaseURL)) Then
				CheckTempURL = False
			Else
				CheckTempURL = True
			End If
		End If
	End Function
End Module
