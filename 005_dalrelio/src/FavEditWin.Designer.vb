<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FavEditWin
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.FavTree = New System.Windows.Forms.TreeView()
        Me.FAVImage = New System.Windows.Forms.ImageList(Me.components)
        Me.MoveKey = New System.Windows.Forms.Button()
        Me.DeleteKey = New System.Windows.Forms.Button()
        Me.CloseKey = New System.Windows.Forms.Button()
        Me.ScaleLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(200, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "整理する項目を選択してください(&F)"
        '
        'FavTree
        '
        Me.FavTree.HideSelection = False
        Me.FavTree.ImageList = Me.FAVImage
        Me.FavTree.Location = New System.Drawing.Point(12, 27)
        Me.FavTree.Name = "FavTree"
        Me.FavTree.Size = New System.Drawing.Size(250, 220)
        Me.FavTree.TabIndex = 1
        '
        'FAVImage
        '
        Me.FAVImage.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.FAVImage.ImageSize = New System.Drawing.Size(16, 16)
        Me.FAVImage.TransparentColor = System.Drawing.Color.Transparent
        '
        'MoveKey
        '
        Me.MoveKey.Location = New System.Drawing.Point(268, 27)
        Me.MoveKey.Name = "MoveKey"
        Me.MoveKey.Size = New System.Drawing.Size(80, 23)
        Me.MoveKey.TabIndex = 2
        Me.MoveKey.Text = "移動(&M)..."
        Me.MoveKey.UseVisualStyleBackColor = True
        '
        'DeleteKey
        '
        Me.DeleteKey.Location = New System.Drawing.Point(268, 56)
        Me.DeleteKey.Name = "DeleteKey"
        Me.DeleteKey.Size = New System.Drawing.Size(80, 23)
        Me.DeleteKey.TabIndex = 3
        Me.DeleteKey.Text = "削除(&D)"
        Me.DeleteKey.UseVisualStyleBackColor = True
        '
        'CloseKey
        '
        Me.CloseKey.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseKey.Location = New System.Drawing.Point(268, 224)
        Me.CloseKey.Name = "CloseKey"
        Me.CloseKey.Size = New System.Drawing.Size(80, 23)
        Me.CloseKey.TabIndex = 4
        Me.CloseKey.Text = "閉じる"
        Me.CloseKey.UseVisualStyleBackColor = True
        '
        'ScaleLabel
        '
        Me.ScaleLabel.AutoSize = True
        Me.ScaleLabel.Location = New System.Drawing.Point(268, 120)
        Me.ScaleLabel.Name = "ScaleLabel"
        Me.ScaleLabel.Size = New System.Drawing.Size(60, 12)
        Me.ScaleLabel.TabIndex = 36
        Me.ScaleLabel.Text = "ScaleLabel"
        Me.ScaleLabel.Visible = False
        '
        'FavEditWin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CloseKey
        Me.ClientSize = New System.Drawing.Size(360, 259)
        Me.Controls.Add(Me.ScaleLabel)
        Me.Controls.Add(Me.CloseKey)
        Me.Controls.Add(Me.DeleteKey)
        Me.Controls.Add(Me.MoveKey)
        Me.Controls.Add(Me.FavTree)
        Me.Controls.Add(Me.Label1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FavEditWin"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "お気に入りの整理"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents FavTree As System.Windows.Forms.TreeView
    Friend WithEvents FAVImage As System.Windows.Forms.ImageList
    Friend WithEvents MoveKey As System.Windows.Forms.Button
    Friend WithEvents DeleteKey As System.Windows.Forms.Button
    Friend WithEvents CloseKey As System.Windows.Forms.Button
    Friend WithEvents ScaleLabel As System.Windows.Forms.Label
End Class
