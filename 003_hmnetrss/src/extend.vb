' Turns an RSS or Atom feed file into a plain HTML page listing its items, written back to the
' same path. Convert reads the file in a detected encoding and takes the feed title from the text
' before the first item or entry to start the HTML head. It then cuts the next item or entry off
' the front of the text again and again, pulls out its title, description or summary, link and
' date by plain substring search, and appends the fragment MakeRssItem returns. The host's
' environment value 19 caps the number of items, and value 20 is passed to every MakeRssItem call.
' EscapeTagChars is applied only to the feed title placed in the TITLE element.
Imports System.Windows.Forms

<ComClass("c7f9cc05-8659-449e-9de4-67ffa27acc13", "5cb99cff-1146-4231-8237-695b8f9d6919", "2332ae71-46a3-4681-a70e-655ffea450f9")> _
Public Class extend

	''' <summary>
	''' These three GUIDs must stay identical to the ones in the ComClass attribute; they give COM
	''' clients fixed identities for the class, its interface and its events interface.
	''' </summary>
	Public Const ClassId As String = "c7f9cc05-8659-449e-9de4-67ffa27acc13"
	Public Const InterfaceId As String = "5cb99cff-1146-4231-8237-695b8f9d6919"
	Public Const EventsId As String = "2332ae71-46a3-4681-a70e-655ffea450f9"

	''' <summary>
	''' COM activation needs this public parameterless constructor; every new instance runs
	''' basSubCode.Main before Convert can be called on it.
	''' </summary>
	Public Sub New()
		MyBase.New()
		basSubCode.Main()
	End Sub

	''' --------------------------------------------------------------------------------------------------------------------
	'''  変換処理
	''' --------------------------------------------------------------------------------------------------------------------
	Public Function Convert(ByVal HmHwnd As Integer, ByVal SourceFileName As String, ByVal URL As String, ByVal GetURL As String, ByVal RefURL As String, ByVal ContextType As String) As Integer
		' Returns 0 when the file does not look like a feed or holds no item or entry, and leaves
		' the file untouched in that case. Returns 1 after writing the page, and also returns 1
		' when a host object is missing.
		Dim lngMaxNo As Integer
		Dim lngOrder As Integer
		Dim enc As System.Text.Encoding = Nothing
		Dim Result As String
		Dim lngCount As Integer
		Dim lngPos1 As Integer
		Dim lngPos2 As Integer
		Dim strTitle As String
		Dim strContent As String
		Dim strItem As String
		Dim strDescription As String
		Dim udtDate As String
		Dim strLinkURL As String
		Dim strBody As String

		' 出力バッファ初期化
		Convert = 0
		' lngCount counts the items already emitted, and each loop runs only while it is below
		' lngMaxNo. A value of zero or less emits no item, so only the closing tags are written,
		' with no HTML head.
		lngCount = 0

		' Both host objects must exist; otherwise nothing is read and 1 is returned.
		If pobjAST_HM Is Nothing Or pobjAST_HE Is Nothing Then
			Convert = 1
			Exit Function
		End If

		' 開始素材番号
		lngMaxNo = pobjAST_HE.GetEnvValue(19)

		' 順序
		lngOrder = pobjAST_HE.GetEnvValue(20)

		' 素材の文字コードを調べる
		enc = pclsFS.CheckFileCode(SourceFileName)
		' When the encoding cannot be determined, the file is read as code page 932.
		If enc Is Nothing Then enc = System.Text.Encoding.GetEncoding(932)

		' 素材ファイルの内容を取得
		Result = pclsFS.TextFileReadAll(SourceFileName, enc.CodePage)

		' These are case-insensitive text checks, not an XML parse. A file needs an XML
		' declaration or a feed element, and then at least one item or entry start; otherwise
		' Convert returns 0.
		If InStr(1, Result, "<?xml ", CompareMethod.Text) = 0 And InStr(1, Result, "<feed ", CompareMethod.Text) = 0 Then
			Exit Function
		End If

		If InStr(1, Result, "<item", CompareMethod.Text) = 0 And InStr(1, Result, "<entry", CompareMethod.Text) = 0 Then
			Exit Function
		End If

		strTitle = ""
		strBody = ""
		strItem = ""
		strDescription = ""
		strLinkURL = ""
		udtDate = ""
		lngPos1 = 0
		lngPos2 = 0
		strContent = ""

		' An item start takes precedence, so a file containing both item and entry tags is handled
		' as RSS.
		If InStr(1, Result, "<item", CompareMethod.Text) <> 0 Then
			Do While lngMaxNo > lngCount
				lngPos1 = InStr(1, Result, "<item", CompareMethod.Text)
				If lngPos1 = 0 Then
					Exit Do
				End If
				' The six-character test separates an items list element from a real item. That
				' case goes to the Else branch, which reads only the channel title.
				If "<items" <> LCase(Mid(Result, lngPos1, 6)) Then
					' Until a channel title has been found, the text before this item is treated
					' as channel data, and its first title starts a fresh HTML head. If no title
					' is found, this path runs again on the next item, but by then the text before
					' the item is empty.
					If "" = strTitle Then
						' チャンネル情報
						strContent = Mid(Result, 1, lngPos1 - 1)

						Result = Mid(Result, lngPos1)
						lngPos1 = InStr(1, strContent, "<title", CompareMethod.Text)
						If 0 <> lngPos1 Then
							lngPos1 = InStr(1, strContent, "<title", CompareMethod.Text)
							' lngPos1 lands just after the tag's closing bracket and lngPos2 just
							' before the close tag, so the length is lngPos2 - lngPos1 + 1. For
							' "<title>News</title>" that is 8 to 11, giving "News". A title needs
							' at least two characters to pass the check.
							lngPos1 = InStr(lngPos1 + 1, strContent, ">", CompareMethod.Text) + 1
							lngPos2 = InStr(1, strContent, "</title>", CompareMethod.Text) - 1
							If lngPos2 > 0 And lngPos2 > lngPos1 Then
								strTitle = CutCRLF(Mid(strContent, lngPos1, lngPos2 - (lngPos1 - 1)))

								strBody = ""
								strBody = strBody & "<HTML>" & vbCrLf
								strBody = strBody & "<HEAD>" & vbCrLf
								strBody = strBody & "<TITLE>" & EscapeTagChars(strTitle) & "</TITLE>" & vbCrLf
								strBody = strBody & "<META HTTP-EQUIV=" & Chr(34) & "Content-type" & Chr(34) & " CONTENT=" & Chr(34) & "text/html;charset=UTF-8" & Chr(34) & ">" & vbCrLf
								strBody = strBody & "</HEAD>" & vbCrLf
								strBody = strBody & "<BODY BGCOLOR=#FFFFFF TEXT=#000000 TOPMARGIN=0 LEFTMARGIN=0 MARGINHEIGHT=0 MARGINWIDTH=0>" & vbCrLf
								strBody = strBody & "<UL>" & vbCrLf
							End If
						End If
						' Resetting to 0 forces a fresh search, because Result was just cut to
						' start at the item and the old position no longer applies.
						lngPos1 = 0
					End If

					If lngPos1 = 0 Then
						lngPos1 = InStr(1, Result, "<item", CompareMethod.Text)
					End If
					' The item is copied from its start through the end of its close tag and
					' removed from Result, so each pass finds the next item at the front. With the
					' item at 1 and the close tag at 50, the length is 50 - (1 - 7) = 56 and
					' Result continues at 57.
					lngPos2 = InStr(lngPos1, Result, "</item>", CompareMethod.Text)
					strContent = Space(lngPos2 - (lngPos1 - Len("</item>")))
					strContent = Mid(Result, lngPos1, lngPos2 - (lngPos1 - Len("</item>")))
					Result = Mid(Result, lngPos2 + Len("</item>"))

					strItem = ""
					' Item fields use the same bracket arithmetic as the channel title, but they
					' are also trimmed and passed through CutCDATA. The first close tag found in
					' the item is the one used.
					lngPos1 = InStr(1, strContent, "<title", CompareMethod.Text)
					If 0 <> lngPos1 Then
						lngPos1 = InStr(lngPos1 + 1, strContent, ">", CompareMethod.Text) + 1
						lngPos2 = InStr(1, strContent, "</title>", CompareMethod.Text) - 1
						If 0 <> lngPos2 And lngPos2 > lngPos1 Then
							strItem = CutCDATA(CutCRLF(Trim(Mid(strContent, lngPos1, lngPos2 - (lngPos1 - 1)))))
						End If
					End If

					' The description is read only when the item has no usable title, because it
					' serves purely as a fallback label.
					If "" = strItem Then
						' アイテム情報
						strDescription = ""
						lngPos1 = InStr(1, strContent, "<description", CompareMethod.Text)
						If 0 <> lngPos1 Then
							lngPos1 = InStr(lngPos1 + 1, strContent, ">", CompareMethod.Text) + 1
							lngPos2 = InStr(1, strContent, "</description>", CompareMethod.Text) - 1
							If 0 <> lngPos2 And lngPos2 > lngPos1 Then
								strDescription = CutCDATA(CutCRLF(Trim(Mid(strContent, lngPos1, lngPos2 - (lngPos1 - 1)))))
							End If
						End If
					End If

					strLinkURL = ""
					udtDate = ""
					lngPos1 = InStr(1, strContent, "<link", CompareMethod.Text)
					If 0 <> lngPos1 Then
						lngPos1 = InStr(lngPos1 + 1, strContent, ">", CompareMethod.Text) + 1
						lngPos2 = InStr(1, strContent, "</link>", CompareMethod.Text) - 1
						If 0 <> lngPos2 And lngPos2 > lngPos1 Then
							strLinkURL = CutCDATA(CutCRLF(Mid(strContent, lngPos1, lngPos2 - (lngPos1 - 1))))
						End If
					End If

					' Date tags are tried in the order dc:date, pubDate, date, and only the first
					' tag present is read. If that tag is empty, the later tags are not consulted.
					lngPos1 = InStr(1, strContent, "<dc:date", CompareMethod.Text)
					If 0 <> lngPos1 Then
						lngPos1 = InStr(lngPos1 + 1, strContent, ">", CompareMethod.Text) + 1
						lngPos2 = InStr(1, strContent, "</dc:date>", CompareMethod.Text) - 1
						If 0 <> lngPos2 And lngPos2 > lngPos1 Then
							udtDate = CutCRLF(Mid(strContent, lngPos1, lngPos2 - (lngPos1 - 1)))
						End If
					Else
						lngPos1 = InStr(1, strContent, "<pubDate>", CompareMethod.Text)
						If 0 <> lngPos1 Then
							lngPos1 = InStr(lngPos1 + 1, strContent, ">", CompareMethod.Text) + 1
							lngPos2 = InStr(1, strContent, "</pubDate>", CompareMethod.Text) - 1
							If 0 <> lngPos2 And lngPos2 > lngPos1 Then
								udtDate = CutCRLF(Mid(strContent, lngPos1, lngPos2 - (lngPos1 - 1)))
							End If
						Else
							lngPos1 = InStr(1, strContent, "<date>", CompareMethod.Text)
							If 0 <> lngPos1 Then
								lngPos1 = InStr(lngPos1 + 1, strContent, ">", CompareMethod.Text) + 1
								lngPos2 = InStr(1, strContent, "</date>", CompareMethod.Text) - 1
								If 0 <> lngPos2 And lngPos2 > lngPos1 Then
									udtDate = CutCRLF(Mid(strContent, lngPos1, lngPos2 - (lngPos1 - 1)))
								End If
							End If
						End If
					End If

					' Only non-empty dates go through CDateTime, so an undated item passes an
					' empty string to MakeRssItem.
					If "" <> udtDate Then udtDate = CDateTime(udtDate)

					' The label falls back from title to description to the link URL. Every item
					' cut from Result counts toward lngMaxNo, even when all three are empty.
					If "" <> strItem Then
						strBody = strBody & MakeRssItem(lngOrder, strItem, udtDate, strLinkURL)
						lngCount = lngCount + 1
					ElseIf "" <> strDescription Then
						strBody = strBody & MakeRssItem(lngOrder, strDescription, udtDate, strLinkURL)
						lngCount = lngCount + 1
					Else
						strBody = strBody & MakeRssItem(lngOrder, strLinkURL, udtDate, strLinkURL)
						lngCount = lngCount + 1
					End If

				Else
					' チャンネル情報
					strContent = Mid(Result, 1, lngPos1 - 1)

					' Result resumes just past the items tag so the next search moves on. When a
					' title is found here, strBody is restarted with a new head.
					Result = Mid(Result, lngPos1 + Len("<items"))
					lngPos1 = InStr(1, strContent, "<title", CompareMethod.Text)
					If 0 <> lngPos1 Then
						lngPos1 = InStr(1, strContent, "<title", CompareMethod.Text)
						lngPos1 = InStr(lngPos1 + 1, strContent, ">", CompareMethod.Text) + 1
						lngPos2 = InStr(1, strContent, "</title>", CompareMethod.Text) - 1
						If lngPos2 > 0 And lngPos2 > lngPos1 Then
							strTitle = CutCRLF(Mid(strContent, lngPos1, lngPos2 - (lngPos1 - 1)))

							strBody = ""
							strBody = strBody & "<HTML>" & vbCrLf
							strBody = strBody & "<HEAD>" & vbCrLf
							strBody = strBody & "<TITLE>" & EscapeTagChars(strTitle) & "</TITLE>" & vbCrLf
							strBody = strBody & "<META HTTP-EQUIV=" & Chr(34) & "Content-type" & Chr(34) & " CONTENT=" & Chr(34) & "text/html;charset=UTF-8" & Chr(34) & ">" & vbCrLf
							strBody = strBody & "</HEAD>" & vbCrLf
							strBody = strBody & "<BODY BGCOLOR=#FFFFFF TEXT=#000000 TOPMARGIN=0 LEFTMARGIN=0 MARGINHEIGHT=0 MARGINWIDTH=0>" & vbCrLf
							strBody = strBody & "<UL>" & vbCrLf
						End If
					End If
				End If
				' DoEvents lets the host's window messages be processed between items during a
				' long conversion.
				Application.DoEvents()
			Loop
		ElseIf InStr(1, Result, "<entry", CompareMethod.Text) <> 0 Then
			' Atom entries follow the same cut-from-the-front scheme as RSS items, without the
			' items-list case.
			Do While lngMaxNo > lngCount
				lngPos1 = InStr(1, Result, "<entry", CompareMethod.Text)
				If lngPos1 = 0 Then
					Exit Do
				End If
				If "" = strTitle Then
					strContent = Left(Result, lngPos1 - 1)

					Result = Mid(Result, lngPos1)
					lngPos1 = InStr(1, strContent, "<title", CompareMethod.Text)
					If 0 <> lngPos1 Then
						lngPos1 = InStr(1, strContent, "<title", CompareMethod.Text)
						lngPos1 = InStr(lngPos1 + 1, strContent, ">", CompareMethod.Text) + 1
						lngPos2 = InStr(1, strContent, "</title>", CompareMethod.Text) - 1
						If lngPos2 > 0 And lngPos2 > lngPos1 Then
							strTitle = CutCRLF(Mid(strContent, lngPos1, lngPos2 - (lngPos1 - 1)))

							strBody = ""
							strBody = strBody & "<HTML>" & vbCrLf
							strBody = strBody & "<HEAD>" & vbCrLf
							strBody = strBody & "<TITLE>" & EscapeTagChars(strTitle) & "</TITLE>" & vbCrLf
							strBody = strBody & "<META HTTP-EQUIV=" & Chr(34) & "Content-type" & Chr(34) & " CONTENT=" & Chr(34) & "text/html;charset=UTF-8" & Chr(34) & ">" & vbCrLf
							strBody = strBody & "</HEAD>" & vbCrLf
							strBody = strBody & "<BODY BGCOLOR=#FFFFFF TEXT=#000000 TOPMARGIN=0 LEFTMARGIN=0 MARGINHEIGHT=0 MARGINWIDTH=0>" & vbCrLf
							strBody = strBody & "<UL>" & vbCrLf
						End If
					End If
					lngPos1 = 0
				End If
				If lngPos1 = 0 Then
					lngPos1 = InStr(1, Result, "<entry", CompareMethod.Text)
				End If
				lngPos2 = InStr(lngPos1, Result, "</entry>", CompareMethod.Text)
				' This uses the same span arithmetic as for items, with the eight-character close
				' tag.
				strContent = Mid(Result, lngPos1, lngPos2 - (lngPos1 - Len("</entry>")))
				Result = Mid(Result, lngPos2 + Len("</entry>"))

				strItem = ""
				lngPos1 = InStr(1, strContent, "<title", CompareMethod.Text)
				If 0 <> lngPos1 Then
					lngPos1 = InStr(lngPos1 + 1, strContent, ">", CompareMethod.Text) + 1
					lngPos2 = InStr(1, strContent, "</title>", CompareMethod.Text) - 1
					If 0 <> lngPos2 And lngPos2 > lngPos1 Then
						strItem = CutCDATA(CutCRLF(Trim(Mid(strContent, lngPos1, lngPos2 - (lngPos1 - 1)))))
					End If
				End If

				' The summary serves as the fallback label when the entry has no usable title.
				If "" = strItem Then
					' アイテム情報
					strDescription = ""
					lngPos1 = InStr(1, strContent, "<summary", CompareMethod.Text)
					If 0 <> lngPos1 Then
						lngPos1 = InStr(lngPos1 + 1, strContent, ">", CompareMethod.Text) + 1
						lngPos2 = InStr(1, strContent, "</summary>", CompareMethod.Text) - 1
						If 0 <> lngPos2 And lngPos2 > lngPos1 Then
							strDescription = CutCDATA(CutCRLF(Trim(Mid(strContent, lngPos1, lngPos2 - (lngPos1 - 1)))))
						End If
					End If
				End If

				strLinkURL = ""
				udtDate = ""
				lngPos1 = InStr(1, strContent, "<link", CompareMethod.Text)
				If 0 <> lngPos1 Then
					' Atom links carry the URL in an href attribute, and the search adds 6, the
					' length of href=" with its quote, so a miss yields exactly 6 and triggers the
					' single-quote attempt. For <link rel="alternate" href="abc"/>, href=" sits at
					' 23 and the URL starts at 29. The closing quote at 32 gives lngPos2 31, a
					' length of 3.
					lngPos2 = InStr(lngPos1 + 1, strContent, "href=" & Chr(34), CompareMethod.Text) + 6
					If lngPos2 - 6 = 0 Then
						lngPos1 = InStr(lngPos1 + 1, strContent, "href=" & Chr(39), CompareMethod.Text) + 6
						lngPos2 = InStr(lngPos1, strContent, Chr(39), CompareMethod.Text) - 1
					Else
						lngPos1 = lngPos2
						lngPos2 = InStr(lngPos1, strContent, Chr(34), CompareMethod.Text) - 1
					End If
					If 0 <> lngPos2 And lngPos2 > lngPos1 Then
						strLinkURL = CutCDATA(CutCRLF(Mid(strContent, lngPos1, lngPos2 - (lngPos1 - 1))))
					End If
				End If

				' Date tags are tried in the order published, issued, dc:date, updated, modified,
				' and again only the first tag present is read.
				lngPos1 = InStr(1, strContent, "<published", CompareMethod.Text)
				If 0 <> lngPos1 Then
					lngPos1 = InStr(lngPos1 + 1, strContent, ">", CompareMethod.Text) + 1
					lngPos2 = InStr(1, strContent, "</published>", CompareMethod.Text) - 1
					If 0 <> lngPos2 And lngPos2 > lngPos1 Then
						udtDate = CutCRLF(Mid(strContent, lngPos1, lngPos2 - (lngPos1 - 1)))
					End If
				Else
					lngPos1 = InStr(1, strContent, "<issued", CompareMethod.Text)
					If 0 <> lngPos1 Then
						lngPos1 = InStr(lngPos1 + 1, strContent, ">", CompareMethod.Text) + 1
						lngPos2 = InStr(1, strContent, "</issued>", CompareMethod.Text) - 1
						If 0 <> lngPos2 And lngPos2 > lngPos1 Then
							udtDate = CutCRLF(Mid(strContent, lngPos1, lngPos2 - (lngPos1 - 1)))
						End If
					Else
						lngPos1 = InStr(1, strContent, "<dc:date", CompareMethod.Text)
						If 0 <> lngPos1 Then
							lngPos1 = InStr(lngPos1 + 1, strContent, ">", CompareMethod.Text) + 1
							lngPos2 = InStr(1, strContent, "</dc:date>", CompareMethod.Text) - 1
							If 0 <> lngPos2 And lngPos2 > lngPos1 Then
								udtDate = CutCRLF(Mid(strContent, lngPos1, lngPos2 - (lngPos1 - 1)))
							End If
						Else
							lngPos1 = InStr(1, strContent, "<updated", CompareMethod.Text)
							If 0 <> lngPos1 Then
								lngPos1 = InStr(lngPos1 + 1, strContent, ">", CompareMethod.Text) + 1
								lngPos2 = InStr(1, strContent, "</updated>", CompareMethod.Text) - 1
								If 0 <> lngPos2 And lngPos2 > lngPos1 Then
									udtDate = CutCRLF(Mid(strContent, lngPos1, lngPos2 - (lngPos1 - 1)))
								End If
							Else
								lngPos1 = InStr(1, strContent, "<modified", CompareMethod.Text)
								If 0 <> lngPos1 Then
									lngPos1 = InStr(lngPos1 + 1, strContent, ">", CompareMethod.Text) + 1
									lngPos2 = InStr(1, strContent, "</modified>", CompareMethod.Text) - 1
									If 0 <> lngPos2 And lngPos2 > lngPos1 Then
										udtDate = CutCRLF(Mid(strContent, lngPos1, lngPos2 - (lngPos1 - 1)))
									End If
								End If
							End If
						End If
					End If
				End If

				If "" <> udtDate Then udtDate = CDateTime(udtDate)

				If "" <> strItem Then
					strBody = strBody & MakeRssItem(lngOrder, strItem, udtDate, strLinkURL)
					lngCount = lngCount + 1
				ElseIf "" <> strDescription Then
					strBody = strBody & MakeRssItem(lngOrder, strDescription, udtDate, strLinkURL)
					lngCount = lngCount + 1
				Else
					strBody = strBody & MakeRssItem(lngOrder, strLinkURL, udtDate, strLinkURL)
					lngCount = lngCount + 1
				End If

				Application.DoEvents()
			Loop
		End If

		' The closing tags are appended whatever happened above, even when no item was emitted.
		strBody = strBody & "</UL>" & vbCrLf
		strBody = strBody & "</BODY>" & vbCrLf
		strBody = strBody & "</HTML>" & vbCrLf

		' The page is written to the source file path in UTF-8, matching the charset declared in
		' the head.
		pclsFS.TextFileWrite(SourceFileName, strBody, False, clsFileSystem.FILEENCODETYPE.UTF8)

		Convert = 1
	End Function

	''' <summary>
	''' Used only for the channel title in the TITLE element. A Nothing title yields an empty
	''' string, and only angle brackets are replaced.
	''' </summary>
	Private Function EscapeTagChars(ByVal strText As String) As String
		If strText Is Nothing Then
			Return ""
		End If
		Return strText.Replace("<", "&lt;").Replace(">", "&gt;")
	End Function

End Class
