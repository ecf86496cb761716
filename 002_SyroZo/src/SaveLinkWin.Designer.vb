<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SaveLinkWin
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.URLInfo = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.FileInfo = New System.Windows.Forms.TextBox
        Me.SizeInfo = New System.Windows.Forms.TextBox
        Me.PB = New System.Windows.Forms.ProgressBar
        Me.TextPB = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.CancelKey = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.SFD = New System.Windows.Forms.SaveFileDialog
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(59, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "保存対象："
        '
        'URLInfo
        '
        Me.URLInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.URLInfo.Location = New System.Drawing.Point(92, 7)
        Me.URLInfo.Name = "URLInfo"
        Me.URLInfo.ReadOnly = True
        Me.URLInfo.Size = New System.Drawing.Size(290, 19)
        Me.URLInfo.TabIndex = 1
        Me.URLInfo.TabStop = False
        Me.URLInfo.Text = "http://"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 32)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(81, 12)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "保存ファイル名："
        '
        'FileInfo
        '
        Me.FileInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FileInfo.Location = New System.Drawing.Point(92, 32)
        Me.FileInfo.Name = "FileInfo"
        Me.FileInfo.ReadOnly = True
        Me.FileInfo.Size = New System.Drawing.Size(290, 19)
        Me.FileInfo.TabIndex = 3
        Me.FileInfo.TabStop = False
        Me.FileInfo.Text = "c:\"
        '
        'SizeInfo
        '
        Me.SizeInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SizeInfo.Location = New System.Drawing.Point(14, 69)
        Me.SizeInfo.Name = "SizeInfo"
        Me.SizeInfo.ReadOnly = True
        Me.SizeInfo.Size = New System.Drawing.Size(41, 19)
        Me.SizeInfo.TabIndex = 4
        Me.SizeInfo.TabStop = False
        Me.SizeInfo.Text = "0%"
        Me.SizeInfo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'PB
        '
        Me.PB.Location = New System.Drawing.Point(92, 69)
        Me.PB.Name = "PB"
        Me.PB.Size = New System.Drawing.Size(290, 19)
        Me.PB.TabIndex = 5
        '
        'TextPB
        '
        Me.TextPB.Location = New System.Drawing.Point(92, 79)
        Me.TextPB.Name = "TextPB"
        Me.TextPB.ReadOnly = True
        Me.TextPB.Size = New System.Drawing.Size(290, 19)
        Me.TextPB.TabIndex = 6
        Me.TextPB.TabStop = False
        Me.TextPB.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label3
        '
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label3.Location = New System.Drawing.Point(12, 104)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(371, 2)
        Me.Label3.TabIndex = 7
        '
        'CancelKey
        '
        Me.CancelKey.Location = New System.Drawing.Point(153, 110)
        Me.CancelKey.Name = "CancelKey"
        Me.CancelKey.Size = New System.Drawing.Size(75, 23)
        Me.CancelKey.TabIndex = 8
        Me.CancelKey.Text = "キャンセル"
        Me.CancelKey.UseVisualStyleBackColor = True
        '
        'SaveLinkWin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(394, 145)
        Me.Controls.Add(Me.CancelKey)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TextPB)
        Me.Controls.Add(Me.PB)
        Me.Controls.Add(Me.SizeInfo)
        Me.Controls.Add(Me.FileInfo)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.URLInfo)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SaveLinkWin"
        Me.Text = "frmSaveLinkWin"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents URLInfo As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents FileInfo As System.Windows.Forms.TextBox
    Friend WithEvents SizeInfo As System.Windows.Forms.TextBox
    Friend WithEvents PB As System.Windows.Forms.ProgressBar
    Friend WithEvents TextPB As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CancelKey As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents SFD As System.Windows.Forms.SaveFileDialog
End Class
