' Keeps a tree of feed subscriptions and their items, and parses RSS and Atom text by plain string
' search rather than with an XML parser. ReadRSSItem turns the bookmark-style list file
' dalrelio.rss into folder and feed nodes, stores each line in parrstrRSS so WriteRSSFile can
' write the list back, and restores each feed's items from a registry cache. ReadRSS parses a
' saved feed file, replaces a feed node's children and rebuilds that feed's cache, which
' MakeRSSHTMLSource later renders as an HTML list. All registry work goes through the shared
' pclsREG, whose HKEY and SubKey must be set before each read or write.
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module basRSSCode

    Public pstrNewRSSItemURL As String
    ''' <summary>
    ''' One line of dalrelio.rss as ReadRSSItem reads it. SRC is the raw line that WriteRSSFile
    ''' writes back. ID is the tree key of the folder or feed node, a "_S" or "_E" marker for the
    ''' start or end of a list, or "EOF" after the last line. Parent is the key of the enclosing
    ''' list, and MDate is the 14 characters taken after DATE=.
    ''' </summary>
    Public Structure RSSINFO
        Dim ID As String
        Dim Parent As String
        Dim Title As String
        Dim URL As String
        Dim SRC As String
        Dim MDate As String
    End Structure
    ''' <summary>
    ''' Index i holds line i of dalrelio.rss, and the record after the last line has ID "EOF", so
    ''' the file can have at most 10000 lines. ReadRSSItem clears and refills this array, and
    ''' WriteRSSFile reads it up to that marker.
    ''' </summary>
    Public parrstrRSS(10000) As RSSINFO
    Public parrstrRSS2(10000) As RSSINFO
    ''' <summary>
    ''' Finds a feed's title and address in a saved file and returns True only when both end up
    ''' non-empty. A file that CheckRSSFormat accepts is itself a feed: its address is the toolbar's
    ''' address bar text and its title is the first title element. Any other file is scanned as HTML
    ''' for link tags that carry an RSS or Atom media type. On that path RSSTitle and RSSURL are not
    ''' cleared first, so a value passed in counts as already found.
    ''' </summary>
    Public Function GetRSSInfo(ByVal FileName As String, ByRef RSSTitle As String, ByRef RSSURL As String) As Boolean
        Dim pudtEC As System.Text.Encoding = Nothing
        Dim pstrSource As String = ""
        Dim pstrItemString As String = ""
        Dim lngPtr1 As Integer = 0
        Dim lngPtr As Integer = 0

        ' A missing file clears both outputs before the function returns False.
        If pclsFS.CheckFile(FileName) = False Then
            RSSTitle = ""
            RSSURL = ""
            GetRSSInfo = False
            Exit Function
        End If


        pudtEC = pclsFS.CheckFileCode(FileName)
        ' CheckFileCode may detect no encoding, and then code page 932 (Shift_JIS) is used to read
        ' the file.
        If pudtEC Is Nothing Then pudtEC = System.Text.Encoding.GetEncoding(932)
        pstrSource = pclsFS.TextFileReadAll(FileName, pudtEC.CodePage)

        ' CheckRSSFormat reads the file a second time, with the same encoding detection.
        If CheckRSSFormat(FileName) = True Then
            RSSURL = pfrmToolbarWin.AddressBar.Text
            ' The title is the text between the ">" that closes the first "<title" tag and the
            ' next "</title>". Line breaks and entities are left in it. The source is cut down
            ' step by step, so each InStr counts from the start of what is left.
            lngPtr1 = InStr(1, pstrSource, "<title", vbTextCompare)
            If lngPtr1 <> 0 Then
                pstrSource = Mid(pstrSource, lngPtr1)
                lngPtr1 = InStr(1, pstrSource, ">", vbTextCompare)
                pstrSource = Mid(pstrSource, lngPtr1 + 1)
                lngPtr1 = InStr(1, pstrSource, "</title>", vbTextCompare)
                pstrSource = Mid(pstrSource, 1, lngPtr1 - 1)
                RSSTitle = pstrSource
            End If
        Else
            ' Each pass uses up one link tag. The loop ends once both values are set or when no
            ' "<link " (with its trailing space) is left.
            Do While (RSSTitle = "" Or RSSURL = "")
                lngPtr1 = InStr(1, pstrSource, "<link ", vbTextCompare)
                If lngPtr1 = 0 Then
                    Exit Do
                End If
                ' Moving past "<link " makes the next pass find the following link tag.
                pstrSource = Mid(pstrSource, lngPtr1 + 6)
                lngPtr = InStr(1, pstrSource, ">", vbTextCompare)
                ' The tag text runs up to and including its first ">", so attributes of later tags
                ' are never read for this one.
                pstrItemString = Mid(pstrSource, 1, lngPtr)
                ' Only tags that mention application/rss+xml or application/atom+xml are used. The
                ' match can be anywhere in the tag, not only in type=.
                lngPtr1 = InStr(1, pstrItemString, "application/rss+xml", vbTextCompare)
                If lngPtr1 = 0 Then
                    lngPtr1 = InStr(1, pstrItemString, "application/atom+xml", vbTextCompare)
                End If
                If lngPtr1 <> 0 Then
                    lngPtr1 = InStr(1, pstrItemString, "title=", vbTextCompare)
                    If lngPtr1 <> 0 Then
                        ' Only a double-quoted value is read. For title="News" at position p, the
                        ' opening quote is at p+6, the closing quote is searched for from p+7, and
                        ' the value is the text between them, "News". Single-quoted or unquoted
                        ' titles are ignored.
                        If "" & Chr(34) = Mid(pstrItemString, lngPtr1 + Len("title="), 1) Then
                            lngPtr = InStr(lngPtr1 + Len("title=") + 1, pstrItemString, """", vbTextCompare)
                            RSSTitle = Mid(pstrItemString, lngPtr1 + Len("title=") + 1, lngPtr - (lngPtr1 + Len("title=") + 1))
                        End If
                    End If

                    ' The href value is taken the same way and returned as written, so a relative
                    ' address stays relative. While either value is still empty, a later matching
                    ' link overwrites what an earlier one set.
                    lngPtr1 = InStr(1, pstrItemString, "href=", vbTextCompare)
                    If lngPtr1 <> 0 Then
                        If "" & Chr(34) = Mid(pstrItemString, lngPtr1 + Len("href="), 1) Then
                            lngPtr = InStr(lngPtr1 + Len("href=") + 1, pstrItemString, """", vbTextCompare)
                            RSSURL = Mid(pstrItemString, lngPtr1 + Len("href=") + 1, lngPtr - (lngPtr1 + Len("href=") + 1))
                        End If
                    End If
                End If
            Loop
        End If

        ' On the feed path RSSURL is the address bar text, so an empty address bar alone makes the
        ' result False.
        If RSSTitle <> "" And RSSURL <> "" Then
            GetRSSInfo = True
        Else
            GetRSSInfo = False
        End If

    End Function
    ''' <summary>
    ''' Accepts a file as a feed when it contains, ignoring case, "&lt;?xml " or "&lt;feed " and
    ''' also "&lt;item" or "&lt;entry". These are substring tests, so "&lt;items" satisfies
    ''' "&lt;item", and the XML declaration test needs the space after "xml". ReadRSS repeats the
    ''' same two tests itself.
    ''' </summary>
    Public Function CheckRSSFormat(ByVal RSSFilename As String) As Boolean
        Dim pudtEC As System.Text.Encoding = Nothing
        Dim pstrSource As String = ""

        pudtEC = pclsFS.CheckFileCode(RSSFilename)
        If pudtEC Is Nothing Then pudtEC = System.Text.Encoding.GetEncoding(932)
        pstrSource = pclsFS.TextFileReadAll(RSSFilename, pudtEC.CodePage)

        If InStr(1, pstrSource, "<?xml ", vbTextCompare) = 0 And InStr(1, pstrSource, "<feed ", vbTextCompare) = 0 Then
            CheckRSSFormat = False
            Exit Function
        End If

        If InStr(1, pstrSource, "<item", vbTextCompare) = 0 And InStr(1, pstrSource, "<entry", vbTextCompare) = 0 Then
            CheckRSSFormat = False
            Exit Function
        Else
            CheckRSSFormat = True
        End If
    End Function
    ''' <summary>
    ''' Loads a saved RSS or Atom file into the children of ParentNode and rebuilds that feed's
    ''' registry cache, adding at most EnvValue.RSSGetItemCount items. Each item's title, fallback
    ''' text, link and date come from the first matching tag pair inside the item's text. Returns
    ''' False when the file is missing or fails the format tests, leaving the tree and cache
    ''' untouched. Returns True once the node label has been updated.
    ''' </summary>
    Public Function ReadRSS(ByVal TreeCtl As TreeView, ByVal ParentNode As TreeNode, ByVal RSSFilename As String) As Boolean
        Dim pintItemCount As Integer = 0
        Dim pstrItemIcon As String = ""
        Dim pstrRSSFilename As String = ""
        Dim pudtEC As System.Text.Encoding = Nothing
        Dim pstrSource As String = ""
        Dim pstrBuf As String = ""
        Dim pstrLoadDate As String = ""
        Dim lngItemCount As Integer = 0
        Dim pstrTitle As String = ""
        Dim pstrSub As String = ""
        Dim pstrURL As String = ""
        Dim pstrMDate As String = ""
        Dim pstrDescription As String = ""
        Dim pstrPageTitle As String = ""
        Dim strBuf As String = ""
        Dim pnodX As TreeNode = Nothing
        Dim lngPtr As Integer = 0
        Dim lngPtr2 As Integer = 0

        ' This is the limit on items read. With zero or less neither loop runs, but the cache and
        ' the children are still cleared.
        pintItemCount = EnvValue.RSSGetItemCount
        pstrItemIcon = TreeCtl.ImageList.Images.Keys(2)
        pstrRSSFilename = RSSFilename

        If pclsFS.CheckFile(pstrRSSFilename) = False Then
            Exit Function
        End If

        pudtEC = pclsFS.CheckFileCode(pstrRSSFilename)
        ' With no detected encoding the file is read as Shift_JIS, chosen through the file-system
        ' enumeration rather than a code page number.
        If pudtEC Is Nothing Then
            pstrSource = pclsFS.TextFileReadAll(pstrRSSFilename, clsFileSystem.FILEENCODETYPE.SHIFTJIS)
        Else
            pstrSource = pclsFS.TextFileReadAll(pstrRSSFilename, pudtEC.CodePage)
        End If
        pstrBuf = ""
        lngItemCount = 0
        pstrTitle = ""
        pstrMDate = ""
        lngPtr = 0
        pstrPageTitle = ""
        pstrSub = ""
        pstrURL = ""
        pnodX = Nothing

        pstrBuf = pstrSource
        ' Both format tests run before the cache key is deleted and the children removed, so a
        ' file that is not a feed leaves the previous items in place.
        If InStr(1, pstrBuf, "<?xml ", vbTextCompare) = 0 And InStr(1, pstrBuf, "<feed ", vbTextCompare) = 0 Then
            'ソースとして認識できない場合
            ReadRSS = False
            Exit Function
        End If

        If InStr(1, pstrBuf, "<item", vbTextCompare) = 0 And InStr(1, pstrBuf, "<entry", vbTextCompare) = 0 Then
            'ソースとして認識できない場合
            ReadRSS = False
            Exit Function
        End If

        'RSSキャッシュの作成
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = "Software\Evdeza\DalreLio\RSS"
        ' The feed's cache subkey, named by GetRSSURL applied to the node's Name, is deleted and
        ' then recreated by the writes below, so no value from an earlier load survives.
        pclsREG.DeleteSubKey(GetRSSURL(ParentNode.Name))

        ' pstrSub is the full path of this feed's cache subkey. It is set again before each
        ' registry call because pclsREG is shared.
        pstrSub = "Software\Evdeza\DalreLio\RSS\" & GetRSSURL(ParentNode.Name)

        pclsREG.SubKey = pstrSub
        ' LoadDate is also used at the end as the time shown in the node label.
        pstrLoadDate = VB6.Format(Now, "yyyy/MM/dd HH:mm")
        pclsREG.SetValue("LoadDate", pstrLoadDate)

        'RSSのアイテムをすべて消去する
        Do Until ParentNode.Nodes.Count = 0
            ParentNode.FirstNode.Remove()
        Loop

        ' When both "<item" and "<entry" occur, the RSS branch runs and entries are never read.
        If InStr(1, pstrBuf, "<item", vbTextCompare) <> 0 Then
            ' lngItemCount counts every item handled, including one whose node add was skipped
            ' under On Error Resume Next. The limit therefore applies to items read, not to nodes
            ' created.
            Do While pintItemCount > lngItemCount
                lngPtr = InStr(1, pstrBuf, "<item", vbTextCompare)
                If lngPtr = 0 Then
                    Exit Do
                End If
                ' An "<items" tag is not an item. The Else branch below takes the page title from
                ' the text before it and moves past the six characters of "<items".
                If "<items" <> LCase(Mid(pstrBuf, lngPtr, 6)) Then
                    ' Until a page title is found, the text before this item is cut off as the
                    ' header and searched for the feed's title. After the cut the buffer starts
                    ' with "<item", and resetting lngPtr makes the search below find it again at
                    ' position 1. While the title stays empty, each later item repeats this on the
                    ' text between items.
                    If pstrPageTitle = "" Then
                        pstrSource = Mid(pstrBuf, 1, lngPtr - 1)
                        pstrBuf = Mid(pstrBuf, lngPtr)
                        lngPtr = InStr(1, pstrSource, "<title", vbTextCompare)
                        If lngPtr <> 0 Then
                            lngPtr = InStr(1, pstrSource, "<title", vbTextCompare)
                            lngPtr = InStr(lngPtr + 1, pstrSource, ">", vbTextCompare) + 1
                            ' &amp; is decoded last so that an escaped entity such as "&amp;lt;"
                            ' comes out as the literal text "&lt;" rather than "<".
                            lngPtr2 = InStr(1, pstrSource, "</title>", vbTextCompare) - 1
                            If lngPtr2 > 0 And lngPtr2 > lngPtr Then
                                ' The header title only has its line breaks removed. It is not
                                ' trimmed or unwrapped from CDATA the way item titles are.
                                pstrPageTitle = CutCrlf(Mid(pstrSource, lngPtr, lngPtr2 - (lngPtr - 1)))
                            End If
                        End If
                        lngPtr = 0
                    End If
                    If lngPtr = 0 Then
                        lngPtr = InStr(1, pstrBuf, "<item", vbTextCompare)
                    End If
                    ' The item's text runs from "<item" through the end of "</item>". With "<item"
                    ' at 1 and "</item>" at 50, the length is 50 - (1 - 7) = 56, covering
                    ' positions 1 to 56, and the buffer then continues at 57, just past the
                    ' closing tag.
                    lngPtr2 = InStr(lngPtr, pstrBuf, "</item>", vbTextCompare)
                    pstrSource = Mid(pstrBuf, lngPtr, lngPtr2 - (lngPtr - Len("</item>")))
                    pstrBuf = Mid(pstrBuf, lngPtr2 + Len("</item>"))
                    pstrTitle = ""
                    ' Tag content runs from the ">" after the first "<title" up to the first
                    ' "</title>". For "<title>Hi</title>", lngPtr is 8 and lngPtr2 is 9, giving
                    ' length 9 - 7 = 2. Because lngPtr2 must be greater than lngPtr, one-character
                    ' content gives an empty title. The same pattern reads every tag below.
                    lngPtr = InStr(1, pstrSource, "<title", vbTextCompare)
                    If lngPtr <> 0 Then
                        lngPtr = InStr(lngPtr + 1, pstrSource, ">", vbTextCompare) + 1
                        lngPtr2 = InStr(1, pstrSource, "</title>", vbTextCompare) - 1
                        If lngPtr2 <> 0 And lngPtr2 > lngPtr Then
                            ' Trim and line-break removal come before CDATA unwrapping, so the
                            ' CDATA marker is found at the start when it opens the content.
                            pstrTitle = CutCrlf(Trim(Mid(pstrSource, lngPtr, lngPtr2 - (lngPtr - 1))))
                            pstrTitle = CutCDATA(pstrTitle)
                        End If
                    End If
                    ' The description is read only for an item with no title, and then it serves
                    ' as the item's label.
                    If pstrTitle = "" Then
                        pstrDescription = ""
                        lngPtr = InStr(1, pstrSource, "<description", vbTextCompare)
                        If lngPtr <> 0 Then
                            lngPtr = InStr(lngPtr + 1, pstrSource, ">", vbTextCompare) + 1
                            lngPtr2 = InStr(1, pstrSource, "</description>", vbTextCompare) - 1
                            If lngPtr2 <> 0 And lngPtr2 > lngPtr Then
                                pstrDescription = CutCrlf(Trim(Mid(pstrSource, lngPtr, lngPtr2 - (lngPtr - 1))))
                                pstrDescription = CutCDATA(pstrDescription)
                            End If
                        End If
                    End If
                    pstrURL = ""
                    ' The link is the text between the first "<link" tag's ">" and the first
                    ' "</link>". A link tag with no content and no end tag gives an empty URL.
                    lngPtr = InStr(1, pstrSource, "<link", vbTextCompare)
                    If lngPtr <> 0 Then
                        lngPtr = InStr(lngPtr + 1, pstrSource, ">", vbTextCompare) + 1
                        lngPtr2 = InStr(1, pstrSource, "</link>", vbTextCompare) - 1
                        If lngPtr2 <> 0 And lngPtr2 > lngPtr Then
                            pstrURL = CutCrlf(Mid(pstrSource, lngPtr, lngPtr2 - (lngPtr - 1)))
                            'CDATAにも対応する
                            pstrURL = CutCDATA(pstrURL)
                        End If
                    End If
                    pstrMDate = ""
                    ' Date tags are tried in the order dc:date, pubDate, date. The choice depends
                    ' on the opening tag alone, so a dc:date that is present but empty leaves the
                    ' date empty instead of falling back to pubDate.
                    lngPtr = InStr(1, pstrSource, "<dc:date", vbTextCompare)
                    If lngPtr <> 0 Then
                        lngPtr = InStr(lngPtr + 1, pstrSource, ">", vbTextCompare) + 1
                        lngPtr2 = InStr(1, pstrSource, "</dc:date>", vbTextCompare) - 1
                        If lngPtr2 <> 0 And lngPtr2 > lngPtr Then
                            pstrMDate = CutCrlf(Mid(pstrSource, lngPtr, lngPtr2 - (lngPtr - 1)))
                        End If
                    Else
                        lngPtr = InStr(1, pstrSource, "<pubDate>", vbTextCompare)
                        If lngPtr <> 0 Then
                            lngPtr = InStr(lngPtr + 1, pstrSource, ">", vbTextCompare) + 1
                            lngPtr2 = InStr(1, pstrSource, "</pubDate>", vbTextCompare) - 1
                            If lngPtr2 <> 0 And lngPtr2 > lngPtr Then
                                pstrMDate = CutCrlf(Mid(pstrSource, lngPtr, lngPtr2 - (lngPtr - 1)))
                            End If
                        Else
                            lngPtr = InStr(1, pstrSource, "<date>", vbTextCompare)
                            If lngPtr <> 0 Then
                                lngPtr = InStr(lngPtr + 1, pstrSource, ">", vbTextCompare) + 1
                                lngPtr2 = InStr(1, pstrSource, "</date>", vbTextCompare) - 1
                                If lngPtr2 <> 0 And lngPtr2 > lngPtr Then
                                    pstrMDate = CutCrlf(Mid(pstrSource, lngPtr, lngPtr2 - (lngPtr - 1)))
                                End If
                            End If
                        End If
                    End If

                    ' CDateTime brings the text to "yyyy/MM/dd HH:mm" through ParseDateTimeExact.
                    ' An empty date goes through it too.
                    pstrMDate = CDateTime(pstrMDate)

                    ' This handler stays in force for the rest of ReadRSS, so a failing node add
                    ' or registry call is skipped and the loop carries on.
                    On Error Resume Next
                    ' The label is the title, else the description, else the URL, decoded by
                    ' ConvSPText. The cache value is named by the item URL and holds the date,
                    ' "=", then the undecoded text, which ReadRSSItem decodes when it restores the
                    ' items. A value is written only when absent, so with duplicate URLs the first
                    ' item's text is kept.
                    If pstrTitle <> "" Then
                        AddRssItem(TreeCtl, ParentNode, ConvSPText(pstrTitle), pstrMDate, pstrURL)

                        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                        pclsREG.SubKey = pstrSub
                        ' strBuf is compared with the default passed in, "NOENTRY", to tell an
                        ' absent value from a stored one. Since the subkey was recreated for this
                        ' load, absent means not seen earlier in this file.
                        pclsREG.GetValue(pstrURL, "NOENTRY", strBuf)
                        If strBuf = "NOENTRY" Then
                            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                            pclsREG.SubKey = pstrSub
                            pclsREG.SetValue(pstrURL, pstrMDate & "" & "=" & pstrTitle)
                        End If
                        lngItemCount = lngItemCount + 1
                    ElseIf pstrDescription <> "" Then
                        AddRssItem(TreeCtl, ParentNode, ConvSPText(pstrDescription), pstrMDate, pstrURL)
                        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                        pclsREG.SubKey = pstrSub
                        pclsREG.GetValue(pstrURL, "NOENTRY", strBuf)
                        If strBuf = "NOENTRY" Then
                            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                            pclsREG.SubKey = pstrSub
                            pclsREG.SetValue(pstrURL, pstrMDate & "" & "=" & pstrDescription)
                        End If
                        lngItemCount = lngItemCount + 1
                    Else
                        AddRssItem(TreeCtl, ParentNode, ConvSPText(pstrURL), pstrMDate, pstrURL)

                        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                        pclsREG.SubKey = pstrSub
                        pclsREG.GetValue(pstrURL, "NOENTRY", strBuf)
                        If strBuf = "NOENTRY" Then
                            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                            pclsREG.SubKey = pstrSub
                            ' On this path pstrDescription was reset to empty, so the cached text
                            ' after "=" is empty.
                            pclsREG.SetValue(pstrURL, pstrMDate & "" & "=" & pstrDescription)
                        End If
                        lngItemCount = lngItemCount + 1
                    End If
                Else
                    ' The text before "<items" is used as the header for the page title. Unlike
                    ' the item path, CR and LF are removed with ConvChr, and a title found here
                    ' replaces one already set.
                    pstrSource = Mid(pstrBuf, 1, lngPtr - 1)
                    pstrBuf = Mid(pstrBuf, lngPtr + Len("<items"))
                    lngPtr = InStr(1, pstrSource, "<title", vbTextCompare)
                    If lngPtr <> 0 Then
                        lngPtr = InStr(1, pstrSource, "<title", vbTextCompare)
                        lngPtr = InStr(lngPtr + 1, pstrSource, ">", vbTextCompare) + 1
                        lngPtr2 = InStr(1, pstrSource, "</title>", vbTextCompare) - 1
                        If lngPtr2 > 0 And lngPtr2 > lngPtr Then
                            pstrPageTitle = Mid(pstrSource, lngPtr, lngPtr2 - (lngPtr - 1))
                        End If
                        pstrPageTitle = ConvChr(pstrPageTitle, vbCr, "")
                        pstrPageTitle = ConvChr(pstrPageTitle, vbLf, "")
                    End If
                End If
                ' DoEvents lets the window process its messages between items of a long feed.
                Application.DoEvents()
            Loop
        ElseIf InStr(1, pstrBuf, "<entry", vbTextCompare) <> 0 Then
            ' The Atom loop follows the RSS one for entry elements, with no tag to step over.
            ' Summary takes the place of description as the fallback text.
            Do While pintItemCount > lngItemCount
                lngPtr = InStr(1, pstrBuf, "<entry", vbTextCompare)
                If lngPtr = 0 Then
                    Exit Do
                End If

                If pstrPageTitle = "" Then
                    ' Left and Mid split the buffer at the first entry, exactly as Mid does in the
                    ' RSS branch.
                    pstrSource = Left(pstrBuf, lngPtr - 1)
                    pstrBuf = Mid(pstrBuf, lngPtr)
                    lngPtr = InStr(1, pstrSource, "<title", vbTextCompare)
                    If lngPtr <> 0 Then
                        lngPtr = InStr(1, pstrSource, "<title", vbTextCompare)
                        lngPtr = InStr(lngPtr + 1, pstrSource, ">", vbTextCompare) + 1
                        lngPtr2 = InStr(1, pstrSource, "</title>", vbTextCompare) - 1
                        If lngPtr2 > 0 And lngPtr2 > lngPtr Then
                            pstrPageTitle = CutCrlf(Mid(pstrSource, lngPtr, lngPtr2 - (lngPtr - 1)))
                        End If
                    End If
                    lngPtr = 0
                End If

                If lngPtr = 0 Then
                    lngPtr = InStr(1, pstrBuf, "<entry", vbTextCompare)
                End If
                ' The entry's text runs from "<entry" through the end of "</entry>": the length
                ' adds the eight characters of the closing tag, and the buffer continues right
                ' after it.
                lngPtr2 = InStr(lngPtr, pstrBuf, "</entry>", vbTextCompare)
                pstrSource = Space(lngPtr2 - (lngPtr - Len("</dentry>")))
                pstrSource = Mid(pstrBuf, lngPtr, lngPtr2 - (lngPtr - Len("</entry>")))
                pstrBuf = Mid(pstrBuf, lngPtr2 + Len("</entry>"))
                pstrTitle = ""
                lngPtr = InStr(1, pstrSource, "<title", vbTextCompare)
                If lngPtr <> 0 Then
                    lngPtr = InStr(lngPtr + 1, pstrSource, ">", vbTextCompare) + 1
                    lngPtr2 = InStr(1, pstrSource, "</title>", vbTextCompare) - 1
                    If lngPtr2 <> 0 And lngPtr2 > lngPtr Then
                        pstrTitle = CutCrlf(Trim(Mid(pstrSource, lngPtr, lngPtr2 - (lngPtr - 1))))
                        pstrTitle = CutCDATA(pstrTitle)
                    End If
                End If
                If pstrTitle = "" Then
                    pstrDescription = ""
                    ' Summary is read only when the entry has no title.
                    lngPtr = InStr(1, pstrSource, "<summary", vbTextCompare)
                    If lngPtr <> 0 Then
                        lngPtr = InStr(lngPtr + 1, pstrSource, ">", vbTextCompare) + 1
                        lngPtr2 = InStr(1, pstrSource, "</summary>", vbTextCompare) - 1
                        If lngPtr2 <> 0 And lngPtr2 > lngPtr Then
                            pstrDescription = CutCrlf(Trim(Mid(pstrSource, lngPtr, lngPtr2 - (lngPtr - 1))))
                            pstrDescription = CutCDATA(pstrDescription)
                        End If
                    End If
                End If
                pstrURL = ""
                lngPtr = InStr(1, pstrSource, "<link", vbTextCompare)
                If lngPtr <> 0 Then
                    ' Atom links carry the address in href, so the URL is read from the first
                    ' href=" after the first "<link", whatever its rel, and lngPtr2 points just
                    ' past the quote. When no double-quoted href is found, lngPtr2 equals only the
                    ' six characters of href=", and a single-quoted href is tried instead.
                    lngPtr2 = InStr(lngPtr + 1, pstrSource, "href=" & Chr(34), vbTextCompare) + Len("href=" & Chr(34))
                    If lngPtr2 - Len("href=" & Chr(34)) = 0 Then
                        lngPtr = InStr(lngPtr + 1, pstrSource, "href=" & Chr(39), vbTextCompare) + Len("href=" & Chr(39))
                        lngPtr2 = InStr(lngPtr, pstrSource, Chr(39), vbTextCompare) - 1
                    Else
                        lngPtr = lngPtr2
                        ' The value ends just before the next quote of the same kind.
                        lngPtr2 = InStr(lngPtr, pstrSource, Chr(34), vbTextCompare) - 1
                    End If
                    If lngPtr2 <> 0 And lngPtr2 > lngPtr Then
                        pstrURL = CutCrlf(Mid(pstrSource, lngPtr, lngPtr2 - (lngPtr - 1)))
                        'CDATAにも対応する
                        pstrURL = CutCDATA(pstrURL)
                    End If
                End If
                pstrMDate = ""
                ' Date tags are tried in the order published, issued, dc:date, updated, modified,
                ' again chosen by the opening tag alone.
                lngPtr = InStr(1, pstrSource, "<published", vbTextCompare)
                If lngPtr <> 0 Then
                    lngPtr = InStr(lngPtr + 1, pstrSource, ">", vbTextCompare) + 1
                    lngPtr2 = InStr(1, pstrSource, "</published>", vbTextCompare) - 1
                    If lngPtr2 <> 0 And lngPtr2 > lngPtr Then
                        pstrMDate = CutCrlf(Mid(pstrSource, lngPtr, lngPtr2 - (lngPtr - 1)))
                    End If
                Else
                    lngPtr = InStr(1, pstrSource, "<issued", vbTextCompare)
                    If lngPtr <> 0 Then
                        lngPtr = InStr(lngPtr + 1, pstrSource, ">", vbTextCompare) + 1
                        lngPtr2 = InStr(1, pstrSource, "</issued>", vbTextCompare) - 1
                        If lngPtr2 <> 0 And lngPtr2 > lngPtr Then
                            pstrMDate = CutCrlf(Mid(pstrSource, lngPtr, lngPtr2 - (lngPtr - 1)))
                        End If
                    Else
                        lngPtr = InStr(1, pstrSource, "<dc:date", vbTextCompare)
                        If lngPtr <> 0 Then
                            lngPtr = InStr(lngPtr + 1, pstrSource, ">", vbTextCompare) + 1
                            lngPtr2 = InStr(1, pstrSource, "</dc:date>", vbTextCompare) - 1
                            If lngPtr2 <> 0 And lngPtr2 > lngPtr Then
                                pstrMDate = CutCrlf(Mid(pstrSource, lngPtr, lngPtr2 - (lngPtr - 1)))
                            End If
                        Else
                            lngPtr = InStr(1, pstrSource, "<updated", vbTextCompare)
                            If lngPtr <> 0 Then
                                lngPtr = InStr(lngPtr + 1, pstrSource, ">", vbTextCompare) + 1
                                lngPtr2 = InStr(1, pstrSource, "</updated>", vbTextCompare) - 1
                                If lngPtr2 <> 0 And lngPtr2 > lngPtr Then
                                    pstrMDate = CutCrlf(Mid(pstrSource, lngPtr, lngPtr2 - (lngPtr - 1)))
                                End If
                            Else
                                lngPtr = InStr(1, pstrSource, "<modified", vbTextCompare)
                                If lngPtr <> 0 Then
                                    lngPtr = InStr(lngPtr + 1, pstrSource, ">", vbTextCompare) + 1
                                    lngPtr2 = InStr(1, pstrSource, "</modified>", vbTextCompare) - 1
                                    If lngPtr2 <> 0 And lngPtr2 > lngPtr Then
                                        pstrMDate = CutCrlf(Mid(pstrSource, lngPtr, lngPtr2 - (lngPtr - 1)))
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                pstrMDate = CDateTime(pstrMDate)

                On Error Resume Next
                ' Labels and cache values follow the same three-way choice as in the RSS branch.
                If pstrTitle <> "" Then
                    AddRssItem(TreeCtl, ParentNode, ConvSPText(pstrTitle), pstrMDate, pstrURL)
                    pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                    pclsREG.SubKey = pstrSub
                    pclsREG.GetValue(pstrURL, "NOENTRY", strBuf)
                    If strBuf = "NOENTRY" Then
                        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                        pclsREG.SubKey = pstrSub
                        pclsREG.SetValue(pstrURL, pstrMDate & "" & "=" & pstrTitle)
                    End If
                    lngItemCount = lngItemCount + 1
                ElseIf pstrDescription <> "" Then
                    AddRssItem(TreeCtl, ParentNode, ConvSPText(pstrDescription), pstrMDate, pstrURL)
                    pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                    pclsREG.SubKey = pstrSub
                    pclsREG.GetValue(pstrURL, "NOENTRY", strBuf)
                    If strBuf = "NOENTRY" Then
                        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                        pclsREG.SubKey = pstrSub
                        pclsREG.SetValue(pstrURL, pstrMDate & "" & "=" & pstrDescription)
                    End If
                    lngItemCount = lngItemCount + 1
                Else
                    ' Unlike the RSS branch, a URL label here is passed without ConvSPText.
                    AddRssItem(TreeCtl, ParentNode, pstrURL, pstrMDate, pstrURL)
                    pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                    pclsREG.SubKey = pstrSub
                    pclsREG.GetValue(pstrURL, "NOENTRY", strBuf)
                    If strBuf = "NOENTRY" Then
                        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                        pclsREG.SubKey = pstrSub
                        pclsREG.SetValue(pstrURL, pstrMDate & "" & "=" & pstrDescription)
                    End If
                    lngItemCount = lngItemCount + 1
                End If
                Application.DoEvents()
            Loop
        End If

        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = pstrSub
        ' PageTitle is written after the items, and it is empty when no title was found.
        pclsREG.SetValue("PageTitle", pstrPageTitle)
        ' Everything before the last "(" in the label is kept and the count and load time are
        ' rebuilt. For example "News(12) <old time>" becomes "News(15) <new time>". A feed not yet
        ' cached has no "(" (ReadRSSItem adds one only when it restores the cache) and gets one.
        lngPtr = InStrRev(ParentNode.Text, "(")
        If lngPtr = 0 Then lngPtr = Len(ParentNode.Text) + 1
        ' GetNodeCount(False) counts only direct children, which are the items just added.
        ParentNode.Text = Left(ParentNode.Text, lngPtr - 1) & "(" & ParentNode.GetNodeCount(False) & ") " & pstrLoadDate
        ReadRSS = True

    End Function
    ''' <summary>
    ''' Renders the cached items of the feed whose cache subkey is URL as a bulleted HTML page. Each
    ''' value other than LoadDate and PageTitle is one item: its name is the item link and its data
    ''' is "date=text", split at the first "=" so the text may itself contain "=". Returns an empty
    ''' string when no item produced an &lt;LI&gt;, which also happens for a view option outside 0
    ''' to 2.
    ''' </summary>
    Public Function MakeRSSHTMLSource(ByVal URL As String) As String
        Dim pstrHTML As String = ""
        Dim pstrTitle As String = ""
        Dim varXX() As String = New String() {}
        Dim pstrKey As String = ""
        Dim strBuf As String = ""
        Dim Datex As String = ""
        Dim URLx As String = ""
        Dim i As Integer = 0
        Dim lngPtr As Integer = 0

        pstrHTML = ""
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = "Software\Evdeza\DalreLio\RSS\" & URL
        pclsREG.GetValue("PageTitle", "", pstrTitle)
        ' GetValueNames lists the values under the SubKey just set, and the GetValue calls below
        ' read from the same subkey.
        varXX = pclsREG.GetValueNames()
        If Not varXX Is Nothing Then
            For i = 0 To varXX.Length - 1
                pstrKey = varXX(i)
                If pstrKey <> "LoadDate" And pstrKey <> "PageTitle" Then
                    pclsREG.GetValue(pstrKey, "", strBuf)
                    ' An empty value ends the whole scan, so items after it in GetValueNames order
                    ' are not shown.
                    If strBuf = "" Then
                        Exit For
                    End If
                    ' Dates are stored as "yyyy/MM/dd HH:mm", which has no "=", so the first "="
                    ' is the separator. URLx holds the text after it, which is the item's label.
                    lngPtr = InStr(1, strBuf, "=", vbTextCompare)
                    Datex = Left(strBuf, lngPtr - 1)
                    URLx = Mid(strBuf, lngPtr + 1)
                    ' MakeRssItem receives the label as ItemTitle and the value name, the item
                    ' link, as ItemURL.
                    pstrHTML = pstrHTML & MakeRssItem(CShort(EnvValue.RssItemViewOpt), URLx, Datex, pstrKey) & vbCrLf
                End If
            Next
        End If
        ' With no <LI> there is nothing to show, and the caller gets an empty string rather than
        ' an empty page.
        If InStr(1, pstrHTML, "<LI>", vbTextCompare) = 0 Then
            Return ("")
        End If
        ' The page title passes through HtmlText, and the META tag declares x-sjis as the
        ' character set.
        pstrHTML = "" & "<HTML>" & vbCrLf & "<HEAD>" & vbCrLf & "<TITLE>" & HtmlText(pstrTitle) & "</TITLE>" & vbCrLf & "<META HTTP-EQUIV=" & Chr(34) & "Content-type" & Chr(34) & " CONTENT=" & Chr(34) & "text/html;charset=x-sjis" & Chr(34) & ">" & vbCrLf & "</HEAD>" & vbCrLf & "<BODY BGCOLOR=#FFFFFF TEXT=#000000 TOPMARGIN=0 LEFTMARGIN=0 MARGINHEIGHT=0 MARGINWIDTH=0>" & vbCrLf & "<UL>" & vbCrLf & pstrHTML & "</UL>" & vbCrLf & "</BODY>" & vbCrLf & "</HTML>" & vbCrLf

        MakeRSSHTMLSource = pstrHTML

    End Function
    ''' <summary>
    ''' Builds one &lt;LI&gt; line for the HTML view. ViewMode 0 puts "[date] " before the link, 1
    ''' puts " [date]" after it, 2 shows the link only, and any other mode gives an empty string.
    ''' For mode 1 with title "A &amp; B", the line is &lt;LI&gt;&lt;A HREF="url"&gt;A &amp;amp;
    ''' B&lt;/A&gt; [date].
    ''' </summary>
    Public Function MakeRssItem(ByVal ViewMode As Short, ByVal ItemTitle As String, ByVal ItemDate As String, ByVal ItemURL As String) As String
        Dim pstrTitleText As String = HtmlText(ItemTitle)
        Dim pstrDateText As String = HtmlText(ItemDate)
        Dim pstrURLText As String = HtmlText(ItemURL)
        Select Case ViewMode
            Case 0
                Return ("<LI>[" & pstrDateText & "] " & "<A HREF=" & Chr(34) & pstrURLText & Chr(34) & ">" & pstrTitleText & "</A>" & vbCrLf)
            Case 1
                Return ("<LI>" & "<A HREF=" & Chr(34) & pstrURLText & Chr(34) & ">" & pstrTitleText & "</A> [" & pstrDateText & "]" & vbCrLf)
            Case 2
                Return ("<LI>" & "<A HREF=" & Chr(34) & pstrURLText & Chr(34) & ">" & pstrTitleText & "</A>" & vbCrLf)
            Case Else
                Return ("")
        End Select
    End Function
    ''' <summary>
    ''' Decoding before encoding stops text that is already escaped from being escaped twice: "A
    ''' &amp;amp; B" decodes to "A &amp; B" and encodes back to "A &amp;amp; B", not "A
    ''' &amp;amp;amp; B".
    ''' </summary>
    Private Function HtmlText(ByVal Value As String) As String
        Return System.Net.WebUtility.HtmlEncode(System.Net.WebUtility.HtmlDecode(Value))
    End Function
    ''' <summary>
    ''' Rebuilds the folder and feed nodes from dalrelio.rss under ParentNode, or at the tree root
    ''' when it is Nothing, and fills parrstrRSS with one record per line. Folders come from
    ''' &lt;DT&gt;&lt;H3 lines and feeds from &lt;DT&gt;&lt;A HREF lines, while &lt;DL&gt; and
    ''' &lt;/DL&gt; lines open and close a folder level. Feed nodes are added only when Mode is 0,
    ''' and their cached items are restored only when ItemFlg is True.
    ''' </summary>
    Public Sub ReadRSSItem(ByVal TreeCtl As TreeView, ByVal ParentNode As TreeNode, ByVal Mode As Integer, Optional ByRef ItemFlg As Boolean = True)
        Dim pstrSource As String = ""
        Dim pstrBuf As String = ""
        Dim i As Integer = 0
        Dim lngPtr As Integer = 0
        Dim lngPtr2 As Integer = 0
        Dim pstrFolderIcon As String = ""
        Dim pstrFolderExpandIcon As String = ""
        Dim pstrItemIcon As String = ""
        Dim pstrURLIcon As String = ""
        Dim pimgIcon As ImageList = Nothing
        Dim pstrFile As String = ""
        Dim pudtEC As System.Text.Encoding = Nothing
        Dim pvarX() As String = New String() {}
        Dim pstrParent As String = ""
        Dim pstrNode As String = ""
        Dim pstrLine As String = ""
        Dim pstrDate As String = ""
        Dim pnodX As TreeNode = Nothing
        Dim pstrURL As String = ""
        Dim pvarKey() As String = New String() {}
        Dim pstrItem As String = ""
        Dim pstrSubKey As String = ""
        Dim pstrValue As String = ""
        Dim pstrItemDate As String = ""
        Dim pstrURLs As String = ""

        pimgIcon = TreeCtl.ImageList
        ' Image keys are taken by position, so the tree's ImageList needs at least four images: 0
        ' and 1 for a folder, 2 for an item, 3 for a feed node.
        pstrFolderIcon = pimgIcon.Images.Keys(0)
        pstrFolderExpandIcon = pimgIcon.Images.Keys(1)
        pstrItemIcon = pimgIcon.Images.Keys(2)
        pstrURLIcon = pimgIcon.Images.Keys(3)

        pstrFile = pstrDataFolder & "\dalrelio.rss"
        If pclsFS.CheckFile(pstrFile) = False Then
            ' A missing list is created holding only an empty <DL> block. That block is 13
            ' characters long, so it passes the size test that follows.
            pstrSource = "" & "<DL>" & vbCrLf & "</DL>" & vbCrLf
            pclsFS.TextFileWrite(pstrFile, pstrSource, False, clsFileSystem.FILEENCODETYPE.UTF8)
        End If
        If 12 > pclsFS.GetFileInfo(pstrFile, clsFileSystem.GFIII.Length) Then
            'サイズが12バイト未満の場合は、正しくないファイルとみなす
            pstrSource = "" & "<DL>" & vbCrLf & "</DL>" & vbCrLf
            pclsFS.TextFileWrite(pstrFile, pstrSource, False, clsFileSystem.FILEENCODETYPE.UTF8)
        End If
        'コードの確認する
        pudtEC = pclsFS.CheckFileCode(pstrFile)
        If pudtEC Is Nothing Then pudtEC = System.Text.Encoding.GetEncoding(932)
        ' A file in any other code page, including one read as code page 932 because no encoding
        ' was detected, is rewritten as UTF-8 (code page 65001). Later reads and WriteRSSFile then
        ' all use UTF-8.
        If pudtEC.CodePage <> 65001 Then
            pstrSource = pclsFS.TextFileReadAll(pstrFile, pudtEC.CodePage)
            pclsFS.TextFileWrite(pstrFile, pstrSource, False, clsFileSystem.FILEENCODETYPE.UTF8)
        End If
        pstrSource = pclsFS.TextFileReadAll(pstrFile, clsFileSystem.FILEENCODETYPE.UTF8)

        pvarX = Split(pstrSource, vbCrLf)
        ' Only trailing elements equal to a single NUL character are dropped. The scan stops at
        ' the first other element, so the empty element left by a final CRLF is kept as a record
        ' with an empty SRC.
        For i = pvarX.Length - 1 To 0 Step -1
            If pvarX(i) <> Chr(0) Then Exit For
            ReDim Preserve pvarX(i - 1)
        Next i
        ' Clearing sets every field to Nothing, so a field that a line does not set, such as ID
        ' for a feed line when Mode is not 0, holds nothing from an earlier load.
        Array.Clear(parrstrRSS, 0, parrstrRSS.Length)


        ' pstrParent is the key of the node that new nodes go under, and pstrLine is the key part
        ' of the most recent folder. Both start from ParentNode's Name.
        If ParentNode Is Nothing Then
            pstrParent = ""
            pstrLine = ""
        Else
            pstrParent = ParentNode.Name
            pstrLine = ParentNode.Name
        End If


        For i = 0 To UBound(pvarX)

            pstrItem = pvarX(i)
            ' SRC keeps the raw line, which WriteRSSFile writes back unchanged.
            parrstrRSS(i).SRC = pstrItem

            ' These tests use binary, case-sensitive comparison, so the tags must be in upper case
            ' as written here.
            If InStr(1, pstrItem, "<DT><H3", vbBinaryCompare) <> 0 Then
                'フォルダ
                pstrSource = Trim(pstrItem)
                'タグ切り捨て
                lngPtr = InStr(8, pstrSource, ">", vbBinaryCompare)
                ' The search for ">" started at position 8, just after the seven characters of
                ' "<DT><H3", so it finds the end of the H3 tag rather than the end of "<DT>".
                ' pstrBuf gets the tag with its attributes, and pstrSource gets the text after it.
                pstrBuf = Mid(pstrSource, 1, lngPtr)
                pstrSource = Mid(pstrSource, lngPtr + 1)
                'フォルダの時間の抽出
                lngPtr = InStr(1, pstrBuf, "DATE=", vbTextCompare)
                If lngPtr = 0 Then
                    pstrDate = ""
                Else
                    ' The date is 14 characters taken after DATE= and the one character that
                    ' follows it, normally the opening quote. Without DATE= the date is empty.
                    pstrDate = Mid(pstrBuf, lngPtr + 6, 14)
                End If
                pstrBuf = ""

                'フォルダ名の抽出
                lngPtr = InStr(1, pstrSource, "</H3>", vbBinaryCompare)
                ' The folder name is the text before "</H3>", with character references decoded.
                pstrSource = ConvSPText(Left(pstrSource, lngPtr - 1))

                ' Folder keys are "F" followed by a GetTickCount value. A nested folder's key
                ' chains every enclosing key, such as "F100F250", and the </DL> handling splits it
                ' again at each "F".
                pstrLine = "F" & CStr(GetTickCount)
                On Error Resume Next  'ツリービューに同一キーが存在するか調べる
RETRY11:
                ' Find returns an empty array when the key is absent. Indexing it raises an error
                ' that Resume Next skips, so pnodX stays Nothing and the key is free. A key
                ' already in use is replaced with a fresh tick value and checked again.
                pnodX = Nothing
                pnodX = TreeCtl.Nodes.Find(pstrParent & pstrLine, True)(0)
                If pnodX Is Nothing Then
                    GoTo SKIP11
                End If
                pstrLine = "F" & CStr(GetTickCount)
                GoTo RETRY11
SKIP11:
                ' From here on, errors jump to ERROREND, whose Resume Next continues at the
                ' statement after the one that failed.
                On Error GoTo ERROREND
                If pstrParent = "" Then
                    pnodX = TreeCtl.Nodes.Add(pstrLine, pstrSource, pstrFolderIcon, pstrFolderExpandIcon)
                    SetNodeColor(TreeCtl, pnodX)
                Else
                    ' The nested folder's key is pstrParent followed by the new segment, which
                    ' matches the pstrParent value that the next "<DL>" line builds.
                    pnodX = TreeCtl.Nodes.Find(pstrParent, True)(0).Nodes.Add(pstrParent & pstrLine, pstrSource, pstrFolderIcon, pstrFolderExpandIcon)
                    SetNodeColor(TreeCtl, pnodX)
                End If
                parrstrRSS(i).ID = pnodX.Name
                parrstrRSS(i).Parent = pstrParent
                parrstrRSS(i).Title = pstrSource
                parrstrRSS(i).MDate = pstrDate
            ElseIf InStr(1, pstrItem, "<DT><A HREF", vbBinaryCompare) <> 0 Then
                'アイテム
                'URLの抽出
                pstrSource = Trim(pstrItem)
                ' The URL is the text between the first two double quotes on the line, which is
                ' the HREF value.
                lngPtr = InStr(1, pstrSource, Chr(34), vbBinaryCompare)
                pstrSource = Mid(pstrSource, lngPtr + 1)
                lngPtr = InStr(1, pstrSource, Chr(34), vbBinaryCompare)
                pstrURL = Left(pstrSource, lngPtr - 1)
                pstrSource = Mid(pstrSource, lngPtr + 1)

                pstrBuf = pstrSource
                'アイテムの時間の抽出
                lngPtr = InStr(1, pstrBuf, "DATE=", vbTextCompare)
                If lngPtr = 0 Then
                    pstrDate = ""
                Else
                    pstrDate = Mid(pstrBuf, lngPtr + 6, 14)
                End If

                pstrBuf = ""

                'アイテム名の抽出
                lngPtr = InStr(1, pstrSource, ">", vbBinaryCompare)
                ' The name starts after the next ">" and runs up to "</A>".
                pstrSource = Mid(pstrSource, lngPtr + 1)
                lngPtr = InStr(1, pstrSource, "</A>", vbBinaryCompare)
                pstrSource = ConvSPText(Left(pstrSource, lngPtr - 1))

                pnodX = Nothing
                ' When Mode is not 0, no node is made and the record gets no ID. The line is still
                ' recorded, so WriteRSSFile keeps it.
                If Mode = 0 Then
                    ' Item keys are "I" with a tick value. They are checked against the whole tree
                    ' and are not prefixed with the parent key.
                    pstrNode = "I" & CStr(GetTickCount)
                    On Error Resume Next  'ツリービューに同一キーが存在するか調べる
RETRY12:
                    pnodX = Nothing
                    pnodX = TreeCtl.Nodes.Find(pstrNode, True)(0)
                    If pnodX Is Nothing Then
                        GoTo SKIP12
                    End If
                    pstrNode = "I" & CStr(GetTickCount)
                    GoTo RETRY12
SKIP12:
                    On Error GoTo ERROREND
                    If pstrParent = "" Then
                        ' Feed nodes use the feed icon for both the normal and the selected state.
                        pnodX = TreeCtl.Nodes.Add(pstrNode, pstrSource, pstrURLIcon, pstrURLIcon)
                        SetNodeColor(TreeCtl, pnodX)
                    Else
                        pnodX = TreeCtl.Nodes.Find(pstrParent, True)(0).Nodes.Add(pstrNode, pstrSource, pstrURLIcon, pstrURLIcon)
                        SetNodeColor(TreeCtl, pnodX)
                    End If
                    ' Cached items come from the subkey named by the feed's HREF URL. Each value
                    ' name is an item link and becomes that child node's key, and each value
                    ' "date=text" is split at the first "=". A value with an empty name or empty
                    ' data ends the scan.
                    If ItemFlg = True Then
                        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                        pclsREG.SubKey = "Software\Evdeza\DalreLio\RSS\" & pstrURL
                        pvarKey = pclsREG.GetValueNames()
                        If Not pvarKey Is Nothing Then
                            For lngPtr = 0 To pvarKey.Length - 1
                                If pvarKey(lngPtr) = "" Then
                                    Exit For
                                End If
                                pstrSubKey = pvarKey(lngPtr)
                                If pstrSubKey <> "LoadDate" And pstrSubKey <> "PageTitle" Then
                                    pclsREG.GetValue(pstrSubKey, "", pstrValue)
                                    If pstrValue = "" Then
                                        Exit For
                                    End If
                                    lngPtr2 = InStr(1, pstrValue, "=", vbTextCompare)
                                    pstrItemDate = Left(pstrValue, lngPtr2 - 1)
                                    pstrURLs = Mid(pstrValue, lngPtr2 + 1)
                                    AddRssItem(TreeCtl, pnodX, ConvSPText(pstrURLs), pstrItemDate, pstrSubKey)
                                End If
                            Next
                            'RSSキャッシュよりLOADされた時間を表示する
                            pclsREG.GetValue("LoadDate", "", pstrValue)
                            ' This suffix is added only when GetValueNames returned an array for
                            ' the feed's subkey.
                            pnodX.Text = pnodX.Text & "(" & pnodX.GetNodeCount(False) & ") " & pstrValue
                        End If
                    End If
                End If
                ' With Mode 0 the record's ID is the new node's key, which WriteRSSFile compares
                ' with SkipID.
                If Not pnodX Is Nothing Then
                    parrstrRSS(i).ID = pnodX.Name
                End If
                parrstrRSS(i).Parent = pstrParent
                parrstrRSS(i).Title = pstrSource
                parrstrRSS(i).URL = pstrURL
                parrstrRSS(i).MDate = pstrDate
            ElseIf InStr(1, pstrItem, "<DL>", vbBinaryCompare) <> 0 Then
                ' A "<DL>" line enters the folder just created: pstrLine is added to pstrParent
                ' unless it is empty or "FavRoot", so afterwards pstrParent equals the key of the
                ' folder that owns the list.
                If "" <> pstrLine And "FavRoot" <> pstrLine Then
                    pstrParent = pstrParent & pstrLine
                End If
                ' List start and end records are marked with the parent key plus "_S" or "_E".
                parrstrRSS(i).ID = pstrParent & "_S"
            ElseIf InStr(1, pstrItem, "</DL>", vbBinaryCompare) <> 0 Then
                parrstrRSS(i).ID = pstrParent & "_E"
                ' Closing a list drops the last "F" segment of pstrParent and sets pstrLine to the
                ' new last segment. From "FavRootF100F250", one "</DL>" gives parent "FavRootF100"
                ' and line "F100". The next gives parent "FavRoot" and line "FavRoot", which the
                ' next "<DL>" skips. A last one, with "F" at position 1, clears both.
                lngPtr = InStrRev(pstrParent, "F")
                If lngPtr <> 0 Then
                    If lngPtr = 1 Then
                        pstrParent = ""
                        pstrLine = ""
                    Else
                        pstrParent = Left(pstrParent, lngPtr - 1)
                        lngPtr = InStrRev(pstrParent, "F")
                        If lngPtr = 0 Then
                            pstrLine = ""
                        ElseIf lngPtr = 1 Then
                            pstrLine = pstrParent
                        Else
                            pstrLine = Mid(pstrParent, lngPtr)
                        End If
                    End If
                End If
            End If
        Next i
        '終端
        parrstrRSS(i).ID = "EOF"
        ' The "EOF" record was written at index i, one past the last line, because a For loop
        ' leaves its counter past the end value. Exit Sub then keeps normal flow out of the
        ' handler.
        Exit Sub
ERROREND:
        ' Resume Next skips whichever statement failed, such as indexing a Find result for a
        ' parent key that is not in the tree, and continues with the next one.
        Resume Next
    End Sub
    ''' <summary>
    ''' Adds one feed item under the first node in the whole tree whose name equals ParentNode's
    ''' Name, using ItemURL as the child's key. EnvValue.RssItemViewOpt picks the label form: 0 or
    ''' any unknown value gives "[date] title", 1 gives "title [date]", and 2 gives the title alone.
    ''' If that name is not in the tree, indexing the empty Find result raises an error to the
    ''' caller.
    ''' </summary>
    Public Sub AddRssItem(ByVal TreeCtl As TreeView, ByVal ParentNode As TreeNode, ByVal ItemTitle As String, ByVal ItemDate As String, ByVal ItemURL As String)
        Dim pstrItemIcon As String = ""
        Dim pnodX As TreeNode = Nothing

        ' A title that contains the literal string tested here is passed to InfoErrorLog before
        ' the node is added.
        If InStr(1, ItemTitle, "docomo", vbTextCompare) <> 0 Then
            InfoErrorLog(ItemTitle)
        End If

        With TreeCtl
            pstrItemIcon = .ImageList.Images.Keys(2)

            Select Case EnvValue.RssItemViewOpt
                Case 0
                    pnodX = .Nodes.Find(ParentNode.Name, True)(0).Nodes.Add(ItemURL, "[" & ItemDate & "] " & ItemTitle, pstrItemIcon, pstrItemIcon)
                    SetNodeColor(TreeCtl, pnodX)

                Case 1
                    pnodX = .Nodes.Find(ParentNode.Name, True)(0).Nodes.Add(ItemURL, ItemTitle & " [" & ItemDate & "]", pstrItemIcon, pstrItemIcon)
                    SetNodeColor(TreeCtl, pnodX)

                Case 2
                    pnodX = .Nodes.Find(ParentNode.Name, True)(0).Nodes.Add(ItemURL, ItemTitle, pstrItemIcon, pstrItemIcon)
                    SetNodeColor(TreeCtl, pnodX)
                Case Else
                    pnodX = .Nodes.Find(ParentNode.Name, True)(0).Nodes.Add(ItemURL, "[" & ItemDate & "] " & ItemTitle, pstrItemIcon, pstrItemIcon)
                    SetNodeColor(TreeCtl, pnodX)

            End Select
        End With

    End Sub
    ''' <summary>
    ''' Removes every CR and then every LF, one per pass, restarting the search at the start each
    ''' time, so "a" &amp; vbCrLf &amp; "b" becomes "ab". Nothing is put in their place, so words on
    ''' separate lines run together.
    ''' </summary>
    Private Function CutCrlf(ByVal TargetString As String) As String
        Dim lngPtr As Integer = 0
        Dim pstrBuf As String = ""

        CutCrlf = ""
        pstrBuf = TargetString

        Do While (True)
            lngPtr = InStr(1, pstrBuf, vbCr, vbTextCompare)
            If lngPtr = 0 Then
                Exit Do
            End If
            If Len(pstrBuf) < lngPtr Then
                Exit Do
            End If
            pstrBuf = Left(pstrBuf, lngPtr - 1) & Mid(pstrBuf, lngPtr + 1)
            lngPtr = 0
        Loop
        Do While (True)
            lngPtr = InStr(1, pstrBuf, vbLf, vbTextCompare)
            If lngPtr = 0 Then
                Exit Do
            End If
            If Len(pstrBuf) < lngPtr Then
                Exit Do
            End If
            pstrBuf = Left(pstrBuf, lngPtr - 1) & Mid(pstrBuf, lngPtr + 1)
            lngPtr = 0
        Loop
        CutCrlf = pstrBuf
    End Function
    ''' <summary>
    ''' Unwraps one CDATA section. A "&lt;![CDATA[" at position 1 is removed, and one found later
    ''' also drops the text before it. Then the first "]]" is removed. When exactly one character
    ''' follows it, as in "]]&gt;", everything from it on is cut, so "&lt;![CDATA[Hi]]&gt;" gives
    ''' "Hi". Otherwise only the two brackets go, and "Hi]]&gt; x" becomes "Hi&gt; x". Text without
    ''' CDATA loses its first "]]" the same way.
    ''' </summary>
    Private Function CutCDATA(ByVal ABuf As String) As String
        Dim strBuf As String = ""
        Dim lngPtr As Integer = 0

        strBuf = Space(Len(ABuf))

        strBuf = ABuf

        lngPtr = InStr(1, strBuf, "<![CDATA[", vbTextCompare)
        Select Case lngPtr
            Case 0

            Case 1
                strBuf = Left(strBuf, lngPtr - 1) & Mid(strBuf, lngPtr + Len("<![CDATA["))
            Case Else
                strBuf = Mid(strBuf, lngPtr + Len("<![CDATA["))
        End Select
        lngPtr = InStr(1, strBuf, "]]", vbTextCompare)
        If lngPtr = 0 Then
        Else
            If Len(strBuf) - Len("]]") = lngPtr Then
                strBuf = Left(strBuf, lngPtr - 1)
            Else
                strBuf = Left(strBuf, lngPtr - 1) & Mid(strBuf, lngPtr + Len("]]"))
            End If
        End If

        CutCDATA = strBuf
    End Function
    ''' <summary>
    ''' Reduces a feed date to text that ParseDateTimeExact takes, and formats the result as
    ''' "yyyy/MM/dd HH:mm". The text is lower-cased, a leading weekday and its comma are cut, the
    ''' separator after an ISO date becomes a space, and the loop below drops a time zone after the
    ''' time.
    ''' </summary>
    Private Function CDateTime(ByVal ADate As String) As String
        Dim pstrBuf As String = ""
        Dim lngPtr As Integer = 0
        Dim lngPtrWK As Integer = 0
        Dim strAmPm As String = ""

        pstrBuf = LCase(ADate)

        ' A leading three-letter weekday and comma are removed, with or without a space before the
        ' comma. In "ddd, dd mmm yyyy hh:mm:ss" only the four characters "ddd," go, and the
        ' leading space stays.
        If pstrBuf Like "[a-z][a-z][a-z],*[0-9]*[a-z][a-z][a-z]* [0-2][0-9][0-9][0-9]*:*:*" Then
            pstrBuf = Mid(pstrBuf, 1 + Len("xxx,"))
        ElseIf pstrBuf Like "[a-z][a-z][a-z] ,*[0-9] [a-z][a-z][a-z]* [0-2][0-9][0-9][0-9]*:*:*" Then
            pstrBuf = Mid(pstrBuf, 1 + Len("xxx ,"))
        ElseIf pstrBuf Like "[a-z][a-z][a-z],*[0-9] [a-z][a-z][a-z]* [0-2][0-9][0-9][0-9]" Then
            pstrBuf = Mid(pstrBuf, 1 + Len("xxx,"))
        ElseIf pstrBuf Like "[1-2][0-9][0-9][0-9]-[0-1][0-9]-[0-3][0-9][a-z]*:*" Then
            Mid(pstrBuf, Len("9999-12-31") + 1, 1) = " "
        ElseIf pstrBuf Like "[1-2][0-9][0-9][0-9]-[0-1][0-9]-[0-3][0-9]-[0-2][0-9]:[0-5][0-9]*" Then
            Mid(pstrBuf, Len("9999-12-31") + 1, 1) = " "
        ElseIf pstrBuf Like "[1-2][0-9][0-9][0-9]-[0-1][0-9]-[0-3][0-9] [0-2][0-9]:[0-5][0-9]*" Then
            Mid(pstrBuf, Len("9999-12-31") + 1, 1) = " "
        ElseIf pstrBuf Like "[1-2][0-9][0-9][0-9]/[0-1][0-9]/[0-3][0-9] [0-2][0-9]:[0-5][0-9]*" Then
            Mid(pstrBuf, Len("9999/12/31") + 1, 1) = " "
        End If

        ' The scan walks the digits after the last ":". If a "+" or a later "-" remains, that ":"
        ' belonged to a zone such as "+09:00", so the text is cut back and the scan repeats.
        ' "hh:mm:ss+09:00" ends as "hh:mm:ss". An am or pm marker after the digits is kept and
        ' added back.
        lngPtr = InStrRev(pstrBuf, ":")
        ' The "-" test reads from the first ":" onwards, so the dashes inside a "yyyy-mm-dd" date
        ' do not count, and "yyyy-mm-dd hh:mm:ss-05:00" still loses its zone. A zone after a
        ' space, as in "hh:mm:ss +0900" or "hh:mm:ss gmt", goes in a single pass, because the
        ' digit scan stops at the space.
        If lngPtr <> 0 Then
            lngPtrWK = lngPtr
            Do While 1
                lngPtrWK = lngPtrWK + 1
                ' Mid past the end returns an empty string, which fails the digit test, so the end
                ' of the text also stops the scan.
                If Not Mid(pstrBuf, lngPtrWK, 1) Like "[0-9]" Then
                    If (LTrim(Mid(pstrBuf, lngPtrWK)) & " ") Like "[ap]m *" Then strAmPm = " " & Left(LTrim(Mid(pstrBuf, lngPtrWK)), 2)
                    pstrBuf = Left(pstrBuf, lngPtrWK - 1)
                    ' The loop ends only when no "+" remains anywhere and no "-" follows the first
                    ' ":".
                    If InStr(1, pstrBuf, "+", vbTextCompare) = 0 Then
                        lngPtrWK = InStr(1, pstrBuf, ":", vbTextCompare)
                        If InStr(1, Mid(pstrBuf, lngPtrWK), "-", vbTextCompare) = 0 Then
                            Exit Do
                        End If
                    End If
                    ' Otherwise the last ":" and everything after it are cut, and the scan starts
                    ' again from the new last ":".
                    pstrBuf = Left(pstrBuf, lngPtr - 1)
                    lngPtr = InStrRev(pstrBuf, ":")
                    lngPtrWK = lngPtr
                End If
            Loop
        End If

        ' The result uses the same "yyyy/MM/dd HH:mm" layout as LoadDate in ReadRSS, which the
        ' cache values and node labels show.
        CDateTime = Format(ParseDateTimeExact(pstrBuf & strAmPm), "yyyy/MM/dd HH:mm")
    End Function
    ''' <summary>
    ''' Replaces each match of TargetString, found ignoring case, with NewString. Each replacement
    ''' removes exactly one character at the match, so TargetString has to be a single character.
    ''' The search restarts at position 1, so NewString must not contain TargetString. ReadRSS uses
    ''' it to delete CR and LF.
    ''' </summary>
    Public Function ConvChr(ByVal BaseString As String, ByVal TargetString As String, ByVal NewString As String) As String
        Dim lngPtr As Integer = 0
        Dim pstrBuf As String = ""

        ConvChr = ""
        pstrBuf = BaseString

        Do While (True)
            lngPtr = InStr(1, pstrBuf, TargetString, vbTextCompare)
            If lngPtr = 0 Then
                Exit Do
            End If
            pstrBuf = Left(pstrBuf, lngPtr - 1) & NewString & Mid(pstrBuf, lngPtr + 1)
            lngPtr = 0
        Loop

        ConvChr = pstrBuf
    End Function
    ''' <summary>
    ''' Decodes character references in feed and list text for display. Decimal references are
    ''' turned into characters first, one literal run at a time, and then named HTML entities are
    ''' replaced in groups.
    ''' </summary>
    Private Function ConvSPText(ByVal Souce As String) As String
        Dim lngPtr As Integer = 0
        Dim strRes As String = ""

        Do While (True)
            lngPtr = 0
            ' Each pass copies the text before "&#" and converts the digits between "&#" and the
            ' next ";" with CInt and ChrW, so "x&#169;y" becomes "x©y". An "&#" with no ";" after
            ' it ends the loop and the rest is kept as is. Numeric references are decoded before
            ' any named one, so "&amp;#65;" comes out as the text "&#65;".
            lngPtr = InStr(1, Souce, "&#", vbTextCompare)
            If lngPtr = 0 Then
                Exit Do
            End If
            strRes &= Mid(Souce, 1, lngPtr - 1)
            Souce = Mid(Souce, lngPtr)
            lngPtr = InStr(1, Souce, ";", vbTextCompare)
            If lngPtr = 0 Then
                Exit Do
            End If
            strRes &= ChrW(CInt(Mid(Souce, 3, lngPtr - 3)))
            Souce = Mid(Souce, lngPtr + 1)
        Loop

        strRes &= Souce
        ' Each group runs only while a ";" remains. Replace is case-sensitive, which keeps pairs
        ' like &dagger; and &Dagger; apart.
        If InStr(1, strRes, ";", vbTextCompare) <> 0 Then
            strRes = strRes.Replace("&quot;", Chr(34))
            strRes = strRes.Replace("&lt;", "<")
            strRes = strRes.Replace("&gt;", ">")
            strRes = strRes.Replace("&larr;", "←")
            strRes = strRes.Replace("&uarr;", "↑")
            strRes = strRes.Replace("&rarr;", "→")
            strRes = strRes.Replace("&darr;", "↓")
            strRes = strRes.Replace("&harr;", "↔")
            strRes = strRes.Replace("&crarr;", "↵")
            strRes = strRes.Replace("&lArr;", "⇐")
            strRes = strRes.Replace("&uArr;", "⇑")
            strRes = strRes.Replace("&rArr;", "⇒")
            strRes = strRes.Replace("&dArr;", "⇓")
            strRes = strRes.Replace("&hArr;", "⇔")

            strRes = strRes.Replace("&loz;", "◊")
            strRes = strRes.Replace("&spades;", "♠")
            strRes = strRes.Replace("&clubs;", "♣")
            strRes = strRes.Replace("&hearts;", "♥")
            strRes = strRes.Replace("&diams;", "♦")
            strRes = strRes.Replace("&trade;", "™")
            strRes = strRes.Replace("&copy;", "©")
        End If

        If InStr(1, strRes, ";", vbTextCompare) <> 0 Then
            strRes = strRes.Replace("&nbsp;", " ")
            strRes = strRes.Replace("&iexcl;", "¡")
            strRes = strRes.Replace("&cent;", "¢")
            strRes = strRes.Replace("&pound;", "£")
            strRes = strRes.Replace("&curren;", "¤")
            strRes = strRes.Replace("&yen;", "¥")
            strRes = strRes.Replace("&brvbar;", "¦")
            strRes = strRes.Replace("&sect;", "§")
            strRes = strRes.Replace("&uml;", "¨")
            strRes = strRes.Replace("&ordf;", "ª")
            strRes = strRes.Replace("&laquo;", "«")
            strRes = strRes.Replace("&not;", "¬")
            strRes = strRes.Replace("&shy;", ChrW(&HAD))
            strRes = strRes.Replace("&macr;", "¯")
            strRes = strRes.Replace("&deg;", "°")
            strRes = strRes.Replace("&plusmn;", "±")
            strRes = strRes.Replace("&sup2;", "²")
            strRes = strRes.Replace("&sup3;", "³")
            strRes = strRes.Replace("&acute;", "´")
            strRes = strRes.Replace("&micro;", "µ")
            strRes = strRes.Replace("&para;", "¶")
            strRes = strRes.Replace("&middot;", "·")
            strRes = strRes.Replace("&cedil;", "¸")
            strRes = strRes.Replace("&sup1;", "¹")
            strRes = strRes.Replace("&ordm;", "º")
            strRes = strRes.Replace("&raquo;", "»")
            strRes = strRes.Replace("&frac14;", "¼")
            strRes = strRes.Replace("&frac12;", "½")
            strRes = strRes.Replace("&frac34;", "¾")
            strRes = strRes.Replace("&iquest;", "¿")

            strRes = strRes.Replace("&ndash;", "–")
            strRes = strRes.Replace("&mdash;", "—")
            strRes = strRes.Replace("&lsquo;", "‘")
            strRes = strRes.Replace("&rsquo;", "’")
            strRes = strRes.Replace("&sbquo;", "‚")
            strRes = strRes.Replace("&bdquo;", "„")
            strRes = strRes.Replace("&dagger;", "†")
            strRes = strRes.Replace("&Dagger;", "‡")
            strRes = strRes.Replace("&bull;", "•")
            strRes = strRes.Replace("&hellip;", "…")
            strRes = strRes.Replace("&permil;", "‰")
            strRes = strRes.Replace("&prime;", "′")
            strRes = strRes.Replace("&Prime;", "″")
            strRes = strRes.Replace("&lsaquo;", "‹")
            strRes = strRes.Replace("&rsaquo;", "›")
            strRes = strRes.Replace("&oline;", "‾")
            strRes = strRes.Replace("&frasl;", "⁄")
        End If

        If InStr(1, strRes, ";", vbTextCompare) <> 0 Then
            strRes = strRes.Replace("&forall;", "∀")
            strRes = strRes.Replace("&part;", "∂")
            strRes = strRes.Replace("&exist;", "∃")
            strRes = strRes.Replace("&empty;", "∅")
            strRes = strRes.Replace("&nabla;", "∇")
            strRes = strRes.Replace("&isin;", "∈")
            strRes = strRes.Replace("&notin;", "∉")
            strRes = strRes.Replace("&ni;", "∋")
            strRes = strRes.Replace("&prod;", "∏")
            strRes = strRes.Replace("&sum;", "∑")
            strRes = strRes.Replace("&minus;", "−")
            strRes = strRes.Replace("&lowast;", "∗")
            strRes = strRes.Replace("&radic;", "√")
            strRes = strRes.Replace("&prop;", "∝")
            strRes = strRes.Replace("&infin;", "∞")
            strRes = strRes.Replace("&ang;", "∠")
            strRes = strRes.Replace("&and;", "∧")
            strRes = strRes.Replace("&or;", "∨")
            strRes = strRes.Replace("&cap;", "∩")
            strRes = strRes.Replace("&cup;", "∪")
            strRes = strRes.Replace("&int;", "∫")
            strRes = strRes.Replace("&there4;", "∴")
            strRes = strRes.Replace("&sim;", "∼")
            strRes = strRes.Replace("&cong;", "≅")
            strRes = strRes.Replace("&asymp;", "≈")
            strRes = strRes.Replace("&ne;", "≠")
            strRes = strRes.Replace("&equiv;", "≡")
            strRes = strRes.Replace("&le;", "≤")
            strRes = strRes.Replace("&ge;", "≥")
            strRes = strRes.Replace("&sub;", "⊂")
            strRes = strRes.Replace("&sup;", "⊃")
            strRes = strRes.Replace("&nsub;", "⊄")
            strRes = strRes.Replace("&sube;", "⊆")
            strRes = strRes.Replace("&supe;", "⊇")
            strRes = strRes.Replace("&oplus;", "⊕")
            strRes = strRes.Replace("&otimes;", "⊗")
            strRes = strRes.Replace("&perp;", "⊥")
            strRes = strRes.Replace("&sdot;", "⋅")
            strRes = strRes.Replace("&euro;", "€")
            strRes = strRes.Replace("&image;", "ℑ")
            strRes = strRes.Replace("&weierp;", "℘")
            strRes = strRes.Replace("&real;", "ℜ")
            strRes = strRes.Replace("&alefsym;", "ℵ")
        End If

        If InStr(1, strRes, ";", vbTextCompare) <> 0 Then
            strRes = strRes.Replace("&reg;", "®")
            strRes = strRes.Replace("&Agrave;", "À")
            strRes = strRes.Replace("&Aacute;", "Á")
            strRes = strRes.Replace("&Acirc;", "Â")
            strRes = strRes.Replace("&Atilde;", "Ã")
            strRes = strRes.Replace("&Auml;", "Ä")
            strRes = strRes.Replace("&Aring;", "Å")
            strRes = strRes.Replace("&AElig;", "Æ")
            strRes = strRes.Replace("&Ccedil;", "Ç")
            strRes = strRes.Replace("&Egrave;", "È")
            strRes = strRes.Replace("&Eacute;", "É")
            strRes = strRes.Replace("&Ecirc;", "Ê")
            strRes = strRes.Replace("&Euml;", "Ë")
            strRes = strRes.Replace("&Igrave;", "Ì")
            strRes = strRes.Replace("&Iacute;", "Í")
            strRes = strRes.Replace("&Icirc;", "Î")
            strRes = strRes.Replace("&Iuml;", "Ï")
            strRes = strRes.Replace("&ETH;", "Ð")
            strRes = strRes.Replace("&Ntilde;", "Ñ")
            strRes = strRes.Replace("&Ograve;", "Ò")
            strRes = strRes.Replace("&Oacute;", "Ó")
            strRes = strRes.Replace("&Ocirc;", "Ô")
            strRes = strRes.Replace("&Otilde;", "Õ")
            strRes = strRes.Replace("&Ouml;", "Ö")
            strRes = strRes.Replace("&times;", "×")
            strRes = strRes.Replace("&Oslash;", "Ø")
            strRes = strRes.Replace("&Ugrave;", "Ù")
            strRes = strRes.Replace("&Uacute;", "Ú")
            strRes = strRes.Replace("&Ucirc;", "Û")
            strRes = strRes.Replace("&Uuml;", "Ü")
            strRes = strRes.Replace("&Yacute;", "Ý")
            strRes = strRes.Replace("&THORN;", "Þ")
            strRes = strRes.Replace("&szlig;", "ß")
            strRes = strRes.Replace("&agrave;", "à")
            strRes = strRes.Replace("&aacute;", "á")
            strRes = strRes.Replace("&acirc;", "â")
            strRes = strRes.Replace("&atilde;", "ã")
            strRes = strRes.Replace("&auml;", "ä")
            strRes = strRes.Replace("&aring;", "å")
            strRes = strRes.Replace("&aelig;", "æ")
            strRes = strRes.Replace("&ccedil;", "ç")
            strRes = strRes.Replace("&egrave;", "è")
            strRes = strRes.Replace("&eacute;", "é")
            strRes = strRes.Replace("&ecirc;", "ê")
            strRes = strRes.Replace("&euml;", "ë")
            strRes = strRes.Replace("&igrave;", "ì")
            strRes = strRes.Replace("&iacute;", "í")
            strRes = strRes.Replace("&icirc;", "î")
            strRes = strRes.Replace("&iuml;", "ï")
            strRes = strRes.Replace("&eth;", "ð")
            strRes = strRes.Replace("&ntilde;", "ñ")
            strRes = strRes.Replace("&ograve;", "ò")
            strRes = strRes.Replace("&oacute;", "ó")
            strRes = strRes.Replace("&ocirc;", "ô")
            strRes = strRes.Replace("&otilde;", "õ")
            strRes = strRes.Replace("&ouml;", "ö")
            strRes = strRes.Replace("&divide;", "÷")
            strRes = strRes.Replace("&oslash;", "ø")
            strRes = strRes.Replace("&ugrave;", "ù")
            strRes = strRes.Replace("&uacute;", "ú")
            strRes = strRes.Replace("&ucirc;", "û")
            strRes = strRes.Replace("&uuml;", "ü")
            strRes = strRes.Replace("&yacute;", "ý")
            strRes = strRes.Replace("&thorn;", "þ")
            strRes = strRes.Replace("&yuml;", "ÿ")
            strRes = strRes.Replace("&fnof;", "ƒ")
            strRes = strRes.Replace("&Alpha;", "Α")
            strRes = strRes.Replace("&Beta;", "Β")
            strRes = strRes.Replace("&Gamma;", "Γ")
            strRes = strRes.Replace("&Delta;", "Δ")
            strRes = strRes.Replace("&Epsilon;", "Ε")
            strRes = strRes.Replace("&Zeta;", "Ζ")
            strRes = strRes.Replace("&Eta;", "Η")
            strRes = strRes.Replace("&Theta;", "Θ")
            strRes = strRes.Replace("&Iota;", "Ι")
            strRes = strRes.Replace("&Kappa;", "Κ")
            strRes = strRes.Replace("&Lambda;", "Λ")
            strRes = strRes.Replace("&Mu;", "Μ")
            strRes = strRes.Replace("&Nu;", "Ν")
            strRes = strRes.Replace("&Xi;", "Ξ")
            strRes = strRes.Replace("&Omicron;", "Ο")
            strRes = strRes.Replace("&Pi;", "Π")
            strRes = strRes.Replace("&Rho;", "Ρ")
            strRes = strRes.Replace("&Sigma;", "Σ")
            strRes = strRes.Replace("&Tau;", "Τ")
            strRes = strRes.Replace("&Upsilon;", "Υ")
            strRes = strRes.Replace("&Phi;", "Φ")
            strRes = strRes.Replace("&Chi;", "Χ")
            strRes = strRes.Replace("&Psi;", "Ψ")
            strRes = strRes.Replace("&Omega;", "Ω")
            strRes = strRes.Replace("&alpha;", "α")
            strRes = strRes.Replace("&beta;", "β")
            strRes = strRes.Replace("&gamma;", "γ")
            strRes = strRes.Replace("&delta;", "δ")
            strRes = strRes.Replace("&epsilon;", "ε")
            strRes = strRes.Replace("&zeta;", "ζ")
            strRes = strRes.Replace("&eta;", "η")
            strRes = strRes.Replace("&theta;", "θ")
            strRes = strRes.Replace("&iota;", "ι")
            strRes = strRes.Replace("&kappa;", "κ")
            strRes = strRes.Replace("&lambda;", "λ")
            strRes = strRes.Replace("&mu;", "μ")
            strRes = strRes.Replace("&nu;", "ν")
            strRes = strRes.Replace("&xi;", "ξ")
            strRes = strRes.Replace("&omicron;", "ο")
            strRes = strRes.Replace("&pi;", "π")
            strRes = strRes.Replace("&rho;", "ρ")
            strRes = strRes.Replace("&sigmaf;", "ς")
            strRes = strRes.Replace("&sigma;", "σ")
            strRes = strRes.Replace("&tau;", "τ")
            strRes = strRes.Replace("&upsilon;", "υ")
            strRes = strRes.Replace("&phi;", "φ")
            strRes = strRes.Replace("&chi;", "χ")
            strRes = strRes.Replace("&psi;", "ψ")
            strRes = strRes.Replace("&omega;", "ω")
            strRes = strRes.Replace("&thetasym;", "ϑ")
            strRes = strRes.Replace("&upsih;", "ϒ")
            strRes = strRes.Replace("&piv;", "ϖ")
            strRes = strRes.Replace("&OElig;", "Œ")
            strRes = strRes.Replace("&oelig;", "œ")
            strRes = strRes.Replace("&Scaron;", "Š")
            strRes = strRes.Replace("&scaron;", "š")
            strRes = strRes.Replace("&Yuml;", "Ÿ")
            strRes = strRes.Replace("&circ;", "ˆ")
            strRes = strRes.Replace("&tilde;", "˜")
        End If
        strRes = strRes.Replace("&amp;", "&")

        Return (strRes)
    End Function

    ''' <summary>
    ''' Writes dalrelio.rss from the parrstrRSS records up to EOF, leaving out the feed keyed SkipID
    ''' when one is given: RSSAddWin writes every record, FavEditWin all but a deleted feed.
    ''' </summary>
    Public Sub WriteRSSFile(Optional ByVal SkipID As String = Nothing)
        Dim j As Integer
        Dim strRSSFilename As String = ""
        Dim strRSSData As String = ""

        strRSSFilename = pstrDataFolder & "\dalrelio.rss"

        ' The current list is renamed to dalrelio.rss.bak before the new one is written, replacing
        ' any earlier backup, so one previous version is kept.
        If pclsFS.CheckFile(strRSSFilename) = True Then
            If pclsFS.CheckFile(strRSSFilename & ".bak") = True Then
                Call pclsFS.DeleteFile(strRSSFilename & ".bak", clsFileSystem.FILEDELETEMODE.NoMessage)
            End If

            Rename(strRSSFilename, strRSSFilename & ".bak")
        End If

        strRSSData = ""

        'ﾌｧｲﾙの内容を新しく作る
        For j = 0 To UBound(parrstrRSS)
            ' Records are written in index order up to the "EOF" record, so this relies on
            ' ReadRSSItem having filled parrstrRSS and written that marker.
            If parrstrRSS(j).ID = "EOF" Then
                Exit For
            End If

            ' With SkipID left as Nothing every record is written. Otherwise only the one record
            ' whose ID equals SkipID is left out, which is a single line.
            If SkipID Is Nothing OrElse parrstrRSS(j).ID <> SkipID Then
                strRSSData = strRSSData & parrstrRSS(j).SRC & vbCrLf
            End If
        Next

        ' Every trailing CRLF is stripped. This also drops trailing records with an empty SRC,
        ' such as the empty last element that ReadRSSItem keeps.
        Do
            If vbCrLf <> Microsoft.VisualBasic.Right(strRSSData, 2) Then
                Exit Do
            End If

            strRSSData = Mid(strRSSData, 1, Len(strRSSData) - 2)
        Loop

        ' The list is written as UTF-8, the encoding ReadRSSItem converts the file to.
        Call pclsFS.TextFileWrite(strRSSFilename, strRSSData, False, clsFileSystem.FILEENCODETYPE.UTF8)
    End Sub
End Module
