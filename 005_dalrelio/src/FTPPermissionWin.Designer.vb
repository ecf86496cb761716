<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FTPPermissionWin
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
        Me.OwnerFrame = New System.Windows.Forms.GroupBox()
        Me.OwnerROpt = New System.Windows.Forms.CheckBox()
        Me.OwnerWOpt = New System.Windows.Forms.CheckBox()
        Me.OwnerXOpt = New System.Windows.Forms.CheckBox()
        Me.GroupFrame = New System.Windows.Forms.GroupBox()
        Me.GroupROpt = New System.Windows.Forms.CheckBox()
        Me.GroupWOpt = New System.Windows.Forms.CheckBox()
        Me.GroupXOpt = New System.Windows.Forms.CheckBox()
        Me.OtherFrame = New System.Windows.Forms.GroupBox()
        Me.OtherROpt = New System.Windows.Forms.CheckBox()
        Me.OtherWOpt = New System.Windows.Forms.CheckBox()
        Me.OtherXOpt = New System.Windows.Forms.CheckBox()
        Me.TargetLabel = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CodeText = New System.Windows.Forms.TextBox()
        Me.OkKey = New System.Windows.Forms.Button()
        Me.CancelKey = New System.Windows.Forms.Button()
        Me.ScaleLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'TargetLabel
        '
        Me.TargetLabel.AutoEllipsis = True
        Me.TargetLabel.Location = New System.Drawing.Point(12, 9)
        Me.TargetLabel.Name = "TargetLabel"
        Me.TargetLabel.Size = New System.Drawing.Size(228, 18)
        Me.TargetLabel.TabIndex = 20
        '
        'OwnerFrame
        '
        Me.OwnerFrame.Location = New System.Drawing.Point(12, 32)
        Me.OwnerFrame.Name = "OwnerFrame"
        Me.OwnerFrame.Size = New System.Drawing.Size(72, 90)
        Me.OwnerFrame.TabIndex = 0
        Me.OwnerFrame.TabStop = False
        Me.OwnerFrame.Text = "所有者"
        '
        'OwnerROpt
        '
        Me.OwnerROpt.AutoSize = True
        Me.OwnerROpt.Location = New System.Drawing.Point(6, 18)
        Me.OwnerROpt.Name = "OwnerROpt"
        Me.OwnerROpt.Size = New System.Drawing.Size(60, 16)
        Me.OwnerROpt.TabIndex = 1
        Me.OwnerROpt.Text = "読み取り(&R)"
        Me.OwnerROpt.UseVisualStyleBackColor = True
        Me.OwnerFrame.Controls.Add(Me.OwnerROpt)
        '
        'OwnerWOpt
        '
        Me.OwnerWOpt.AutoSize = True
        Me.OwnerWOpt.Location = New System.Drawing.Point(6, 40)
        Me.OwnerWOpt.Name = "OwnerWOpt"
        Me.OwnerWOpt.Size = New System.Drawing.Size(60, 16)
        Me.OwnerWOpt.TabIndex = 2
        Me.OwnerWOpt.Text = "書き込み(&W)"
        Me.OwnerWOpt.UseVisualStyleBackColor = True
        Me.OwnerFrame.Controls.Add(Me.OwnerWOpt)
        '
        'OwnerXOpt
        '
        Me.OwnerXOpt.AutoSize = True
        Me.OwnerXOpt.Location = New System.Drawing.Point(6, 62)
        Me.OwnerXOpt.Name = "OwnerXOpt"
        Me.OwnerXOpt.Size = New System.Drawing.Size(60, 16)
        Me.OwnerXOpt.TabIndex = 3
        Me.OwnerXOpt.Text = "実行(&X)"
        Me.OwnerXOpt.UseVisualStyleBackColor = True
        Me.OwnerFrame.Controls.Add(Me.OwnerXOpt)
        '
        'GroupFrame
        '
        Me.GroupFrame.Location = New System.Drawing.Point(90, 32)
        Me.GroupFrame.Name = "GroupFrame"
        Me.GroupFrame.Size = New System.Drawing.Size(72, 90)
        Me.GroupFrame.TabIndex = 4
        Me.GroupFrame.TabStop = False
        Me.GroupFrame.Text = "グループ"
        '
        'GroupROpt
        '
        Me.GroupROpt.AutoSize = True
        Me.GroupROpt.Location = New System.Drawing.Point(6, 18)
        Me.GroupROpt.Name = "GroupROpt"
        Me.GroupROpt.Size = New System.Drawing.Size(60, 16)
        Me.GroupROpt.TabIndex = 5
        Me.GroupROpt.Text = "読み取り(&R)"
        Me.GroupROpt.UseVisualStyleBackColor = True
        Me.GroupFrame.Controls.Add(Me.GroupROpt)
        '
        'GroupWOpt
        '
        Me.GroupWOpt.AutoSize = True
        Me.GroupWOpt.Location = New System.Drawing.Point(6, 40)
        Me.GroupWOpt.Name = "GroupWOpt"
        Me.GroupWOpt.Size = New System.Drawing.Size(60, 16)
        Me.GroupWOpt.TabIndex = 6
        Me.GroupWOpt.Text = "書き込み(&W)"
        Me.GroupWOpt.UseVisualStyleBackColor = True
        Me.GroupFrame.Controls.Add(Me.GroupWOpt)
        '
        'GroupXOpt
        '
        Me.GroupXOpt.AutoSize = True
        Me.GroupXOpt.Location = New System.Drawing.Point(6, 62)
        Me.GroupXOpt.Name = "GroupXOpt"
        Me.GroupXOpt.Size = New System.Drawing.Size(60, 16)
        Me.GroupXOpt.TabIndex = 7
        Me.GroupXOpt.Text = "実行(&X)"
        Me.GroupXOpt.UseVisualStyleBackColor = True
        Me.GroupFrame.Controls.Add(Me.GroupXOpt)
        '
        'OtherFrame
        '
        Me.OtherFrame.Location = New System.Drawing.Point(168, 32)
        Me.OtherFrame.Name = "OtherFrame"
        Me.OtherFrame.Size = New System.Drawing.Size(72, 90)
        Me.OtherFrame.TabIndex = 8
        Me.OtherFrame.TabStop = False
        Me.OtherFrame.Text = "その他"
        '
        'OtherROpt
        '
        Me.OtherROpt.AutoSize = True
        Me.OtherROpt.Location = New System.Drawing.Point(6, 18)
        Me.OtherROpt.Name = "OtherROpt"
        Me.OtherROpt.Size = New System.Drawing.Size(60, 16)
        Me.OtherROpt.TabIndex = 9
        Me.OtherROpt.Text = "読み取り(&R)"
        Me.OtherROpt.UseVisualStyleBackColor = True
        Me.OtherFrame.Controls.Add(Me.OtherROpt)
        '
        'OtherWOpt
        '
        Me.OtherWOpt.AutoSize = True
        Me.OtherWOpt.Location = New System.Drawing.Point(6, 40)
        Me.OtherWOpt.Name = "OtherWOpt"
        Me.OtherWOpt.Size = New System.Drawing.Size(60, 16)
        Me.OtherWOpt.TabIndex = 10
        Me.OtherWOpt.Text = "書き込み(&W)"
        Me.OtherWOpt.UseVisualStyleBackColor = True
        Me.OtherFrame.Controls.Add(Me.OtherWOpt)
        '
        'OtherXOpt
        '
        Me.OtherXOpt.AutoSize = True
        Me.OtherXOpt.Location = New System.Drawing.Point(6, 62)
        Me.OtherXOpt.Name = "OtherXOpt"
        Me.OtherXOpt.Size = New System.Drawing.Size(60, 16)
        Me.OtherXOpt.TabIndex = 11
        Me.OtherXOpt.Text = "実行(&X)"
        Me.OtherXOpt.UseVisualStyleBackColor = True
        Me.OtherFrame.Controls.Add(Me.OtherXOpt)
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 134)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(60, 12)
        Me.Label1.TabIndex = 21
        Me.Label1.Text = "数値(&N)"
        '
        'CodeText
        '
        Me.CodeText.Location = New System.Drawing.Point(90, 131)
        Me.CodeText.MaxLength = 3
        Me.CodeText.Name = "CodeText"
        Me.CodeText.Size = New System.Drawing.Size(72, 19)
        Me.CodeText.TabIndex = 22
        '
        'OkKey
        '
        Me.OkKey.Location = New System.Drawing.Point(84, 160)
        Me.OkKey.Name = "OkKey"
        Me.OkKey.Size = New System.Drawing.Size(75, 23)
        Me.OkKey.TabIndex = 23
        Me.OkKey.Text = "OK"
        Me.OkKey.UseVisualStyleBackColor = True
        '
        'CancelKey
        '
        Me.CancelKey.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelKey.Location = New System.Drawing.Point(165, 160)
        Me.CancelKey.Name = "CancelKey"
        Me.CancelKey.Size = New System.Drawing.Size(75, 23)
        Me.CancelKey.TabIndex = 24
        Me.CancelKey.Text = "キャンセル"
        Me.CancelKey.UseVisualStyleBackColor = True
        '
        'ScaleLabel
        '
        Me.ScaleLabel.AutoSize = True
        Me.ScaleLabel.Location = New System.Drawing.Point(12, 165)
        Me.ScaleLabel.Name = "ScaleLabel"
        Me.ScaleLabel.Size = New System.Drawing.Size(60, 12)
        Me.ScaleLabel.TabIndex = 36
        Me.ScaleLabel.Text = "ScaleLabel"
        Me.ScaleLabel.Visible = False
        '
        'FTPPermissionWin
        '
        Me.AcceptButton = Me.OkKey
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelKey
        Me.ClientSize = New System.Drawing.Size(252, 195)
        Me.Controls.Add(Me.ScaleLabel)
        Me.Controls.Add(Me.CancelKey)
        Me.Controls.Add(Me.OkKey)
        Me.Controls.Add(Me.CodeText)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.OtherFrame)
        Me.Controls.Add(Me.GroupFrame)
        Me.Controls.Add(Me.OwnerFrame)
        Me.Controls.Add(Me.TargetLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FTPPermissionWin"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "パーミッションの変更"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OwnerFrame As System.Windows.Forms.GroupBox
    Friend WithEvents OwnerROpt As System.Windows.Forms.CheckBox
    Friend WithEvents OwnerWOpt As System.Windows.Forms.CheckBox
    Friend WithEvents OwnerXOpt As System.Windows.Forms.CheckBox
    Friend WithEvents GroupFrame As System.Windows.Forms.GroupBox
    Friend WithEvents GroupROpt As System.Windows.Forms.CheckBox
    Friend WithEvents GroupWOpt As System.Windows.Forms.CheckBox
    Friend WithEvents GroupXOpt As System.Windows.Forms.CheckBox
    Friend WithEvents OtherFrame As System.Windows.Forms.GroupBox
    Friend WithEvents OtherROpt As System.Windows.Forms.CheckBox
    Friend WithEvents OtherWOpt As System.Windows.Forms.CheckBox
    Friend WithEvents OtherXOpt As System.Windows.Forms.CheckBox
    Friend WithEvents TargetLabel As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CodeText As System.Windows.Forms.TextBox
    Friend WithEvents OkKey As System.Windows.Forms.Button
    Friend WithEvents CancelKey As System.Windows.Forms.Button
    Friend WithEvents ScaleLabel As System.Windows.Forms.Label
End Class
