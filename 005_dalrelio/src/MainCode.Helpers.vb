' Shared helpers for the main forms: they put images into an ImageList without duplicating keys,
' build the favorites tree icons from shell icons and an embedded resource, color tree nodes from
' the EnvValue settings, expand an escaped "\n" macro, sort arrays in place and repaint toolbar
' controls. EnvValue must be assigned before nodes are colored, and pfrmToolbarWin before the
' toolbar refresh. The icon builder goes through the duplicate-checking add, so it can run again
' on the same ImageList without adding second copies.
Partial Module MainCode

    '環境設定オブジェクト.
    Public EnvValue As ENV
    Public pfrmToolbarWin As ToolbarWin

    ''' <summary>
    ''' ImageListにイメージを追加
    ''' </summary>
    Public Function AddImage(ImageControl As ImageList, ImageKey As String, ImageObject As Object) As Boolean
        On Error Resume Next
        Dim Ri As Integer
        ' Linear scan over existing keys; a key already present returns False without adding, so
        ' the first image stored under a key is kept.
        For Ri = 0 To ImageControl.Images.Count - 1
            If ImageControl.Images.Keys(Ri) = ImageKey Then
                AddImage = False
                Exit Function
            End If
        Next
        ImageControl.Images.Add(ImageKey, ImageObject)
        AddImage = True
    End Function

    ''' <summary>
    ''' The side pane's and FavEditWin's tree images, the same, in the same order, as FavAddWin and
    ''' FavMoveWin: closed folder, open folder, "ICON:HTML", "ICON:RSS".
    ''' </summary>
    Public Sub SetFavImage(ImageControl As ImageList)
        Dim aIcon As System.Drawing.Icon = Nothing
        Dim strDummyFilePath As String = ""

        ' Closed and open folder icons of the program folder are keyed by their icon handle, so
        ' AddImage skips a handle that is already stored.
        aIcon = pclsSYS.GetIcon(pstrMyPath & "\", clsSystem.SHGFI.SHGFI_ICON Or clsSystem.SHGFI.SHGFI_SMALLICON)
        AddImage(ImageControl, "ICON:" & aIcon.Handle.ToString, aIcon)
        aIcon = pclsSYS.GetIcon(pstrMyPath & "\", clsSystem.SHGFI.SHGFI_ICON Or clsSystem.SHGFI.SHGFI_OPENICON Or clsSystem.SHGFI.SHGFI_SMALLICON)
        AddImage(ImageControl, "ICON:" & aIcon.Handle.ToString, aIcon)

        ' The shell looks up the icon of a real file, so a dummy HTML file is written first to get
        ' the icon tied to that extension.
        strDummyFilePath = pstrTempDir & "\temp.html"
        pclsFS.TextFileWrite(strDummyFilePath, "<html>tempfile</html>", False, clsFileSystem.FILEENCODETYPE.SHIFTJIS)
        aIcon = pclsSYS.GetIcon(strDummyFilePath, clsSystem.SHGFI.SHGFI_ICON Or clsSystem.SHGFI.SHGFI_SMALLICON)
        AddImage(ImageControl, "ICON:HTML", aIcon)

        AddImage(ImageControl, "ICON:RSS", My.Resources.ico101.ToBitmap)
    End Sub

    '
    '   機能    お気に入り及び環境設定ツリーのBackColor及びForeColor設定
    '
    Public Sub SetNodeColor(TreeCtl As TreeView, ANode As TreeNode)
        On Error Resume Next
        If TreeCtl Is Nothing Then Exit Sub
        If ANode Is Nothing Then Exit Sub
        ' Colors are set only for FavWin trees and for TreeView1 on SetupEnvWin; nodes in any
        ' other tree keep their colors.
        Select Case TreeCtl.FindForm().Name
            Case "FavWin"
                ANode.BackColor = ColorTranslator.FromOle(EnvValue.FavTreeBackColor)
                ANode.ForeColor = ColorTranslator.FromOle(EnvValue.FavTreeForeColor)
            Case "SetupEnvWin"
                Select Case TreeCtl.Name
                    Case "TreeView1"
                        ANode.BackColor = ColorTranslator.FromOle(EnvValue.FavTreeBackColor)
                        ANode.ForeColor = ColorTranslator.FromOle(EnvValue.FavTreeForeColor)
                End Select
        End Select
    End Sub

    Public Function ConvMacro(BaseString As String, OldString As String, NewString As String) As String
        Dim Wp, lp, st, bp As Integer
        Dim tStr As String
        ' Only the "\n" to CRLF case honors escaping: in "a\nb" the match at 2 becomes "a" & CRLF
        ' & "b", while in "a\\nb" the match at 3 follows a backslash, so it is kept and the search
        ' resumes at 5.
        If LCase(OldString) = "\n" And NewString = vbCrLf Then
            tStr = BaseString
            st = Len(OldString)
            bp = 1
            Do While True
                Wp = InStr(bp, tStr, OldString, CompareMethod.Text)
                ' Stops when nothing more is found or the same position repeats.
                If Wp = lp Or Wp = 0 Then Exit Do
                lp = Wp
                If Wp > 1 AndAlso "\" = Mid(tStr, Wp - 1, 1) Then
                    bp = Wp + st
                Else
                    tStr = Left(tStr, Wp - 1) + NewString + Mid(tStr, Wp + st)
                End If
            Loop
            ConvMacro = tStr
        Else
            ' Every other case is a plain case-insensitive replace.
            ConvMacro = Replace(BaseString, OldString, NewString, , , CompareMethod.Text)
        End If
    End Function

    ''' <summary>
    ''' Sorts the array in place between its bounds; the return value is never set.
    ''' </summary>
    Public Function QuickSortV(ByRef garArray As Object, Optional garAsc As Boolean = True) As Integer
        Call QuickSortSub(garArray, LBound(garArray), UBound(garArray), garAsc)
    End Function
    Private Function QuickSortSub(ByRef garArray As Object, ByVal garFrom As Integer, _
    ByVal garTo As Integer, ByVal garAsc As Boolean) As Integer
        Dim i As Integer = 0, j As Integer, IVTTV As Object
        If garFrom >= garTo Then Exit Function

        i = garFrom
        ' The first element is the pivot; i tracks its position while smaller elements (or larger
        ' ones when descending, since IIf swaps the operands) move to its left.
        IVTTV = garArray(garFrom)
        For j = garFrom + 1 To garTo
            If IIf(garAsc, garArray(j), IVTTV) < IIf(garAsc, IVTTV, garArray(j)) Then
                If j > i + 1 Then
                    ' Moves the pivot one slot right, then puts element j into the pivot's old
                    ' slot.
                    Swap(garArray(i), garArray(i + 1)) : Call Swap(garArray(j), garArray(i))
                Else
                    Swap(garArray(j), garArray(i))
                End If
                i = i + 1
            End If
        Next
        ' The pivot now sits at i, so each side is sorted without it.
        Call QuickSortSub(garArray, garFrom, i - 1, garAsc)
        Call QuickSortSub(garArray, i + 1, garTo, garAsc)
    End Function
    Private Function Swap(ByRef garVal1 As Object, ByRef garVal2 As Object) As Integer
        Dim IVTTV As Object = garVal1
        garVal1 = garVal2 : garVal2 = IVTTV
    End Function

    Public Sub RefreshControl(Optional Mode As Integer = 0)
        Dim frmid As Form
        On Error Resume Next
        Select Case Mode
            Case 0
                frmid = GetFormObject(0, "ToolbarWin")
                If frmid Is Nothing Then Exit Sub
                With pfrmToolbarWin
                    .TBPanel.Refresh()
                    ' Hiding and re-showing the bar forces a redraw; a marquee bar is left
                    ' untouched.
                    If .HPBar.Style <> Windows.Forms.ProgressBarStyle.Marquee Then
                        .HPBar.Visible = False : .HPBar.Visible = True
                    End If
                End With
            Case 1
                frmid = GetFormObject(0, "FavWin")
                If frmid Is Nothing Then Exit Sub
            Case 2
                frmid = GetFormObject(0, "FavWin")
        End Select
    End Sub
End Module
