' Saves the settings form's values when OK is clicked and brings the running program in line with
' them. OkKey_Click first runs CheckSetupValue and stops if it fails. Otherwise it writes each
' setting through the shared pclsREG object to the current user's registry and at once reads it
' back into the global EnvValue. That way EnvValue holds what was stored, with the read default
' and any clamp applied; several values are deleted rather than written when they match a default,
' so the read-back supplies that default. pclsREG's HKEY and SubKey are shared state switched
' between sections, so each block relies on the subkey set before it. Finally an open dialog
' window and favourites window are updated or reloaded, and the form closes.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class SetupEnvWin
    Inherits System.Windows.Forms.Form

    Private Sub OkKey_Click(sender As Object, e As EventArgs) Handles OkKey.Click
        Dim intRecNo As Integer
        Dim intRet As Integer
        Dim intORF As Integer
        Dim strAgentName As String
        Dim iLoop As Integer
        Dim varHTTPKeyValue As String
        Dim ArrHTTPKeyValue() As String
        Dim intOldFavType As Integer

        ' Validation runs before any registry write, so a failed check leaves every stored setting
        ' untouched and the form stays open.
        If CheckSetupValue() = False Then Exit Sub

        ' Every SetValue, GetValue and DeleteKey below acts on this subkey until SubKey is
        ' reassigned in the HTML export section.
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = "Software\Evdeza\DalreLio\Config"
        ' The shortcut globals get fixed values here rather than values from the form, so OK
        ' always resets them to these pairs.
        pstrKey_HostProp = "70:2"
        pstrKey_Connect = "65:2"
        pstrKey_DisConnect = "75:2"
        pstrKey_AddFolder = "77:2"
        pstrKey_Delete = "46:0"
        pstrKey_Setup = "83:2"
        pstrKey_View = "86:2"
        pstrKey_Reload = "82:2"
        pstrKey_Help = "112:0"
        pstrKey_Rename = "113:0"
        pstrKey_HostProp = "70:2"
        pstrKey_Permission = "80:2"

        ' An empty address deletes the value, so the read-back that follows gives EnvValue an
        ' empty string instead of a stale address.
        If MailAddress.Text = "" Then
            pclsREG.DeleteKey("MailAddress")
        Else
            pclsREG.SetValue("MailAddress", MailAddress.Text)
        End If
        pclsREG.GetValue("MailAddress", "", EnvValue.MailAddress)

        pclsREG.SetValue("FolderViewOpt", CInt(FolderViewOpt.CheckState))
        pclsREG.GetValue("FolderViewOpt", 0, EnvValue.FolderViewOpt)
        pclsREG.SetValue("ConnectOpt", CInt(ConnectOpt.CheckState))
        pclsREG.GetValue("ConnectOpt", 1, EnvValue.ConnectOpt)
        'V2.46L99④↓
        pclsREG.SetValue("TransferBufferSizeOpt", Convert.ToInt32(TransferBufferSizeOpt.Value))
        'V2.46L99④↑
        'V2.40L99①↓
        pclsREG.GetValue("TransferBufferSizeOpt", 1024, EnvValue.TransferBufferSize)
        ' The stored size is clamped after reading, so EnvValue stays in range even if the
        ' registry holds something else: a stored 20 becomes 32, and 6000 becomes 5120.
        If EnvValue.TransferBufferSize < 32 Then
            EnvValue.TransferBufferSize = 32
        ElseIf EnvValue.TransferBufferSize > 5120 Then
            EnvValue.TransferBufferSize = 5120
        End If
        'V2.40L99①↑
        pclsREG.SetValue("DBProxyOpt", CInt(DBProxyOpt.CheckState))
        pclsREG.GetValue("DBProxyOpt", False, EnvValue.DBProxyOpt)
        pclsREG.SetValue("SDProxyOpt", CInt(SDProxyOpt.CheckState))
        pclsREG.GetValue("SDProxyOpt", False, EnvValue.SDProxyOpt)
        ' The check box is saved under the key name "CasheOpt", and the read-back on the same name
        ' defaults to True when the value is absent.
        If Cacheopt.Checked = True Then
            pclsREG.SetValue("CasheOpt", True)
        Else
            pclsREG.SetValue("CasheOpt", False)
        End If
        If COpt.Checked = True Then
            pclsREG.SetValue("COpt", True)
        Else
            pclsREG.SetValue("COpt", False)
        End If

        pclsREG.GetValue("CasheOpt", True, EnvValue.CACHE_Flg)
        pclsREG.GetValue("COpt", False, EnvValue.CACHEKill_Flg)
        If ProxyUserName.Text = "" Then
            pclsREG.DeleteKey("ProxyUserName")
        Else
            pclsREG.SetValue("ProxyUserName", ProxyUserName.Text)
        End If
        If ProxyPassword.Text = "" Then
            pclsREG.DeleteKey("ProxyHostKey")
        Else
            ' The password is stored encoded through ConvPassword2 under "ProxyHostKey", and an
            ' empty box deletes it.
            pclsREG.SetValue("ProxyHostKey", pclsSYS.ConvPassword2(ProxyPassword.Text, clsSystem.CPCM.ENCODE))
        End If
        pclsREG.SetValue("ImgShowOpt", CInt(ImgShowOpt.CheckState))
        'V2.43L37①↓
        pclsREG.SetValue("FirstFocusOpt", CInt(FirstFocusOpt.CheckState))
        pclsREG.GetValue("FirstFocusOpt", 0, EnvValue.FirstFocusOpt)
        'V2.43L37①↑
        pclsREG.SetValue("HttpTimeOutTime", Me.HttpTimeOutTime.Value)
        'V2.49L13①↓
        strAgentName = pstrMyName & " " & pintVer & "." & pintVer2 & pintVer3
        If AgentName.Text = "" Then
            pclsREG.DeleteKey("AgentName")
        Else
            If AgentName.Text <> strAgentName Then
                pclsREG.SetValue("AgentName", AgentName.Text)
            Else
                pclsREG.DeleteKey("AgentName")
            End If
        End If
        'V2.49L13①↑

        'V2.46L32①↓
        pclsREG.GetValue("ProxyUserName", "", EnvValue.ProxyUserName)
        ' The encoded value read here is decoded right after, so EnvValue.ProxyPassword holds
        ' plain text while the registry keeps only the encoded form.
        pclsREG.GetValue("ProxyHostKey", "", EnvValue.ProxyPassword)
        'V2.49L14②↓
        EnvValue.ProxyPassword = ConvPassword(EnvValue.ProxyPassword, CPCM.DECODE)
        'V2.49L14②↑
        EnvValue.SeaURLOpt = 1
        'V2.46L32①↑

        pclsREG.GetValue("ImgShowOpt", 0, EnvValue.ImgShowOpt)
        ' The timeout defaults to 15 when absent and is clamped to 10..300, so a stored 5 becomes
        ' 10.
        pclsREG.GetValue("HttpTimeOutTime", 15, EnvValue.HttpTimeOutTime)
        If EnvValue.HttpTimeOutTime < 10 Then
            EnvValue.HttpTimeOutTime = 10
        ElseIf EnvValue.HttpTimeOutTime > 300 Then
            EnvValue.HttpTimeOutTime = 300
        End If

        'V2.49L13②↓
        pclsREG.GetValue("AgentName", "", EnvValue.AgentName)
        ' The name is trimmed, and when blank it is rebuilt from pstrMyName and the version
        ' numbers the same way as strAgentName above. pintVer2 and pintVer3 are joined with no
        ' separator, so with 2, 5 and 4 the suffix reads "2.54".
        EnvValue.AgentName = Trim(EnvValue.AgentName)
        If EnvValue.AgentName = "" Then
            EnvValue.AgentName = pstrMyName & " " & pintVer & "." & pintVer2 & pintVer3
        End If
        'V2.49L13②↑

        'V2.47L21①↓
        'V2.54L01◆↓
        If FavTypeOpt0.Checked = True Then
            pclsREG.SetValue("FavType", CInt(0))
        ElseIf FavTypeOpt1.Checked = True Then
            pclsREG.SetValue("FavType", CInt(1))
            pclsREG.SetValue("FavFilePath", FFBMPath.Text)
        ElseIf FavTypeOpt2.Checked = True Then
            pclsREG.SetValue("FavType", CInt(2))
            pclsREG.SetValue("FavFilePath", OPBMPath.Text)
        ElseIf FavTypeOpt3.Checked = True Then
            pclsREG.SetValue("FavType", CInt(3))
            pclsREG.SetValue("FavSubType", CInt(EtcFavType.SelectedIndex))
            pclsREG.SetValue("FavFilePath", EtcFavPath.Text)
        Else
            pclsREG.SetValue("FavType", CInt(0))
        End If
        ' The favourites type is captured before the read-back overwrites it; the
        ' favourites-window code below compares it with the new type to decide whether to reload
        ' the tree.
        intOldFavType = EnvValue.FavType
        pclsREG.GetValue("FavType", 0, EnvValue.FavType)
        pclsREG.GetValue("FavSubType", 0, EnvValue.FavSubType)
        'V2.54L01◆↑
        pclsREG.GetValue("FavFilePath", "", EnvValue.FavFilePath)
        'V2.47L21①↑

        'V2.51L01◆↓
        If SeaSiteList.SelectedIndex = 0 Then
            ' The four list positions map to stored record numbers 1, 3, 5 and 7: index 2 stores
            ' 5, and any other index, including -1 when nothing is selected, stores 7.
            intRecNo = 1
        ElseIf SeaSiteList.SelectedIndex = 1 Then
            intRecNo = 3
        ElseIf SeaSiteList.SelectedIndex = 2 Then
            intRecNo = 5
        Else
            intRecNo = 7
        End If
        pclsREG.SetValue("SearchSite", intRecNo)
        pclsREG.SetValue("SearchSiteOpt", CInt(SeaSiteOpt.CheckState))
        pclsREG.SetValue("SearchSiteURL", SeaSiteURL.Text)
        pclsREG.SetValue("SearchSiteCharset", SeaSiteCharset.SelectedIndex)
        pclsREG.GetValue("SearchSite", 0, EnvValue.SearchSite)
        pclsREG.GetValue("SearchSiteOpt", 0, EnvValue.SearchSiteOpt)
        pclsREG.GetValue("SearchSiteURL", "", EnvValue.SearchSiteURL)
        pclsREG.GetValue("SearchSiteCharset", 0, EnvValue.SearchSiteCharset)
        'V2.51L01◆↑

        'V2.49L15②↓
        If RSSGetItemCount.Value <= 10 Then
            ' The control itself is clamped before saving, comparing Value for the low end and the
            ' parsed Text for the high end, so a value of 8 becomes 10. The read-back is then
            ' clamped to 10..100 again.
            RSSGetItemCount.Value = 10
        ElseIf Val(Trim(RSSGetItemCount.Text)) > 100 Then
            RSSGetItemCount.Value = 100
        End If
        pclsREG.SetValue("RSSGetItemCount", RSSGetItemCount.Value)
        pclsREG.GetValue("RSSGetItemCount", 30, EnvValue.RSSGetItemCount)
        If EnvValue.RSSGetItemCount < 10 Then
            EnvValue.RSSGetItemCount = 10
        ElseIf EnvValue.RSSGetItemCount > 100 Then
            EnvValue.RSSGetItemCount = 100
        End If
        'V2.49L15②↑
        'V2.49L16②↓
        pclsREG.SetValue("RSSItemViewOpt", RssItemViewOpt.SelectedIndex)
        pclsREG.GetValue("RSSItemViewOpt", 0, EnvValue.RssItemViewOpt)
        'V2.49L16②↑
        'V2.49L18◆↓
        pclsREG.SetValue("RSSReadOpt", CInt(RSSReadOpt.CheckState))
        ' The check state is stored as an integer, read into intRet and turned into a Boolean, so
        ' any nonzero stored value means True.
        pclsREG.GetValue("RSSReadOpt", 0, intRet)
        If intRet = 0 Then
            EnvValue.RSSReadOpt = False
        Else
            EnvValue.RSSReadOpt = True
        End If
        'V2.49L18◆↑

        If FontName.Text = EnvTree.Font.Name Then
            ' When the chosen font matches EnvTree's font the value is deleted, and the read-back
            ' falls to EnvTree.Font.Name as its default.
            pclsREG.DeleteKey("FavTreeFontName")
        Else
            pclsREG.SetValue("FavTreeFontName", FontName.Text)
        End If
        pclsREG.GetValue("FavTreeFontName", EnvTree.Font.Name, EnvValue.FavTreeFontName)

        ' A size equal to EnvTree's size deletes the key; the read-back then defaults to
        ' EnvTree.Font.Size and is clamped to 6..100, so a stored 3 becomes 6.
        If System.Convert.ToSingle(FontSize.Value) = EnvTree.Font.SizeInPoints Then
            pclsREG.DeleteKey("FavTreeFontSize")
        Else
            pclsREG.SetValue("FavTreeFontSize", FontSize.Value)
        End If
        pclsREG.GetValue("FavTreeFontSize", EnvTree.Font.Size, EnvValue.FavTreeFontSize)
        If EnvValue.FavTreeFontSize < 6 Then
            EnvValue.FavTreeFontSize = 6
        ElseIf EnvValue.FavTreeFontSize > 100 Then
            EnvValue.FavTreeFontSize = 100
        End If

        intORF = 0
        ' Colours are stored as OLE integers, which keep the red byte lowest; pure red converts to
        ' 255. When a swatch shows its system default colour, the value is deleted instead.
        If FT_BCKey.BackColor = System.Drawing.SystemColors.Window Then
            pclsREG.DeleteKey("FavTreeBackColor")
        Else
            intORF = System.Drawing.ColorTranslator.ToOle(FT_BCKey.BackColor)
            pclsREG.SetValue("FavTreeBackColor", intORF)
        End If
        ' When the colour value is absent, the default comes from GetSystemColor for the matching
        ' system colour, so a deleted key yields the current system colour.
        pclsREG.GetValue("FavTreeBackColor", pclsOF.GetSystemColor(clsOldFunction.SystemColorIndexConst.COLOR_WINDOW), EnvValue.FavTreeBackColor)
        'V2.53L15☆↓
        If FT_FCKey.BackColor = System.Drawing.SystemColors.WindowText Then
            pclsREG.DeleteKey("FavTreeForeColor")
        Else
            'V2.53L26☆↓
            intORF = System.Drawing.ColorTranslator.ToOle(FT_FCKey.BackColor)
            pclsREG.SetValue("FavTreeForeColor", intORF)
            'V2.53L26☆↑
        End If
        pclsREG.GetValue("FavTreeForeColor", pclsOF.GetSystemColor(clsOldFunction.SystemColorIndexConst.COLOR_WINDOWTEXT), EnvValue.FavTreeForeColor)
        'V2.53L15☆↑

        If FT_SBCKey.BackColor = System.Drawing.SystemColors.Highlight Then
            pclsREG.DeleteKey("FavTreeSelectBackColor")
        Else
            pclsREG.SetValue("FavTreeSelectBackColor", System.Drawing.ColorTranslator.ToOle(FT_SBCKey.BackColor))
        End If
        pclsREG.GetValue("FavTreeSelectBackColor", pclsOF.GetSystemColor(clsOldFunction.SystemColorIndexConst.COLOR_HIGHLIGHT), EnvValue.FavTreeSelectBackColor)
        'V2.53L15☆↓
        If FT_SFCKey.BackColor = System.Drawing.SystemColors.HighlightText Then
            pclsREG.DeleteKey("FavTreeSelectForeColor")
        Else
            pclsREG.SetValue("FavTreeSelectForeColor", System.Drawing.ColorTranslator.ToOle(FT_SFCKey.BackColor))
        End If
        pclsREG.GetValue("FavTreeSelectForeColor", pclsOF.GetSystemColor(clsOldFunction.SystemColorIndexConst.COLOR_HIGHLIGHTTEXT), EnvValue.FavTreeSelectForeColor)
        'V2.53L15☆↑

        'V2.54L01◆↓
        If FT_SBCKey2.BackColor = System.Drawing.SystemColors.Control Then
            ' The second selection pair is compared against the Control and ControlText system
            ' colours and reads back with the button-face and window-text defaults.
            pclsREG.DeleteKey("FavTreeSelectBackColor2")
        Else
            pclsREG.SetValue("FavTreeSelectBackColor2", System.Drawing.ColorTranslator.ToOle(FT_SBCKey2.BackColor))
        End If
        pclsREG.GetValue("FavTreeSelectBackColor2", pclsOF.GetSystemColor(clsOldFunction.SystemColorIndexConst.COLOR_BTNFACE), EnvValue.FavTreeSelectBackColor2)
        If FT_SFCKey2.BackColor = System.Drawing.SystemColors.ControlText Then
            pclsREG.DeleteKey("FavTreeSelectForeColor2")
        Else
            pclsREG.SetValue("FavTreeSelectForeColor2", System.Drawing.ColorTranslator.ToOle(FT_SFCKey2.BackColor))
        End If
        pclsREG.GetValue("FavTreeSelectForeColor2", pclsOF.GetSystemColor(clsOldFunction.SystemColorIndexConst.COLOR_WINDOWTEXT), EnvValue.FavTreeSelectForeColor2)
        'V2.54L01◆↑

        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = "Software\Evdeza\DalreLio"
        ' The whole HTMLExpDll subkey is dropped and rebuilt, so rows removed from the list do not
        ' survive as old numbered values.
        pclsREG.DeleteSubKey("HTMLExpDll")
        pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
        pclsREG.SubKey = "Software\Evdeza\DalreLio\HTMLExpDll"
        'V2.48L14①↓
        For intRecNo = 0 To HTMLDLLList.Items.Count - 1
            ' Values are named "1", "2" and so on in list order. Each value joins the name column
            ' and the path column with Chr(1), so the first row with name A and path P stores A,
            ' Chr(1), P under "1".
            pclsREG.SetValue(CType((intRecNo + 1), String), HTMLDLLList.Items.Item(intRecNo).Text & Chr(1) & HTMLDLLPathList.Items.Item(intRecNo).Text)
        Next
        'V2.48L14①↑

        '●20160707↓
        iLoop = 0
        '●20160707↑
        varHTTPKeyValue = ""
        ArrHTTPKeyValue = Nothing
        ' Each item's Name, read from its second character on, is parsed as an integer index into
        ' EnvValue.HTTPKeyValue. The array is therefore filled by that index rather than by list
        ' position.
        For intRecNo = 0 To HTTPKeyList.Items.Count - 1
            'V2.53L01☆↓
            iLoop = CType(Mid(HTTPKeyList.Items.Item(intRecNo).Name, 2), Integer)
            'V2.53L01☆↑
            EnvValue.HTTPKeyValue(iLoop) = HTTPKeyList.Items.Item(intRecNo).Checked
        Next
        '●20160707↓
        For intRecNo = 0 To HTTPKeyList.Items.Count
            ' The flags are serialised as "1" or "0", each followed by a comma, for indexes
            ' starting at 0. For example, True, False, True builds "1,0,1,", and the trailing
            ' comma is cut below to give "1,0,1".
            If EnvValue.HTTPKeyValue(intRecNo) = True Then
                varHTTPKeyValue = varHTTPKeyValue & "1" & ","
            Else
                varHTTPKeyValue = varHTTPKeyValue & "0" & ","
            End If
        Next
        If VB.Right(varHTTPKeyValue, 1) = "," Then
            varHTTPKeyValue = Mid(varHTTPKeyValue, 1, Len(varHTTPKeyValue) - 1)
        End If
        '●20160707↑
        pclsREG.SubKey = "Software\Evdeza\DalreLio\Config"
        ' SubKey was switched back to Config just above, since the HTML export block left it
        ' pointing at HTMLExpDll.
        pclsREG.SetValue("HTTPKeyValue", varHTTPKeyValue)
        '●20160723↓
        pclsREG.GetValue("HTTPKeyValue", "1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1", varHTTPKeyValue)
        '●20160723↑
        ArrHTTPKeyValue = Split(varHTTPKeyValue, ",")
        ' Reading back splits the stored list on commas. Only a "0" token gives False; "1" and any
        ' other text give True.
        For intRecNo = 0 To UBound(ArrHTTPKeyValue)
            If ArrHTTPKeyValue(intRecNo) = "0" Then
                EnvValue.HTTPKeyValue(intRecNo) = False
            ElseIf ArrHTTPKeyValue(intRecNo) = "1" Then
                EnvValue.HTTPKeyValue(intRecNo) = True
            Else
                EnvValue.HTTPKeyValue(intRecNo) = True
            End If
        Next

        pclsREG.SubKey = "Software\Evdeza\DalreLio\Config"
        pclsREG.SetValue("LogOpt", CInt(LogOpt.CheckState))
        pclsREG.GetValue("LogOpt", 0, EnvValue.LogOpt)
        pclsREG.SetValue("ErrorLogOpt", CInt(ErrorLogOpt.CheckState))
        pclsREG.GetValue("ErrorLogOpt", 0, EnvValue.ErrorLogOpt)
        pclsREG.SetValue("LogDir", LogDir.Text)
        pclsREG.GetValue("LogDir", pstrDataFolder, EnvValue.LogDir)

        'V2.49L17◆↓
        If EnvValue.ErrorLogOpt = 1 Then
            ' With error logging on, pclsSD writes its error log as sk.lib.err inside the
            ' read-back log folder. Otherwise its logging is turned off.
            pclsSD.OutputLog = True
            pclsSD.ErrorLogFileName = EnvValue.LogDir & "\sk.lib.err"
        Else
            pclsSD.OutputLog = False
        End If
        'V2.49L17◆↑

        'V2.31的外ち↓
        If EnvValue.FolderViewOpt <> mintOldFV Then
            '確認Window
            If GetFormObject(0, "DialogWin") IsNot Nothing Then
                ' This runs only when the folder view option changed from mintOldFV and the dialog
                ' window exists. A value of 1 shows the tree and hides the list; any other value
                ' does the reverse, with both views sharing DirImage.
                If EnvValue.FolderViewOpt = 1 Then
                    pfrmDialogWin.DirView.Visible = False
                    With pfrmDialogWin.DirTree
                        .Visible = True
                        .ShowPlusMinus = True
                        .ShowLines = True
                        .ShowRootLines = True
                        .LabelEdit = False     'ラベルの編集フラグ
                        .FullRowSelect = False 'フルロウ選択式
                        .ImageList = pfrmDialogWin.DirImage
                    End With
                Else
                    pfrmDialogWin.DirTree.Visible = False
                    With pfrmDialogWin.DirView
                        .Visible = True
                        .LabelEdit = False        'ラベルの編集フラグ
                        .FullRowSelect = True     'フルロウ選択式
                        .SmallImageList = pfrmDialogWin.DirImage
                    End With
                End If
            End If
        End If
        'V2.31的外ち↑

        'V2.29的外↓
        If GetFormObject(0, "FavWin") IsNot Nothing Then
            ' bolChngProp records whether colour or font changed, so the tree is reloaded once at
            ' the end in the current view mode.
            Dim fntFavTree As Font = Nothing
            Dim bolChngProp As Boolean = False
            ' The three conditions cover both colours changed, only back colour changed, and only
            ' fore colour changed, each compared with the mintOrg values.
            If mintOrgFavTreeBackColor <> EnvValue.FavTreeBackColor _
                And mintOrgFavTreeForeColor <> EnvValue.FavTreeForeColor Then
                pfrmFavWin.FavTree.BackColor = System.Drawing.ColorTranslator.FromOle(EnvValue.FavTreeBackColor)
                pfrmFavWin.FavTree.ForeColor = System.Drawing.ColorTranslator.FromOle(EnvValue.FavTreeForeColor)
                bolChngProp = True
            End If
            If mintOrgFavTreeBackColor <> EnvValue.FavTreeBackColor _
                And mintOrgFavTreeForeColor = EnvValue.FavTreeForeColor Then
                pfrmFavWin.FavTree.BackColor = System.Drawing.ColorTranslator.FromOle(EnvValue.FavTreeBackColor)
                bolChngProp = True
            End If
            If mintOrgFavTreeBackColor = EnvValue.FavTreeBackColor _
                And mintOrgFavTreeForeColor <> EnvValue.FavTreeForeColor Then
                pfrmFavWin.FavTree.ForeColor = System.Drawing.ColorTranslator.FromOle(EnvValue.FavTreeForeColor)
                bolChngProp = True
            End If

            ' Name and size are applied as separate new Font objects. When both change, the size
            ' step takes the new name from the tree's font set just before.
            If mstrOrgFavTreeFontName <> EnvValue.FavTreeFontName Then
                fntFavTree = New Font(EnvValue.FavTreeFontName, pfrmFavWin.FavTree.Font.Size, pfrmFavWin.FavTree.Font.Style, pfrmFavWin.FavTree.Font.Unit, pfrmFavWin.FavTree.Font.GdiCharSet)
                pfrmFavWin.FavTree.Font = fntFavTree
                bolChngProp = True
            End If

            If mintOrgFavTreeFontSize <> EnvValue.FavTreeFontSize Then
                fntFavTree = New Font(pfrmFavWin.FavTree.Font.Name, EnvValue.FavTreeFontSize, pfrmFavWin.FavTree.Font.Style, pfrmFavWin.FavTree.Font.Unit, pfrmFavWin.FavTree.Font.GdiCharSet)
                pfrmFavWin.FavTree.Font = fntFavTree
                bolChngProp = True
            End If
            Select Case pintFavViewMode
                Case FVM.FAV
                    'V2.42L45③↓
                    If intOldFavType <> EnvValue.FavType Then
                        ' In favourites mode, a changed favourites type clears and reloads the
                        ' tree here. Type 3 reads from the stored file path; the other types need
                        ' a favourites folder.
                        pfrmFavWin.FavTree.Nodes.Clear()
                        'V2.54L01◆↓
                        If EnvValue.FavType = 3 Then
                            pstrFavPath = EnvValue.FavFilePath
                            'V2.54L01◆↑
                        Else
                            ' strAgentName is reused to hold the special Favorites folder path.
                            ' When that path is empty, the FavPath value under the HTTP\Fav subkey
                            ' is tried next.
                            strAgentName = pclsSYS.GetSpecialFolder(clsSystem.GSF.Favorites, True)
                            If strAgentName = "" Then
                                pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                                pclsREG.SubKey = "Software\Evdeza\DalreLio\HTTP\Fav"
                                pclsREG.GetValue("FavPath", "", strAgentName)
                                If strAgentName = "" Then
                                    ' With no folder from the system or the registry, the user is
                                    ' asked to pick one, starting from pstrDataFolder.
                                    MsgBox("気に入りフォルダがレジストリから取得できませんでした。", MsgBoxStyle.Critical, pstrMyName)
                                    With FBDialog
                                        .Description = "お気に入りに使用するフォルダを選択してください。"
                                        .RootFolder = Environment.SpecialFolder.Desktop
                                        .SelectedPath = pstrDataFolder
                                        .ShowNewFolderButton = True
                                        'V2.49L10①↓
                                        If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                                            'V2.49L10①↑
                                            If pclsSYS.IsX64() = True Then
                                                'V2.49L10①↓
                                                If pclsFS.CheckFileIO(.SelectedPath) = True Then
                                                    ' On a 64-bit system the chosen folder is used only
                                                    ' when CheckFileIO passes. Otherwise a message is
                                                    ' shown and pstrFavPath is left as it was.
                                                    pstrFavPath = .SelectedPath
                                                Else
                                                    MsgBox("指定されたフォルダは、ログインしているユーザ権限では" & _
                                                           "ファイルの操作ができないフォルダです。", MsgBoxStyle.Critical, pstrMyName)
                                                End If
                                                'V2.49L10①↑
                                            Else
                                                pstrFavPath = .SelectedPath
                                            End If
                                        Else
                                            ' Cancelling the folder dialog falls back to
                                            ' pstrDataFolder.
                                            pstrFavPath = pstrDataFolder
                                        End If
                                    End With
                                    ' Whatever pstrFavPath now holds is saved as FavPath, so the
                                    ' next lookup finds it in the registry.
                                    pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
                                    pclsREG.SubKey = "Software\Evdeza\DalreLio\HTTP\Fav"
                                    pclsREG.SetValue("FavPath", pstrFavPath)
                                End If
                            Else
                                ' The system Favorites folder was found, so it is used directly.
                                pstrFavPath = strAgentName
                            End If
                        End If
                        'V2.42L45③↑
                        'V2.54L01◆↓
                        basFavCode.ReadFavItem(pfrmFavWin.FavTree, Nothing, EnvValue.FavType, 0)
                        ' The tree has just been rebuilt with the new type, so the flag is cleared
                        ' to skip the second reload below.
                        bolChngProp = False
                    Else

                    End If
                Case FVM.RSS
                    ' In RSS mode, the tree is rebuilt only when the item view option differs from
                    ' mintOldRSSVT, and the flag is then cleared for the same reason.
                    If mintOldRSSVT <> EnvValue.RssItemViewOpt Then     'V2.49L16②
                        pfrmFavWin.FavTree.Nodes.Clear()
                        basRSSCode.ReadRSSItem(pfrmFavWin.FavTree, Nothing, 0, True)       'V2.52L02◆
                        bolChngProp = False
                    End If
            End Select
            ' A colour or font change alone reloads the tree in whichever of the favourites,
            ' history or RSS modes is current.
            If bolChngProp = True Then
                Select Case pintFavViewMode
                    Case FVM.FAV
                        pfrmFavWin.FavTree.Nodes.Clear()
                        If EnvValue.FavType = 3 Then
                            'V2.54L01◆↓
                            pstrFavPath = EnvValue.FavFilePath
                            'V2.54L01◆↑
                            basFavCode.ReadFavItem(pfrmFavWin.FavTree, Nothing, EnvValue.FavType, 0)
                        Else
                            ' For types other than 3, the path is reset to the system Favorites
                            ' folder before reading, without the registry and dialog fallbacks
                            ' used above.
                            pstrFavPath = pclsSYS.GetSpecialFolder(clsSystem.GSF.Favorites, True)
                            basFavCode.ReadFavItem(pfrmFavWin.FavTree, Nothing, EnvValue.FavType, 0)
                        End If
                    Case FVM.HIS
                        pfrmFavWin.FavTree.Nodes.Clear()
                        basFavCode.ReadHisItem(pfrmFavWin.FavTree, Nothing, 0, 0)
                    Case FVM.RSS
                        pfrmFavWin.FavTree.Nodes.Clear()
                        basRSSCode.ReadRSSItem(pfrmFavWin.FavTree, Nothing, 0, True)       'V2.52L02◆
                End Select
            End If
        End If
        ' The form closes only after all settings are saved and the open windows are refreshed.
        ' The early Exit Sub on a failed check keeps it open.
        Close()
        'V2.29的外↑
    End Sub

    ''' <summary>
    ''' What OK stores must be usable: the bookmark file or folder of the chosen favourites type,
    ''' and the search URL when one is given directly. Otherwise the page is shown, its box gets
    ''' the focus and False is returned.
    ''' </summary>
    Private Function CheckSetupValue() As Boolean
        ' The last checked option among the three file-based favourites types decides which box is
        ' tested. With type 0, txtPath stays Nothing and the path check is skipped.
        Dim txtPath As TextBox = Nothing

        If FavTypeOpt1.Checked Then txtPath = FFBMPath
        If FavTypeOpt2.Checked Then txtPath = OPBMPath
        If FavTypeOpt3.Checked Then txtPath = EtcFavPath
        If txtPath IsNot Nothing AndAlso Trim(txtPath.Text) = "" Then
            MsgBox("お気に入りのファイルまたはフォルダを指定してください。", MsgBoxStyle.Critical, pstrMyName)
            SetDefPage(4)
            txtPath.Focus()
            Return False
        End If

        ' The URL is required only when the direct-URL option is checked. A box holding only
        ' spaces counts as empty because it is trimmed.
        If SeaSiteOpt.CheckState = CheckState.Checked AndAlso Trim(SeaSiteURL.Text) = "" Then
            MsgBox("検索用のURLを指定してください。", MsgBoxStyle.Critical, pstrMyName)
            SetDefPage(5)
            SeaSiteURL.Focus()
            Return False
        End If

        ' Both checks passed, so OkKey_Click goes on to save.
        Return True
    End Function
End Class
