<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FTPSetupWin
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
        Me.FTPList = New System.Windows.Forms.ListBox()
        Me.CloseKey = New System.Windows.Forms.Button()
        Me.NewKey = New System.Windows.Forms.Button()
        Me.DeleteKey = New System.Windows.Forms.Button()
        Me.ProKey = New System.Windows.Forms.Button()
        Me.HelpKey = New System.Windows.Forms.Button()
        Me.ConnectKey = New System.Windows.Forms.Button()
        Me.ConnectTestOpt = New System.Windows.Forms.CheckBox()
        Me.HelpCtl = New System.Windows.Forms.HelpProvider()
        Me.BackupKey = New System.Windows.Forms.Button()
        Me.RecoveryKey = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.OFD = New System.Windows.Forms.OpenFileDialog()
        Me.SFD = New System.Windows.Forms.SaveFileDialog()
        Me.ScaleLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(144, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "登録されているサーバー一覧(&L)"
        '
        'FTPList
        '
        Me.FTPList.FormattingEnabled = True
        Me.FTPList.ItemHeight = 12
        Me.FTPList.Location = New System.Drawing.Point(12, 24)
        Me.FTPList.Name = "FTPList"
        Me.FTPList.Size = New System.Drawing.Size(169, 244)
        Me.FTPList.Sorted = True
        Me.FTPList.TabIndex = 1
        '
        'CloseKey
        '
        Me.CloseKey.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseKey.Location = New System.Drawing.Point(187, 24)
        Me.CloseKey.Name = "CloseKey"
        Me.CloseKey.Size = New System.Drawing.Size(75, 23)
        Me.CloseKey.TabIndex = 2
        Me.CloseKey.Text = "閉じる"
        Me.CloseKey.UseVisualStyleBackColor = True
        '
        'NewKey
        '
        Me.NewKey.Location = New System.Drawing.Point(187, 82)
        Me.NewKey.Name = "NewKey"
        Me.NewKey.Size = New System.Drawing.Size(75, 23)
        Me.NewKey.TabIndex = 4
        Me.NewKey.Text = "新規(&N)..."
        Me.NewKey.UseVisualStyleBackColor = True
        '
        'DeleteKey
        '
        Me.DeleteKey.Location = New System.Drawing.Point(187, 111)
        Me.DeleteKey.Name = "DeleteKey"
        Me.DeleteKey.Size = New System.Drawing.Size(75, 23)
        Me.DeleteKey.TabIndex = 5
        Me.DeleteKey.Text = "削除(&R)"
        Me.DeleteKey.UseVisualStyleBackColor = True
        '
        'ProKey
        '
        Me.ProKey.Location = New System.Drawing.Point(187, 53)
        Me.ProKey.Name = "ProKey"
        Me.ProKey.Size = New System.Drawing.Size(75, 23)
        Me.ProKey.TabIndex = 3
        Me.ProKey.Text = "プロパティ(&P)..."
        Me.ProKey.UseVisualStyleBackColor = True
        '
        'HelpKey
        '
        Me.HelpKey.Location = New System.Drawing.Point(187, 244)
        Me.HelpKey.Name = "HelpKey"
        Me.HelpKey.Size = New System.Drawing.Size(75, 23)
        Me.HelpKey.TabIndex = 9
        Me.HelpKey.Text = "ヘルプ(&H)"
        Me.HelpKey.UseVisualStyleBackColor = True
        '
        'ConnectKey
        '
        Me.ConnectKey.Location = New System.Drawing.Point(187, 140)
        Me.ConnectKey.Name = "ConnectKey"
        Me.ConnectKey.Size = New System.Drawing.Size(75, 23)
        Me.ConnectKey.TabIndex = 6
        Me.ConnectKey.Text = "接続(&C)"
        Me.ConnectKey.UseVisualStyleBackColor = True
        '
        'ConnectTestOpt
        '
        Me.ConnectTestOpt.AutoSize = True
        Me.ConnectTestOpt.Location = New System.Drawing.Point(12, 273)
        Me.ConnectTestOpt.Name = "ConnectTestOpt"
        Me.ConnectTestOpt.Size = New System.Drawing.Size(206, 16)
        Me.ConnectTestOpt.TabIndex = 10
        Me.ConnectTestOpt.Text = "プロパティ設定時に接続テストを行う(&T)"
        Me.ConnectTestOpt.UseVisualStyleBackColor = True
        '
        'BackupKey
        '
        Me.BackupKey.Location = New System.Drawing.Point(187, 169)
        Me.BackupKey.Name = "BackupKey"
        Me.BackupKey.Size = New System.Drawing.Size(95, 23)
        Me.BackupKey.TabIndex = 7
        Me.BackupKey.Text = "一覧の保存(&S)"
        Me.BackupKey.UseVisualStyleBackColor = True
        '
        'RecoveryKey
        '
        Me.RecoveryKey.Location = New System.Drawing.Point(187, 198)
        Me.RecoveryKey.Name = "RecoveryKey"
        Me.RecoveryKey.Size = New System.Drawing.Size(95, 23)
        Me.RecoveryKey.TabIndex = 8
        Me.RecoveryKey.Text = "一覧の復元(&C)"
        Me.RecoveryKey.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(244, 277)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(38, 12)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Label2"
        Me.Label2.Visible = False
        '
        'OFD
        '
        Me.OFD.FileName = "OFD"
        '
        'ScaleLabel
        '
        Me.ScaleLabel.AutoSize = True
        Me.ScaleLabel.Location = New System.Drawing.Point(224, 270)
        Me.ScaleLabel.Name = "ScaleLabel"
        Me.ScaleLabel.Size = New System.Drawing.Size(60, 12)
        Me.ScaleLabel.TabIndex = 37
        Me.ScaleLabel.Text = "ScaleLabel"
        Me.ScaleLabel.Visible = False
        '
        'FTPSetupWin
        '
        Me.AcceptButton = Me.ProKey
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CloseKey
        Me.ClientSize = New System.Drawing.Size(294, 295)
        Me.Controls.Add(Me.ScaleLabel)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.RecoveryKey)
        Me.Controls.Add(Me.BackupKey)
        Me.Controls.Add(Me.ConnectTestOpt)
        Me.Controls.Add(Me.ConnectKey)
        Me.Controls.Add(Me.HelpKey)
        Me.Controls.Add(Me.ProKey)
        Me.Controls.Add(Me.DeleteKey)
        Me.Controls.Add(Me.NewKey)
        Me.Controls.Add(Me.CloseKey)
        Me.Controls.Add(Me.FTPList)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FTPSetupWin"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmFTPSetupWin"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents FTPList As System.Windows.Forms.ListBox
    Friend WithEvents CloseKey As System.Windows.Forms.Button
    Friend WithEvents NewKey As System.Windows.Forms.Button
    Friend WithEvents DeleteKey As System.Windows.Forms.Button
    Friend WithEvents ProKey As System.Windows.Forms.Button
    Friend WithEvents HelpKey As System.Windows.Forms.Button
    Friend WithEvents ConnectKey As System.Windows.Forms.Button
    Friend WithEvents ConnectTestOpt As System.Windows.Forms.CheckBox
    Friend WithEvents HelpCtl As System.Windows.Forms.HelpProvider
    Friend WithEvents BackupKey As System.Windows.Forms.Button
    Friend WithEvents RecoveryKey As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents OFD As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SFD As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ScaleLabel As System.Windows.Forms.Label
End Class
