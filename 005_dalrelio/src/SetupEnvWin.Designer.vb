Partial Class SetupEnvWin
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.EnvTree = New System.Windows.Forms.TreeView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.FTPConfig = New System.Windows.Forms.GroupBox()
        Me.ShowFTPServerListKey = New System.Windows.Forms.Button()
        Me.SDProxyOpt = New System.Windows.Forms.CheckBox()
        Me.DBProxyOpt = New System.Windows.Forms.CheckBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.TransferBufferSizeOpt = New System.Windows.Forms.NumericUpDown()
        Me.ConnectOpt = New System.Windows.Forms.CheckBox()
        Me.FolderViewOpt = New System.Windows.Forms.CheckBox()
        Me.MailAddress = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CacheConfig = New System.Windows.Forms.GroupBox()
        Me.COpt = New System.Windows.Forms.CheckBox()
        Me.Cacheopt = New System.Windows.Forms.CheckBox()
        Me.HTTPConfig = New System.Windows.Forms.GroupBox()
        Me.AgentName = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.HttpTimeOutTime = New System.Windows.Forms.NumericUpDown()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.FirstFocusOpt = New System.Windows.Forms.CheckBox()
        Me.ImgShowOpt = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ProxyPassword = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ProxyUserName = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ViewConfig = New System.Windows.Forms.GroupBox()
        Me.ToolbarSetupKey = New System.Windows.Forms.Button()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.FontName = New System.Windows.Forms.ComboBox()
        Me.FontSize = New System.Windows.Forms.NumericUpDown()
        Me.FT_ClearKey = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.FT_SFCKey2 = New System.Windows.Forms.Button()
        Me.FT_SBCKey2 = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.FT_SBCKey = New System.Windows.Forms.Button()
        Me.FT_SFCKey = New System.Windows.Forms.Button()
        Me.FT_FCKey = New System.Windows.Forms.Button()
        Me.FT_BCKey = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.FT_FontKey = New System.Windows.Forms.Button()
        Me.FavOpt = New System.Windows.Forms.GroupBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.EtcFavSKey = New System.Windows.Forms.Button()
        Me.EtcFavPath = New System.Windows.Forms.TextBox()
        Me.EtcFavType = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.FavTypeOpt3 = New System.Windows.Forms.RadioButton()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.OPBMSKey = New System.Windows.Forms.Button()
        Me.OPBMPath = New System.Windows.Forms.TextBox()
        Me.FavTypeOpt2 = New System.Windows.Forms.RadioButton()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.FFBMSKey = New System.Windows.Forms.Button()
        Me.FFBMPath = New System.Windows.Forms.TextBox()
        Me.FavTypeOpt1 = New System.Windows.Forms.RadioButton()
        Me.FavTypeOpt0 = New System.Windows.Forms.RadioButton()
        Me.SearchBox = New System.Windows.Forms.GroupBox()
        Me.SeaSiteCharset = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.SeaSiteURL = New System.Windows.Forms.TextBox()
        Me.SeaSiteOpt = New System.Windows.Forms.CheckBox()
        Me.SeaSiteList = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.RSSOpt = New System.Windows.Forms.GroupBox()
        Me.RSSReadOpt = New System.Windows.Forms.CheckBox()
        Me.RssItemViewOpt = New System.Windows.Forms.ComboBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.RSSGetItemCount = New System.Windows.Forms.NumericUpDown()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.ExpHTMLDLL = New System.Windows.Forms.GroupBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.HTMLDLLPathList = New System.Windows.Forms.ListView()
        Me.DownKey = New System.Windows.Forms.Button()
        Me.UpKey = New System.Windows.Forms.Button()
        Me.HelpHTMLDLLKey = New System.Windows.Forms.Button()
        Me.SetupHTMLDLLKey = New System.Windows.Forms.Button()
        Me.EraseHTMLDLLKey = New System.Windows.Forms.Button()
        Me.EditHTMLDLLKey = New System.Windows.Forms.Button()
        Me.AddHTMLDLLKey = New System.Windows.Forms.Button()
        Me.HTMLDLLList = New System.Windows.Forms.ListView()
        Me.Privacy = New System.Windows.Forms.GroupBox()
        Me.RemoveSeaHisKey = New System.Windows.Forms.Button()
        Me.RemoveWebHisKey = New System.Windows.Forms.Button()
        Me.RemoveLogKey = New System.Windows.Forms.Button()
        Me.OkKey = New System.Windows.Forms.Button()
        Me.CancelKey = New System.Windows.Forms.Button()
        Me.HelpKey = New System.Windows.Forms.Button()
        Me.ETCConfig = New System.Windows.Forms.GroupBox()
        Me.FKey = New System.Windows.Forms.Button()
        Me.LogDir = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.LogOpt = New System.Windows.Forms.CheckBox()
        Me.ErrorLogOpt = New System.Windows.Forms.CheckBox()
        Me.CDialog = New System.Windows.Forms.ColorDialog()
        Me.HelpCtl = New System.Windows.Forms.HelpProvider()
        Me.FDialog = New System.Windows.Forms.FontDialog()
        Me.OFDialog = New System.Windows.Forms.OpenFileDialog()
        Me.FBDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.HTTPKeyPanel = New System.Windows.Forms.GroupBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.HTTPKeyList = New System.Windows.Forms.ListView()
        Me.ScaleLabel = New System.Windows.Forms.Label()
        Me.FTPConfig.SuspendLayout()
        CType(Me.TransferBufferSizeOpt, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CacheConfig.SuspendLayout()
        Me.HTTPConfig.SuspendLayout()
        CType(Me.HttpTimeOutTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.ViewConfig.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        CType(Me.FontSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.FavOpt.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SearchBox.SuspendLayout()
        Me.RSSOpt.SuspendLayout()
        CType(Me.RSSGetItemCount, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ExpHTMLDLL.SuspendLayout()
        Me.Privacy.SuspendLayout()
        Me.ETCConfig.SuspendLayout()
        Me.HTTPKeyPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'EnvTree
        '
        Me.EnvTree.HideSelection = False
        Me.EnvTree.Location = New System.Drawing.Point(12, 24)
        Me.EnvTree.Name = "EnvTree"
        Me.EnvTree.Size = New System.Drawing.Size(180, 262)
        Me.EnvTree.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(67, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "設定項目(&L)"
        '
        'FTPConfig
        '
        Me.FTPConfig.Controls.Add(Me.ShowFTPServerListKey)
        Me.FTPConfig.Controls.Add(Me.SDProxyOpt)
        Me.FTPConfig.Controls.Add(Me.DBProxyOpt)
        Me.FTPConfig.Controls.Add(Me.Label19)
        Me.FTPConfig.Controls.Add(Me.TransferBufferSizeOpt)
        Me.FTPConfig.Controls.Add(Me.ConnectOpt)
        Me.FTPConfig.Controls.Add(Me.FolderViewOpt)
        Me.FTPConfig.Controls.Add(Me.MailAddress)
        Me.FTPConfig.Controls.Add(Me.Label2)
        Me.FTPConfig.Location = New System.Drawing.Point(198, 24)
        Me.FTPConfig.Name = TREENODEKEY_FTPCONFIG
        Me.FTPConfig.Size = New System.Drawing.Size(387, 262)
        Me.FTPConfig.TabIndex = 2
        Me.FTPConfig.TabStop = False
        Me.FTPConfig.Text = "FTP関連の設定"
        '
        'ShowFTPServerListKey
        '
        Me.ShowFTPServerListKey.Location = New System.Drawing.Point(17, 167)
        Me.ShowFTPServerListKey.Name = "ShowFTPServerListKey"
        Me.ShowFTPServerListKey.Size = New System.Drawing.Size(358, 23)
        Me.ShowFTPServerListKey.TabIndex = 8
        Me.ShowFTPServerListKey.Text = "登録されているサーバー一覧(&G)..."
        Me.ShowFTPServerListKey.UseVisualStyleBackColor = True
        '
        'SDProxyOpt
        '
        Me.SDProxyOpt.AutoSize = True
        Me.SDProxyOpt.Location = New System.Drawing.Point(17, 145)
        Me.SDProxyOpt.Name = "SDProxyOpt"
        Me.SDProxyOpt.Size = New System.Drawing.Size(222, 16)
        Me.SDProxyOpt.TabIndex = 7
        Me.SDProxyOpt.Text = "OneDrive接続時はProxyを使用しない(&S)"
        Me.SDProxyOpt.UseVisualStyleBackColor = True
        '
        'DBProxyOpt
        '
        Me.DBProxyOpt.AutoSize = True
        Me.DBProxyOpt.Location = New System.Drawing.Point(17, 123)
        Me.DBProxyOpt.Name = "DBProxyOpt"
        Me.DBProxyOpt.Size = New System.Drawing.Size(218, 16)
        Me.DBProxyOpt.TabIndex = 6
        Me.DBProxyOpt.Text = "Dropbox接続時はProxyを使用しない(&P)"
        Me.DBProxyOpt.UseVisualStyleBackColor = True
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(16, 98)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(164, 12)
        Me.Label19.TabIndex = 4
        Me.Label19.Text = "ファイル転送時のバッファサイズ(&B):"
        '
        'TransferBufferSizeOpt
        '
        Me.TransferBufferSizeOpt.Increment = New Decimal(New Integer() {32, 0, 0, 0})
        Me.TransferBufferSizeOpt.Location = New System.Drawing.Point(192, 91)
        Me.TransferBufferSizeOpt.Maximum = New Decimal(New Integer() {5120, 0, 0, 0})
        Me.TransferBufferSizeOpt.Minimum = New Decimal(New Integer() {32, 0, 0, 0})
        Me.TransferBufferSizeOpt.Name = "TransferBufferSizeOpt"
        Me.TransferBufferSizeOpt.Size = New System.Drawing.Size(57, 19)
        Me.TransferBufferSizeOpt.TabIndex = 5
        Me.TransferBufferSizeOpt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TransferBufferSizeOpt.Value = New Decimal(New Integer() {1024, 0, 0, 0})
        '
        'ConnectOpt
        '
        Me.ConnectOpt.AutoSize = True
        Me.ConnectOpt.Location = New System.Drawing.Point(15, 69)
        Me.ConnectOpt.Name = "ConnectOpt"
        Me.ConnectOpt.Size = New System.Drawing.Size(278, 16)
        Me.ConnectOpt.TabIndex = 3
        Me.ConnectOpt.Text = "開くダイアログ表示時に該当サーバーに自動接続する(&C)"
        Me.ConnectOpt.UseVisualStyleBackColor = True
        '
        'FolderViewOpt
        '
        Me.FolderViewOpt.AutoSize = True
        Me.FolderViewOpt.Location = New System.Drawing.Point(18, 47)
        Me.FolderViewOpt.Name = "FolderViewOpt"
        Me.FolderViewOpt.Size = New System.Drawing.Size(219, 16)
        Me.FolderViewOpt.TabIndex = 2
        Me.FolderViewOpt.Text = "フォルダリストは、ツリー形式で表示する(&F)"
        Me.FolderViewOpt.UseVisualStyleBackColor = True
        '
        'MailAddress
        '
        Me.MailAddress.Location = New System.Drawing.Point(100, 22)
        Me.MailAddress.Name = "MailAddress"
        Me.HelpCtl.SetShowHelp(Me.MailAddress, False)
        Me.MailAddress.Size = New System.Drawing.Size(200, 19)
        Me.MailAddress.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 25)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(88, 12)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "メールアドレス(&M):"
        '
        'CacheConfig
        '
        Me.CacheConfig.Controls.Add(Me.COpt)
        Me.CacheConfig.Controls.Add(Me.Cacheopt)
        Me.CacheConfig.Location = New System.Drawing.Point(128, 316)
        Me.CacheConfig.Name = TREENODEKEY_CACHECONFIG
        Me.CacheConfig.Size = New System.Drawing.Size(110, 88)
        Me.CacheConfig.TabIndex = 3
        Me.CacheConfig.TabStop = False
        Me.CacheConfig.Text = "キャッシュ設定"
        '
        'COpt
        '
        Me.COpt.AutoSize = True
        Me.COpt.Location = New System.Drawing.Point(37, 40)
        Me.COpt.Name = "COpt"
        Me.COpt.Size = New System.Drawing.Size(184, 16)
        Me.COpt.TabIndex = 1
        Me.COpt.Text = "切断したらキャッシュをクリアする(&K)"
        Me.COpt.UseVisualStyleBackColor = True
        '
        'Cacheopt
        '
        Me.Cacheopt.AutoSize = True
        Me.Cacheopt.Location = New System.Drawing.Point(17, 18)
        Me.Cacheopt.Name = "Cacheopt"
        Me.Cacheopt.Size = New System.Drawing.Size(189, 16)
        Me.Cacheopt.TabIndex = 0
        Me.Cacheopt.Text = "キャッシュを利用して高速化する(&C)"
        Me.Cacheopt.UseVisualStyleBackColor = True
        '
        'HTTPConfig
        '
        Me.HTTPConfig.Controls.Add(Me.AgentName)
        Me.HTTPConfig.Controls.Add(Me.Label7)
        Me.HTTPConfig.Controls.Add(Me.Label6)
        Me.HTTPConfig.Controls.Add(Me.HttpTimeOutTime)
        Me.HTTPConfig.Controls.Add(Me.Label5)
        Me.HTTPConfig.Controls.Add(Me.FirstFocusOpt)
        Me.HTTPConfig.Controls.Add(Me.ImgShowOpt)
        Me.HTTPConfig.Controls.Add(Me.GroupBox1)
        Me.HTTPConfig.Location = New System.Drawing.Point(251, 308)
        Me.HTTPConfig.Name = TREENODEKEY_HTTPCONFIG
        Me.HTTPConfig.Size = New System.Drawing.Size(114, 102)
        Me.HTTPConfig.TabIndex = 4
        Me.HTTPConfig.TabStop = False
        Me.HTTPConfig.Text = "HTTP関連の設定"
        '
        'AgentName
        '
        Me.AgentName.Location = New System.Drawing.Point(60, 180)
        Me.AgentName.Name = "AgentName"
        Me.AgentName.Size = New System.Drawing.Size(190, 19)
        Me.AgentName.TabIndex = 7
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(15, 183)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(88, 12)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "エージェント名(&A):"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(240, 147)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(17, 12)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "秒"
        '
        'HttpTimeOutTime
        '
        Me.HttpTimeOutTime.BackColor = System.Drawing.SystemColors.Window
        Me.HttpTimeOutTime.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.HttpTimeOutTime.Location = New System.Drawing.Point(183, 145)
        Me.HttpTimeOutTime.Maximum = New Decimal(New Integer() {300, 0, 0, 0})
        Me.HttpTimeOutTime.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.HttpTimeOutTime.Name = "HttpTimeOutTime"
        Me.HttpTimeOutTime.Size = New System.Drawing.Size(50, 19)
        Me.HttpTimeOutTime.TabIndex = 4
        Me.HttpTimeOutTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.HttpTimeOutTime.Value = New Decimal(New Integer() {90, 0, 0, 0})
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(15, 147)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(162, 12)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "リクエスト時のタイムアウト時間(&T):"
        '
        'FirstFocusOpt
        '
        Me.FirstFocusOpt.AutoSize = True
        Me.FirstFocusOpt.Location = New System.Drawing.Point(17, 119)
        Me.FirstFocusOpt.Name = "FirstFocusOpt"
        Me.FirstFocusOpt.Size = New System.Drawing.Size(233, 16)
        Me.FirstFocusOpt.TabIndex = 2
        Me.FirstFocusOpt.Text = "起動直後はアドレスバーをアクティブにする(&A)"
        Me.FirstFocusOpt.UseVisualStyleBackColor = True
        '
        'ImgShowOpt
        '
        Me.ImgShowOpt.AutoSize = True
        Me.ImgShowOpt.Location = New System.Drawing.Point(17, 97)
        Me.ImgShowOpt.Name = "ImgShowOpt"
        Me.ImgShowOpt.Size = New System.Drawing.Size(30, 16)
        Me.ImgShowOpt.TabIndex = 1
        Me.ImgShowOpt.Text = "#"
        Me.ImgShowOpt.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ProxyPassword)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.ProxyUserName)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Location = New System.Drawing.Point(17, 18)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(240, 73)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = " Proxyの認証設定 "
        '
        'ProxyPassword
        '
        Me.ProxyPassword.Location = New System.Drawing.Point(61, 46)
        Me.ProxyPassword.Name = "ProxyPassword"
        Me.ProxyPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.ProxyPassword.Size = New System.Drawing.Size(172, 19)
        Me.ProxyPassword.TabIndex = 3
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(17, 49)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(69, 12)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "パスワード(&P):"
        '
        'ProxyUserName
        '
        Me.ProxyUserName.Location = New System.Drawing.Point(61, 21)
        Me.ProxyUserName.Name = "ProxyUserName"
        Me.ProxyUserName.Size = New System.Drawing.Size(172, 19)
        Me.ProxyUserName.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(17, 24)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(59, 12)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "ユーザID(&I):"
        '
        'ViewConfig
        '
        Me.ViewConfig.Controls.Add(Me.ToolbarSetupKey)
        Me.ViewConfig.Controls.Add(Me.GroupBox4)
        Me.ViewConfig.Location = New System.Drawing.Point(379, 452)
        Me.ViewConfig.Name = TREENODEKEY_VIEWCONFIG
        Me.ViewConfig.Size = New System.Drawing.Size(106, 79)
        Me.ViewConfig.TabIndex = 5
        Me.ViewConfig.TabStop = False
        Me.ViewConfig.Text = "表示の設定"
        '
        'ToolbarSetupKey
        '
        Me.ToolbarSetupKey.Location = New System.Drawing.Point(6, 233)
        Me.ToolbarSetupKey.Name = "ToolbarSetupKey"
        Me.ToolbarSetupKey.Size = New System.Drawing.Size(246, 21)
        Me.ToolbarSetupKey.TabIndex = 1
        Me.ToolbarSetupKey.Text = "ツールバー詳細設定(&V)..."
        Me.ToolbarSetupKey.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.FontName)
        Me.GroupBox4.Controls.Add(Me.FontSize)
        Me.GroupBox4.Controls.Add(Me.FT_ClearKey)
        Me.GroupBox4.Controls.Add(Me.GroupBox3)
        Me.GroupBox4.Controls.Add(Me.GroupBox2)
        Me.GroupBox4.Controls.Add(Me.Label8)
        Me.GroupBox4.Controls.Add(Me.FT_FontKey)
        Me.GroupBox4.Location = New System.Drawing.Point(8, 18)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(268, 209)
        Me.GroupBox4.TabIndex = 0
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "お気に入り・履歴・RSSリーダーのツリービューの設定"
        '
        'FontName
        '
        Me.FontName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FontName.FormattingEnabled = True
        Me.FontName.Location = New System.Drawing.Point(74, 17)
        Me.FontName.Name = "FontName"
        Me.FontName.Size = New System.Drawing.Size(67, 20)
        Me.FontName.TabIndex = 1
        '
        'FontSize
        '
        Me.FontSize.Location = New System.Drawing.Point(147, 17)
        Me.FontSize.Name = "FontSize"
        Me.FontSize.Size = New System.Drawing.Size(45, 19)
        Me.FontSize.TabIndex = 2
        Me.FontSize.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.FontSize.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'FT_ClearKey
        '
        Me.FT_ClearKey.Location = New System.Drawing.Point(12, 177)
        Me.FT_ClearKey.Name = "FT_ClearKey"
        Me.FT_ClearKey.Size = New System.Drawing.Size(219, 21)
        Me.FT_ClearKey.TabIndex = 6
        Me.FT_ClearKey.Text = "標準に戻す(&C)"
        Me.FT_ClearKey.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.FT_SFCKey2)
        Me.GroupBox3.Controls.Add(Me.FT_SBCKey2)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 124)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(219, 47)
        Me.GroupBox3.TabIndex = 5
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "非アクティブ時の文字色および背景色"
        '
        'FT_SFCKey2
        '
        Me.FT_SFCKey2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.FT_SFCKey2.Location = New System.Drawing.Point(10, 18)
        Me.FT_SFCKey2.Name = "FT_SFCKey2"
        Me.FT_SFCKey2.Size = New System.Drawing.Size(103, 21)
        Me.FT_SFCKey2.TabIndex = 0
        Me.FT_SFCKey2.Text = "選択文字色(&D)..."
        Me.FT_SFCKey2.UseVisualStyleBackColor = True
        '
        'FT_SBCKey2
        '
        Me.FT_SBCKey2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.FT_SBCKey2.Location = New System.Drawing.Point(119, 18)
        Me.FT_SBCKey2.Name = "FT_SBCKey2"
        Me.FT_SBCKey2.Size = New System.Drawing.Size(82, 21)
        Me.FT_SBCKey2.TabIndex = 1
        Me.FT_SBCKey2.Text = "選択背景色(&E)..."
        Me.FT_SBCKey2.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.FT_SBCKey)
        Me.GroupBox2.Controls.Add(Me.FT_SFCKey)
        Me.GroupBox2.Controls.Add(Me.FT_FCKey)
        Me.GroupBox2.Controls.Add(Me.FT_BCKey)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 43)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(219, 75)
        Me.GroupBox2.TabIndex = 4
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "文字色および背景色"
        '
        'FT_SBCKey
        '
        Me.FT_SBCKey.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.FT_SBCKey.Location = New System.Drawing.Point(119, 44)
        Me.FT_SBCKey.Name = "FT_SBCKey"
        Me.FT_SBCKey.Size = New System.Drawing.Size(82, 21)
        Me.FT_SBCKey.TabIndex = 3
        Me.FT_SBCKey.Text = "選択背景色(&W)..."
        Me.FT_SBCKey.UseVisualStyleBackColor = True
        '
        'FT_SFCKey
        '
        Me.FT_SFCKey.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.FT_SFCKey.Location = New System.Drawing.Point(9, 44)
        Me.FT_SFCKey.Name = "FT_SFCKey"
        Me.FT_SFCKey.Size = New System.Drawing.Size(104, 21)
        Me.FT_SFCKey.TabIndex = 2
        Me.FT_SFCKey.Text = "選択文字色(&S)..."
        Me.FT_SFCKey.UseVisualStyleBackColor = True
        '
        'FT_FCKey
        '
        Me.FT_FCKey.BackColor = System.Drawing.SystemColors.Control
        Me.FT_FCKey.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.FT_FCKey.Location = New System.Drawing.Point(6, 18)
        Me.FT_FCKey.Name = "FT_FCKey"
        Me.FT_FCKey.Size = New System.Drawing.Size(107, 21)
        Me.FT_FCKey.TabIndex = 0
        Me.FT_FCKey.Text = "文字色(&T)..."
        Me.FT_FCKey.UseVisualStyleBackColor = False
        '
        'FT_BCKey
        '
        Me.FT_BCKey.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.FT_BCKey.Location = New System.Drawing.Point(119, 18)
        Me.FT_BCKey.Name = "FT_BCKey"
        Me.FT_BCKey.Size = New System.Drawing.Size(82, 21)
        Me.FT_BCKey.TabIndex = 1
        Me.FT_BCKey.Text = "背景色(&B)..."
        Me.FT_BCKey.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(15, 20)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(55, 12)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "フォント(&F):"
        '
        'FT_FontKey
        '
        Me.FT_FontKey.Location = New System.Drawing.Point(212, 17)
        Me.FT_FontKey.Name = "FT_FontKey"
        Me.FT_FontKey.Size = New System.Drawing.Size(19, 19)
        Me.FT_FontKey.TabIndex = 3
        Me.FT_FontKey.TabStop = False
        Me.FT_FontKey.Text = "..."
        Me.FT_FontKey.UseVisualStyleBackColor = True
        Me.FT_FontKey.Visible = False
        '
        'FavOpt
        '
        Me.FavOpt.Controls.Add(Me.Panel1)
        Me.FavOpt.Controls.Add(Me.FavTypeOpt3)
        Me.FavOpt.Controls.Add(Me.Label10)
        Me.FavOpt.Controls.Add(Me.OPBMSKey)
        Me.FavOpt.Controls.Add(Me.OPBMPath)
        Me.FavOpt.Controls.Add(Me.FavTypeOpt2)
        Me.FavOpt.Controls.Add(Me.Label9)
        Me.FavOpt.Controls.Add(Me.FFBMSKey)
        Me.FavOpt.Controls.Add(Me.FFBMPath)
        Me.FavOpt.Controls.Add(Me.FavTypeOpt1)
        Me.FavOpt.Controls.Add(Me.FavTypeOpt0)
        Me.FavOpt.Location = New System.Drawing.Point(601, 24)
        Me.FavOpt.Name = TREENODEKEY_FAVOPT
        Me.FavOpt.Size = New System.Drawing.Size(314, 262)
        Me.FavOpt.TabIndex = 6
        Me.FavOpt.TabStop = False
        Me.FavOpt.Text = "お気に入りの設定"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.Panel1.Controls.Add(Me.EtcFavSKey)
        Me.Panel1.Controls.Add(Me.EtcFavPath)
        Me.Panel1.Controls.Add(Me.EtcFavType)
        Me.Panel1.Controls.Add(Me.Label11)
        Me.Panel1.Location = New System.Drawing.Point(37, 194)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(257, 62)
        Me.Panel1.TabIndex = 12
        '
        'EtcFavSKey
        '
        Me.EtcFavSKey.Location = New System.Drawing.Point(118, 31)
        Me.EtcFavSKey.Name = "EtcFavSKey"
        Me.EtcFavSKey.Size = New System.Drawing.Size(19, 19)
        Me.EtcFavSKey.TabIndex = 15
        Me.EtcFavSKey.Text = "..."
        Me.EtcFavSKey.UseVisualStyleBackColor = True
        '
        'EtcFavPath
        '
        Me.EtcFavPath.Location = New System.Drawing.Point(17, 31)
        Me.EtcFavPath.Name = "EtcFavPath"
        Me.EtcFavPath.Size = New System.Drawing.Size(100, 19)
        Me.EtcFavPath.TabIndex = 14
        '
        'EtcFavType
        '
        Me.EtcFavType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.EtcFavType.FormattingEnabled = True
        Me.EtcFavType.Location = New System.Drawing.Point(129, 5)
        Me.EtcFavType.Name = "EtcFavType"
        Me.EtcFavType.Size = New System.Drawing.Size(121, 20)
        Me.EtcFavType.TabIndex = 13
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(14, 8)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(109, 12)
        Me.Label11.TabIndex = 12
        Me.Label11.Text = "お気に入りのタイプ(&T):"
        '
        'FavTypeOpt3
        '
        Me.FavTypeOpt3.AutoSize = True
        Me.FavTypeOpt3.Location = New System.Drawing.Point(15, 172)
        Me.FavTypeOpt3.Name = "FavTypeOpt3"
        Me.FavTypeOpt3.Size = New System.Drawing.Size(69, 16)
        Me.FavTypeOpt3.TabIndex = 3
        Me.FavTypeOpt3.TabStop = True
        Me.FavTypeOpt3.Text = "その他(&E)"
        Me.FavTypeOpt3.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(27, 143)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(178, 12)
        Me.Label10.TabIndex = 8
        Me.Label10.Text = "opera6.adrのパスを指定してください。"
        '
        'OPBMSKey
        '
        Me.OPBMSKey.Location = New System.Drawing.Point(135, 119)
        Me.OPBMSKey.Name = "OPBMSKey"
        Me.OPBMSKey.Size = New System.Drawing.Size(19, 19)
        Me.OPBMSKey.TabIndex = 7
        Me.OPBMSKey.Text = "..."
        Me.OPBMSKey.UseVisualStyleBackColor = True
        '
        'OPBMPath
        '
        Me.OPBMPath.Location = New System.Drawing.Point(29, 121)
        Me.OPBMPath.Name = "OPBMPath"
        Me.OPBMPath.Size = New System.Drawing.Size(100, 19)
        Me.OPBMPath.TabIndex = 6
        '
        'FavTypeOpt2
        '
        Me.FavTypeOpt2.AutoSize = True
        Me.FavTypeOpt2.Location = New System.Drawing.Point(15, 99)
        Me.FavTypeOpt2.Name = "FavTypeOpt2"
        Me.FavTypeOpt2.Size = New System.Drawing.Size(182, 16)
        Me.FavTypeOpt2.TabIndex = 2
        Me.FavTypeOpt2.TabStop = True
        Me.FavTypeOpt2.Text = "Operaのブックマークを使用する(&O)"
        Me.FavTypeOpt2.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(35, 84)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(205, 12)
        Me.Label9.TabIndex = 4
        Me.Label9.Text = "bookmarks.htmlのパスを指定してください。"
        '
        'FFBMSKey
        '
        Me.FFBMSKey.Location = New System.Drawing.Point(143, 60)
        Me.FFBMSKey.Name = "FFBMSKey"
        Me.FFBMSKey.Size = New System.Drawing.Size(19, 19)
        Me.FFBMSKey.TabIndex = 5
        Me.FFBMSKey.Text = "..."
        Me.FFBMSKey.UseVisualStyleBackColor = True
        '
        'FFBMPath
        '
        Me.FFBMPath.Location = New System.Drawing.Point(37, 62)
        Me.FFBMPath.Name = "FFBMPath"
        Me.FFBMPath.Size = New System.Drawing.Size(100, 19)
        Me.FFBMPath.TabIndex = 4
        '
        'FavTypeOpt1
        '
        Me.FavTypeOpt1.AutoSize = True
        Me.FavTypeOpt1.Location = New System.Drawing.Point(15, 40)
        Me.FavTypeOpt1.Name = "FavTypeOpt1"
        Me.FavTypeOpt1.Size = New System.Drawing.Size(190, 16)
        Me.FavTypeOpt1.TabIndex = 1
        Me.FavTypeOpt1.TabStop = True
        Me.FavTypeOpt1.Text = "FireFoxのブックマークを使用する(&F)"
        Me.FavTypeOpt1.UseVisualStyleBackColor = True
        '
        'FavTypeOpt0
        '
        Me.FavTypeOpt0.AutoSize = True
        Me.FavTypeOpt0.Location = New System.Drawing.Point(15, 18)
        Me.FavTypeOpt0.Name = "FavTypeOpt0"
        Me.FavTypeOpt0.Size = New System.Drawing.Size(232, 16)
        Me.FavTypeOpt0.TabIndex = 0
        Me.FavTypeOpt0.TabStop = True
        Me.FavTypeOpt0.Text = "Internet Explorerのお気に入りを使用する(&I)"
        Me.FavTypeOpt0.UseVisualStyleBackColor = True
        '
        'SearchBox
        '
        Me.SearchBox.Controls.Add(Me.SeaSiteCharset)
        Me.SearchBox.Controls.Add(Me.Label14)
        Me.SearchBox.Controls.Add(Me.Label13)
        Me.SearchBox.Controls.Add(Me.SeaSiteURL)
        Me.SearchBox.Controls.Add(Me.SeaSiteOpt)
        Me.SearchBox.Controls.Add(Me.SeaSiteList)
        Me.SearchBox.Controls.Add(Me.Label12)
        Me.SearchBox.Location = New System.Drawing.Point(11, 418)
        Me.SearchBox.Name = TREENODEKEY_SEARCHBOX
        Me.SearchBox.Size = New System.Drawing.Size(101, 93)
        Me.SearchBox.TabIndex = 7
        Me.SearchBox.TabStop = False
        Me.SearchBox.Text = "検索ボックスの設定"
        '
        'SeaSiteCharset
        '
        Me.SeaSiteCharset.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SeaSiteCharset.FormattingEnabled = True
        Me.SeaSiteCharset.Location = New System.Drawing.Point(87, 131)
        Me.SeaSiteCharset.Name = "SeaSiteCharset"
        Me.SeaSiteCharset.Size = New System.Drawing.Size(121, 20)
        Me.SeaSiteCharset.TabIndex = 6
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(10, 139)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(74, 12)
        Me.Label14.TabIndex = 5
        Me.Label14.Text = "文字コード(&C):"
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(30, 88)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(244, 24)
        Me.Label13.TabIndex = 4
        Me.Label13.Text = "　検索ボックスに入力した文字列を挿入する場所に %1 を指定してください。"
        '
        'SeaSiteURL
        '
        Me.SeaSiteURL.Location = New System.Drawing.Point(30, 66)
        Me.SeaSiteURL.Name = "SeaSiteURL"
        Me.SeaSiteURL.Size = New System.Drawing.Size(100, 19)
        Me.SeaSiteURL.TabIndex = 3
        '
        'SeaSiteOpt
        '
        Me.SeaSiteOpt.AutoSize = True
        Me.SeaSiteOpt.Location = New System.Drawing.Point(12, 44)
        Me.SeaSiteOpt.Name = "SeaSiteOpt"
        Me.SeaSiteOpt.Size = New System.Drawing.Size(184, 16)
        Me.SeaSiteOpt.TabIndex = 2
        Me.SeaSiteOpt.Text = "検索用のURLを直接指定する(&U)"
        Me.SeaSiteOpt.UseVisualStyleBackColor = True
        '
        'SeaSiteList
        '
        Me.SeaSiteList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SeaSiteList.FormattingEnabled = True
        Me.SeaSiteList.Location = New System.Drawing.Point(80, 18)
        Me.SeaSiteList.Name = "SeaSiteList"
        Me.SeaSiteList.Size = New System.Drawing.Size(121, 20)
        Me.SeaSiteList.TabIndex = 1
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(20, 25)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(73, 12)
        Me.Label12.TabIndex = 0
        Me.Label12.Text = "検索サイト(&S):"
        '
        'RSSOpt
        '
        Me.RSSOpt.Controls.Add(Me.RSSReadOpt)
        Me.RSSOpt.Controls.Add(Me.RssItemViewOpt)
        Me.RSSOpt.Controls.Add(Me.Label17)
        Me.RSSOpt.Controls.Add(Me.Label16)
        Me.RSSOpt.Controls.Add(Me.RSSGetItemCount)
        Me.RSSOpt.Controls.Add(Me.Label15)
        Me.RSSOpt.Location = New System.Drawing.Point(251, 427)
        Me.RSSOpt.Name = TREENODEKEY_RSSOPT
        Me.RSSOpt.Size = New System.Drawing.Size(114, 92)
        Me.RSSOpt.TabIndex = 8
        Me.RSSOpt.TabStop = False
        Me.RSSOpt.Text = "RSSリーダーの設定"
        '
        'RSSReadOpt
        '
        Me.RSSReadOpt.AutoSize = True
        Me.RSSReadOpt.Location = New System.Drawing.Point(14, 92)
        Me.RSSReadOpt.Name = "RSSReadOpt"
        Me.RSSReadOpt.Size = New System.Drawing.Size(264, 16)
        Me.RSSReadOpt.TabIndex = 5
        Me.RSSReadOpt.Text = "ルートタイトル選択時にページ取得を実行しない(&R)"
        Me.RSSReadOpt.UseVisualStyleBackColor = True
        '
        'RssItemViewOpt
        '
        Me.RssItemViewOpt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.RssItemViewOpt.FormattingEnabled = True
        Me.RssItemViewOpt.Location = New System.Drawing.Point(136, 57)
        Me.RssItemViewOpt.Name = "RssItemViewOpt"
        Me.RssItemViewOpt.Size = New System.Drawing.Size(121, 20)
        Me.RssItemViewOpt.TabIndex = 4
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(12, 60)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(118, 12)
        Me.Label17.TabIndex = 3
        Me.Label17.Text = "アイテムの表示方法(&V):"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(192, 25)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(49, 12)
        Me.Label16.TabIndex = 2
        Me.Label16.Text = "(10-100)"
        '
        'RSSGetItemCount
        '
        Me.RSSGetItemCount.Increment = New Decimal(New Integer() {5, 0, 0, 0})
        Me.RSSGetItemCount.Location = New System.Drawing.Point(133, 25)
        Me.RSSGetItemCount.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.RSSGetItemCount.Name = "RSSGetItemCount"
        Me.RSSGetItemCount.Size = New System.Drawing.Size(53, 19)
        Me.RSSGetItemCount.TabIndex = 1
        Me.RSSGetItemCount.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.RSSGetItemCount.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(12, 27)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(115, 12)
        Me.Label15.TabIndex = 0
        Me.Label15.Text = "取得するアイテム数(&C):"
        '
        'ExpHTMLDLL
        '
        Me.ExpHTMLDLL.Controls.Add(Me.Label20)
        Me.ExpHTMLDLL.Controls.Add(Me.HTMLDLLPathList)
        Me.ExpHTMLDLL.Controls.Add(Me.DownKey)
        Me.ExpHTMLDLL.Controls.Add(Me.UpKey)
        Me.ExpHTMLDLL.Controls.Add(Me.HelpHTMLDLLKey)
        Me.ExpHTMLDLL.Controls.Add(Me.SetupHTMLDLLKey)
        Me.ExpHTMLDLL.Controls.Add(Me.EraseHTMLDLLKey)
        Me.ExpHTMLDLL.Controls.Add(Me.EditHTMLDLLKey)
        Me.ExpHTMLDLL.Controls.Add(Me.AddHTMLDLLKey)
        Me.ExpHTMLDLL.Controls.Add(Me.HTMLDLLList)
        Me.ExpHTMLDLL.Location = New System.Drawing.Point(128, 431)
        Me.ExpHTMLDLL.Name = TREENODEKEY_EXPHTMLDLL
        Me.ExpHTMLDLL.Size = New System.Drawing.Size(107, 88)
        Me.ExpHTMLDLL.TabIndex = 9
        Me.ExpHTMLDLL.TabStop = False
        Me.ExpHTMLDLL.Text = "WEB整形モジュールの設定"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(17, 24)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(139, 12)
        Me.Label20.TabIndex = 0
        Me.Label20.Text = "設定済みモジュール一覧(&G)"
        '
        'HTMLDLLPathList
        '
        Me.HTMLDLLPathList.Location = New System.Drawing.Point(13, 213)
        Me.HTMLDLLPathList.Name = "HTMLDLLPathList"
        Me.HTMLDLLPathList.Size = New System.Drawing.Size(201, 37)
        Me.HTMLDLLPathList.TabIndex = 8
        Me.HTMLDLLPathList.TabStop = False
        Me.HTMLDLLPathList.UseCompatibleStateImageBehavior = False
        Me.HTMLDLLPathList.Visible = False
        '
        'DownKey
        '
        Me.DownKey.Location = New System.Drawing.Point(267, 186)
        Me.DownKey.Name = "DownKey"
        Me.DownKey.Size = New System.Drawing.Size(41, 21)
        Me.DownKey.TabIndex = 8
        Me.DownKey.Text = "↓(&D)"
        Me.DownKey.UseVisualStyleBackColor = True
        '
        'UpKey
        '
        Me.UpKey.Location = New System.Drawing.Point(220, 186)
        Me.UpKey.Name = "UpKey"
        Me.UpKey.Size = New System.Drawing.Size(41, 21)
        Me.UpKey.TabIndex = 7
        Me.UpKey.Text = "↑(&U)"
        Me.UpKey.UseVisualStyleBackColor = True
        '
        'HelpHTMLDLLKey
        '
        Me.HelpHTMLDLLKey.Location = New System.Drawing.Point(220, 159)
        Me.HelpHTMLDLLKey.Name = "HelpHTMLDLLKey"
        Me.HelpHTMLDLLKey.Size = New System.Drawing.Size(88, 21)
        Me.HelpHTMLDLLKey.TabIndex = 6
        Me.HelpHTMLDLLKey.Text = "ヘルプ(&F)"
        Me.HelpHTMLDLLKey.UseVisualStyleBackColor = True
        '
        'SetupHTMLDLLKey
        '
        Me.SetupHTMLDLLKey.Location = New System.Drawing.Point(220, 132)
        Me.SetupHTMLDLLKey.Name = "SetupHTMLDLLKey"
        Me.SetupHTMLDLLKey.Size = New System.Drawing.Size(88, 21)
        Me.SetupHTMLDLLKey.TabIndex = 5
        Me.SetupHTMLDLLKey.Text = "設定(&S)..."
        Me.SetupHTMLDLLKey.UseVisualStyleBackColor = True
        '
        'EraseHTMLDLLKey
        '
        Me.EraseHTMLDLLKey.Location = New System.Drawing.Point(220, 105)
        Me.EraseHTMLDLLKey.Name = "EraseHTMLDLLKey"
        Me.EraseHTMLDLLKey.Size = New System.Drawing.Size(88, 21)
        Me.EraseHTMLDLLKey.TabIndex = 4
        Me.EraseHTMLDLLKey.Text = "削除(&R)"
        Me.EraseHTMLDLLKey.UseVisualStyleBackColor = True
        '
        'EditHTMLDLLKey
        '
        Me.EditHTMLDLLKey.Location = New System.Drawing.Point(220, 78)
        Me.EditHTMLDLLKey.Name = "EditHTMLDLLKey"
        Me.EditHTMLDLLKey.Size = New System.Drawing.Size(88, 21)
        Me.EditHTMLDLLKey.TabIndex = 3
        Me.EditHTMLDLLKey.Text = "編集(&E)..."
        Me.EditHTMLDLLKey.UseVisualStyleBackColor = True
        '
        'AddHTMLDLLKey
        '
        Me.AddHTMLDLLKey.Location = New System.Drawing.Point(220, 51)
        Me.AddHTMLDLLKey.Name = "AddHTMLDLLKey"
        Me.AddHTMLDLLKey.Size = New System.Drawing.Size(88, 21)
        Me.AddHTMLDLLKey.TabIndex = 2
        Me.AddHTMLDLLKey.Text = "追加(&A)..."
        Me.AddHTMLDLLKey.UseVisualStyleBackColor = True
        '
        'HTMLDLLList
        '
        Me.HTMLDLLList.FullRowSelect = True
        Me.HTMLDLLList.GridLines = True
        Me.HTMLDLLList.HideSelection = False
        Me.HTMLDLLList.Location = New System.Drawing.Point(13, 51)
        Me.HTMLDLLList.MultiSelect = False
        Me.HTMLDLLList.Name = "HTMLDLLList"
        Me.HTMLDLLList.Size = New System.Drawing.Size(201, 156)
        Me.HTMLDLLList.TabIndex = 1
        Me.HTMLDLLList.UseCompatibleStateImageBehavior = False
        '
        'Privacy
        '
        Me.Privacy.Controls.Add(Me.RemoveSeaHisKey)
        Me.Privacy.Controls.Add(Me.RemoveWebHisKey)
        Me.Privacy.Controls.Add(Me.RemoveLogKey)
        Me.Privacy.Location = New System.Drawing.Point(519, 441)
        Me.Privacy.Name = TREENODEKEY_PRIVACY
        Me.Privacy.Size = New System.Drawing.Size(88, 84)
        Me.Privacy.TabIndex = 10
        Me.Privacy.TabStop = False
        Me.Privacy.Text = "プライバシー"
        '
        'RemoveSeaHisKey
        '
        Me.RemoveSeaHisKey.Location = New System.Drawing.Point(11, 76)
        Me.RemoveSeaHisKey.Name = "RemoveSeaHisKey"
        Me.RemoveSeaHisKey.Size = New System.Drawing.Size(265, 23)
        Me.RemoveSeaHisKey.TabIndex = 2
        Me.RemoveSeaHisKey.Text = "検索ボックス履歴の削除(&S)"
        Me.RemoveSeaHisKey.UseVisualStyleBackColor = True
        '
        'RemoveWebHisKey
        '
        Me.RemoveWebHisKey.Location = New System.Drawing.Point(11, 47)
        Me.RemoveWebHisKey.Name = "RemoveWebHisKey"
        Me.RemoveWebHisKey.Size = New System.Drawing.Size(265, 23)
        Me.RemoveWebHisKey.TabIndex = 1
        Me.RemoveWebHisKey.Text = "HTTPアクセス履歴の削除(&X)"
        Me.RemoveWebHisKey.UseVisualStyleBackColor = True
        '
        'RemoveLogKey
        '
        Me.RemoveLogKey.Location = New System.Drawing.Point(14, 18)
        Me.RemoveLogKey.Name = "RemoveLogKey"
        Me.RemoveLogKey.Size = New System.Drawing.Size(262, 23)
        Me.RemoveLogKey.TabIndex = 0
        Me.RemoveLogKey.Text = "各種ログファイルの削除(&R)"
        Me.RemoveLogKey.UseVisualStyleBackColor = True
        '
        'OkKey
        '
        Me.OkKey.Location = New System.Drawing.Point(520, 550)
        Me.OkKey.Name = "OkKey"
        Me.OkKey.Size = New System.Drawing.Size(75, 23)
        Me.OkKey.TabIndex = 12
        Me.OkKey.Text = "ＯＫ"
        Me.OkKey.UseVisualStyleBackColor = True
        '
        'CancelKey
        '
        Me.CancelKey.Location = New System.Drawing.Point(601, 550)
        Me.CancelKey.Name = "CancelKey"
        Me.CancelKey.Size = New System.Drawing.Size(75, 23)
        Me.CancelKey.TabIndex = 13
        Me.CancelKey.Text = "キャンセル"
        Me.CancelKey.UseVisualStyleBackColor = True
        '
        'HelpKey
        '
        Me.HelpKey.Location = New System.Drawing.Point(682, 550)
        Me.HelpKey.Name = "HelpKey"
        Me.HelpKey.Size = New System.Drawing.Size(75, 23)
        Me.HelpKey.TabIndex = 14
        Me.HelpKey.Text = "ヘルプ(&H)"
        Me.HelpKey.UseVisualStyleBackColor = True
        '
        'ETCConfig
        '
        Me.ETCConfig.Controls.Add(Me.FKey)
        Me.ETCConfig.Controls.Add(Me.LogDir)
        Me.ETCConfig.Controls.Add(Me.Label18)
        Me.ETCConfig.Controls.Add(Me.LogOpt)
        Me.ETCConfig.Controls.Add(Me.ErrorLogOpt)
        Me.ETCConfig.Location = New System.Drawing.Point(497, 318)
        Me.ETCConfig.Name = TREENODEKEY_ETCCONFIG
        Me.ETCConfig.Size = New System.Drawing.Size(88, 83)
        Me.ETCConfig.TabIndex = 11
        Me.ETCConfig.TabStop = False
        Me.ETCConfig.Text = "その他の設定"
        '
        'FKey
        '
        Me.FKey.Location = New System.Drawing.Point(127, 84)
        Me.FKey.Name = "FKey"
        Me.FKey.Size = New System.Drawing.Size(19, 19)
        Me.FKey.TabIndex = 4
        Me.FKey.Text = "..."
        Me.FKey.UseVisualStyleBackColor = True
        '
        'LogDir
        '
        Me.LogDir.Location = New System.Drawing.Point(17, 84)
        Me.LogDir.Name = "LogDir"
        Me.LogDir.Size = New System.Drawing.Size(100, 19)
        Me.LogDir.TabIndex = 3
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(15, 69)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(97, 12)
        Me.Label18.TabIndex = 2
        Me.Label18.Text = "ログの保存場所(&D)"
        '
        'LogOpt
        '
        Me.LogOpt.AutoSize = True
        Me.LogOpt.Location = New System.Drawing.Point(17, 40)
        Me.LogOpt.Name = "LogOpt"
        Me.LogOpt.Size = New System.Drawing.Size(225, 16)
        Me.LogOpt.TabIndex = 1
        Me.LogOpt.Text = "FTPサーバーとのやり取りをログに記録する(&S)"
        Me.LogOpt.UseVisualStyleBackColor = True
        '
        'ErrorLogOpt
        '
        Me.ErrorLogOpt.AutoSize = True
        Me.ErrorLogOpt.Location = New System.Drawing.Point(17, 18)
        Me.ErrorLogOpt.Name = "ErrorLogOpt"
        Me.ErrorLogOpt.Size = New System.Drawing.Size(136, 16)
        Me.ErrorLogOpt.TabIndex = 0
        Me.ErrorLogOpt.Text = "エラーログを記録する(&E)"
        Me.ErrorLogOpt.UseVisualStyleBackColor = True
        '
        'OFDialog
        '
        Me.OFDialog.FileName = "OFDialog"
        '
        'HTTPKeyPanel
        '
        Me.HTTPKeyPanel.Controls.Add(Me.Label21)
        Me.HTTPKeyPanel.Controls.Add(Me.HTTPKeyList)
        Me.HTTPKeyPanel.Location = New System.Drawing.Point(624, 316)
        Me.HTTPKeyPanel.Name = TREENODEKEY_HTTPKEYPANEL
        Me.HTTPKeyPanel.Size = New System.Drawing.Size(107, 85)
        Me.HTTPKeyPanel.TabIndex = 12
        Me.HTTPKeyPanel.TabStop = False
        Me.HTTPKeyPanel.Text = "ショートカットキーの設定"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(16, 24)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(132, 12)
        Me.Label21.TabIndex = 0
        Me.Label21.Text = "ショートカットキーの一覧(&K)"
        '
        'HTTPKeyList
        '
        Me.HTTPKeyList.CheckBoxes = True
        Me.HTTPKeyList.FullRowSelect = True
        Me.HTTPKeyList.GridLines = True
        Me.HTTPKeyList.HideSelection = False
        Me.HTTPKeyList.Location = New System.Drawing.Point(20, 60)
        Me.HTTPKeyList.MultiSelect = False
        Me.HTTPKeyList.Name = "HTTPKeyList"
        Me.HTTPKeyList.Size = New System.Drawing.Size(247, 171)
        Me.HTTPKeyList.TabIndex = 1
        Me.HTTPKeyList.UseCompatibleStateImageBehavior = False
        Me.HTTPKeyList.View = System.Windows.Forms.View.Details
        '
        'ScaleLabel
        '
        Me.ScaleLabel.AutoSize = True
        Me.ScaleLabel.Location = New System.Drawing.Point(12, 289)
        Me.ScaleLabel.Name = "ScaleLabel"
        Me.ScaleLabel.Size = New System.Drawing.Size(60, 12)
        Me.ScaleLabel.TabIndex = 45
        Me.ScaleLabel.Text = "ScaleLabel"
        Me.ScaleLabel.Visible = False
        '
        'SetupEnvWin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(769, 585)
        Me.Controls.Add(Me.FTPConfig)
        Me.Controls.Add(Me.FavOpt)
        Me.Controls.Add(Me.ScaleLabel)
        Me.Controls.Add(Me.HTTPKeyPanel)
        Me.Controls.Add(Me.ETCConfig)
        Me.Controls.Add(Me.HelpKey)
        Me.Controls.Add(Me.CancelKey)
        Me.Controls.Add(Me.OkKey)
        Me.Controls.Add(Me.Privacy)
        Me.Controls.Add(Me.ExpHTMLDLL)
        Me.Controls.Add(Me.CacheConfig)
        Me.Controls.Add(Me.RSSOpt)
        Me.Controls.Add(Me.SearchBox)
        Me.Controls.Add(Me.ViewConfig)
        Me.Controls.Add(Me.HTTPConfig)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.EnvTree)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SetupEnvWin"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmSetupEnvWin"
        Me.FTPConfig.ResumeLayout(False)
        Me.FTPConfig.PerformLayout()
        CType(Me.TransferBufferSizeOpt, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CacheConfig.ResumeLayout(False)
        Me.CacheConfig.PerformLayout()
        Me.HTTPConfig.ResumeLayout(False)
        Me.HTTPConfig.PerformLayout()
        CType(Me.HttpTimeOutTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ViewConfig.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        CType(Me.FontSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.FavOpt.ResumeLayout(False)
        Me.FavOpt.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.SearchBox.ResumeLayout(False)
        Me.SearchBox.PerformLayout()
        Me.RSSOpt.ResumeLayout(False)
        Me.RSSOpt.PerformLayout()
        CType(Me.RSSGetItemCount, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ExpHTMLDLL.ResumeLayout(False)
        Me.ExpHTMLDLL.PerformLayout()
        Me.Privacy.ResumeLayout(False)
        Me.ETCConfig.ResumeLayout(False)
        Me.ETCConfig.PerformLayout()
        Me.HTTPKeyPanel.ResumeLayout(False)
        Me.HTTPKeyPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
