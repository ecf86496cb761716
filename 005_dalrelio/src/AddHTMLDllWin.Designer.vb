Option Strict Off
Option Explicit On
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class AddHTMLDllWin
#Region "Windows フォーム デザイナで生成されたコード "
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		Try
			If Disposing Then
				If Not components Is Nothing Then
					components.Dispose()
				End If
			End If
		Finally
			MyBase.Dispose(Disposing)
		End Try
	End Sub
	'Windows フォーム デザイナで必要です。
	Private components As System.ComponentModel.IContainer
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DLLPath As System.Windows.Forms.TextBox
    Friend WithEvents SKey As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents URLText As System.Windows.Forms.ComboBox
    Friend WithEvents OkKey As System.Windows.Forms.Button
    Friend WithEvents CancelKey As System.Windows.Forms.Button
    Friend WithEvents HelpKey As System.Windows.Forms.Button
    Friend WithEvents HelpCtl As System.Windows.Forms.HelpProvider
	'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
	'Windows フォーム デザイナを使用して変更できます。
	'コード エディタを使って変更しないでください。
    Friend WithEvents OFDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ScaleLabel As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.DLLPath = New System.Windows.Forms.TextBox
        Me.SKey = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.URLText = New System.Windows.Forms.ComboBox
        Me.OkKey = New System.Windows.Forms.Button
        Me.CancelKey = New System.Windows.Forms.Button
        Me.HelpKey = New System.Windows.Forms.Button
        Me.HelpCtl = New System.Windows.Forms.HelpProvider
        Me.OFDialog = New System.Windows.Forms.OpenFileDialog
        Me.ScaleLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(119, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "WEB整形モジュール(&M):"
        '
        'DLLPath
        '
        Me.DLLPath.Location = New System.Drawing.Point(137, 6)
        Me.DLLPath.Name = "DLLPath"
        Me.DLLPath.Size = New System.Drawing.Size(185, 19)
        Me.DLLPath.TabIndex = 1
        '
        'SKey
        '
        Me.SKey.Location = New System.Drawing.Point(328, 6)
        Me.SKey.Name = "SKey"
        Me.SKey.Size = New System.Drawing.Size(19, 19)
        Me.SKey.TabIndex = 2
        Me.SKey.Text = "..."
        Me.SKey.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(96, 12)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "対象となるURL(&U):"
        '
        'URLText
        '
        Me.URLText.FormattingEnabled = True
        Me.URLText.Location = New System.Drawing.Point(137, 37)
        Me.URLText.Name = "URLText"
        Me.URLText.Size = New System.Drawing.Size(185, 20)
        Me.URLText.TabIndex = 4
        '
        'OkKey
        '
        Me.OkKey.Location = New System.Drawing.Point(104, 63)
        Me.OkKey.Name = "OkKey"
        Me.OkKey.Size = New System.Drawing.Size(75, 23)
        Me.OkKey.TabIndex = 5
        Me.OkKey.Text = "ＯＫ"
        Me.OkKey.UseVisualStyleBackColor = True
        '
        'CancelKey
        '
        Me.CancelKey.Location = New System.Drawing.Point(185, 63)
        Me.CancelKey.Name = "CancelKey"
        Me.CancelKey.Size = New System.Drawing.Size(75, 23)
        Me.CancelKey.TabIndex = 6
        Me.CancelKey.Text = "キャンセル"
        Me.CancelKey.UseVisualStyleBackColor = True
        '
        'HelpKey
        '
        Me.HelpKey.Location = New System.Drawing.Point(272, 63)
        Me.HelpKey.Name = "HelpKey"
        Me.HelpKey.Size = New System.Drawing.Size(75, 23)
        Me.HelpKey.TabIndex = 7
        Me.HelpKey.Text = "ヘルプ(&H)"
        Me.HelpKey.UseVisualStyleBackColor = True
        '
        'ScaleLabel
        '
        Me.ScaleLabel.AutoSize = True
        Me.ScaleLabel.Location = New System.Drawing.Point(12, 74)
        Me.ScaleLabel.Name = "ScaleLabel"
        Me.ScaleLabel.Size = New System.Drawing.Size(60, 12)
        Me.ScaleLabel.TabIndex = 18
        Me.ScaleLabel.Text = "ScaleLabel"
        Me.ScaleLabel.Visible = False
        '
        'AddHTMLDllWin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(374, 95)
        Me.Controls.Add(Me.ScaleLabel)
        Me.Controls.Add(Me.HelpKey)
        Me.Controls.Add(Me.CancelKey)
        Me.Controls.Add(Me.OkKey)
        Me.Controls.Add(Me.URLText)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.SKey)
        Me.Controls.Add(Me.DLLPath)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AddHTMLDllWin"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmAddHTMLDllWin"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
