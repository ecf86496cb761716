<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SDLinkWin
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MakeOpt0 = New System.Windows.Forms.RadioButton()
        Me.MakeOpt1 = New System.Windows.Forms.RadioButton()
        Me.OkKey = New System.Windows.Forms.Button()
        Me.CancelKey = New System.Windows.Forms.Button()
        Me.ScaleLabel = New System.Windows.Forms.Label()
        Me.InfoPanel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'MakeOpt0
        '
        Me.MakeOpt0.AutoSize = True
        Me.MakeOpt0.Checked = True
        Me.MakeOpt0.Location = New System.Drawing.Point(12, 12)
        Me.MakeOpt0.Name = "MakeOpt0"
        Me.MakeOpt0.Size = New System.Drawing.Size(182, 16)
        Me.MakeOpt0.TabIndex = 0
        Me.MakeOpt0.TabStop = True
        Me.MakeOpt0.Text = "読み取り専用リンクを取得する(&R)"
        Me.MakeOpt0.UseVisualStyleBackColor = True
        '
        'MakeOpt1
        '
        Me.MakeOpt1.AutoSize = True
        Me.MakeOpt1.Location = New System.Drawing.Point(12, 34)
        Me.MakeOpt1.Name = "MakeOpt1"
        Me.MakeOpt1.Size = New System.Drawing.Size(209, 16)
        Me.MakeOpt1.TabIndex = 1
        Me.MakeOpt1.Text = "読み取り/書き込みリンクを取得する(&W)"
        Me.MakeOpt1.UseVisualStyleBackColor = True
        '
        'OkKey
        '
        Me.OkKey.Location = New System.Drawing.Point(58, 70)
        Me.OkKey.Name = "OkKey"
        Me.OkKey.Size = New System.Drawing.Size(75, 23)
        Me.OkKey.TabIndex = 2
        Me.OkKey.Text = "ＯＫ"
        Me.OkKey.UseVisualStyleBackColor = True
        '
        'CancelKey
        '
        Me.CancelKey.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelKey.Location = New System.Drawing.Point(139, 70)
        Me.CancelKey.Name = "CancelKey"
        Me.CancelKey.Size = New System.Drawing.Size(75, 23)
        Me.CancelKey.TabIndex = 3
        Me.CancelKey.Text = "キャンセル"
        Me.CancelKey.UseVisualStyleBackColor = True
        '
        'ScaleLabel
        '
        Me.ScaleLabel.AutoSize = True
        Me.ScaleLabel.Location = New System.Drawing.Point(10, 75)
        Me.ScaleLabel.Name = "ScaleLabel"
        Me.ScaleLabel.Size = New System.Drawing.Size(60, 12)
        Me.ScaleLabel.TabIndex = 4
        Me.ScaleLabel.Text = "ScaleLabel"
        Me.ScaleLabel.Visible = False
        '
        'InfoPanel
        '
        Me.InfoPanel.Location = New System.Drawing.Point(139, 53)
        Me.InfoPanel.Name = "InfoPanel"
        Me.InfoPanel.Size = New System.Drawing.Size(100, 23)
        Me.InfoPanel.TabIndex = 5
        Me.InfoPanel.Text = "Label1"
        '
        'SDLinkWin
        '
        Me.AcceptButton = Me.OkKey
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelKey
        Me.ClientSize = New System.Drawing.Size(244, 105)
        Me.Controls.Add(Me.InfoPanel)
        Me.Controls.Add(Me.CancelKey)
        Me.Controls.Add(Me.OkKey)
        Me.Controls.Add(Me.MakeOpt1)
        Me.Controls.Add(Me.MakeOpt0)
        Me.Controls.Add(Me.ScaleLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SDLinkWin"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "共有リンクの取得"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MakeOpt0 As System.Windows.Forms.RadioButton
    Friend WithEvents MakeOpt1 As System.Windows.Forms.RadioButton
    Friend WithEvents OkKey As System.Windows.Forms.Button
    Friend WithEvents CancelKey As System.Windows.Forms.Button
    Friend WithEvents ScaleLabel As System.Windows.Forms.Label
    Friend WithEvents InfoPanel As System.Windows.Forms.Label
End Class
