<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDropBoxWin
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
        Me.components = New System.ComponentModel.Container()
        Me.CloseKey = New System.Windows.Forms.Button()
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.DLabel = New System.Windows.Forms.Label()
        Me.HelpKey = New System.Windows.Forms.Button()
        Me.RegistKey = New System.Windows.Forms.Button()
        Me.BTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ScaleLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'CloseKey
        '
        Me.CloseKey.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseKey.Location = New System.Drawing.Point(226, 204)
        Me.CloseKey.Name = "CloseKey"
        Me.CloseKey.Size = New System.Drawing.Size(75, 23)
        Me.CloseKey.TabIndex = 0
        Me.CloseKey.Text = "閉じる(&C)"
        Me.CloseKey.UseVisualStyleBackColor = True
        '
        'InfoLabel
        '
        Me.InfoLabel.Location = New System.Drawing.Point(12, 9)
        Me.InfoLabel.Name = "InfoLabel"
        Me.InfoLabel.Size = New System.Drawing.Size(370, 151)
        Me.InfoLabel.TabIndex = 1
        Me.InfoLabel.Text = "Label1"
        '
        'DLabel
        '
        Me.DLabel.AutoSize = True
        Me.DLabel.Location = New System.Drawing.Point(12, 240)
        Me.DLabel.Name = "DLabel"
        Me.DLabel.Size = New System.Drawing.Size(38, 12)
        Me.DLabel.TabIndex = 2
        Me.DLabel.Text = "Label2"
        Me.DLabel.Visible = False
        '
        'HelpKey
        '
        Me.HelpKey.Location = New System.Drawing.Point(307, 204)
        Me.HelpKey.Name = "HelpKey"
        Me.HelpKey.Size = New System.Drawing.Size(75, 23)
        Me.HelpKey.TabIndex = 3
        Me.HelpKey.Text = "ヘルプ(&H)"
        Me.HelpKey.UseVisualStyleBackColor = True
        '
        'RegistKey
        '
        Me.RegistKey.Location = New System.Drawing.Point(39, 204)
        Me.RegistKey.Name = "RegistKey"
        Me.RegistKey.Size = New System.Drawing.Size(181, 23)
        Me.RegistKey.TabIndex = 4
        Me.RegistKey.Text = "Dropbox の登録ページを開く(&O)"
        Me.RegistKey.UseVisualStyleBackColor = True
        '
        'ScaleLabel
        '
        Me.ScaleLabel.AutoSize = True
        Me.ScaleLabel.Location = New System.Drawing.Point(12, 189)
        Me.ScaleLabel.Name = "ScaleLabel"
        Me.ScaleLabel.Size = New System.Drawing.Size(60, 12)
        Me.ScaleLabel.TabIndex = 23
        Me.ScaleLabel.Text = "ScaleLabel"
        Me.ScaleLabel.Visible = False
        '
        'frmDropBoxWin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CloseKey
        Me.ClientSize = New System.Drawing.Size(394, 239)
        Me.ControlBox = False
        Me.Controls.Add(Me.ScaleLabel)
        Me.Controls.Add(Me.RegistKey)
        Me.Controls.Add(Me.HelpKey)
        Me.Controls.Add(Me.DLabel)
        Me.Controls.Add(Me.InfoLabel)
        Me.Controls.Add(Me.CloseKey)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDropBoxWin"
        Me.ShowIcon = False
        Me.Text = "Dropbox に登録"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CloseKey As System.Windows.Forms.Button
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents DLabel As System.Windows.Forms.Label
    Friend WithEvents HelpKey As System.Windows.Forms.Button
    Friend WithEvents RegistKey As System.Windows.Forms.Button
    Friend WithEvents BTimer As System.Windows.Forms.Timer
    Friend WithEvents ScaleLabel As System.Windows.Forms.Label
End Class
