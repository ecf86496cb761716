<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FavAddWin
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
        Me.components = New System.ComponentModel.Container
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("ノード1")
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("ノード0", New System.Windows.Forms.TreeNode() {TreeNode1})
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.PageName = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.FavTree = New System.Windows.Forms.TreeView
        Me.OkKey = New System.Windows.Forms.Button
        Me.CancelKey = New System.Windows.Forms.Button
        Me.NewFolderKey = New System.Windows.Forms.Button
        Me.HelpKey = New System.Windows.Forms.Button
        Me.HelpCtl = New System.Windows.Forms.HelpProvider
        Me.Label4 = New System.Windows.Forms.Label
        Me.FavImage = New System.Windows.Forms.ImageList(Me.components)
        Me.ScaleLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(210, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "表示中のページをお気に入りに追加します。"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 39)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(47, 12)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "名前(&N):"
        '
        'PageName
        '
        Me.PageName.Location = New System.Drawing.Point(71, 39)
        Me.PageName.Name = "PageName"
        Me.PageName.Size = New System.Drawing.Size(203, 19)
        Me.PageName.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 68)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 12)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "フォルダ(&I):"
        '
        'FavTree
        '
        Me.FavTree.HideSelection = False
        Me.FavTree.Location = New System.Drawing.Point(71, 61)
        Me.FavTree.Name = "FavTree"
        TreeNode1.Name = "ノード1"
        TreeNode1.Text = "ノード1"
        TreeNode2.Name = "ノード0"
        TreeNode2.Text = "ノード0"
        Me.FavTree.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode2})
        Me.FavTree.ShowNodeToolTips = True
        Me.FavTree.Size = New System.Drawing.Size(203, 93)
        Me.FavTree.TabIndex = 4
        '
        'OkKey
        '
        Me.OkKey.Location = New System.Drawing.Point(280, 39)
        Me.OkKey.Name = "OkKey"
        Me.OkKey.Size = New System.Drawing.Size(101, 23)
        Me.OkKey.TabIndex = 5
        Me.OkKey.Text = "ＯＫ"
        Me.OkKey.UseVisualStyleBackColor = True
        '
        'CancelKey
        '
        Me.CancelKey.Location = New System.Drawing.Point(280, 68)
        Me.CancelKey.Name = "CancelKey"
        Me.CancelKey.Size = New System.Drawing.Size(101, 23)
        Me.CancelKey.TabIndex = 6
        Me.CancelKey.Text = "キャンセル"
        Me.CancelKey.UseVisualStyleBackColor = True
        '
        'NewFolderKey
        '
        Me.NewFolderKey.Location = New System.Drawing.Point(280, 97)
        Me.NewFolderKey.Name = "NewFolderKey"
        Me.NewFolderKey.Size = New System.Drawing.Size(101, 23)
        Me.NewFolderKey.TabIndex = 7
        Me.NewFolderKey.Text = "新規フォルダ(&W)..."
        Me.NewFolderKey.UseVisualStyleBackColor = True
        '
        'HelpKey
        '
        Me.HelpKey.Location = New System.Drawing.Point(280, 126)
        Me.HelpKey.Name = "HelpKey"
        Me.HelpKey.Size = New System.Drawing.Size(101, 23)
        Me.HelpKey.TabIndex = 8
        Me.HelpKey.Text = "ヘルプ(&H)"
        Me.HelpKey.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(2, 142)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(38, 12)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Label4"
        Me.Label4.Visible = False
        '
        'FavImage
        '
        Me.FavImage.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.FavImage.ImageSize = New System.Drawing.Size(16, 16)
        Me.FavImage.TransparentColor = System.Drawing.Color.Transparent
        '
        'ScaleLabel
        '
        Me.ScaleLabel.AutoSize = True
        Me.ScaleLabel.Location = New System.Drawing.Point(278, 154)
        Me.ScaleLabel.Name = "ScaleLabel"
        Me.ScaleLabel.Size = New System.Drawing.Size(60, 12)
        Me.ScaleLabel.TabIndex = 25
        Me.ScaleLabel.Text = "ScaleLabel"
        Me.ScaleLabel.Visible = False
        '
        'FavAddWin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(394, 175)
        Me.Controls.Add(Me.ScaleLabel)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.HelpKey)
        Me.Controls.Add(Me.NewFolderKey)
        Me.Controls.Add(Me.CancelKey)
        Me.Controls.Add(Me.OkKey)
        Me.Controls.Add(Me.FavTree)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.PageName)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FavAddWin"
        Me.Text = "お気に入りに追加"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PageName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents FavTree As System.Windows.Forms.TreeView
    Friend WithEvents OkKey As System.Windows.Forms.Button
    Friend WithEvents CancelKey As System.Windows.Forms.Button
    Friend WithEvents NewFolderKey As System.Windows.Forms.Button
    Friend WithEvents HelpKey As System.Windows.Forms.Button
    Friend WithEvents HelpCtl As System.Windows.Forms.HelpProvider
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents FavImage As System.Windows.Forms.ImageList
    Friend WithEvents ScaleLabel As System.Windows.Forms.Label
End Class
