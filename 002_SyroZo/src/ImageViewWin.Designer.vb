<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImageViewWin
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ImageViewWin))
        Me.BasePanel = New System.Windows.Forms.Panel()
        Me.HBar = New System.Windows.Forms.HScrollBar()
        Me.VBar = New System.Windows.Forms.VScrollBar()
        Me.ImagePanel = New System.Windows.Forms.PictureBox()
        Me.CPanel = New System.Windows.Forms.PictureBox()
        Me.MainMenu = New System.Windows.Forms.MenuStrip()
        Me.mFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mfSaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mfClose = New System.Windows.Forms.ToolStripMenuItem()
        Me.mEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.meCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.mView = New System.Windows.Forms.ToolStripMenuItem()
        Me.mvShowTop = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mvNView = New System.Windows.Forms.ToolStripMenuItem()
        Me.mvSView = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolBar = New System.Windows.Forms.ToolStrip()
        Me.StatusBar = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.SFD = New System.Windows.Forms.SaveFileDialog()
        Me.BasePanel.SuspendLayout()
        CType(Me.ImagePanel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainMenu.SuspendLayout()
        Me.StatusBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'BasePanel
        '
        Me.BasePanel.BackColor = System.Drawing.SystemColors.Window
        Me.BasePanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.BasePanel.Controls.Add(Me.CPanel)
        Me.BasePanel.Controls.Add(Me.HBar)
        Me.BasePanel.Controls.Add(Me.VBar)
        Me.BasePanel.Controls.Add(Me.ImagePanel)
        Me.BasePanel.Location = New System.Drawing.Point(42, 72)
        Me.BasePanel.Name = "BasePanel"
        Me.BasePanel.Size = New System.Drawing.Size(200, 100)
        Me.BasePanel.TabIndex = 0
        '
        'HBar
        '
        Me.HBar.Location = New System.Drawing.Point(0, 80)
        Me.HBar.Name = "HBar"
        Me.HBar.Size = New System.Drawing.Size(80, 16)
        Me.HBar.TabIndex = 2
        '
        'VBar
        '
        Me.VBar.Location = New System.Drawing.Point(180, 0)
        Me.VBar.Name = "VBar"
        Me.VBar.Size = New System.Drawing.Size(16, 80)
        Me.VBar.TabIndex = 1
        '
        'ImagePanel
        '
        Me.ImagePanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ImagePanel.Location = New System.Drawing.Point(32, 17)
        Me.ImagePanel.Name = "ImagePanel"
        Me.ImagePanel.Size = New System.Drawing.Size(43, 50)
        Me.ImagePanel.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.ImagePanel.TabIndex = 0
        Me.ImagePanel.TabStop = False
        '
        'CPanel
        '
        Me.CPanel.BackColor = System.Drawing.SystemColors.Control
        Me.CPanel.Location = New System.Drawing.Point(143, 72)
        Me.CPanel.Name = "CPanel"
        Me.CPanel.Size = New System.Drawing.Size(21, 24)
        Me.CPanel.TabIndex = 3
        Me.CPanel.TabStop = False
        '
        'MainMenu
        '
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mFile, Me.mEdit, Me.mView})
        Me.MainMenu.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu.Name = "MainMenu"
        Me.MainMenu.Size = New System.Drawing.Size(310, 24)
        Me.MainMenu.TabIndex = 1
        Me.MainMenu.Text = "MenuStrip1"
        '
        'mFile
        '
        Me.mFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mfSaveAs, Me.ToolStripSeparator1, Me.mfClose})
        Me.mFile.Name = "mFile"
        Me.mFile.Size = New System.Drawing.Size(66, 20)
        Me.mFile.Text = "ファイル(&F)"
        '
        'mfSaveAs
        '
        Me.mfSaveAs.Name = "mfSaveAs"
        Me.mfSaveAs.ShortcutKeyDisplayString = "Ctrl+S"
        Me.mfSaveAs.Size = New System.Drawing.Size(216, 22)
        Me.mfSaveAs.Text = "名前を付けて保存(&S)..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(213, 6)
        '
        'mfClose
        '
        Me.mfClose.Name = "mfClose"
        Me.mfClose.ShortcutKeyDisplayString = "Esc"
        Me.mfClose.Size = New System.Drawing.Size(216, 22)
        Me.mfClose.Text = "終了(&Ｘ)"
        '
        'mEdit
        '
        Me.mEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.meCopy})
        Me.mEdit.Name = "mEdit"
        Me.mEdit.Size = New System.Drawing.Size(56, 20)
        Me.mEdit.Text = "編集(&E)"
        '
        'meCopy
        '
        Me.meCopy.Name = "meCopy"
        Me.meCopy.ShortcutKeyDisplayString = "Ctrl+C"
        Me.meCopy.Size = New System.Drawing.Size(151, 22)
        Me.meCopy.Text = "コピー(&C)"
        '
        'mView
        '
        Me.mView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mvShowTop, Me.ToolStripSeparator2, Me.mvNView, Me.mvSView})
        Me.mView.Name = "mView"
        Me.mView.Size = New System.Drawing.Size(57, 20)
        Me.mView.Text = "表示(&V)"
        '
        'mvShowTop
        '
        Me.mvShowTop.Name = "mvShowTop"
        Me.mvShowTop.ShortcutKeyDisplayString = "Ctrl+T"
        Me.mvShowTop.Size = New System.Drawing.Size(217, 22)
        Me.mvShowTop.Text = "常に手前に表示(&T)"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(214, 6)
        '
        'mvNView
        '
        Me.mvNView.Name = "mvNView"
        Me.mvNView.ShortcutKeyDisplayString = "Ctrl+E"
        Me.mvNView.Size = New System.Drawing.Size(217, 22)
        Me.mvNView.Text = "原寸表示(&E)"
        '
        'mvSView
        '
        Me.mvSView.Name = "mvSView"
        Me.mvSView.ShortcutKeyDisplayString = "Ctrl+R"
        Me.mvSView.Size = New System.Drawing.Size(217, 22)
        Me.mvSView.Text = "ウィンドウに合わせる(&R)"
        '
        'ToolBar
        '
        Me.ToolBar.Location = New System.Drawing.Point(0, 24)
        Me.ToolBar.Name = "ToolBar"
        Me.ToolBar.Size = New System.Drawing.Size(310, 25)
        Me.ToolBar.TabIndex = 2
        Me.ToolBar.Text = "ToolStrip1"
        '
        'StatusBar
        '
        Me.StatusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusBar.Location = New System.Drawing.Point(0, 204)
        Me.StatusBar.Name = "StatusBar"
        Me.StatusBar.Size = New System.Drawing.Size(310, 22)
        Me.StatusBar.TabIndex = 3
        Me.StatusBar.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(295, 17)
        Me.ToolStripStatusLabel1.Spring = True
        Me.ToolStripStatusLabel1.Text = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "IMG101")
        Me.ImageList1.Images.SetKeyName(1, "IMG102")
        Me.ImageList1.Images.SetKeyName(2, "IMG103")
        '
        'ImageViewWin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(310, 226)
        Me.Controls.Add(Me.StatusBar)
        Me.Controls.Add(Me.ToolBar)
        Me.Controls.Add(Me.BasePanel)
        Me.Controls.Add(Me.MainMenu)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MainMenu
        Me.Name = "ImageViewWin"
        Me.Text = "frmImageViewWin"
        Me.BasePanel.ResumeLayout(False)
        Me.BasePanel.PerformLayout()
        CType(Me.ImagePanel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainMenu.ResumeLayout(False)
        Me.MainMenu.PerformLayout()
        Me.StatusBar.ResumeLayout(False)
        Me.StatusBar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BasePanel As System.Windows.Forms.Panel
    Friend WithEvents ImagePanel As System.Windows.Forms.PictureBox
    Friend WithEvents HBar As System.Windows.Forms.HScrollBar
    Friend WithEvents VBar As System.Windows.Forms.VScrollBar
    Friend WithEvents CPanel As System.Windows.Forms.PictureBox
    Friend WithEvents MainMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents ToolBar As System.Windows.Forms.ToolStrip
    Friend WithEvents StatusBar As System.Windows.Forms.StatusStrip
    Friend WithEvents mFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mfSaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mfClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents meCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mvShowTop As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mvNView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mvSView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents SFD As System.Windows.Forms.SaveFileDialog
End Class
