<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FTPLogViewerWin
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
        Me.LogText = New System.Windows.Forms.TextBox()
        Me.CloseKey = New System.Windows.Forms.Button()
        Me.ScaleLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'LogText
        '
        Me.LogText.BackColor = System.Drawing.SystemColors.Window
        Me.LogText.Location = New System.Drawing.Point(12, 12)
        Me.LogText.Multiline = True
        Me.LogText.Name = "LogText"
        Me.LogText.ReadOnly = True
        Me.LogText.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.LogText.Size = New System.Drawing.Size(460, 250)
        Me.LogText.TabIndex = 0
        Me.LogText.WordWrap = False
        '
        'CloseKey
        '
        Me.CloseKey.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseKey.Location = New System.Drawing.Point(397, 268)
        Me.CloseKey.Name = "CloseKey"
        Me.CloseKey.Size = New System.Drawing.Size(75, 23)
        Me.CloseKey.TabIndex = 1
        Me.CloseKey.Text = "閉じる"
        Me.CloseKey.UseVisualStyleBackColor = True
        '
        'ScaleLabel
        '
        Me.ScaleLabel.AutoSize = True
        Me.ScaleLabel.Location = New System.Drawing.Point(300, 273)
        Me.ScaleLabel.Name = "ScaleLabel"
        Me.ScaleLabel.Size = New System.Drawing.Size(60, 12)
        Me.ScaleLabel.TabIndex = 36
        Me.ScaleLabel.Text = "ScaleLabel"
        Me.ScaleLabel.Visible = False
        '
        'FTPLogViewerWin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CloseKey
        Me.ClientSize = New System.Drawing.Size(484, 303)
        Me.Controls.Add(Me.ScaleLabel)
        Me.Controls.Add(Me.CloseKey)
        Me.Controls.Add(Me.LogText)
        Me.MinimizeBox = False
        Me.Name = "FTPLogViewerWin"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ログ"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LogText As System.Windows.Forms.TextBox
    Friend WithEvents CloseKey As System.Windows.Forms.Button
    Friend WithEvents ScaleLabel As System.Windows.Forms.Label
End Class
