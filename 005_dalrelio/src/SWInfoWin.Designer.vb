<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SWInfoWin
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.RegKey = New System.Windows.Forms.Button()
        Me.CloseKey = New System.Windows.Forms.Button()
        Me.DLabel = New System.Windows.Forms.Label()
        Me.PassWordBox = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.Line = New System.Windows.Forms.Label()
        Me.Line2 = New System.Windows.Forms.Label()
        Me.ScaleLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(320, 76)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Label1"
        '
        'RegKey
        '
        Me.RegKey.Location = New System.Drawing.Point(305, 106)
        Me.RegKey.Name = "RegKey"
        Me.RegKey.Size = New System.Drawing.Size(60, 23)
        Me.RegKey.TabIndex = 2
        Me.RegKey.Text = "登録(&R)"
        Me.RegKey.UseVisualStyleBackColor = True
        '
        'CloseKey
        '
        Me.CloseKey.Location = New System.Drawing.Point(141, 160)
        Me.CloseKey.Name = "CloseKey"
        Me.CloseKey.Size = New System.Drawing.Size(75, 23)
        Me.CloseKey.TabIndex = 3
        Me.CloseKey.Text = "閉じる"
        Me.CloseKey.UseVisualStyleBackColor = True
        '
        'DLabel
        '
        Me.DLabel.AutoSize = True
        Me.DLabel.Location = New System.Drawing.Point(8, 151)
        Me.DLabel.Name = "DLabel"
        Me.DLabel.Size = New System.Drawing.Size(38, 12)
        Me.DLabel.TabIndex = 4
        Me.DLabel.Text = "Label2"
        Me.DLabel.Visible = False
        '
        'PassWordBox
        '
        Me.PassWordBox.Location = New System.Drawing.Point(151, 108)
        Me.PassWordBox.Name = "PassWordBox"
        Me.PassWordBox.Size = New System.Drawing.Size(148, 19)
        Me.PassWordBox.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 111)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(136, 24)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "作者から教わった暗証番号:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(ライセンスキー)"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(106, 73)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(145, 12)
        Me.LinkLabel1.TabIndex = 6
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "ライセンスの購入方法について"
        '
        'Line
        '
        Me.Line.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Line.Location = New System.Drawing.Point(178, 91)
        Me.Line.Name = "Line"
        Me.Line.Size = New System.Drawing.Size(38, 2)
        Me.Line.TabIndex = 7
        '
        'Line2
        '
        Me.Line2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Line2.Location = New System.Drawing.Point(162, 150)
        Me.Line2.Name = "Line2"
        Me.Line2.Size = New System.Drawing.Size(38, 2)
        Me.Line2.TabIndex = 8
        '
        'ScaleLabel
        '
        Me.ScaleLabel.AutoSize = True
        Me.ScaleLabel.Location = New System.Drawing.Point(257, 171)
        Me.ScaleLabel.Name = "ScaleLabel"
        Me.ScaleLabel.Size = New System.Drawing.Size(60, 12)
        Me.ScaleLabel.TabIndex = 47
        Me.ScaleLabel.Text = "ScaleLabel"
        Me.ScaleLabel.Visible = False
        '
        'SWInfoWin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(434, 245)
        Me.ControlBox = False
        Me.Controls.Add(Me.ScaleLabel)
        Me.Controls.Add(Me.Line2)
        Me.Controls.Add(Me.Line)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.PassWordBox)
        Me.Controls.Add(Me.DLabel)
        Me.Controls.Add(Me.CloseKey)
        Me.Controls.Add(Me.RegKey)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SWInfoWin"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "送金登録"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents RegKey As System.Windows.Forms.Button
    Friend WithEvents CloseKey As System.Windows.Forms.Button
    Friend WithEvents DLabel As System.Windows.Forms.Label
    Friend WithEvents PassWordBox As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents Line As System.Windows.Forms.Label
    Friend WithEvents Line2 As System.Windows.Forms.Label
    Friend WithEvents ScaleLabel As System.Windows.Forms.Label
End Class
