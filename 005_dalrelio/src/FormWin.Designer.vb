<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormWin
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
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.PagePanel = New System.Windows.Forms.Panel()
        Me.HTMLPanel = New System.Windows.Forms.Panel()
        Me.VScrollBar = New System.Windows.Forms.VScrollBar()
        Me.ErrorPanel = New System.Windows.Forms.Panel()
        Me.ErrorLabel = New System.Windows.Forms.Label()
        Me.HRLine = New System.Windows.Forms.Panel()
        Me.KeyPanel = New System.Windows.Forms.Panel()
        Me.CloseKey = New System.Windows.Forms.Button()
        Me.NextKey = New System.Windows.Forms.Button()
        Me.PreKey = New System.Windows.Forms.Button()
        Me.SaveOpt = New System.Windows.Forms.CheckBox()
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.TagList = New System.Windows.Forms.ListView()
        Me.DLabel = New System.Windows.Forms.Label()
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer4 = New System.Windows.Forms.Timer(Me.components)
        Me.ScaleLabel = New System.Windows.Forms.Label()
        Me.PagePanel.SuspendLayout()
        Me.ErrorPanel.SuspendLayout()
        Me.KeyPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'Timer1
        '
        '
        'PagePanel
        '
        Me.PagePanel.BackColor = System.Drawing.Color.White
        Me.PagePanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PagePanel.Controls.Add(Me.HTMLPanel)
        Me.PagePanel.Controls.Add(Me.VScrollBar)
        Me.PagePanel.Location = New System.Drawing.Point(12, 12)
        Me.PagePanel.Name = "PagePanel"
        Me.PagePanel.Size = New System.Drawing.Size(270, 100)
        Me.PagePanel.TabIndex = 0
        '
        'HTMLPanel
        '
        Me.HTMLPanel.Location = New System.Drawing.Point(22, 18)
        Me.HTMLPanel.Name = "HTMLPanel"
        Me.HTMLPanel.Size = New System.Drawing.Size(123, 62)
        Me.HTMLPanel.TabIndex = 1
        '
        'VScrollBar
        '
        Me.VScrollBar.Location = New System.Drawing.Point(248, 0)
        Me.VScrollBar.Name = "VScrollBar"
        Me.VScrollBar.Size = New System.Drawing.Size(16, 80)
        Me.VScrollBar.TabIndex = 0
        Me.VScrollBar.Visible = False
        '
        'ErrorPanel
        '
        Me.ErrorPanel.BackColor = System.Drawing.Color.White
        Me.ErrorPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ErrorPanel.Controls.Add(Me.ErrorLabel)
        Me.ErrorPanel.Location = New System.Drawing.Point(15, 191)
        Me.ErrorPanel.Name = "ErrorPanel"
        Me.ErrorPanel.Size = New System.Drawing.Size(270, 100)
        Me.ErrorPanel.TabIndex = 1
        '
        'ErrorLabel
        '
        Me.ErrorLabel.Location = New System.Drawing.Point(3, 27)
        Me.ErrorLabel.Name = "ErrorLabel"
        Me.ErrorLabel.Size = New System.Drawing.Size(260, 43)
        Me.ErrorLabel.TabIndex = 0
        Me.ErrorLabel.Text = "#"
        '
        'HRLine
        '
        Me.HRLine.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.HRLine.Location = New System.Drawing.Point(12, 118)
        Me.HRLine.Name = "HRLine"
        Me.HRLine.Size = New System.Drawing.Size(200, 4)
        Me.HRLine.TabIndex = 2
        '
        'KeyPanel
        '
        Me.KeyPanel.Controls.Add(Me.CloseKey)
        Me.KeyPanel.Controls.Add(Me.NextKey)
        Me.KeyPanel.Controls.Add(Me.PreKey)
        Me.KeyPanel.Controls.Add(Me.SaveOpt)
        Me.KeyPanel.Location = New System.Drawing.Point(12, 128)
        Me.KeyPanel.Name = "KeyPanel"
        Me.KeyPanel.Size = New System.Drawing.Size(268, 48)
        Me.KeyPanel.TabIndex = 3
        '
        'CloseKey
        '
        Me.CloseKey.Location = New System.Drawing.Point(193, 25)
        Me.CloseKey.Name = "CloseKey"
        Me.CloseKey.Size = New System.Drawing.Size(75, 23)
        Me.CloseKey.TabIndex = 3
        Me.CloseKey.Text = "閉じる(&X)"
        Me.CloseKey.UseVisualStyleBackColor = True
        '
        'NextKey
        '
        Me.NextKey.Location = New System.Drawing.Point(94, 25)
        Me.NextKey.Name = "NextKey"
        Me.NextKey.Size = New System.Drawing.Size(93, 23)
        Me.NextKey.TabIndex = 2
        Me.NextKey.Text = "次のフォーム(&N)"
        Me.NextKey.UseVisualStyleBackColor = True
        '
        'PreKey
        '
        Me.PreKey.Location = New System.Drawing.Point(0, 25)
        Me.PreKey.Name = "PreKey"
        Me.PreKey.Size = New System.Drawing.Size(88, 23)
        Me.PreKey.TabIndex = 1
        Me.PreKey.Text = "前のフォーム(&B)"
        Me.PreKey.UseVisualStyleBackColor = True
        '
        'SaveOpt
        '
        Me.SaveOpt.AutoSize = True
        Me.SaveOpt.Location = New System.Drawing.Point(3, 3)
        Me.SaveOpt.Name = "SaveOpt"
        Me.SaveOpt.Size = New System.Drawing.Size(161, 16)
        Me.SaveOpt.TabIndex = 0
        Me.SaveOpt.Text = "フォームの情報を保存する(&S)"
        Me.SaveOpt.UseVisualStyleBackColor = True
        '
        'Timer2
        '
        '
        'TagList
        '
        Me.TagList.Location = New System.Drawing.Point(174, 432)
        Me.TagList.Name = "TagList"
        Me.TagList.Size = New System.Drawing.Size(104, 49)
        Me.TagList.TabIndex = 4
        Me.TagList.TabStop = False
        Me.TagList.UseCompatibleStateImageBehavior = False
        Me.TagList.View = System.Windows.Forms.View.Details
        Me.TagList.Visible = False
        '
        'DLabel
        '
        Me.DLabel.AutoSize = True
        Me.DLabel.Location = New System.Drawing.Point(203, 326)
        Me.DLabel.Name = "DLabel"
        Me.DLabel.Size = New System.Drawing.Size(38, 12)
        Me.DLabel.TabIndex = 5
        Me.DLabel.Text = "Label1"
        Me.DLabel.Visible = False
        '
        'Timer3
        '
        '
        'Timer4
        '
        Me.Timer4.Interval = 10
        '
        'ScaleLabel
        '
        Me.ScaleLabel.AutoSize = True
        Me.ScaleLabel.Location = New System.Drawing.Point(231, 113)
        Me.ScaleLabel.Name = "ScaleLabel"
        Me.ScaleLabel.Size = New System.Drawing.Size(60, 12)
        Me.ScaleLabel.TabIndex = 30
        Me.ScaleLabel.Text = "ScaleLabel"
        Me.ScaleLabel.Visible = False
        '
        'FormWin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(294, 180)
        Me.Controls.Add(Me.ScaleLabel)
        Me.Controls.Add(Me.DLabel)
        Me.Controls.Add(Me.TagList)
        Me.Controls.Add(Me.KeyPanel)
        Me.Controls.Add(Me.HRLine)
        Me.Controls.Add(Me.ErrorPanel)
        Me.Controls.Add(Me.PagePanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormWin"
        Me.ShowInTaskbar = False
        Me.Text = "frmFormWin"
        Me.PagePanel.ResumeLayout(False)
        Me.ErrorPanel.ResumeLayout(False)
        Me.KeyPanel.ResumeLayout(False)
        Me.KeyPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

	End Sub
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents PagePanel As System.Windows.Forms.Panel
    Friend WithEvents VScrollBar As System.Windows.Forms.VScrollBar
    Friend WithEvents ErrorPanel As System.Windows.Forms.Panel
    Friend WithEvents ErrorLabel As System.Windows.Forms.Label
    Friend WithEvents HRLine As System.Windows.Forms.Panel
    Friend WithEvents KeyPanel As System.Windows.Forms.Panel
    Friend WithEvents NextKey As System.Windows.Forms.Button
    Friend WithEvents PreKey As System.Windows.Forms.Button
    Friend WithEvents SaveOpt As System.Windows.Forms.CheckBox
    Friend WithEvents CloseKey As System.Windows.Forms.Button
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents TagList As System.Windows.Forms.ListView
    Friend WithEvents DLabel As System.Windows.Forms.Label
    Friend WithEvents HTMLPanel As System.Windows.Forms.Panel
    Friend WithEvents Timer3 As System.Windows.Forms.Timer
    Friend WithEvents Timer4 As System.Windows.Forms.Timer
    Friend WithEvents ScaleLabel As System.Windows.Forms.Label
End Class
