Partial Class DialogWin
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DialogWin))
        Me.CPanel = New System.Windows.Forms.Panel()
        Me.SCPanel = New System.Windows.Forms.SplitContainer()
        Me.SPanel = New System.Windows.Forms.Panel()
        Me.SLabel = New System.Windows.Forms.Label()
        Me.SImage = New System.Windows.Forms.PictureBox()
        Me.DirView = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader7 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.DirPopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DPM_MakeNewFolder = New System.Windows.Forms.ToolStripMenuItem()
        Me.DPM_RenameFolder = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.DPM_DeleteFolder = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.DPM_Reload = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.DPM_ChangePermission = New System.Windows.Forms.ToolStripMenuItem()
        Me.DirTree = New System.Windows.Forms.TreeView()
        Me.DPanel = New System.Windows.Forms.Panel()
        Me.DLabel = New System.Windows.Forms.Label()
        Me.DImage = New System.Windows.Forms.PictureBox()
        Me.FileView = New System.Windows.Forms.ListView()
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader8 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.FilePopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.FPM_MakeNewFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.FPM_Rename = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.FPM_Delete = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.FPM_ListView = New System.Windows.Forms.ToolStripMenuItem()
        Me.FPM_ReportView = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.FPM_Reload = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.FPM_ChangePermission = New System.Windows.Forms.ToolStripMenuItem()
        Me.FPM_ShowRevisions = New System.Windows.Forms.ToolStripMenuItem()
        Me.FPM_GetShareLink = New System.Windows.Forms.ToolStripMenuItem()
        Me.FPM_DeleteShare = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowProKey = New System.Windows.Forms.Button()
        Me.ConnectKey = New System.Windows.Forms.Button()
        Me.SList = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.FileName = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LogLine = New System.Windows.Forms.TextBox()
        Me.OKKey = New System.Windows.Forms.Button()
        Me.CancelKey = New System.Windows.Forms.Button()
        Me.HelpKey = New System.Windows.Forms.Button()
        Me.StatusBar = New System.Windows.Forms.StatusStrip()
        Me.StatusPanel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.DirImage = New System.Windows.Forms.ImageList(Me.components)
        Me.DMLabel = New System.Windows.Forms.Label()
        Me.FileImage = New System.Windows.Forms.ImageList(Me.components)
        Me.HelpCtl = New System.Windows.Forms.HelpProvider()
        Me.ShowFileListTimer = New System.Windows.Forms.Timer(Me.components)
        Me.AutoLoginTimer = New System.Windows.Forms.Timer(Me.components)
        Me.OpenTypeOpt1 = New System.Windows.Forms.CheckBox()
        Me.OpenTypeOpt2 = New System.Windows.Forms.CheckBox()
        Me.ScaleLabel = New System.Windows.Forms.Label()
        Me.CPanel.SuspendLayout()
        Me.SCPanel.Panel1.SuspendLayout()
        Me.SCPanel.Panel2.SuspendLayout()
        Me.SCPanel.SuspendLayout()
        Me.SPanel.SuspendLayout()
        CType(Me.SImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DirPopupMenu.SuspendLayout()
        Me.DPanel.SuspendLayout()
        CType(Me.DImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FilePopupMenu.SuspendLayout()
        Me.StatusBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'CPanel
        '
        Me.CPanel.Controls.Add(Me.SCPanel)
        Me.CPanel.Controls.Add(Me.ShowProKey)
        Me.CPanel.Controls.Add(Me.ConnectKey)
        Me.CPanel.Controls.Add(Me.SList)
        Me.CPanel.Controls.Add(Me.Label1)
        Me.CPanel.Location = New System.Drawing.Point(3, 1)
        Me.CPanel.Name = "CPanel"
        Me.CPanel.Size = New System.Drawing.Size(489, 175)
        Me.CPanel.TabIndex = 0
        '
        'SCPanel
        '
        Me.SCPanel.Location = New System.Drawing.Point(0, 53)
        Me.SCPanel.Name = "SCPanel"
        '
        'SCPanel.Panel1
        '
        Me.SCPanel.Panel1.Controls.Add(Me.SPanel)
        Me.SCPanel.Panel1.Controls.Add(Me.DirView)
        Me.SCPanel.Panel1.Controls.Add(Me.DirTree)
        '
        'SCPanel.Panel2
        '
        Me.SCPanel.Panel2.Controls.Add(Me.DPanel)
        Me.SCPanel.Panel2.Controls.Add(Me.FileView)
        Me.SCPanel.Size = New System.Drawing.Size(477, 119)
        Me.SCPanel.SplitterDistance = 242
        Me.SCPanel.TabIndex = 4
        Me.SCPanel.TabStop = False
        '
        'SPanel
        '
        Me.SPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SPanel.Controls.Add(Me.SLabel)
        Me.SPanel.Controls.Add(Me.SImage)
        Me.SPanel.Location = New System.Drawing.Point(14, 12)
        Me.SPanel.Name = "SPanel"
        Me.SPanel.Size = New System.Drawing.Size(216, 20)
        Me.SPanel.TabIndex = 2
        '
        'SLabel
        '
        Me.SLabel.AutoSize = True
        Me.SLabel.Location = New System.Drawing.Point(31, 5)
        Me.SLabel.Name = "SLabel"
        Me.SLabel.Size = New System.Drawing.Size(39, 12)
        Me.SLabel.TabIndex = 1
        Me.SLabel.Text = "SLabel"
        '
        'SImage
        '
        Me.SImage.Image = CType(resources.GetObject("SImage.Image"), System.Drawing.Image)
        Me.SImage.InitialImage = Nothing
        Me.SImage.Location = New System.Drawing.Point(3, 0)
        Me.SImage.Name = "SImage"
        Me.SImage.Size = New System.Drawing.Size(16, 16)
        Me.SImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.SImage.TabIndex = 0
        Me.SImage.TabStop = False
        '
        'DirView
        '
        Me.DirView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader7})
        Me.DirView.ContextMenuStrip = Me.DirPopupMenu
        Me.DirView.FullRowSelect = True
        Me.DirView.GridLines = True
        Me.DirView.HideSelection = False
        Me.DirView.Location = New System.Drawing.Point(9, 57)
        Me.DirView.MultiSelect = False
        Me.DirView.Name = "DirView"
        Me.DirView.Size = New System.Drawing.Size(61, 40)
        Me.DirView.TabIndex = 1
        Me.DirView.UseCompatibleStateImageBehavior = False
        Me.DirView.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "名前"
        Me.ColumnHeader1.Width = 100
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "サイズ"
        Me.ColumnHeader2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ColumnHeader2.Width = 100
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "更新日時"
        Me.ColumnHeader3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ColumnHeader3.Width = 100
        '
        'ColumnHeader7
        '
        Me.ColumnHeader7.Text = "パーミッション"
        Me.ColumnHeader7.Width = 100
        '
        'DirPopupMenu
        '
        Me.DirPopupMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DPM_MakeNewFolder, Me.DPM_RenameFolder, Me.ToolStripSeparator1, Me.DPM_DeleteFolder, Me.ToolStripSeparator2, Me.DPM_Reload, Me.ToolStripSeparator6, Me.DPM_ChangePermission})
        Me.DirPopupMenu.Name = "DirPopupMenu"
        Me.DirPopupMenu.Size = New System.Drawing.Size(235, 132)
        '
        'DPM_MakeNewFolder
        '
        Me.DPM_MakeNewFolder.Name = "DPM_MakeNewFolder"
        Me.DPM_MakeNewFolder.ShortcutKeyDisplayString = "Ctrl+M"
        Me.DPM_MakeNewFolder.Size = New System.Drawing.Size(234, 22)
        Me.DPM_MakeNewFolder.Text = "フォルダの新規作成(&F)..."
        '
        'DPM_RenameFolder
        '
        Me.DPM_RenameFolder.Name = "DPM_RenameFolder"
        Me.DPM_RenameFolder.ShortcutKeyDisplayString = "F2"
        Me.DPM_RenameFolder.Size = New System.Drawing.Size(234, 22)
        Me.DPM_RenameFolder.Text = "フォルダ名の変更(&M)..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(231, 6)
        '
        'DPM_DeleteFolder
        '
        Me.DPM_DeleteFolder.Name = "DPM_DeleteFolder"
        Me.DPM_DeleteFolder.ShortcutKeyDisplayString = "Delete"
        Me.DPM_DeleteFolder.Size = New System.Drawing.Size(234, 22)
        Me.DPM_DeleteFolder.Text = "フォルダの削除(&D)"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(231, 6)
        '
        'DPM_Reload
        '
        Me.DPM_Reload.Name = "DPM_Reload"
        Me.DPM_Reload.ShortcutKeyDisplayString = "F5 Or Ctrl+R"
        Me.DPM_Reload.Size = New System.Drawing.Size(234, 22)
        Me.DPM_Reload.Text = "再読み込み(&R)"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(231, 6)
        '
        'DPM_ChangePermission
        '
        Me.DPM_ChangePermission.Name = "DPM_ChangePermission"
        Me.DPM_ChangePermission.ShortcutKeyDisplayString = "Ctrl+P"
        Me.DPM_ChangePermission.Size = New System.Drawing.Size(234, 22)
        Me.DPM_ChangePermission.Text = "パーミッションの変更(&P)..."
        '
        'DirTree
        '
        Me.DirTree.ContextMenuStrip = Me.DirPopupMenu
        Me.DirTree.FullRowSelect = True
        Me.DirTree.HideSelection = False
        Me.DirTree.Location = New System.Drawing.Point(76, 57)
        Me.DirTree.Name = "DirTree"
        Me.DirTree.ShowNodeToolTips = True
        Me.DirTree.Size = New System.Drawing.Size(60, 40)
        Me.DirTree.TabIndex = 0
        '
        'DPanel
        '
        Me.DPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DPanel.Controls.Add(Me.DLabel)
        Me.DPanel.Controls.Add(Me.DImage)
        Me.DPanel.Location = New System.Drawing.Point(12, 12)
        Me.DPanel.Name = "DPanel"
        Me.DPanel.Size = New System.Drawing.Size(216, 20)
        Me.DPanel.TabIndex = 3
        '
        'DLabel
        '
        Me.DLabel.AutoSize = True
        Me.DLabel.Location = New System.Drawing.Point(25, 4)
        Me.DLabel.Name = "DLabel"
        Me.DLabel.Size = New System.Drawing.Size(40, 12)
        Me.DLabel.TabIndex = 2
        Me.DLabel.Text = "DLabel"
        '
        'DImage
        '
        Me.DImage.Image = CType(resources.GetObject("DImage.Image"), System.Drawing.Image)
        Me.DImage.InitialImage = Nothing
        Me.DImage.Location = New System.Drawing.Point(3, 0)
        Me.DImage.Name = "DImage"
        Me.DImage.Size = New System.Drawing.Size(16, 16)
        Me.DImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.DImage.TabIndex = 1
        Me.DImage.TabStop = False
        '
        'FileView
        '
        Me.FileView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader4, Me.ColumnHeader5, Me.ColumnHeader6, Me.ColumnHeader8})
        Me.FileView.ContextMenuStrip = Me.FilePopupMenu
        Me.FileView.FullRowSelect = True
        Me.FileView.GridLines = True
        Me.FileView.HideSelection = False
        Me.FileView.Location = New System.Drawing.Point(3, 36)
        Me.FileView.MultiSelect = False
        Me.FileView.Name = "FileView"
        Me.FileView.Size = New System.Drawing.Size(202, 68)
        Me.FileView.TabIndex = 0
        Me.FileView.UseCompatibleStateImageBehavior = False
        Me.FileView.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "名前"
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "サイズ"
        Me.ColumnHeader5.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "更新日時"
        Me.ColumnHeader6.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ColumnHeader8
        '
        Me.ColumnHeader8.Text = "パーミッション"
        Me.ColumnHeader8.Width = 100
        '
        'FilePopupMenu
        '
        Me.FilePopupMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FPM_MakeNewFile, Me.FPM_Rename, Me.ToolStripSeparator5, Me.FPM_Delete, Me.ToolStripSeparator3, Me.FPM_ListView, Me.FPM_ReportView, Me.ToolStripSeparator4, Me.FPM_Reload, Me.ToolStripSeparator7, Me.FPM_ChangePermission, Me.FPM_ShowRevisions, Me.FPM_GetShareLink, Me.FPM_DeleteShare})
        Me.FilePopupMenu.Name = "FilePopupMenu"
        Me.FilePopupMenu.Size = New System.Drawing.Size(232, 248)
        '
        'FPM_MakeNewFile
        '
        Me.FPM_MakeNewFile.Name = "FPM_MakeNewFile"
        Me.FPM_MakeNewFile.Size = New System.Drawing.Size(231, 22)
        Me.FPM_MakeNewFile.Text = "ファイルの新規作成(&N)"
        Me.FPM_MakeNewFile.Visible = False
        '
        'FPM_Rename
        '
        Me.FPM_Rename.Name = "FPM_Rename"
        Me.FPM_Rename.ShortcutKeyDisplayString = "F2"
        Me.FPM_Rename.Size = New System.Drawing.Size(231, 22)
        Me.FPM_Rename.Text = "ファイル名の変更(&M)..."
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(228, 6)
        '
        'FPM_Delete
        '
        Me.FPM_Delete.Name = "FPM_Delete"
        Me.FPM_Delete.ShortcutKeyDisplayString = "Delete"
        Me.FPM_Delete.Size = New System.Drawing.Size(231, 22)
        Me.FPM_Delete.Text = "ファイルの削除(&D)"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(228, 6)
        '
        'FPM_ListView
        '
        Me.FPM_ListView.Name = "FPM_ListView"
        Me.FPM_ListView.ShortcutKeyDisplayString = "Ctrl+V"
        Me.FPM_ListView.Size = New System.Drawing.Size(231, 22)
        Me.FPM_ListView.Text = "一覧表示(&K)"
        '
        'FPM_ReportView
        '
        Me.FPM_ReportView.Name = "FPM_ReportView"
        Me.FPM_ReportView.ShortcutKeyDisplayString = "Ctrl+V"
        Me.FPM_ReportView.Size = New System.Drawing.Size(231, 22)
        Me.FPM_ReportView.Text = "詳細表示(&L)"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(228, 6)
        '
        'FPM_Reload
        '
        Me.FPM_Reload.Name = "FPM_Reload"
        Me.FPM_Reload.ShortcutKeyDisplayString = "F5 Or Ctrl+R"
        Me.FPM_Reload.Size = New System.Drawing.Size(231, 22)
        Me.FPM_Reload.Text = "再読み込み(&R)"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(228, 6)
        '
        'FPM_ChangePermission
        '
        Me.FPM_ChangePermission.Name = "FPM_ChangePermission"
        Me.FPM_ChangePermission.ShortcutKeyDisplayString = "Ctrl+P"
        Me.FPM_ChangePermission.Size = New System.Drawing.Size(231, 22)
        Me.FPM_ChangePermission.Text = "パーミッションの変更(&P)..."
        '
        'FPM_ShowRevisions
        '
        Me.FPM_ShowRevisions.Name = "FPM_ShowRevisions"
        Me.FPM_ShowRevisions.ShortcutKeyDisplayString = "Ctrl+I"
        Me.FPM_ShowRevisions.Size = New System.Drawing.Size(231, 22)
        Me.FPM_ShowRevisions.Text = "以前のバージョン(&I)..."
        '
        'FPM_GetShareLink
        '
        Me.FPM_GetShareLink.Name = "FPM_GetShareLink"
        Me.FPM_GetShareLink.ShortcutKeyDisplayString = "Ctrl+U"
        Me.FPM_GetShareLink.Size = New System.Drawing.Size(231, 22)
        Me.FPM_GetShareLink.Text = "共有リンクの取得(&U)..."
        '
        'FPM_DeleteShare
        '
        Me.FPM_DeleteShare.Name = "FPM_DeleteShare"
        Me.FPM_DeleteShare.ShortcutKeyDisplayString = "Ctrl+T"
        Me.FPM_DeleteShare.Size = New System.Drawing.Size(231, 22)
        Me.FPM_DeleteShare.Text = "共有の解除(&T)"
        '
        'ShowProKey
        '
        Me.ShowProKey.Location = New System.Drawing.Point(374, 6)
        Me.ShowProKey.Name = "ShowProKey"
        Me.ShowProKey.Size = New System.Drawing.Size(103, 23)
        Me.ShowProKey.TabIndex = 3
        Me.ShowProKey.Text = "サーバーの設定(&T)..."
        Me.ShowProKey.UseVisualStyleBackColor = True
        '
        'ConnectKey
        '
        Me.ConnectKey.Location = New System.Drawing.Point(293, 6)
        Me.ConnectKey.Name = "ConnectKey"
        Me.ConnectKey.Size = New System.Drawing.Size(75, 23)
        Me.ConnectKey.TabIndex = 2
        Me.ConnectKey.Text = "接続(&C)"
        Me.ConnectKey.UseVisualStyleBackColor = True
        '
        'SList
        '
        Me.SList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SList.FormattingEnabled = True
        Me.SList.Location = New System.Drawing.Point(87, 6)
        Me.SList.Name = "SList"
        Me.SList.Size = New System.Drawing.Size(200, 20)
        Me.SList.Sorted = True
        Me.SList.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(58, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "サーバー(&I):"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(4, 188)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(69, 12)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "ファイル名(&N):"
        '
        'FileName
        '
        Me.FileName.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.FileName.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystem
        Me.FileName.FormattingEnabled = True
        Me.FileName.Location = New System.Drawing.Point(79, 185)
        Me.FileName.Name = "FileName"
        Me.FileName.Size = New System.Drawing.Size(121, 20)
        Me.FileName.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(4, 214)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(46, 12)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "FTPログ:"
        '
        'LogLine
        '
        Me.LogLine.BackColor = System.Drawing.SystemColors.Control
        Me.LogLine.Cursor = System.Windows.Forms.Cursors.Default
        Me.LogLine.Location = New System.Drawing.Point(79, 211)
        Me.LogLine.Multiline = True
        Me.LogLine.Name = "LogLine"
        Me.LogLine.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.LogLine.Size = New System.Drawing.Size(100, 19)
        Me.LogLine.TabIndex = 8
        Me.LogLine.TabStop = False
        '
        'OKKey
        '
        Me.OKKey.Location = New System.Drawing.Point(392, 198)
        Me.OKKey.Name = "OKKey"
        Me.OKKey.Size = New System.Drawing.Size(75, 23)
        Me.OKKey.TabIndex = 11
        Me.OKKey.Text = "開く(&O)"
        Me.OKKey.UseVisualStyleBackColor = True
        '
        'CancelKey
        '
        Me.CancelKey.Location = New System.Drawing.Point(392, 227)
        Me.CancelKey.Name = "CancelKey"
        Me.CancelKey.Size = New System.Drawing.Size(75, 23)
        Me.CancelKey.TabIndex = 12
        Me.CancelKey.Text = "キャンセル"
        Me.CancelKey.UseVisualStyleBackColor = True
        '
        'HelpKey
        '
        Me.HelpKey.Location = New System.Drawing.Point(392, 256)
        Me.HelpKey.Name = "HelpKey"
        Me.HelpKey.Size = New System.Drawing.Size(75, 23)
        Me.HelpKey.TabIndex = 13
        Me.HelpKey.Text = "ヘルプ(&H)"
        Me.HelpKey.UseVisualStyleBackColor = True
        '
        'StatusBar
        '
        Me.StatusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusPanel1})
        Me.StatusBar.Location = New System.Drawing.Point(0, 292)
        Me.StatusBar.Name = "StatusBar"
        Me.StatusBar.Size = New System.Drawing.Size(492, 22)
        Me.StatusBar.TabIndex = 12
        Me.StatusBar.Text = "StatusStrip1"
        '
        'StatusPanel1
        '
        Me.StatusPanel1.Name = "StatusPanel1"
        Me.StatusPanel1.Size = New System.Drawing.Size(477, 17)
        Me.StatusPanel1.Spring = True
        Me.StatusPanel1.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'DirImage
        '
        Me.DirImage.ImageStream = CType(resources.GetObject("DirImage.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.DirImage.TransparentColor = System.Drawing.Color.Transparent
        Me.DirImage.Images.SetKeyName(0, "yokoa.ico")
        Me.DirImage.Images.SetKeyName(1, "tatea.ico")
        '
        'DMLabel
        '
        Me.DMLabel.AutoSize = True
        Me.DMLabel.Location = New System.Drawing.Point(10, 238)
        Me.DMLabel.Name = "DMLabel"
        Me.DMLabel.Size = New System.Drawing.Size(38, 12)
        Me.DMLabel.TabIndex = 14
        Me.DMLabel.Text = "Label4"
        Me.DMLabel.Visible = False
        '
        'FileImage
        '
        Me.FileImage.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.FileImage.ImageSize = New System.Drawing.Size(16, 16)
        Me.FileImage.TransparentColor = System.Drawing.Color.Transparent
        '
        'OpenTypeOpt1
        '
        Me.OpenTypeOpt1.AutoSize = True
        Me.OpenTypeOpt1.Location = New System.Drawing.Point(79, 238)
        Me.OpenTypeOpt1.Name = "OpenTypeOpt1"
        Me.OpenTypeOpt1.Size = New System.Drawing.Size(185, 16)
        Me.OpenTypeOpt1.TabIndex = 9
        Me.OpenTypeOpt1.Text = "読み取り専用ファイルとして開く(&R)"
        Me.OpenTypeOpt1.UseVisualStyleBackColor = True
        '
        'OpenTypeOpt2
        '
        Me.OpenTypeOpt2.AutoSize = True
        Me.OpenTypeOpt2.Location = New System.Drawing.Point(79, 256)
        Me.OpenTypeOpt2.Name = "OpenTypeOpt2"
        Me.OpenTypeOpt2.Size = New System.Drawing.Size(132, 16)
        Me.OpenTypeOpt2.TabIndex = 10
        Me.OpenTypeOpt2.Text = "バイナリモードで開く(&B)"
        Me.OpenTypeOpt2.UseVisualStyleBackColor = True
        '
        'ScaleLabel
        '
        Me.ScaleLabel.AutoSize = True
        Me.ScaleLabel.Location = New System.Drawing.Point(4, 267)
        Me.ScaleLabel.Name = "ScaleLabel"
        Me.ScaleLabel.Size = New System.Drawing.Size(60, 12)
        Me.ScaleLabel.TabIndex = 20
        Me.ScaleLabel.Text = "ScaleLabel"
        Me.ScaleLabel.Visible = False
        '
        'DialogWin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(492, 314)
        Me.Controls.Add(Me.ScaleLabel)
        Me.Controls.Add(Me.OpenTypeOpt2)
        Me.Controls.Add(Me.OpenTypeOpt1)
        Me.Controls.Add(Me.StatusBar)
        Me.Controls.Add(Me.HelpKey)
        Me.Controls.Add(Me.DMLabel)
        Me.Controls.Add(Me.LogLine)
        Me.Controls.Add(Me.FileName)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CPanel)
        Me.Controls.Add(Me.CancelKey)
        Me.Controls.Add(Me.OKKey)
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DialogWin"
        Me.ShowInTaskbar = False
        Me.Text = "frmDialogWin"
        Me.CPanel.ResumeLayout(False)
        Me.CPanel.PerformLayout()
        Me.SCPanel.Panel1.ResumeLayout(False)
        Me.SCPanel.Panel2.ResumeLayout(False)
        Me.SCPanel.ResumeLayout(False)
        Me.SPanel.ResumeLayout(False)
        Me.SPanel.PerformLayout()
        CType(Me.SImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DirPopupMenu.ResumeLayout(False)
        Me.DPanel.ResumeLayout(False)
        Me.DPanel.PerformLayout()
        CType(Me.DImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FilePopupMenu.ResumeLayout(False)
        Me.StatusBar.ResumeLayout(False)
        Me.StatusBar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CPanel As System.Windows.Forms.Panel
    Friend WithEvents SList As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ShowProKey As System.Windows.Forms.Button
    Friend WithEvents ConnectKey As System.Windows.Forms.Button
    Friend WithEvents SCPanel As System.Windows.Forms.SplitContainer
    Friend WithEvents DirView As System.Windows.Forms.ListView
End Class
