Namespace pelbeza.live
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OAuthManual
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
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.textboxUrl = New System.Windows.Forms.TextBox()
        Me.buttonOpenUrl = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.textboxCode = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(161, 111)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(90, 21)
        Me.OK_Button.TabIndex = 9
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(268, 111)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(88, 21)
        Me.Cancel_Button.TabIndex = 10
        Me.Cancel_Button.Text = "キャンセル"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(22, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(508, 32)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "以下のURLをブラウザで開いて認証し、最後に表示される「code」または「コード」の内容を貼り付けてOKしてください。"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 59)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(75, 12)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "認証用のURL:"
        '
        'textboxUrl
        '
        Me.textboxUrl.Location = New System.Drawing.Point(106, 56)
        Me.textboxUrl.Name = "textboxUrl"
        Me.textboxUrl.Size = New System.Drawing.Size(377, 19)
        Me.textboxUrl.TabIndex = 3
        '
        'buttonOpenUrl
        '
        Me.buttonOpenUrl.Location = New System.Drawing.Point(489, 54)
        Me.buttonOpenUrl.Name = "buttonOpenUrl"
        Me.buttonOpenUrl.Size = New System.Drawing.Size(75, 23)
        Me.buttonOpenUrl.TabIndex = 4
        Me.buttonOpenUrl.Text = "開く(&O)"
        Me.buttonOpenUrl.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 84)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(39, 12)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "code ="
        '
        'textboxCode
        '
        Me.textboxCode.Location = New System.Drawing.Point(106, 81)
        Me.textboxCode.Name = "textboxCode"
        Me.textboxCode.Size = New System.Drawing.Size(377, 19)
        Me.textboxCode.TabIndex = 6
        '
        'OAuthManual
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(574, 143)
        Me.Controls.Add(Me.textboxCode)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.buttonOpenUrl)
        Me.Controls.Add(Me.textboxUrl)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "OAuthManual"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "OAuth認証"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents textboxUrl As System.Windows.Forms.TextBox
    Friend WithEvents buttonOpenUrl As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents textboxCode As System.Windows.Forms.TextBox

End Class
End Namespace
