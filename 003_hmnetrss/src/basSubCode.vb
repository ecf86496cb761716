''' <summary>
''' Builds HTML list items for feed entries and cleans feed text: Main fills the module-level fields
''' with two COM objects and a saved view option, and the helpers encode entries, normalise feed
''' date strings to "yyyy/MM/dd HH:mm", and strip line breaks and CDATA markers. Until Main runs,
''' the objects are Nothing and the option is 0. The helpers keep no state and can be called in any
''' order.
''' </summary>
Module basSubCode

    Public pclsFS As New clsFileSystem
    Public pobjAST_HM As Object = Nothing
    Public pobjAST_HE As Object = Nothing
    Public pintRSSItemViewOpt As Integer = 0

    Public Sub Main()

        ' Any failure is skipped, such as an unregistered COM class or a non-numeric saved value,
        ' and the affected field stays at Nothing or 0.
        On Error Resume Next

        pobjAST_HM = CreateObject("hmnetast.hidemaru")
        pobjAST_HE = CreateObject("hmnetast.dalrelio")
        pintRSSItemViewOpt = GetSetting(My.Application.Info.Title, "Config", "RSSItemViewOpt", "0")

    End Sub

    ''' <summary>
    ''' Each value is HTML-encoded and the URL is wrapped in double quotes for the HREF attribute.
    ''' ViewMode 0 puts the date before the link, 1 puts it after, 2 leaves it out, and any other
    ''' value acts as 0. A title of "A&amp;B" comes out as "A&amp;amp;B".
    ''' </summary>
    Public Function MakeRssItem(ByVal ViewMode As Short, ByVal ItemTitle As String, ByVal ItemDate As String, ByVal ItemURL As String) As String
        ItemTitle = System.Net.WebUtility.HtmlEncode(ItemTitle)
        ItemDate = System.Net.WebUtility.HtmlEncode(ItemDate)
        ItemURL = """" & System.Net.WebUtility.HtmlEncode(ItemURL) & """"
        Select Case ViewMode
            Case 0
                Return "<LI>[" & ItemDate & "] <A HREF=" & ItemURL & ">" & ItemTitle & "</A>" & vbCrLf
            Case 1
                Return "<LI><A HREF=" & ItemURL & ">" & ItemTitle & "</A> [" & ItemDate & "]" & vbCrLf
            Case 2
                Return "<LI><A HREF=" & ItemURL & ">" & ItemTitle & "</A>" & vbCrLf
            Case Else
                Return "<LI>[" & ItemDate & "] <A HREF=" & ItemURL & ">" & ItemTitle & "</A>" & vbCrLf
        End Select
    End Function

    Public Function CDateTime(ByVal ADate As String) As String

        Dim wstr As String = ""
        Dim ix As Integer = 0
        Dim j As Integer = 0
        Dim ampm As String = ""

        wstr = LCase(ADate)

        ' Lower-casing first lets the patterns use only [a-z]. The first three patterns drop a
        ' leading weekday and its comma. The others turn the character at position 11, right after
        ' the date, into a space so CDate can read date and time together.
        If wstr Like "[a-z][a-z][a-z],*[0-9]*[a-z][a-z][a-z]* [0-2][0-9][0-9][0-9]*:*:*" Then
            '12345678901234567890123456789
            'Thu, 05 Jan 2006 23:42:03 JST
            wstr = Mid(wstr, 5)
        ElseIf wstr Like "[a-z][a-z][a-z] ,*[0-9] [a-z][a-z][a-z]* [0-2][0-9][0-9][0-9]*:*:*" Then
            '12345678901234567890123456789
            'Thu , 09 Dec 2010 16:01:42 GMT
            wstr = Mid(wstr, 6)
        ElseIf wstr Like "[a-z][a-z][a-z],*[0-9] [a-z][a-z][a-z]* [0-2][0-9][0-9][0-9]" Then
            '12345678901234567890
            'TUE,09 NOV 2004 00:00 AM
            wstr = Mid(wstr, 5)
        ElseIf wstr Like "[1-2][0-9][0-9][0-9]-[0-1][0-9]-[0-3][0-9][a-z]*:*" Then
            '12345678901234567890
            '2005-10-01Ta22:14:01
            Mid(wstr, 11, 1) = " "
        ElseIf wstr Like "[1-2][0-9][0-9][0-9]-[0-1][0-9]-[0-3][0-9]-[0-2][0-9]:[0-5][0-9]*" Then
            '12345678901234567890
            '2006-09-30-01:10
            Mid(wstr, 11, 1) = " "
        ElseIf wstr Like "[1-2][0-9][0-9][0-9]-[0-1][0-9]-[0-3][0-9] [0-2][0-9]:[0-5][0-9]*" Then
            '12345678901234567890
            '2006-09-30 01:10:00
            Mid(wstr, 11, 1) = " "
        ElseIf wstr Like "[1-2][0-9][0-9][0-9]/[0-1][0-9]/[0-3][0-9] [0-2][0-9]:[0-5][0-9]*" Then
            '12345678901234567890
            '2011/09/18 20:00:00 +0900
            Mid(wstr, 11, 1) = " "
        End If

        ' Cuts everything after the digits that follow the last colon, so a zone name is dropped,
        ' but an am or pm marker there is kept and added back.
        ' A "+hh:mm" or "-hh:mm" offset is cut at its colon and the text is scanned again. The
        ' offset is removed and never applied to the time.
        ix = InStrRev(wstr, ":")
        If ix <> 0 Then
            j = ix
            Do
                j = j + 1
                ' Past the end of the text Mid returns an empty string, which is not a digit, so
                ' the scan always stops at the end.
                If Mid(wstr, j, 1) Like "[0-9]" Then
                Else
                    If (LTrim(Mid(wstr, j)) & " ") Like "[ap]m *" Then ampm = " " & Left(LTrim(Mid(wstr, j)), 2)
                    wstr = Mid(wstr, 1, j - 1)
                    ' A "+" anywhere, or a "-" after the first colon, repeats the cut from the
                    ' previous colon; hyphens before that colon belong to the date. "2005-10-01
                    ' 22:14:01+09:00" becomes "2005-10-01 22:14:01+09" and then "2005-10-01
                    ' 22:14:01".
                    If 0 = InStr(1, wstr, "+", CompareMethod.Text) Then
                        j = InStr(1, wstr, ":", CompareMethod.Text)
                        If 0 <> InStr(1, Mid(wstr, j), "-", CompareMethod.Text) Then
                        Else
                            Exit Do
                        End If
                    End If
                    wstr = Mid(wstr, 1, ix - 1)
                    ix = InStrRev(wstr, ":")
                    j = ix
                End If
            Loop
        End If

        wstr = wstr & ampm

        ' CDate raises an error on text it cannot read, and nothing here catches it.
        Return Format(CDate(wstr), "yyyy/MM/dd HH:mm")

    End Function

    Public Function CutCRLF(ByVal TargetString As String) As String

        Dim wstr As String = ""

        wstr = TargetString
        ' CR and LF are removed with nothing put in their place, so "a", CR, LF, "b" becomes "ab"
        ' with the lines joined.
        wstr = wstr.Replace(vbCr, "")
        wstr = wstr.Replace(vbLf, "")

        Return wstr

    End Function

    Public Function CutCDATA(ByVal ABuf As String) As String

        Dim wstr As String = ""
        Dim ix As Integer = 0

        wstr = ABuf
        ' Removes the first "<![CDATA[" and then the first "]]" in what remains. When exactly one
        ' character follows "]]", that character is dropped too, so "x<![CDATA[abc]]>" gives
        ' "xabc".
        ix = InStr(1, wstr, "<![CDATA[", CompareMethod.Text)
        Select Case ix
            Case 0
            Case 1
                wstr = Mid(wstr, ix + Len("<![CDATA["))
            Case Else
                wstr = Mid(wstr, 1, ix - 1) & Mid(wstr, ix + Len("<![CDATA["))
        End Select

        ix = InStr(1, wstr, "]]", CompareMethod.Text)
        If 0 = ix Then
        Else
            If Len(wstr) - Len("]]") = ix Then
                wstr = Mid(wstr, 1, ix - 1)
            Else
                wstr = Mid(wstr, 1, ix - 1) & Mid(wstr, ix + Len("]]"))
            End If
        End If

        Return wstr

    End Function

End Module
