<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SetupToolbarWin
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
        Me.BTree0 = New System.Windows.Forms.TreeView()
        Me.AddKey = New System.Windows.Forms.Button()
        Me.DeleteKey = New System.Windows.Forms.Button()
        Me.TBListImage = New System.Windows.Forms.ImageList(Me.components)
        Me.BTree1 = New System.Windows.Forms.TreeView()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CloseKey = New System.Windows.Forms.Button()
        Me.ResetKey = New System.Windows.Forms.Button()
        Me.HelpKey = New System.Windows.Forms.Button()
        Me.UpKey = New System.Windows.Forms.Button()
        Me.DownKey = New System.Windows.Forms.Button()
        Me.HelpCtl = New System.Windows.Forms.HelpProvider()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.OkKey = New System.Windows.Forms.Button()
        Me.ScaleLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(106, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "利用可能なボタン(&V)"
        '
        'BTree0
        '
        Me.BTree0.FullRowSelect = True
        Me.BTree0.Location = New System.Drawing.Point(14, 24)
        Me.BTree0.Name = "BTree0"
        Me.BTree0.ShowPlusMinus = False
        Me.BTree0.ShowRootLines = False
        Me.BTree0.Size = New System.Drawing.Size(185, 183)
        Me.BTree0.TabIndex = 1
        '
        'AddKey
        '
        Me.AddKey.Location = New System.Drawing.Point(205, 72)
        Me.AddKey.Name = "AddKey"
        Me.AddKey.Size = New System.Drawing.Size(88, 21)
        Me.AddKey.TabIndex = 2
        Me.AddKey.Text = "追加(&A) ->"
        Me.AddKey.UseVisualStyleBackColor = True
        '
        'DeleteKey
        '
        Me.DeleteKey.Location = New System.Drawing.Point(205, 101)
        Me.DeleteKey.Name = "DeleteKey"
        Me.DeleteKey.Size = New System.Drawing.Size(75, 23)
        Me.DeleteKey.TabIndex = 3
        Me.DeleteKey.Text = "<- 削除(&R)"
        Me.DeleteKey.UseVisualStyleBackColor = True
        '
        'TBListImage
        '
        Me.TBListImage.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.TBListImage.ImageSize = New System.Drawing.Size(16, 16)
        Me.TBListImage.TransparentColor = System.Drawing.Color.Silver
        '
        'BTree1
        '
        Me.BTree1.FullRowSelect = True
        Me.BTree1.Location = New System.Drawing.Point(286, 24)
        Me.BTree1.Name = "BTree1"
        Me.BTree1.ShowPlusMinus = False
        Me.BTree1.ShowRootLines = False
        Me.BTree1.Size = New System.Drawing.Size(185, 183)
        Me.BTree1.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(284, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(106, 12)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "ツールバーのボタン(&T)"
        '
        'CloseKey
        '
        Me.CloseKey.Location = New System.Drawing.Point(477, 41)
        Me.CloseKey.Name = "CloseKey"
        Me.CloseKey.Size = New System.Drawing.Size(75, 23)
        Me.CloseKey.TabIndex = 7
        Me.CloseKey.Text = "キャンセル"
        Me.CloseKey.UseVisualStyleBackColor = True
        '
        'ResetKey
        '
        Me.ResetKey.Location = New System.Drawing.Point(477, 70)
        Me.ResetKey.Name = "ResetKey"
        Me.ResetKey.Size = New System.Drawing.Size(75, 23)
        Me.ResetKey.TabIndex = 8
        Me.ResetKey.Text = "リセット(&E)"
        Me.ResetKey.UseVisualStyleBackColor = True
        '
        'HelpKey
        '
        Me.HelpKey.Location = New System.Drawing.Point(477, 101)
        Me.HelpKey.Name = "HelpKey"
        Me.HelpKey.Size = New System.Drawing.Size(75, 23)
        Me.HelpKey.TabIndex = 9
        Me.HelpKey.Text = "ヘルプ(&H)"
        Me.HelpKey.UseVisualStyleBackColor = True
        '
        'UpKey
        '
        Me.UpKey.Location = New System.Drawing.Point(477, 155)
        Me.UpKey.Name = "UpKey"
        Me.UpKey.Size = New System.Drawing.Size(75, 23)
        Me.UpKey.TabIndex = 10
        Me.UpKey.Text = "上へ(&U)"
        Me.UpKey.UseVisualStyleBackColor = True
        '
        'DownKey
        '
        Me.DownKey.Location = New System.Drawing.Point(477, 184)
        Me.DownKey.Name = "DownKey"
        Me.DownKey.Size = New System.Drawing.Size(75, 23)
        Me.DownKey.TabIndex = 11
        Me.DownKey.Text = "下へ(&D)"
        Me.DownKey.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(203, 157)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(38, 12)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "Label3"
        Me.Label3.Visible = False
        '
        'OkKey
        '
        Me.OkKey.Location = New System.Drawing.Point(477, 12)
        Me.OkKey.Name = "OkKey"
        Me.OkKey.Size = New System.Drawing.Size(75, 23)
        Me.OkKey.TabIndex = 6
        Me.OkKey.Text = "ＯＫ"
        Me.OkKey.UseVisualStyleBackColor = True
        '
        'ScaleLabel
        '
        Me.ScaleLabel.AutoSize = True
        Me.ScaleLabel.Location = New System.Drawing.Point(205, 189)
        Me.ScaleLabel.Name = "ScaleLabel"
        Me.ScaleLabel.Size = New System.Drawing.Size(60, 12)
        Me.ScaleLabel.TabIndex = 46
        Me.ScaleLabel.Text = "ScaleLabel"
        Me.ScaleLabel.Visible = False
        '
        'SetupToolbarWin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(562, 219)
        Me.Controls.Add(Me.ScaleLabel)
        Me.Controls.Add(Me.OkKey)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.DownKey)
        Me.Controls.Add(Me.UpKey)
        Me.Controls.Add(Me.HelpKey)
        Me.Controls.Add(Me.ResetKey)
        Me.Controls.Add(Me.CloseKey)
        Me.Controls.Add(Me.BTree1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.DeleteKey)
        Me.Controls.Add(Me.AddKey)
        Me.Controls.Add(Me.BTree0)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SetupToolbarWin"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmSetupToolbarWin"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BTree0 As System.Windows.Forms.TreeView
    Friend WithEvents AddKey As System.Windows.Forms.Button
    Friend WithEvents DeleteKey As System.Windows.Forms.Button
    Friend WithEvents TBListImage As System.Windows.Forms.ImageList
    Friend WithEvents BTree1 As System.Windows.Forms.TreeView
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CloseKey As System.Windows.Forms.Button
    Friend WithEvents ResetKey As System.Windows.Forms.Button
    Friend WithEvents HelpKey As System.Windows.Forms.Button
    Friend WithEvents UpKey As System.Windows.Forms.Button
    Friend WithEvents DownKey As System.Windows.Forms.Button
    Friend WithEvents HelpCtl As System.Windows.Forms.HelpProvider
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents OkKey As System.Windows.Forms.Button
    Friend WithEvents ScaleLabel As System.Windows.Forms.Label
End Class
