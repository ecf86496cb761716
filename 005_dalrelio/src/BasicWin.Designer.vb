<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BasicWin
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
        Me.BasicOpt = New System.Windows.Forms.CheckBox()
        Me.CancelKey = New System.Windows.Forms.Button()
        Me.OkKey = New System.Windows.Forms.Button()
        Me.BasicPass = New System.Windows.Forms.TextBox()
        Me.BasicID = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.ScaleLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'BasicOpt
        '
        Me.BasicOpt.AutoSize = True
        Me.BasicOpt.BackColor = System.Drawing.SystemColors.Control
        Me.BasicOpt.Cursor = System.Windows.Forms.Cursors.Default
        Me.BasicOpt.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BasicOpt.Location = New System.Drawing.Point(92, 113)
        Me.BasicOpt.Name = "BasicOpt"
        Me.BasicOpt.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BasicOpt.Size = New System.Drawing.Size(138, 16)
        Me.BasicOpt.TabIndex = 13
        Me.BasicOpt.Text = "パスワードを記憶する(&S)"
        Me.BasicOpt.UseVisualStyleBackColor = False
        '
        'CancelKey
        '
        Me.CancelKey.BackColor = System.Drawing.SystemColors.Control
        Me.CancelKey.Cursor = System.Windows.Forms.Cursors.Default
        Me.CancelKey.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelKey.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CancelKey.Location = New System.Drawing.Point(180, 145)
        Me.CancelKey.Name = "CancelKey"
        Me.CancelKey.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CancelKey.Size = New System.Drawing.Size(81, 25)
        Me.CancelKey.TabIndex = 15
        Me.CancelKey.Text = "キャンセル"
        Me.CancelKey.UseVisualStyleBackColor = False
        '
        'OkKey
        '
        Me.OkKey.BackColor = System.Drawing.SystemColors.Control
        Me.OkKey.Cursor = System.Windows.Forms.Cursors.Default
        Me.OkKey.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OkKey.Location = New System.Drawing.Point(92, 145)
        Me.OkKey.Name = "OkKey"
        Me.OkKey.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OkKey.Size = New System.Drawing.Size(81, 25)
        Me.OkKey.TabIndex = 14
        Me.OkKey.Text = "ＯＫ"
        Me.OkKey.UseVisualStyleBackColor = False
        '
        'BasicPass
        '
        Me.BasicPass.AcceptsReturn = True
        Me.BasicPass.BackColor = System.Drawing.SystemColors.Window
        Me.BasicPass.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.BasicPass.ForeColor = System.Drawing.SystemColors.WindowText
        Me.BasicPass.Location = New System.Drawing.Point(92, 89)
        Me.BasicPass.MaxLength = 0
        Me.BasicPass.Name = "BasicPass"
        Me.BasicPass.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BasicPass.Size = New System.Drawing.Size(169, 19)
        Me.BasicPass.TabIndex = 12
        '
        'BasicID
        '
        Me.BasicID.AcceptsReturn = True
        Me.BasicID.BackColor = System.Drawing.SystemColors.Window
        Me.BasicID.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.BasicID.ForeColor = System.Drawing.SystemColors.WindowText
        Me.BasicID.Location = New System.Drawing.Point(92, 65)
        Me.BasicID.MaxLength = 0
        Me.BasicID.Name = "BasicID"
        Me.BasicID.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BasicID.Size = New System.Drawing.Size(169, 19)
        Me.BasicID.TabIndex = 10
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(12, 92)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(69, 12)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "パスワード(&P):"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(12, 68)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(65, 12)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "ユーザ名(&U):"
        '
        'InfoLabel
        '
        Me.InfoLabel.BackColor = System.Drawing.SystemColors.Control
        Me.InfoLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.InfoLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.InfoLabel.Location = New System.Drawing.Point(12, 9)
        Me.InfoLabel.Name = "InfoLabel"
        Me.InfoLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.InfoLabel.Size = New System.Drawing.Size(249, 41)
        Me.InfoLabel.TabIndex = 8
        Me.InfoLabel.Text = "Label1"
        '
        'ScaleLabel
        '
        Me.ScaleLabel.AutoSize = True
        Me.ScaleLabel.Location = New System.Drawing.Point(12, 158)
        Me.ScaleLabel.Name = "ScaleLabel"
        Me.ScaleLabel.Size = New System.Drawing.Size(60, 12)
        Me.ScaleLabel.TabIndex = 19
        Me.ScaleLabel.Text = "ScaleLabel"
        Me.ScaleLabel.Visible = False
        '
        'BasicWin
        '
        Me.AcceptButton = Me.OkKey
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelKey
        Me.ClientSize = New System.Drawing.Size(292, 187)
        Me.Controls.Add(Me.ScaleLabel)
        Me.Controls.Add(Me.BasicOpt)
        Me.Controls.Add(Me.CancelKey)
        Me.Controls.Add(Me.OkKey)
        Me.Controls.Add(Me.BasicPass)
        Me.Controls.Add(Me.BasicID)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.InfoLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BasicWin"
        Me.ShowIcon = False
        Me.Text = "frmBasicWin"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents BasicOpt As System.Windows.Forms.CheckBox
    Public WithEvents CancelKey As System.Windows.Forms.Button
    Public WithEvents OkKey As System.Windows.Forms.Button
    Public WithEvents BasicPass As System.Windows.Forms.TextBox
    Public WithEvents BasicID As System.Windows.Forms.TextBox
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents ScaleLabel As System.Windows.Forms.Label
End Class
