' Prepares the settings dialog when it loads. It scales the layout to the current system font,
' builds the category tree, and stacks one panel per category beside it. All panels, the tree and
' the form are then sized to the tallest panel. Next it copies each stored setting from EnvValue
' into its control, fills the module lists from the registry and the shortcut list with its
' enabled flags, and attaches help text to every control. The event handlers are attached first,
' so later assignments of colors and option states raise them. Any runtime error is logged and
' skipped, so the rest of the load still runs.
Option Strict Off
Option Explicit On

Partial Public Class SetupEnvWin
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Runs once per form load. Layout must finish before SetDefPage and before the controls are
	''' filled, because several sizes are computed from other controls' final positions.
	''' </summary>
	Private Sub SetupEnvWin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		
		' Sends any runtime error in this method to the handler at the end, which logs it and
		' resumes at the following statement instead of aborting the load.
		On Error GoTo DBERR
		
		
		' The design-time width of this label is 60. Any other width means the system font
		' differs, so the ratio becomes the scale factor for later panel widths. For example, a
		' width of 75 gives 1.25, and each 350-wide panel becomes 437.5, stored as 438 once
		' converted to an integer.
		If ScaleLabel.Width <> 60 Then
			
			'ラベルの幅が60以外だったらシステムフォントが初期値じゃない
			
			'使用されているシステムフォントとフォームの設計時に利用したフォント
			'の倍率を求める
			pclsCONTROL.SIZEPARAM = ScaleLabel.Width / 60
			
		End If
		' Running maximum of all category panel heights. At the end every panel and the tree are
		' set to this value so they line up.
		Dim wLayHeight As Integer = 0
		
		' wNode holds the current top-level tree node, or one nested under it. wChildNode holds
		' the nodes added beneath the HTTP node.
		Dim wNode As System.Windows.Forms.TreeNode = Nothing
		Dim wChildNode As System.Windows.Forms.TreeNode = Nothing
		
		' Reused for every ListViewItem created below, both in the module lists and in the
		' shortcut list.
		Dim wCancelItem As System.Windows.Forms.ListViewItem = Nothing
		
		' The color buttons get their handlers before their BackColor is assigned further down, so
		' those assignments raise FTControlBackColorChanged.
		AddHandler FT_FCKey.BackColorChanged, AddressOf FTControlBackColorChanged
		AddHandler FT_FCKey.Click, AddressOf FTControlClick
		AddHandler FT_BCKey.BackColorChanged, AddressOf FTControlBackColorChanged
		AddHandler FT_BCKey.Click, AddressOf FTControlClick
		AddHandler FT_SFCKey.BackColorChanged, AddressOf FTControlBackColorChanged
		AddHandler FT_SFCKey.Click, AddressOf FTControlClick
		AddHandler FT_SBCKey.BackColorChanged, AddressOf FTControlBackColorChanged
		AddHandler FT_SBCKey.Click, AddressOf FTControlClick
		AddHandler FT_SFCKey2.BackColorChanged, AddressOf FTControlBackColorChanged
		AddHandler FT_SFCKey2.Click, AddressOf FTControlClick
		AddHandler FT_SBCKey2.BackColorChanged, AddressOf FTControlBackColorChanged
		AddHandler FT_SBCKey2.Click, AddressOf FTControlClick
		
		' These are attached before the Select Case on EnvValue.FavType sets Checked, so the
		' starting choice goes through FavTypeOptCheckedChanged too.
		AddHandler FavTypeOpt0.CheckedChanged, AddressOf FavTypeOptCheckedChanged
		AddHandler FavTypeOpt1.CheckedChanged, AddressOf FavTypeOptCheckedChanged
		AddHandler FavTypeOpt2.CheckedChanged, AddressOf FavTypeOptCheckedChanged
		AddHandler FavTypeOpt3.CheckedChanged, AddressOf FavTypeOptCheckedChanged
		
		' The dialog becomes topmost only when the window identified by HM_HWnd is topmost, so it
		' is not hidden behind it.
		If pclsOF.IsTopMost(HM_HWnd) Then
			TopMost = True
		End If
		
		'とてもとても SetOwner使いたいけど My.Form.Owner に代入すると
		'エラーになり、代入されません（スレッドが違うから）
		'API使ってHM_HWNDを Me.____の親にするのも
		'やばそうな感じだし、それでもって子ウィンドウに表示してよくない感じだ。
		
		
		mintHMWindowMode = -1
		' The mode returned for this dialog's handle is kept in mintHMWindowMode. It is -1 only
		' until this call returns.
		mintHMWindowMode = pclsHM.SetDialogShowMode(HM_HWnd, Handle, True)
		
		'MZ12303>
		pbolAHDWAddWinFlg = False
		'<MZ12303
		
		mintOrgFavTreeBackColor = EnvValue.FavTreeBackColor
		' Snapshots of the tree font and colors, taken before any control in the dialog can change
		' them.
		mintOrgFavTreeForeColor = EnvValue.FavTreeForeColor
		mstrOrgFavTreeFontName = EnvValue.FavTreeFontName
		mintOrgFavTreeFontSize = EnvValue.FavTreeFontSize
		
		' Snapshots of the selected-item colors, for both the focused and the unfocused tree.
		mintOrgFavTreeSelectBackColor = EnvValue.FavTreeSelectBackColor
		mintOrgFavTreeSelectForeColor = EnvValue.FavTreeSelectForeColor
		mintOrgFavTreeSelectBackColor2 = EnvValue.FavTreeSelectBackColor2
		mintOrgFavTreeSelectForeColor2 = EnvValue.FavTreeSelectForeColor2
		
		'M20W08F2.S
		pintSelectBackColor = mintOrgFavTreeSelectBackColor
		' The shared pint selection colors start from the same snapshot values.
		pintSelectForeColor = mintOrgFavTreeSelectForeColor
		pintSelectBackColor2 = mintOrgFavTreeSelectBackColor2
		pintSelectForeColor2 = mintOrgFavTreeSelectForeColor2
		'M20W08F2.E
		
		pintTopWindowHwnd = Handle
		
		'Form
		Text = pstrMyName & "の設定"
		' The dialog caption and this option's text both include the program name held in
		' pstrMyName.
		ImgShowOpt.Text = "イメージの表示を" & pstrMyName & "で行う(&V)"
		
		' Each panel below follows the same pattern. Its controls are placed top to bottom, each
		' from the previous control's bottom plus FORMMARGIN_H. Then the panel is moved beside the
		' tree and its height is set to end one margin below its last control.
		With pclsCONTROL
			
			Label1.Text = "設定項目(&L)"
			.Move(Label1, .FORMMARGIN, .FORMMARGIN, -1, -1)
			' The tree is 180 wide. Every panel's left edge is computed from its right edge.
			.Move(EnvTree, Label1.Left, Label1.Top + Label1.Height + .FORMMARGIN_H, 180, -1)
			
			wNode = Nothing
			' A top-level node. Its key lets the node be found later, and the panel below is its
			' page.
			wNode = Me.EnvTree.Nodes.Add(TREENODEKEY_FTPCONFIG, "FTP関連の設定")
			SetNodeColor(EnvTree, wNode)
			
			FTPConfig.Text = "FTP関連の設定"
			' Panel width is scaled by SIZEPARAM, so a larger system font widens every panel by
			' the same ratio.
			FTPConfig.Width = 350 * pclsCONTROL.SIZEPARAM
			
			.Move(Label2, .FORMMARGIN_H, .FORMMARGIN_H * 3, -1, -1)
			' The text box fills what is left of the panel's client width to the right of its
			' label, minus a margin.
			.Move(MailAddress, Label2.Left + Label2.Width + .FORMMARGIN_H, .FORMMARGIN_H * 3, FTPConfig.ClientRectangle.Width - (Label2.Left + Label2.Width + .FORMMARGIN), -1)
			' Centers the label vertically on the text box. For a box 20 high at top 18 and a
			' label 12 high, the label top is (20-12)/2+18 = 22.
			Label2.Top = (MailAddress.Height - Label2.Height) / 2 + MailAddress.Top
			
			.Move(FolderViewOpt, Label2.Left, MailAddress.Top + MailAddress.Height + .FORMMARGIN_H, -1, -1)
			.Move(ConnectOpt, FolderViewOpt.Left, FolderViewOpt.Top + FolderViewOpt.Height + .FORMMARGIN_H, -1, -1)
			' The numeric box is indented by Label19's width, and the label is then centered
			' against the box.
			.Move(TransferBufferSizeOpt, .FORMMARGIN + Label19.Width, ConnectOpt.Top + ConnectOpt.Height + .FORMMARGIN_H, -1, -1)
			.Move(Label19, ConnectOpt.Left, (TransferBufferSizeOpt.Height - Label19.Height) / 2 + TransferBufferSizeOpt.Top, -1, -1)
			.Move(DBProxyOpt, Label19.Left, TransferBufferSizeOpt.Top + TransferBufferSizeOpt.Height + .FORMMARGIN_H, 0, 0)
			.Move(SDProxyOpt, DBProxyOpt.Left, DBProxyOpt.Top + DBProxyOpt.Height + .FORMMARGIN_H, 0, 0)
			.Move(ShowFTPServerListKey, SDProxyOpt.Left, SDProxyOpt.Top + SDProxyOpt.Height + .FORMMARGIN_H, FTPConfig.ClientRectangle.Width - .FORMMARGIN, .BUTTONHEIGHT)
			
			' Placed to the right of the tree, level with its top. Its height reaches one margin
			' below the last button.
			.Move(FTPConfig, EnvTree.Left + EnvTree.Width + .FORMMARGIN_H, EnvTree.Top, -1, ShowFTPServerListKey.Top + ShowFTPServerListKey.Height + .FORMMARGIN_H)
			' The first panel seeds the maximum, and later panels raise it if they are taller.
			wLayHeight = FTPConfig.Height
			
			' The cache node is nested under the FTP node. wNode now points at the child, so
			' Parent.Expand opens the FTP node.
			wNode = wNode.Nodes.Add(TREENODEKEY_CACHECONFIG, "キャッシュ設定")
			SetNodeColor(EnvTree, wNode)
			wNode.Parent.Expand()
			
			CacheConfig.Text = "キャッシュ設定"
			CacheConfig.Width = 350 * pclsCONTROL.SIZEPARAM
			
			.Move(Cacheopt, .FORMMARGIN_H, .FORMMARGIN_H * 3, -1, -1)
			.Move(COpt, Cacheopt.Left + .FORMMARGIN, Cacheopt.Top + Cacheopt.Height + .FORMMARGIN_H, -1, -1)
			.Move(CacheConfig, EnvTree.Left + EnvTree.Width + .FORMMARGIN_H, EnvTree.Top, -1, COpt.Top + COpt.Height + .FORMMARGIN_H)
			If wLayHeight < CacheConfig.Height Then wLayHeight = CacheConfig.Height
			
			wNode = Nothing
			' A new top level. The display, favorites, search, RSS, module and shortcut pages are
			' all added under this node through wChildNode.
			wNode = EnvTree.Nodes.Add(TREENODEKEY_HTTPCONFIG, "HTTP関連の設定")
			SetNodeColor(EnvTree, wNode)
			
			HTTPConfig.Text = "HTTP関連の設定"
			HTTPConfig.Width = 350 * pclsCONTROL.SIZEPARAM
			
			' The group box spans the panel's client width minus a margin. The proxy fields inside
			' it are sized from its own client width.
			.Move(GroupBox1, .FORMMARGIN_H, .FORMMARGIN_H * 3, HTTPConfig.ClientRectangle.Width - .FORMMARGIN, -1)
			
			.Move(Label3, .FORMMARGIN_H, .FORMMARGIN_H * 3, -1, -1)
			.Move(Label4, Label3.Left, Label3.Top + Label3.Height + .FORMMARGIN_H, -1, -1)
			.Move(ProxyUserName, Label4.Left + Label4.Width + .FORMMARGIN_H, .FORMMARGIN_H * 3, GroupBox1.ClientRectangle.Width - (Label4.Left + Label4.Width + .FORMMARGIN), -1)
			.Move(ProxyPassword, ProxyUserName.Left, ProxyUserName.Top + ProxyUserName.Height + .FORMMARGIN_H, ProxyUserName.Width, -1)
			Label3.Top = (ProxyUserName.Height - Label3.Height) / 2 + ProxyUserName.Top
			Label4.Top = (ProxyPassword.Height - Label4.Height) / 2 + ProxyPassword.Top
			
			.Move(ImgShowOpt, GroupBox1.Left, GroupBox1.Top + GroupBox1.Height + .FORMMARGIN_H, -1, -1)
			.Move(FirstFocusOpt, ImgShowOpt.Left, ImgShowOpt.Top + ImgShowOpt.Height + .FORMMARGIN_H, -1, -1)
			.Move(Label5, FirstFocusOpt.Left, FirstFocusOpt.Top + FirstFocusOpt.Height + .FORMMARGIN_H, -1, -1)
			' The timeout box sits right of Label5. Label6 follows it on the same row, centered
			' vertically.
			.Move(HttpTimeOutTime, Label5.Left + Label5.Width + .FORMMARGIN_H, FirstFocusOpt.Top + FirstFocusOpt.Height + .FORMMARGIN_H, -1, -1)
			Label5.Top = (HttpTimeOutTime.Height - Label5.Height) / 2 + HttpTimeOutTime.Top
			.Move(Label6, HttpTimeOutTime.Left + HttpTimeOutTime.Width + .FORMMARGIN_H, (HttpTimeOutTime.Height - Label6.Height) / 2 + HttpTimeOutTime.Top, -1, -1)
			.Move(Label7, Label5.Left, HttpTimeOutTime.Top + HttpTimeOutTime.Height + .FORMMARGIN_H, -1, -1)
			.Move(AgentName, Label7.Left + Label7.Width + .FORMMARGIN_H, HttpTimeOutTime.Top + HttpTimeOutTime.Height + .FORMMARGIN_H, GroupBox1.ClientRectangle.Width - (Label7.Left + Label7.Width + .FORMMARGIN), -1)
			Label7.Top = (AgentName.Height - Label7.Height) / 2 + AgentName.Top
			
			.Move(HTTPConfig, EnvTree.Left + EnvTree.Width + .FORMMARGIN_H, EnvTree.Top, -1, AgentName.Top + AgentName.Height + .FORMMARGIN_H)
			If wLayHeight < HTTPConfig.Height Then wLayHeight = HTTPConfig.Height
			
			wChildNode = Nothing
			wChildNode = wNode.Nodes.Add(TREENODEKEY_VIEWCONFIG, "表示の設定")
			SetNodeColor(EnvTree, wChildNode)
			
			ViewConfig.Text = "表示の設定"
			ViewConfig.Width = 350 * pclsCONTROL.SIZEPARAM
			
			.Move(GroupBox4, .FORMMARGIN_H, .FORMMARGIN_H * 3, ViewConfig.ClientRectangle.Width - .FORMMARGIN, -1)
			
			'ツリー ON
			.Move(Label8, .FORMMARGIN_H, .FORMMARGIN_H * 3, -1, -1)
			' This square button takes FontName's height as its side and sits at the group box's
			' right edge. Its position uses FontName's height before FontName itself is moved.
			.Move(FT_FontKey, GroupBox4.ClientRectangle.Width - (FontName.Height + .FORMMARGIN_H), .FORMMARGIN_H * 3, FontName.Height, FontName.Height)
			.Move(FontSize, GroupBox4.ClientRectangle.Width - (FontSize.Width + .FORMMARGIN_H), .FORMMARGIN_H * 3, -1, -1)
			' The font name box fills the gap between its label and the size box, which is already
			' placed at the right.
			.Move(FontName, Label8.Left + Label8.Width + .FORMMARGIN_H, FontSize.Top, FontSize.Left - (Label8.Left + Label8.Width + .FORMMARGIN), -1)
			Label8.Top = (FontName.Height - Label8.Height) / 2 + FontName.Top
			
			'ツリー BOX
			.Move(GroupBox2, .FORMMARGIN_H, FontName.Top + FontName.Height + .FORMMARGIN_H, GroupBox4.ClientRectangle.Width - .FORMMARGIN, -1)
			
			' Two buttons share one row. Each is half of the client width minus three margins, so
			' with a client width of 300 and a margin of 4 each is 144, leaving 4 on the left, 4
			' between them and 8 on the right.
			.Move(FT_FCKey, .FORMMARGIN_H, .FORMMARGIN_H * 3, (GroupBox2.ClientRectangle.Width - .FORMMARGIN_H * 3) / 2, .BUTTONHEIGHT)
			.Move(FT_BCKey, FT_FCKey.Left + FT_FCKey.Width + .FORMMARGIN_H, FT_FCKey.Top, FT_FCKey.Width, .BUTTONHEIGHT)
			.Move(FT_SFCKey, FT_FCKey.Left, FT_FCKey.Top + FT_FCKey.Height + .FORMMARGIN_H, FT_FCKey.Width, .BUTTONHEIGHT)
			.Move(FT_SBCKey, FT_BCKey.Left, FT_SFCKey.Top, FT_BCKey.Width, .BUTTONHEIGHT)
			' The group box height is fitted to its second row of color buttons.
			GroupBox2.Height = FT_SBCKey.Top + FT_SBCKey.Height + .FORMMARGIN_H
			
			.Move(GroupBox3, .FORMMARGIN_H, GroupBox2.Top + GroupBox2.Height + .FORMMARGIN_H, GroupBox4.ClientRectangle.Width - .FORMMARGIN, -1)
			
			.Move(FT_SFCKey2, .FORMMARGIN_H, .FORMMARGIN_H * 3, (GroupBox3.ClientRectangle.Width - .FORMMARGIN_H * 3) / 2, .BUTTONHEIGHT)
			.Move(FT_SBCKey2, FT_SFCKey2.Left + FT_SFCKey2.Width + .FORMMARGIN_H, FT_SFCKey2.Top, FT_SFCKey2.Width, .BUTTONHEIGHT)
			' The clear button is as wide as GroupBox3 and sits below it.
			.Move(FT_ClearKey, GroupBox3.Left, GroupBox3.Top + GroupBox3.Height + .FORMMARGIN_H, GroupBox3.Width, .BUTTONHEIGHT)
			
			'ツールバー
			.Move(ToolbarSetupKey, GroupBox4.Left, GroupBox4.Top + GroupBox4.Height + .FORMMARGIN_H, GroupBox4.Width, .BUTTONHEIGHT)
			
			.Move(ViewConfig, EnvTree.Left + EnvTree.Width + .FORMMARGIN_H, EnvTree.Top, -1, ToolbarSetupKey.Top + ToolbarSetupKey.Height + .FORMMARGIN_H)
			If wLayHeight < ViewConfig.Height Then wLayHeight = ViewConfig.Height
			
			wChildNode = Nothing
			wChildNode = wNode.Nodes.Add(TREENODEKEY_FAVOPT, "お気に入りの設定")
			SetNodeColor(EnvTree, wChildNode)
			
			' No caption is set for this panel here, unlike the other pages.
			FavOpt.Width = 350 * pclsCONTROL.SIZEPARAM
			.Move(FavTypeOpt0, .FORMMARGIN_H, .FORMMARGIN_H * 3, -1, -1)
			.Move(FavTypeOpt1, FavTypeOpt0.Left, FavTypeOpt0.Top + FavTypeOpt0.Height + .FORMMARGIN_H, -1, -1)
			' The browse button is a square as tall as the path box and sits at the right edge.
			' The path box then stretches up to the button's left edge.
			.Move(FFBMSKey, FavOpt.ClientRectangle.Width - (FFBMPath.Height + .FORMMARGIN_H), FavTypeOpt1.Top + FavTypeOpt1.Height + .FORMMARGIN_H, FFBMPath.Height, FFBMPath.Height)
			.Move(FFBMPath, FavTypeOpt1.Left + .FORMMARGIN_H, FavTypeOpt1.Top + FavTypeOpt1.Height + .FORMMARGIN_H, FFBMSKey.Left - (FavTypeOpt1.Left + .FORMMARGIN), -1)
			.Move(Label9, FFBMPath.Left, FFBMPath.Top + FFBMPath.Height + .FORMMARGIN_H, -1, -1)
			.Move(FavTypeOpt2, .FORMMARGIN_H, Label9.Top + Label9.Height + .FORMMARGIN_H, -1, -1)
			.Move(OPBMSKey, FFBMSKey.Left, FavTypeOpt2.Top + FavTypeOpt2.Height + .FORMMARGIN_H, OPBMPath.Height, OPBMPath.Height)
			.Move(OPBMPath, FFBMPath.Left, OPBMSKey.Top, FFBMPath.Width, -1)
			
			.Move(Label10, Label9.Left, OPBMPath.Top + OPBMPath.Height + .FORMMARGIN_H, -1, -1)
			.Move(FavTypeOpt3, .FORMMARGIN_H, Label10.Top + Label10.Height + .FORMMARGIN_H, -1, -1)
			' Panel1 holds the remaining favorites type controls. It starts under the last option
			' and fills the rest of FavOpt's client area. That area is measured from FavOpt's
			' height before FavOpt is resized a few lines below.
			Panel1.Left = OPBMPath.Left
			Panel1.Top = FavTypeOpt3.Top + FavTypeOpt3.Height + .FORMMARGIN_H
			Panel1.Width = FavOpt.ClientRectangle.Width - (OPBMPath.Left + .FORMMARGIN_H)
			Panel1.Height = FavOpt.ClientRectangle.Height - (FavTypeOpt3.Top + FavTypeOpt3.Height + .FORMMARGIN)
			
			' Inside Panel1 coordinates start at 0. The label is centered against the combo box,
			' which sits at the top.
			.Move(Label11, 0, (EtcFavType.Height - Label11.Height) / 2, -1, -1)
			.Move(EtcFavType, Label11.Left + Label11.Width + .FORMMARGIN_H, 0, Panel1.ClientRectangle.Width - (Label11.Left + Label11.Width + .FORMMARGIN_H), -1)
			
			' The browse button goes under the combo box, and the path box fills the width up to
			' the button.
			.Move(EtcFavSKey, EtcFavType.Left + EtcFavType.Width - EtcFavSKey.Width, EtcFavType.Top + EtcFavType.Height + .FORMMARGIN_H, EtcFavPath.Height, EtcFavPath.Height)
			.Move(EtcFavPath, Label11.Left, EtcFavSKey.Top, EtcFavSKey.Left - (Label11.Left + .FORMMARGIN_H), -1)
			
			.Move(FavOpt, EnvTree.Left + EnvTree.Width + .FORMMARGIN_H, EnvTree.Top, -1, EtcFavPath.Top + EtcFavPath.Height + .FORMMARGIN_H)
			If wLayHeight < FavOpt.Height Then wLayHeight = FavOpt.Height
			
			
			wChildNode = Nothing
			wChildNode = wNode.Nodes.Add(TREENODEKEY_SEARCHBOX, "検索ボックスの設定")
			SetNodeColor(EnvTree, wChildNode)
			
			SearchBox.Text = "検索ボックスの設定"
			SearchBox.Width = 350 * pclsCONTROL.SIZEPARAM
			
			.Move(Label12, .FORMMARGIN_H, .FORMMARGIN_H * 3, -1, -1)
			' The site combo box fills the client width to the right of Label12.
			.Move(SeaSiteList, Label12.Left + Label12.Width + .FORMMARGIN_H, .FORMMARGIN_H * 3, SearchBox.ClientRectangle.Width - (Label12.Left + Label12.Width + .FORMMARGIN), -1)
			Label12.Top = (SeaSiteList.Height - Label12.Height) / 2 + SeaSiteList.Top
			
			.Move(SeaSiteOpt, .FORMMARGIN_H, SeaSiteList.Top + SeaSiteList.Height + .FORMMARGIN_H, -1, -1)
			
			' The URL box is indented one margin under the option and spans the remaining client
			' width.
			.Move(SeaSiteURL, SeaSiteOpt.Left + .FORMMARGIN_H, SeaSiteOpt.Top + SeaSiteOpt.Height + .FORMMARGIN_H, SearchBox.ClientRectangle.Width - (SeaSiteOpt.Left + .FORMMARGIN), -1)
			
			.Move(Label13, SeaSiteURL.Left, SeaSiteURL.Top + SeaSiteURL.Height + .FORMMARGIN_H, SeaSiteURL.Width, -1)
			.Move(Label14, Label13.Left, Label13.Top + Label13.Height + .FORMMARGIN_H, -1, -1)
			.Move(SeaSiteCharset, Label14.Left + Label14.Width + .FORMMARGIN_H, Label13.Top + Label13.Height + .FORMMARGIN_H, SearchBox.ClientRectangle.Width - (Label14.Left + Label14.Width + .FORMMARGIN), -1)
			Label14.Top = (SeaSiteCharset.Height - Label14.Height) / 2 + SeaSiteCharset.Top
			
			.Move(SearchBox, EnvTree.Left + EnvTree.Width + .FORMMARGIN_H, EnvTree.Top, -1, SeaSiteCharset.Top + SeaSiteCharset.Height + .FORMMARGIN_H)
			If wLayHeight < SearchBox.Height Then wLayHeight = SearchBox.Height
			
			wChildNode = Nothing
			wChildNode = wNode.Nodes.Add(TREENODEKEY_RSSOPT, "RSSリーダーの設定")
			SetNodeColor(EnvTree, wChildNode)
			
			RSSOpt.Text = "RSSリーダーの設定"
			RSSOpt.Width = 350 * pclsCONTROL.SIZEPARAM
			
			.Move(Label15, .FORMMARGIN_H, .FORMMARGIN_H * 3, -1, -1)
			.Move(RSSGetItemCount, Label15.Left + Label15.Width + .FORMMARGIN_H, .FORMMARGIN_H * 3, -1, -1)
			' Label16 follows the count box and is centered on it. Label15 is then given the same
			' top so both labels line up.
			.Move(Label16, RSSGetItemCount.Left + RSSGetItemCount.Width + .FORMMARGIN_H, (RSSGetItemCount.Height - Label16.Height) / 2 + RSSGetItemCount.Top, -1, -1)
			
			Label15.Top = Label16.Top
			
			.Move(Label17, .FORMMARGIN_H, RSSGetItemCount.Top + RSSGetItemCount.Height + .FORMMARGIN_H, -1, -1)
			.Move(RssItemViewOpt, Label17.Left + Label17.Width + .FORMMARGIN_H, RSSGetItemCount.Top + RSSGetItemCount.Height + .FORMMARGIN_H, RSSOpt.ClientRectangle.Width - (Label17.Left + Label17.Width + .FORMMARGIN), -1)
			Label17.Top = (RssItemViewOpt.Height - Label17.Height) / 2 + RssItemViewOpt.Top
			
			.Move(RSSReadOpt, Label17.Left, RssItemViewOpt.Top + RssItemViewOpt.Height + .FORMMARGIN_H, -1, -1)
			
			.Move(RSSOpt, EnvTree.Left + EnvTree.Width + .FORMMARGIN_H, EnvTree.Top, -1, RSSReadOpt.Top + RSSReadOpt.Height + .FORMMARGIN_H)
			If wLayHeight < RSSOpt.Height Then wLayHeight = RSSOpt.Height
			
			wChildNode = Nothing
			wChildNode = wNode.Nodes.Add(TREENODEKEY_EXPHTMLDLL, "WEB整形モジュールの設定")
			SetNodeColor(EnvTree, wChildNode)
			
			ExpHTMLDLL.Text = "WEB整形モジュールの設定"
			ExpHTMLDLL.Width = 350 * pclsCONTROL.SIZEPARAM
			
			.Move(Label20, .FORMMARGIN_H, .FORMMARGIN_H * 3, -1, -1)
			' The list leaves room on the right for one column of buttons one BUTTONWIDTH wide
			' plus margins.
			.Move(HTMLDLLList, Label20.Left, Label20.Top + Label20.Height + .FORMMARGIN_H, ExpHTMLDLL.ClientRectangle.Width - (.BUTTONWIDTH + .FORMMARGIN_H * 3), -1)
			.Move(AddHTMLDLLKey, HTMLDLLList.Left + HTMLDLLList.Width + .FORMMARGIN_H, HTMLDLLList.Top, .BUTTONWIDTH, .BUTTONHEIGHT)
			.Move(EditHTMLDLLKey, AddHTMLDLLKey.Left, AddHTMLDLLKey.Top + AddHTMLDLLKey.Height + .FORMMARGIN_H, .BUTTONWIDTH, .BUTTONHEIGHT)
			.Move(EraseHTMLDLLKey, EditHTMLDLLKey.Left, EditHTMLDLLKey.Top + EditHTMLDLLKey.Height + .FORMMARGIN_H, .BUTTONWIDTH, .BUTTONHEIGHT)
			.Move(SetupHTMLDLLKey, EraseHTMLDLLKey.Left, EraseHTMLDLLKey.Top + EraseHTMLDLLKey.Height + .FORMMARGIN_H, .BUTTONWIDTH, .BUTTONHEIGHT)
			.Move(HelpHTMLDLLKey, SetupHTMLDLLKey.Left, SetupHTMLDLLKey.Top + SetupHTMLDLLKey.Height + .FORMMARGIN_H, .BUTTONWIDTH, .BUTTONHEIGHT)
			' Up and Down share one button width. With BUTTONWIDTH 80 and FORMMARGIN_H 4, each is
			' 38, and 38+4+38 = 80.
			.Move(UpKey, HelpHTMLDLLKey.Left, HelpHTMLDLLKey.Top + HelpHTMLDLLKey.Height + .FORMMARGIN_H, (.BUTTONWIDTH / 2 - .FORMMARGIN_H / 2), .BUTTONHEIGHT)
			.Move(DownKey, UpKey.Left + UpKey.Width + .FORMMARGIN_H, UpKey.Top, UpKey.Width, .BUTTONHEIGHT)
			' The list height is first set so it ends level with the bottom of the Up and Down
			' buttons. After the shared height is known, it is stretched again to fill the panel.
			HTMLDLLList.Height = UpKey.Top + UpKey.Height - HTMLDLLList.Top
			
			.Move(ExpHTMLDLL, EnvTree.Left + EnvTree.Width + .FORMMARGIN_H, EnvTree.Top, -1, HTMLDLLList.Top + HTMLDLLList.Height + .FORMMARGIN_H)
			If wLayHeight < ExpHTMLDLL.Height Then wLayHeight = ExpHTMLDLL.Height
			
			
			'Hm34.S
			wChildNode = Nothing
			wChildNode = wNode.Nodes.Add(TREENODEKEY_HTTPKEYPANEL, "ショートカットキーの設定")
			SetNodeColor(EnvTree, wChildNode)
			'Hm34.E
			HTTPKeyPanel.Text = "ショートカットキーの設定"
			HTTPKeyPanel.Width = 350 * pclsCONTROL.SIZEPARAM
			
			'Hm34.
			.Move(Label21, .FORMMARGIN_H, .FORMMARGIN_H * 3, -1, -1)
			.Move(HTTPKeyList, Label21.Left, Label21.Top + Label21.Height + .FORMMARGIN_H, HTTPKeyPanel.ClientRectangle.Width - .FORMMARGIN, -1)
			' This panel's height is left unchanged here and is not compared with wLayHeight. It
			' only receives the shared height later.
			.Move(HTTPKeyPanel, EnvTree.Left + EnvTree.Width + .FORMMARGIN_H, EnvTree.Top, -1, -1)
			
			' Expands the HTTP node so its child pages are visible.
			wNode.Expand()
			
			wNode = Nothing
			wNode = EnvTree.Nodes.Add(TREENODEKEY_PRIVACY, "プライバシー")
			SetNodeColor(EnvTree, wNode)
			
			Privacy.Text = "プライバシー"
			Privacy.Width = 350 * pclsCONTROL.SIZEPARAM
			
			' The privacy buttons span the panel width and are stacked one margin apart.
			.Move(RemoveLogKey, .FORMMARGIN_H, .FORMMARGIN_H * 3, Privacy.ClientRectangle.Width - .FORMMARGIN, .BUTTONHEIGHT)
			.Move(RemoveWebHisKey, RemoveLogKey.Left, RemoveLogKey.Top + RemoveLogKey.Height + .FORMMARGIN_H, RemoveLogKey.Width, .BUTTONHEIGHT)
			
			'Hm34.
			.Move(RemoveSeaHisKey, RemoveWebHisKey.Left, RemoveWebHisKey.Top + RemoveWebHisKey.Height + .FORMMARGIN_H, RemoveWebHisKey.Width, .BUTTONHEIGHT)
			
			.Move(Privacy, EnvTree.Left + EnvTree.Width + .FORMMARGIN_H, EnvTree.Top, -1, RemoveSeaHisKey.Top + RemoveSeaHisKey.Height + .FORMMARGIN_H)
			If wLayHeight < Privacy.Height Then wLayHeight = Privacy.Height
			
			wNode = Nothing
			wNode = EnvTree.Nodes.Add(TREENODEKEY_ETCCONFIG, "その他の設定")
			SetNodeColor(EnvTree, wNode)
			
			ETCConfig.Text = "その他の設定"
			ETCConfig.Width = 350 * pclsCONTROL.SIZEPARAM
			
			.Move(ErrorLogOpt, .FORMMARGIN_H, .FORMMARGIN_H * 3, -1, -1)
			.Move(LogOpt, ErrorLogOpt.Left, ErrorLogOpt.Top + ErrorLogOpt.Height + .FORMMARGIN_H, -1, -1)
			
			.Move(Label18, LogOpt.Left, LogOpt.Top + LogOpt.Height + .FORMMARGIN_H, -1, -1)
			' A square browse button is placed at the right. The log folder box fills the width up
			' to the button.
			.Move(FKey, ETCConfig.ClientRectangle.Width - (FKey.Width + .FORMMARGIN_H), Label18.Top + Label18.Height + .FORMMARGIN_H, LogDir.Height, LogDir.Height)
			.Move(LogDir, Label18.Left, FKey.Top, FKey.Left - (Label18.Left + .FORMMARGIN_H), -1)
			
			.Move(ETCConfig, EnvTree.Left + EnvTree.Width + .FORMMARGIN_H, EnvTree.Top, -1, LogDir.Top + LogDir.Height + .FORMMARGIN_H)
			If wLayHeight < ETCConfig.Height Then wLayHeight = ETCConfig.Height
			
			' Every panel takes the tallest height. Because they all share the same left and top,
			' they occupy the same rectangle.
			FTPConfig.Height = wLayHeight
			CacheConfig.Height = wLayHeight
			HTTPConfig.Height = wLayHeight
			ViewConfig.Height = wLayHeight
			FavOpt.Height = wLayHeight
			SearchBox.Height = wLayHeight
			RSSOpt.Height = wLayHeight
			ExpHTMLDLL.Height = wLayHeight
			' Each list is stretched to the new panel height, leaving one margin at the bottom.
			HTMLDLLList.Height = ExpHTMLDLL.ClientRectangle.Height - (HTMLDLLList.Top + .FORMMARGIN_H)
			HTTPKeyPanel.Height = wLayHeight
			HTTPKeyList.Height = HTTPKeyPanel.ClientRectangle.Height - (HTTPKeyList.Top + .FORMMARGIN_H)
			Privacy.Height = wLayHeight
			ETCConfig.Height = wLayHeight
			' The tree matches the panels, so their bottoms line up.
			EnvTree.Height = wLayHeight
			
			OkKey.Width = .BUTTONWIDTH
			OkKey.Height = .BUTTONHEIGHT
			CancelKey.Width = .BUTTONWIDTH
			CancelKey.Height = .BUTTONHEIGHT
			HelpKey.Width = .BUTTONWIDTH
			HelpKey.Height = .BUTTONHEIGHT
			
			' The buttons are right-aligned under the panels. Help goes at the panel's right edge,
			' then Cancel and OK to its left, one margin apart.
			.Move(HelpKey, FTPConfig.Left + FTPConfig.Width - HelpKey.Width, FTPConfig.Top + FTPConfig.Height + .FORMMARGIN_H, -1, -1)
			.Move(CancelKey, HelpKey.Left - (CancelKey.Width + .FORMMARGIN_H), HelpKey.Top, -1, -1)
			.Move(OkKey, CancelKey.Left - (OkKey.Width + .FORMMARGIN_H), CancelKey.Top, -1, -1)
			
			' The form size is the content extent plus a margin and both borders. The height also
			' adds the title bar.
			Width = FTPConfig.Left + FTPConfig.Width + .FORMMARGIN + pclsSYS.GetFormBorderSize(clsSystem.GFBSM.WIDTH) * 2
			Height = OkKey.Top + OkKey.Height + .FORMMARGIN + pclsSYS.GetFormTitleHeight() + pclsSYS.GetFormBorderSize(clsSystem.GFBSM.HEIGHT) * 2
			' If ShowCenter returns False, the form is centered on the screen's working area
			' instead.
			If pclsHM.ShowCenter(Me) = False Then
				Left = (My.Computer.Screen.WorkingArea.Width - Width) / 2
				Top = (My.Computer.Screen.WorkingArea.Height - Height) / 2
			End If
			
		End With
		
		
		Dim wCtl As System.Windows.Forms.Control
		' Every Label among the returned controls is aligned to middle-left, matching the vertical
		' centering done above.
		Dim wcllArr() As System.Windows.Forms.Control = pclsCONTROL.GetAllControls(Me)
		For Each wCtl In wcllArr
			If TypeOf wCtl Is System.Windows.Forms.Label Then
				CType(wCtl, System.Windows.Forms.Label).TextAlign = System.Drawing.ContentAlignment.MiddleLeft
			End If
		Next 
		
		
		' Enter triggers OK and Escape triggers Cancel.
		AcceptButton = OkKey
		CancelButton = CancelKey
		
		' Called only after all panels have their final size and position.
		SetDefPage(pintSetupDialogPageNo)
		
		' The first entry is always selected at load. The stored settings do not set it.
		With EtcFavType
			.Items.Add("Internet Explorer")
			.Items.Add("FireFox")
			.Items.Add("Opera")
			.SelectedIndex = 0
		End With
		
		MailAddress.Text = EnvValue.MailAddress
		
		' For integer settings, 0 means unchecked and any other value means checked.
		If EnvValue.FolderViewOpt = 0 Then
			FolderViewOpt.CheckState = System.Windows.Forms.CheckState.Unchecked
		Else
			FolderViewOpt.CheckState = System.Windows.Forms.CheckState.Checked
		End If
		
		' The folder view option cannot be changed while a connection is open.
		If pclsFTP.IsConnect Then
			FolderViewOpt.Enabled = False
		End If
		' Both values are kept as loaded, before the user edits them in this dialog.
		mintOldFV = EnvValue.FolderViewOpt
		mintOldRSSVT = EnvValue.RssItemViewOpt
		
		If EnvValue.ConnectOpt = 0 Then
			ConnectOpt.CheckState = System.Windows.Forms.CheckState.Unchecked
		Else
			ConnectOpt.CheckState = System.Windows.Forms.CheckState.Checked
		End If
		
		' The value is assigned directly. If it falls outside the control's range, the error goes
		' to the handler and the load continues.
		TransferBufferSizeOpt.Value = EnvValue.TransferBufferSize
		
		If EnvValue.DBProxyOpt = True Then
			DBProxyOpt.CheckState = CheckState.Checked
		Else
			DBProxyOpt.CheckState = CheckState.Unchecked
		End If
		
		If EnvValue.SDProxyOpt = True Then
			SDProxyOpt.CheckState = CheckState.Checked
		Else
			SDProxyOpt.CheckState = CheckState.Unchecked
		End If
		
		If EnvValue.CACHE_Flg = True Then
			Cacheopt.CheckState = CheckState.Checked
		Else
			Cacheopt.CheckState = CheckState.Unchecked
		End If
		
		If EnvValue.CACHEKill_Flg = True Then
			COpt.CheckState = CheckState.Checked
		Else
			COpt.CheckState = CheckState.Unchecked
		End If
		
		ProxyUserName.Text = EnvValue.ProxyUserName
		ProxyPassword.Text = EnvValue.ProxyPassword
		
		If EnvValue.ImgShowOpt = 0 Then
			ImgShowOpt.CheckState = System.Windows.Forms.CheckState.Unchecked
		Else
			ImgShowOpt.CheckState = System.Windows.Forms.CheckState.Checked
		End If
		
		If EnvValue.FirstFocusOpt = 0 Then
			FirstFocusOpt.CheckState = System.Windows.Forms.CheckState.Unchecked
		Else
			FirstFocusOpt.CheckState = System.Windows.Forms.CheckState.Checked
		End If
		
		
		HttpTimeOutTime.Value = EnvValue.HttpTimeOutTime
		
		' A stored value outside 0 to 3 leaves all four options unchecked.
		Select Case EnvValue.FavType
			Case 0 : FavTypeOpt0.Checked = True
			Case 1 : FavTypeOpt1.Checked = True
			Case 2 : FavTypeOpt2.Checked = True
			Case 3 : FavTypeOpt3.Checked = True
		End Select
		
		With SeaSiteList
			.Items.Add("Yahoo! JAPAN")
			.Items.Add("Excite")
			.Items.Add("Rakuten Infoseek")
			.Items.Add("Bing")
			' Stored site codes map to list positions: 3 to 1, 5 to 2, 7 to 3. Any other code
			' falls back to position 0.
			If EnvValue.SearchSite = 3 Then
				.SelectedIndex = 1
			ElseIf EnvValue.SearchSite = 5 Then
				.SelectedIndex = 2
			ElseIf EnvValue.SearchSite = 7 Then
				.SelectedIndex = 3
			Else
				.SelectedIndex = 0
			End If
		End With
		
		If EnvValue.SearchSiteOpt = 0 Then
			SeaSiteOpt.CheckState = System.Windows.Forms.CheckState.Unchecked
		Else
			SeaSiteOpt.CheckState = System.Windows.Forms.CheckState.Checked
		End If
		
		SeaSiteURL.Text = EnvValue.SearchSiteURL
		
		With SeaSiteCharset
			.Items.Add("Shift-JIS")
			.Items.Add("EUC")
			.Items.Add("UTF-8")
			' The stored number is used directly as the list index, so 0, 1 and 2 are valid. Any
			' other value raises an error, which is logged and skipped.
			.SelectedIndex = EnvValue.SearchSiteCharset
		End With
		
		' The fixed site list and the custom URL fields exclude each other. Checking the option
		' enables the URL and charset and disables the list.
		Select Case SeaSiteOpt.CheckState
			Case System.Windows.Forms.CheckState.Unchecked
				Label12.Enabled = True
				SeaSiteList.Enabled = True
				SeaSiteURL.Enabled = False
				Label13.Enabled = False
				Label14.Enabled = False
				SeaSiteCharset.Enabled = False
			Case System.Windows.Forms.CheckState.Checked
				Label12.Enabled = False
				SeaSiteList.Enabled = False
				SeaSiteURL.Enabled = True
				Label13.Enabled = True
				Label14.Enabled = True
				SeaSiteCharset.Enabled = True
		End Select
		
		RSSGetItemCount.Value = EnvValue.RSSGetItemCount
		With RssItemViewOpt
			.Items.Add("時間 + タイトル")
			.Items.Add("タイトル + 時間")
			.Items.Add("タイトルのみ")
			' The stored value indexes the three formats. If the result is -1, meaning nothing is
			' selected, it falls back to the first format.
			.SelectedIndex = EnvValue.RssItemViewOpt
			If .SelectedIndex < 0 Then .SelectedIndex = 0
		End With
		
		If EnvValue.RSSReadOpt = True Then
			RSSReadOpt.CheckState = CheckState.Checked
		Else
			RSSReadOpt.CheckState = CheckState.Unchecked
		End If
		
		
		'HTML整形便DLL
		wCancelItem = Nothing
		' HTMLDLLList shows the target URL and the module's file name. HTMLDLLPathList keeps the
		' full path at the same row index, so the two lists must always be changed together.
		HTMLDLLList.View = View.Details
		HTMLDLLList.Columns.Clear()
		HTMLDLLList.Items.Clear()
		HTMLDLLPathList.Columns.Clear()
		HTMLDLLPathList.Items.Clear()
		HTMLDLLList.Columns.Add("対象となるURL")
		HTMLDLLList.Columns.Add("使用DLL")
		HTMLDLLList.Columns.Item(0).Width = 140
		HTMLDLLList.Columns.Item(1).Width = 80
		HTMLDLLPathList.Columns.Add("対象となるURL")
		HTMLDLLPathList.Columns.Add("使用DLL")
		
		Dim wAddCount As Integer = 0
		Dim wExportDLL As String() = {}
		Dim wReg As String = ""
		Dim wKamma As Integer = 0
		Dim wSubItem As System.Windows.Forms.ListViewItem.ListViewSubItem = Nothing
		' Module entries are stored as registry values named "1", "2", "3" and so on under this
		' key.
		pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
		pclsREG.SubKey = "Software\Evdeza\DalreLio\HTMLExpDll"
		wAddCount = 1
		' Reads entries in order until a value is empty or missing. A gap in the numbering
		' therefore ends the list early.
		Do While True
			pclsREG.GetValue(CStr(wAddCount), "", wReg)
			If wReg = "" Then Exit Do
			
			' Each value holds the URL and the module path, separated by the character with code
			' 1.
			wExportDLL = Split(wReg, Chr(1))
			wCancelItem = HTMLDLLList.Items.Add(wExportDLL(0))
			' Only the file name after the last backslash or slash is shown, so "C:\mods\a.dll" gives
			' "a.dll". With no backslash, InStrRev returns 0 and Mid keeps the whole path.
			wKamma = InStrRev(Replace(wExportDLL(1), "/", "\"), "\")
			wSubItem = New System.Windows.Forms.ListViewItem.ListViewSubItem(wCancelItem, Mid(wExportDLL(1), wKamma + 1))
			' The shortened file name becomes the second column of the visible row.
			wCancelItem.SubItems.Insert(1, wSubItem)
			' The full path is added to the parallel list at the same row index.
			wCancelItem = HTMLDLLPathList.Items.Add(wExportDLL(1))
			wAddCount = wAddCount + 1
			' Split builds a new array on the next pass, so clearing the old one does not affect
			' later rows.
			System.Array.Clear(wExportDLL, 0, wExportDLL.Length)
		Loop 
		' With no modules, every button that acts on a selection is disabled.
		If HTMLDLLList.Items.Count = 0 Then
			EraseHTMLDLLKey.Enabled = False
			SetupHTMLDLLKey.Enabled = False
			EditHTMLDLLKey.Enabled = False
			HelpHTMLDLLKey.Enabled = False
			UpKey.Enabled = False
			DownKey.Enabled = False
		Else
			' The first row is selected in both parallel lists so they stay in step. Up is
			' disabled because the top row cannot move up.
			HTMLDLLList.Items(0).Selected = True
			HTMLDLLPathList.Items(0).Selected = True
			HTMLDLLList.Items(0).Focused = True
			HTMLDLLPathList.Items(0).Focused = True
			EraseHTMLDLLKey.Enabled = True
			SetupHTMLDLLKey.Enabled = True
			EditHTMLDLLKey.Enabled = True
			HelpHTMLDLLKey.Enabled = True
			UpKey.Enabled = False
			' Down is enabled only if there is a row below the first one.
			If HTMLDLLList.Items.Count = 1 Then
				DownKey.Enabled = False
			Else
				DownKey.Enabled = True
			End If
		End If
		
		
		'Hm34.S
		'ショートカットキーの登録
		HTTPKeyList.Columns.Add("機能")
		' The functions with two shortcuts get one row each.
		HTTPKeyList.Columns.Add("ショートカットキー")
		HTTPKeyList.Columns.Item(0).Width = 200
		HTTPKeyList.Columns.Item(1).Width = 95
		
		' Each row's name is "k" followed by its index. That number is later used to look up the
		' row's enabled flag.
		wCancelItem = HTTPKeyList.Items.Add("k0", "戻る", "")
		wCancelItem.SubItems.Add("Alt + ←")
		wCancelItem = HTTPKeyList.Items.Add("k1", "戻る", "")
		wCancelItem.SubItems.Add("Backspace")
		wCancelItem = HTTPKeyList.Items.Add("k2", "進む", "")
		wCancelItem.SubItems.Add("Alt + →")
		wCancelItem = HTTPKeyList.Items.Add("k3", "中止", "")
		wCancelItem.SubItems.Add("Esc")
		wCancelItem = HTTPKeyList.Items.Add("k4", "更新", "")
		wCancelItem.SubItems.Add("Ctrl + R")
		wCancelItem = HTTPKeyList.Items.Add("k5", "更新", "")
		wCancelItem.SubItems.Add("F5")
		wCancelItem = HTTPKeyList.Items.Add("k6", "ソースの表示", "")
		wCancelItem.SubItems.Add("Ctrl + S")
		wCancelItem = HTTPKeyList.Items.Add("k7", "スクロールアップ", "")
		wCancelItem.SubItems.Add("Space")
		wCancelItem = HTTPKeyList.Items.Add("k8", "スクロールダウン", "")
		wCancelItem.SubItems.Add("Shift + Space")
		wCancelItem = HTTPKeyList.Items.Add("k9", "アドレスバーにフォーカス", "")
		wCancelItem.SubItems.Add("Alt + D")
		wCancelItem = HTTPKeyList.Items.Add("k10", "検索ボックスにフォーカス", "")
		wCancelItem.SubItems.Add("Ctrl + E")
		wCancelItem = HTTPKeyList.Items.Add("k11", "検索ボックスにフォーカス", "")
		wCancelItem.SubItems.Add("Alt + G")
		wCancelItem = HTTPKeyList.Items.Add("k12", "サイドウィンドウにフォーカス", "")
		wCancelItem.SubItems.Add("Alt + A")
		wCancelItem = HTTPKeyList.Items.Add("k13", "お気に入りの表示/非表示", "")
		wCancelItem.SubItems.Add("Ctrl + I")
		wCancelItem = HTTPKeyList.Items.Add("k14", "履歴の表示/非表示", "")
		wCancelItem.SubItems.Add("Ctrl + H")
		wCancelItem = HTTPKeyList.Items.Add("k15", "RSSの表示/非表示", "")
		wCancelItem.SubItems.Add("Ctrl + J")
		wCancelItem = HTTPKeyList.Items.Add("k16", "お気に入りに追加/RSSに追加/履歴の削除", "")
		wCancelItem.SubItems.Add("Alt + X")
		wCancelItem = HTTPKeyList.Items.Add("k17", "お気に入りの整理/RSSの整理", "")
		wCancelItem.SubItems.Add("Alt + Q")
		wCancelItem = HTTPKeyList.Items.Add("k18", "RSSの更新", "")
		wCancelItem.SubItems.Add("Alt + L")
		
		' The first shortcut starts out selected and focused.
		HTTPKeyList.Items(0).Selected = True
		HTTPKeyList.Items(0).Focused = True
		
		
		Dim wIndex As Integer = 0
		For wAddCount = 0 To HTTPKeyList.Items.Count - 1
			' Mid(name, 2) drops the leading "k", so "k12" gives 12. HTTPKeyValue must therefore
			' have an entry for every index from 0 to 18.
			wIndex = CInt(Mid(HTTPKeyList.Items(wAddCount).Name, 2))
			HTTPKeyList.Items(wAddCount).Checked = EnvValue.HTTPKeyValue(wIndex)
		Next 
		
		'Hm34.E
		
		AgentName.Text = EnvValue.AgentName
		
		' The FTP log option uses the same zero or nonzero rule as the other integer options.
		If EnvValue.LogOpt = 0 Then
			LogOpt.CheckState = System.Windows.Forms.CheckState.Unchecked
		Else
			LogOpt.CheckState = System.Windows.Forms.CheckState.Checked
		End If
		
		'Hm30. S
		If EnvValue.ErrorLogOpt = 0 Then
			ErrorLogOpt.CheckState = CheckState.Unchecked
		Else
			ErrorLogOpt.CheckState = CheckState.Checked
		End If
		'Hm30. E
		
		LogDir.Text = EnvValue.LogDir
		
		Dim MyColor As Color = Nothing
		Dim MyFont As FontFamily = Nothing
		
		' The combo box lists every installed font family. The first name matching the stored font
		' name is selected. With no match, nothing is selected.
		For Each MyFont In FontFamily.Families
			FontName.Items.Add(MyFont.Name)
		Next 
		For wAddCount = 0 To FontName.Items.Count - 1
			If FontName.Items(wAddCount).ToString = EnvValue.FavTreeFontName Then
				FontName.SelectedIndex = wAddCount
				Exit For
			End If
		Next 
		FontSize.Value = EnvValue.FavTreeFontSize
		
		' Colors are stored as OLE color integers and converted here. Each BackColor assignment
		' raises the handler attached at the top.
		MyColor = ColorTranslator.FromOle(EnvValue.FavTreeForeColor)
		FT_FCKey.BackColor = MyColor
		
		MyColor = ColorTranslator.FromOle(EnvValue.FavTreeBackColor)
		FT_BCKey.BackColor = MyColor
		
		MyColor = ColorTranslator.FromOle(EnvValue.FavTreeSelectForeColor)
		FT_SFCKey.BackColor = MyColor
		MyColor = ColorTranslator.FromOle(EnvValue.FavTreeSelectBackColor)
		FT_SBCKey.BackColor = MyColor
		
		MyColor = ColorTranslator.FromOle(EnvValue.FavTreeSelectForeColor2)
		FT_SFCKey2.BackColor = MyColor
		MyColor = ColorTranslator.FromOle(EnvValue.FavTreeSelectBackColor2)
		FT_SBCKey2.BackColor = MyColor
		
		Dim HelpString As String
		
		HelpString = ""
		' Each help text is registered on HelpCtl for its control. The string is rebuilt before
		' every call.
		With HelpCtl
			
			HelpString = "設定項目が表示されています。" & vbNewLine
			HelpString = HelpString & "設定したい項目を選択すると右側に設定可能なオプションが表示されます。"
			.SetHelpString(EnvTree, HelpString)
			
			HelpString = "FTPサーバーにてanonymousにてアクセス時に使用するメールアドレスを指定します。"
			.SetHelpString(MailAddress, HelpString)
			
			HelpString = "フォルダ一覧をツリー形式で表示する場合チェックします。" & vbNewLine
			HelpString = HelpString & "チェックしない場合は一覧形式で表示されます。"
			.SetHelpString(FolderViewOpt, HelpString)
			
			HelpString = "登録サーバーのファイルを開いている状態で開くダイアログを表示するとサーバーに自動接続を行います。"
			.SetHelpString(ConnectOpt, HelpString)
			
			HelpString = "FTPサーバーでファイルを転送する際のバッファサイズを指定します。32～5120の間で設定できます。デフォルトは1024です。" & vbNewLine
			.SetHelpString(TransferBufferSizeOpt, HelpString)
			
			HelpString = "サーバーのファイルリストをキャッシュし表示処理を高速化します。" & vbNewLine
			.SetHelpString(Cacheopt, HelpString)
			HelpString = "サーバーから切断したタイミングでキャッシュ情報をクリアします。"
			.SetHelpString(COpt, HelpString)
			
			HelpString = "認証が必要なProxyサーバーを中継するさいに必要なユーザIDを入力します。"
			.SetHelpString(ProxyUserName, HelpString)
			
			HelpString = "認証が必要なProxyサーバーを中継するさいに必要なパスワードを入力します。"
			.SetHelpString(ProxyPassword, HelpString)
			
			HelpString = "秀丸エディタのWebブラウズモードでイメージのリンクをクリックした場合、"
			HelpString = HelpString & "通常インターネットブラウザを起動してイメージを表示しますが"
			HelpString = HelpString & "このオプションをチェックすると" & pstrMyName & "の"
			HelpString = HelpString & "イメージ表示ダイアログ上でイメージを表示するようになります。"
			.SetHelpString(ImgShowOpt, HelpString)
			
			HelpString = pstrMyName & "起動直後にアドレスバーにカーソルが表示される状態で起動します。"
			.SetHelpString(FirstFocusOpt, HelpString)
			
			HelpString = "HTTPリクエスト時のタイムアウト時間を指定します。"
			' The timeout help is also attached to its label, so asking for help on either gives
			' the same text.
			.SetHelpString(Label5, HelpString)
			.SetHelpString(HttpTimeOutTime, HelpString)
			
			HelpString = "HTTPリクエスト時にサーバーに送信するエージェント名を指定します。" & vbNewLine
			HelpString = HelpString & pstrMyName & "のデフォルトのエージェント名は「Hidemrnet Explorer Verx.xx」"
			HelpString = HelpString & "となっています。"
			.SetHelpString(AgentName, HelpString)
			
			'Hm36.26です。
			HelpString = "フォント名を指定します。" & vbNewLine
			HelpString = HelpString & "右端のボタンを押すとフォントの選択ダイアログが表示されます。"
			.SetHelpString(FontName, HelpString)
			
			HelpString = "フォントサイズを指定します。" & vbNewLine
			HelpString = HelpString & "右端のボタンを押すとフォントの選択ダイアログが表示されます。"
			.SetHelpString(FontSize, HelpString)
			
			HelpString = "クリックするとフォント選択ダイアログが表示されます。"
			.SetHelpString(FT_FontKey, HelpString)
			
			HelpString = "文字色を指定します。" & vbNewLine
			HelpString = HelpString & "クリックするとカラー選択ダイアログが表示されます。"
			.SetHelpString(FT_FCKey, HelpString)
			
			HelpString = "背景色を指定します。" & vbNewLine
			HelpString = HelpString & "クリックするとカラー選択ダイアログが表示されます。"
			.SetHelpString(FT_BCKey, HelpString)
			
			HelpString = "選択項目の文字色を指定します。" & vbNewLine
			HelpString = HelpString & "クリックするとカラー選択ダイアログが表示されます。"
			.SetHelpString(FT_SFCKey, HelpString)
			
			HelpString = "選択項目の背景色を指定します。" & vbNewLine
			HelpString = HelpString & "クリックするとカラー選択ダイアログが表示されます。"
			.SetHelpString(FT_SBCKey, HelpString)
			
			HelpString = "非アクティブ時の選択項目の文字色を指定します。" & vbNewLine
			HelpString = HelpString & "クリックするとカラー選択ダイアログが表示されます。"
			.SetHelpString(FT_SFCKey2, HelpString)
			
			HelpString = "非アクティブ時の選択項目の背景色を指定します。" & vbNewLine
			HelpString = HelpString & "クリックするとカラー選択ダイアログが表示されます。"
			.SetHelpString(FT_SBCKey2, HelpString)
			
			HelpString = "標準の状態に戻します。"
			.SetHelpString(FT_ClearKey, HelpString)
			
			HelpString = "ツールバーの設定ダイアログが表示されます。"
			.SetHelpString(ToolbarSetupKey, HelpString)
			
			HelpString = "Internet Explorerのお気に入り情報を使用します。"
			.SetHelpString(FavTypeOpt0, HelpString)
			
			HelpString = "FireFoxのブックマーク情報を使用します。"
			.SetHelpString(FavTypeOpt1, HelpString)
			
			HelpString = "FireFoxのブックマークファイルをフルパスで指定します。" & vbNewLine
			HelpString = HelpString & "右端のボタンを押すとファイル選択ダイアログが表示されます。"
			.SetHelpString(FFBMPath, HelpString)
			HelpString = "ファイル選択用のダイアログが表示されます。"
			.SetHelpString(FFBMSKey, HelpString)
			
			HelpString = "Operaのブックマーク情報を使用します。"
			.SetHelpString(FavTypeOpt2, HelpString)
			HelpString = "Operaのブックマークファイルをフルパスで指定します。" & vbNewLine
			HelpString = HelpString & "右端のボタンを押すとファイル選択ダイアログが表示されます。"
			.SetHelpString(OPBMPath, HelpString)
			HelpString = "ファイル選択用のダイアログが表示されます。"
			.SetHelpString(OPBMSKey, HelpString)
			
			HelpString = pstrMyName & "専用のお気に入り情報を使用します。"
			.SetHelpString(FavTypeOpt3, HelpString)
			
			HelpString = "使用するお気に入り情報のタイプを指定します。" & vbNewLine
			HelpString = HelpString & "Internet Explorer, FireFox, Operaの3つのタイプから選択できます。"
			.SetHelpString(EtcFavType, HelpString)
			
			HelpString = "お気に入り情報を保存するフォルダまたはファイルを指定します。" & vbNewLine
			HelpString = HelpString & "右端のボタンを押すとファイル選択ダイアログが表示されます。"
			.SetHelpString(EtcFavPath, HelpString)
			
			HelpString = "フォルダ又はファイル選択ダイアログが表示されます。"
			.SetHelpString(EtcFavSKey, HelpString)
			
			HelpString = "検索に使用する検索サイトを指定します。"
			.SetHelpString(SeaSiteList, HelpString)
			
			HelpString = "検索に使用する検索サイトのURLを直接指定します。"
			.SetHelpString(SeaSiteURL, HelpString)
			
			HelpString = "検索に使用される文字コードを指定します。"
			.SetHelpString(SeaSiteCharset, HelpString)
			
			HelpString = "取得するアイテム数を指定します。"
			.SetHelpString(RSSGetItemCount, HelpString)
			
			HelpString = "取得したアイテムの表示形式を指定します。"
			.SetHelpString(RssItemViewOpt, HelpString)
			
			HelpString = "設定されているWEB整形モジュールが一覧で表示されます。"
			.SetHelpString(HTMLDLLList, HelpString)
			
			HelpString = "WEB整形モジュールを新規追加するダイアログが表示されます。"
			.SetHelpString(AddHTMLDLLKey, HelpString)
			
			HelpString = "選択されている設定済みのWEB整形モジュールの設定変更ダイアログが表示されます。"
			.SetHelpString(EditHTMLDLLKey, HelpString)
			
			HelpString = "選択されている設定済みWEB整形モジュールを削除します。"
			.SetHelpString(EraseHTMLDLLKey, HelpString)
			
			HelpString = "選択されている設定済みWEB整形モジュール独自の設定ダイアログを表示します。"
			.SetHelpString(SetupHTMLDLLKey, HelpString)
			
			HelpString = "選択されている設定済みWEB整形モジュールのヘルプを表示します。"
			.SetHelpString(HelpHTMLDLLKey, HelpString)
			
			HelpString = "選択されている設定済みWEB整形モジュールを1つ上に移動します。"
			.SetHelpString(UpKey, HelpString)
			
			HelpString = "選択されている設定済みWEB整形モジュールを1つ下に移動します。"
			.SetHelpString(DownKey, HelpString)
			
			HelpString = pstrMyName & "が記録している各種ログファイルを削除します。"
			.SetHelpString(RemoveLogKey, HelpString)
			
			HelpString = "HTTPアクセス履歴を削除します。"
			.SetHelpString(RemoveWebHisKey, HelpString)
			
			HelpString = "検索ボックスの履歴を削除します。"
			.SetHelpString(RemoveSeaHisKey, HelpString)
			
			
			HelpString = pstrMyName & "の動作中ログを記録します。"
			.SetHelpString(ErrorLogOpt, HelpString)
			
			HelpString = "FTPサーバーとのやり取りをログに記録します。"
			.SetHelpString(LogOpt, HelpString)
			
			'Hm23.34 "Log.log" -> "各種ログファイル" に変更
			HelpString = "各種ログファイルを保存するフォルダを指定します。" & vbNewLine
			HelpString = HelpString & "右端のボタンを押すとフォルダ選択ダイアログが表示されます。"
			.SetHelpString(LogDir, HelpString)
			
			'Hm34
			HelpString = "Webブラウズモード時のショートカットキーが表示されています。" & vbNewLine
			HelpString = HelpString & "左側のチェックボックスのチェックを on にすると有効になり、off にすると無効になります。"
			.SetHelpString(HTTPKeyList, HelpString)
			
			HelpString = "このオプションをチェックすると、RSSリーダーのルートタイトル選択時に、設定されているRSSページの取得を行いません。"
			.SetHelpString(RSSReadOpt, HelpString)
			HelpString = "Dropboxのアカウントに接続する際にProxyサーバーを経由しないで直接接続を行います。" & vbNewLine
			.SetHelpString(DBProxyOpt, HelpString)
			HelpString = "OneDriveのアカウントに接続する際にProxyサーバーを経由しないで直接接続を行います。" & vbNewLine
			.SetHelpString(SDProxyOpt, HelpString)
			HelpString = "登録されているサーバーの設定変更ダイアログを表示します。" & vbNewLine
			.SetHelpString(ShowFTPServerListKey, HelpString)
			
			
		End With
		
		Dim wC As Control = Nothing
		' Every control's built-in help display is turned off and its HelpRequested event goes to
		' Control_HelpRequested, which decides what to show.
		For Each wC In pclsCONTROL.GetAllControls(Me)
			HelpCtl.SetShowHelp(wC, False)
			AddHandler wC.HelpRequested, New System.Windows.Forms.HelpEventHandler(AddressOf Control_HelpRequested)
		Next 
		
		' Leaves the method before reaching the handler on the normal path.
		Exit Sub
DBERR: 
		' Logs the error number and description with a fixed prefix. The error is then cleared and
		' execution resumes at the statement after the one that failed.
		InfoErrorLog("SEW:FL(" & Err.Number & ":" & Err.Description & ")")
		Err.Clear()
		Resume Next
	End Sub
	
End Class
