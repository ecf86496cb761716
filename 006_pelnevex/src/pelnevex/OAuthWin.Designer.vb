Namespace pelnevex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OAuthWin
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
        Me.WB = New System.Windows.Forms.WebBrowser
        Me.HelpKey = New System.Windows.Forms.Button
        Me.CloseKey = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.InfoLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'WB
        '
        Me.WB.Dock = System.Windows.Forms.DockStyle.Top
        Me.WB.Location = New System.Drawing.Point(0, 0)
        Me.WB.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WB.Name = "WB"
        Me.WB.Size = New System.Drawing.Size(400, 224)
        Me.WB.TabIndex = 2
        '
        'HelpKey
        '
        Me.HelpKey.Location = New System.Drawing.Point(203, 230)
        Me.HelpKey.Name = "HelpKey"
        Me.HelpKey.Size = New System.Drawing.Size(75, 23)
        Me.HelpKey.TabIndex = 4
        Me.HelpKey.Text = "ヘルプ(&H)"
        Me.HelpKey.UseVisualStyleBackColor = True
        '
        'CloseKey
        '
        Me.CloseKey.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseKey.Location = New System.Drawing.Point(122, 230)
        Me.CloseKey.Name = "CloseKey"
        Me.CloseKey.Size = New System.Drawing.Size(75, 23)
        Me.CloseKey.TabIndex = 3
        Me.CloseKey.Text = "閉じる"
        Me.CloseKey.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        '
        'InfoLabel
        '
        Me.InfoLabel.BackColor = System.Drawing.Color.White
        Me.InfoLabel.Location = New System.Drawing.Point(284, 230)
        Me.InfoLabel.Name = "InfoLabel"
        Me.InfoLabel.Size = New System.Drawing.Size(100, 23)
        Me.InfoLabel.TabIndex = 0
        Me.InfoLabel.Text = "Infomation"
        Me.InfoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.InfoLabel.Visible = False
        '
        'OAuthWin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(400, 261)
        Me.Controls.Add(Me.InfoLabel)
        Me.Controls.Add(Me.HelpKey)
        Me.Controls.Add(Me.CloseKey)
        Me.Controls.Add(Me.WB)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "OAuthWin"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Microsoft Live OAuth認証"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents WB As System.Windows.Forms.WebBrowser
    Friend WithEvents HelpKey As System.Windows.Forms.Button
    Friend WithEvents CloseKey As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
End Class
End Namespace
