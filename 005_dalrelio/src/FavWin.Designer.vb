<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FavWin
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
        Me.FavTitle = New System.Windows.Forms.Label()
        Me.FavLabel = New System.Windows.Forms.Label()
        Me.FavTree = New System.Windows.Forms.TreeView()
        Me.DTree = New System.Windows.Forms.TreeView()
        Me.AddKey = New System.Windows.Forms.Button()
        Me.EditKey = New System.Windows.Forms.Button()
        Me.ReloadKey = New System.Windows.Forms.Button()
        Me.ScaleLabel = New System.Windows.Forms.Label()
        Me.FBD = New System.Windows.Forms.FolderBrowserDialog()
        Me.FAVImage = New System.Windows.Forms.ImageList(Me.components)
        Me.mPopupFav = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.PFM_Open = New System.Windows.Forms.ToolStripMenuItem()
        Me.PFM_Add = New System.Windows.Forms.ToolStripMenuItem()
        Me.PFM_Edit = New System.Windows.Forms.ToolStripMenuItem()
        Me.PFM_Delete = New System.Windows.Forms.ToolStripMenuItem()
        Me.mPopupHis = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.PHM_Open = New System.Windows.Forms.ToolStripMenuItem()
        Me.PHM_Delete = New System.Windows.Forms.ToolStripMenuItem()
        Me.mPopupRss = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.PRM_Open = New System.Windows.Forms.ToolStripMenuItem()
        Me.PRM_Add = New System.Windows.Forms.ToolStripMenuItem()
        Me.PRM_Reload = New System.Windows.Forms.ToolStripMenuItem()
        Me.PRM_Info = New System.Windows.Forms.ToolStripMenuItem()
        Me.PRM_Edit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mPopupFav.SuspendLayout()
        Me.mPopupHis.SuspendLayout()
        Me.mPopupRss.SuspendLayout()
        Me.SuspendLayout()
        '
        'FavTitle
        '
        Me.FavTitle.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.FavTitle.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.FavTitle.Location = New System.Drawing.Point(0, 0)
        Me.FavTitle.Name = "FavTitle"
        Me.FavTitle.Size = New System.Drawing.Size(200, 18)
        Me.FavTitle.TabIndex = 0
        Me.FavTitle.Text = "お気に入り(&A)"
        Me.FavTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.FavTitle.UseMnemonic = False
        '
        'FavLabel
        '
        Me.FavLabel.AutoSize = True
        Me.FavLabel.Location = New System.Drawing.Point(4, 50)
        Me.FavLabel.Name = "FavLabel"
        Me.FavLabel.Size = New System.Drawing.Size(80, 12)
        Me.FavLabel.TabIndex = 4
        Me.FavLabel.Text = "お気に入り(&A)"
        Me.FavLabel.Visible = False
        '
        'FavTree
        '
        Me.FavTree.HideSelection = False
        Me.FavTree.ImageIndex = 0
        Me.FavTree.ImageList = Me.FAVImage
        Me.FavTree.Location = New System.Drawing.Point(0, 50)
        Me.FavTree.Name = "FavTree"
        Me.FavTree.SelectedImageIndex = 0
        Me.FavTree.Size = New System.Drawing.Size(200, 350)
        Me.FavTree.TabIndex = 5
        '
        'DTree
        '
        Me.DTree.HideSelection = False
        Me.DTree.ImageIndex = 0
        Me.DTree.ImageList = Me.FAVImage
        Me.DTree.Location = New System.Drawing.Point(0, 50)
        Me.DTree.Name = "DTree"
        Me.DTree.SelectedImageIndex = 0
        Me.DTree.Size = New System.Drawing.Size(200, 350)
        Me.DTree.TabIndex = 6
        Me.DTree.TabStop = False
        Me.DTree.Visible = False
        '
        'AddKey
        '
        Me.AddKey.Location = New System.Drawing.Point(2, 21)
        Me.AddKey.Name = "AddKey"
        Me.AddKey.Size = New System.Drawing.Size(64, 23)
        Me.AddKey.TabIndex = 1
        Me.AddKey.Text = "追加(&X)..."
        Me.AddKey.UseVisualStyleBackColor = True
        '
        'EditKey
        '
        Me.EditKey.Location = New System.Drawing.Point(68, 21)
        Me.EditKey.Name = "EditKey"
        Me.EditKey.Size = New System.Drawing.Size(64, 23)
        Me.EditKey.TabIndex = 2
        Me.EditKey.Text = "整理(&Q)..."
        Me.EditKey.UseVisualStyleBackColor = True
        '
        'ReloadKey
        '
        Me.ReloadKey.Location = New System.Drawing.Point(134, 21)
        Me.ReloadKey.Name = "ReloadKey"
        Me.ReloadKey.Size = New System.Drawing.Size(64, 23)
        Me.ReloadKey.TabIndex = 3
        Me.ReloadKey.Text = "更新(&L)"
        Me.ReloadKey.UseVisualStyleBackColor = True
        Me.ReloadKey.Visible = False
        '
        'ScaleLabel
        '
        Me.ScaleLabel.AutoSize = True
        Me.ScaleLabel.Location = New System.Drawing.Point(100, 60)
        Me.ScaleLabel.Name = "ScaleLabel"
        Me.ScaleLabel.Size = New System.Drawing.Size(60, 12)
        Me.ScaleLabel.TabIndex = 36
        Me.ScaleLabel.Text = "ScaleLabel"
        Me.ScaleLabel.Visible = False
        '
        'FAVImage
        '
        Me.FAVImage.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.FAVImage.ImageSize = New System.Drawing.Size(16, 16)
        Me.FAVImage.TransparentColor = System.Drawing.Color.Transparent
        '
        'mPopupFav
        '
        Me.mPopupFav.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PFM_Open, Me.PFM_Add, Me.PFM_Edit, Me.PFM_Delete})
        Me.mPopupFav.Name = "mPopupFav"
        Me.mPopupFav.Size = New System.Drawing.Size(180, 92)
        '
        'PFM_Open
        '
        Me.PFM_Open.Name = "PFM_Open"
        Me.PFM_Open.Size = New System.Drawing.Size(179, 22)
        Me.PFM_Open.Text = "開く(&O)"
        '
        'PFM_Add
        '
        Me.PFM_Add.Name = "PFM_Add"
        Me.PFM_Add.Size = New System.Drawing.Size(179, 22)
        Me.PFM_Add.Text = "お気に入りに追加(&A)..."
        '
        'PFM_Edit
        '
        Me.PFM_Edit.Name = "PFM_Edit"
        Me.PFM_Edit.Size = New System.Drawing.Size(179, 22)
        Me.PFM_Edit.Text = "お気に入りの整理(&E)..."
        '
        'PFM_Delete
        '
        Me.PFM_Delete.Name = "PFM_Delete"
        Me.PFM_Delete.Size = New System.Drawing.Size(179, 22)
        Me.PFM_Delete.Text = "削除(&D)"
        '
        'mPopupHis
        '
        Me.mPopupHis.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PHM_Open, Me.PHM_Delete})
        Me.mPopupHis.Name = "mPopupHis"
        Me.mPopupHis.Size = New System.Drawing.Size(180, 48)
        '
        'PHM_Open
        '
        Me.PHM_Open.Name = "PHM_Open"
        Me.PHM_Open.Size = New System.Drawing.Size(179, 22)
        Me.PHM_Open.Text = "開く(&O)"
        '
        'PHM_Delete
        '
        Me.PHM_Delete.Name = "PHM_Delete"
        Me.PHM_Delete.Size = New System.Drawing.Size(179, 22)
        Me.PHM_Delete.Text = "削除(&D)"
        '
        'mPopupRss
        '
        Me.mPopupRss.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PRM_Open, Me.PRM_Add, Me.PRM_Reload, Me.PRM_Info, Me.PRM_Edit})
        Me.mPopupRss.Name = "mPopupRss"
        Me.mPopupRss.Size = New System.Drawing.Size(180, 114)
        '
        'PRM_Open
        '
        Me.PRM_Open.Name = "PRM_Open"
        Me.PRM_Open.Size = New System.Drawing.Size(179, 22)
        Me.PRM_Open.Text = "開く(&O)"
        '
        'PRM_Add
        '
        Me.PRM_Add.Name = "PRM_Add"
        Me.PRM_Add.Size = New System.Drawing.Size(179, 22)
        Me.PRM_Add.Text = "RSSフィードの追加(&A)..."
        '
        'PRM_Reload
        '
        Me.PRM_Reload.Name = "PRM_Reload"
        Me.PRM_Reload.Size = New System.Drawing.Size(179, 22)
        Me.PRM_Reload.Text = "RSSフィードの更新(&R)"
        '
        'PRM_Info
        '
        Me.PRM_Info.Name = "PRM_Info"
        Me.PRM_Info.Size = New System.Drawing.Size(179, 22)
        Me.PRM_Info.Text = "RSSフィードの一括更新(&L)..."
        '
        'PRM_Edit
        '
        Me.PRM_Edit.Name = "PRM_Edit"
        Me.PRM_Edit.Size = New System.Drawing.Size(179, 22)
        Me.PRM_Edit.Text = "RSSフィードの整理(&E)..."
        '
        'FavWin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(200, 400)
        Me.ControlBox = False
        Me.Controls.Add(Me.ScaleLabel)
        Me.Controls.Add(Me.DTree)
        Me.Controls.Add(Me.FavTree)
        Me.Controls.Add(Me.FavLabel)
        Me.Controls.Add(Me.ReloadKey)
        Me.Controls.Add(Me.EditKey)
        Me.Controls.Add(Me.AddKey)
        Me.Controls.Add(Me.FavTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FavWin"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "FavWin"
        Me.mPopupFav.ResumeLayout(False)
        Me.mPopupHis.ResumeLayout(False)
        Me.mPopupRss.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FavTitle As System.Windows.Forms.Label
    Friend WithEvents FavLabel As System.Windows.Forms.Label
    Friend WithEvents FavTree As System.Windows.Forms.TreeView
    Friend WithEvents DTree As System.Windows.Forms.TreeView
    Friend WithEvents AddKey As System.Windows.Forms.Button
    Friend WithEvents EditKey As System.Windows.Forms.Button
    Friend WithEvents ReloadKey As System.Windows.Forms.Button
    Friend WithEvents ScaleLabel As System.Windows.Forms.Label
    Friend WithEvents FBD As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents FAVImage As System.Windows.Forms.ImageList
    Friend WithEvents mPopupFav As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents PFM_Open As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PFM_Add As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PFM_Edit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PFM_Delete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mPopupHis As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents PHM_Open As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PHM_Delete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mPopupRss As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents PRM_Open As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PRM_Add As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PRM_Reload As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PRM_Info As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PRM_Edit As System.Windows.Forms.ToolStripMenuItem
End Class
