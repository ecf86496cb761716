<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectWin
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.HostList = New System.Windows.Forms.ListBox()
        Me.OkKey = New System.Windows.Forms.Button()
        Me.CancelKey = New System.Windows.Forms.Button()
        Me.HelpKey = New System.Windows.Forms.Button()
        Me.ScaleLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(320, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Label1"
        '
        'HostList
        '
        Me.HostList.FormattingEnabled = True
        Me.HostList.ItemHeight = 12
        Me.HostList.Location = New System.Drawing.Point(12, 53)
        Me.HostList.Name = "HostList"
        Me.HostList.Size = New System.Drawing.Size(320, 76)
        Me.HostList.TabIndex = 1
        '
        'OkKey
        '
        Me.OkKey.Location = New System.Drawing.Point(56, 140)
        Me.OkKey.Name = "OkKey"
        Me.OkKey.Size = New System.Drawing.Size(88, 21)
        Me.OkKey.TabIndex = 2
        Me.OkKey.Text = "ＯＫ"
        Me.OkKey.UseVisualStyleBackColor = True
        '
        'CancelKey
        '
        Me.CancelKey.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelKey.Location = New System.Drawing.Point(150, 140)
        Me.CancelKey.Name = "CancelKey"
        Me.CancelKey.Size = New System.Drawing.Size(88, 21)
        Me.CancelKey.TabIndex = 3
        Me.CancelKey.Text = "キャンセル"
        Me.CancelKey.UseVisualStyleBackColor = True
        '
        'HelpKey
        '
        Me.HelpKey.Location = New System.Drawing.Point(244, 135)
        Me.HelpKey.Name = "HelpKey"
        Me.HelpKey.Size = New System.Drawing.Size(88, 21)
        Me.HelpKey.TabIndex = 4
        Me.HelpKey.Text = "ヘルプ(&H)"
        Me.HelpKey.UseVisualStyleBackColor = True
        '
        'ScaleLabel
        '
        Me.ScaleLabel.AutoSize = True
        Me.ScaleLabel.Location = New System.Drawing.Point(272, 159)
        Me.ScaleLabel.Name = "ScaleLabel"
        Me.ScaleLabel.Size = New System.Drawing.Size(60, 12)
        Me.ScaleLabel.TabIndex = 44
        Me.ScaleLabel.Text = "ScaleLabel"
        Me.ScaleLabel.Visible = False
        '
        'SelectWin
        '
        Me.AcceptButton = Me.OkKey
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelKey
        Me.ClientSize = New System.Drawing.Size(344, 175)
        Me.Controls.Add(Me.ScaleLabel)
        Me.Controls.Add(Me.HelpKey)
        Me.Controls.Add(Me.CancelKey)
        Me.Controls.Add(Me.OkKey)
        Me.Controls.Add(Me.HostList)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SelectWin"
        Me.Text = "frmSelectWin"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents HostList As System.Windows.Forms.ListBox
    Friend WithEvents OkKey As System.Windows.Forms.Button
    Friend WithEvents CancelKey As System.Windows.Forms.Button
    Friend WithEvents HelpKey As System.Windows.Forms.Button
    Friend WithEvents ScaleLabel As System.Windows.Forms.Label
End Class
