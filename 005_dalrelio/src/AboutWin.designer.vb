<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutWin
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AboutWin))
        Me.AppIcon = New System.Windows.Forms.PictureBox()
        Me.AppTitle = New System.Windows.Forms.Label()
        Me.AppVer = New System.Windows.Forms.Label()
        Me.OkKey = New System.Windows.Forms.Button()
        Me.AppCopyright = New System.Windows.Forms.Label()
        Me.imgcopy = New System.Windows.Forms.Label()
        Me.Line = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.BBSURL = New System.Windows.Forms.LinkLabel()
        Me.SiteURL = New System.Windows.Forms.LinkLabel()
        Me.MailAddress = New System.Windows.Forms.LinkLabel()
        Me.DLabel = New System.Windows.Forms.Label()
        Me.LINE2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.RegKey = New System.Windows.Forms.Button()
        Me.RegOpt1 = New System.Windows.Forms.RadioButton()
        Me.RegOpt2 = New System.Windows.Forms.RadioButton()
        Me.VCKey = New System.Windows.Forms.Button()
        Me.ScaleLabel = New System.Windows.Forms.Label()
        CType(Me.AppIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'AppIcon
        '
        Me.AppIcon.Image = CType(resources.GetObject("AppIcon.Image"), System.Drawing.Image)
        Me.AppIcon.Location = New System.Drawing.Point(12, 12)
        Me.AppIcon.Name = "AppIcon"
        Me.AppIcon.Size = New System.Drawing.Size(48, 48)
        Me.AppIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.AppIcon.TabIndex = 0
        Me.AppIcon.TabStop = False
        '
        'AppTitle
        '
        Me.AppTitle.AutoSize = True
        Me.AppTitle.Location = New System.Drawing.Point(81, 12)
        Me.AppTitle.Name = "AppTitle"
        Me.AppTitle.Size = New System.Drawing.Size(109, 12)
        Me.AppTitle.TabIndex = 1
        Me.AppTitle.Text = "Hidemarnet Explorer"
        '
        'AppVer
        '
        Me.AppVer.AutoSize = True
        Me.AppVer.Location = New System.Drawing.Point(81, 34)
        Me.AppVer.Name = "AppVer"
        Me.AppVer.Size = New System.Drawing.Size(43, 12)
        Me.AppVer.TabIndex = 2
        Me.AppVer.Text = "Ver5.00"
        '
        'OkKey
        '
        Me.OkKey.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.OkKey.Location = New System.Drawing.Point(311, 7)
        Me.OkKey.Name = "OkKey"
        Me.OkKey.Size = New System.Drawing.Size(75, 23)
        Me.OkKey.TabIndex = 0
        Me.OkKey.Text = "Button1"
        Me.OkKey.UseVisualStyleBackColor = True
        '
        'AppCopyright
        '
        Me.AppCopyright.AutoSize = True
        Me.AppCopyright.Location = New System.Drawing.Point(81, 48)
        Me.AppCopyright.Name = "AppCopyright"
        Me.AppCopyright.Size = New System.Drawing.Size(221, 12)
        Me.AppCopyright.TabIndex = 3
        Me.AppCopyright.Text = "copyright (c) 2001 - 2026 (有)サンプル商会"
        '
        'imgcopy
        '
        Me.imgcopy.AutoSize = True
        Me.imgcopy.Location = New System.Drawing.Point(81, 93)
        Me.imgcopy.Name = "imgcopy"
        Me.imgcopy.Size = New System.Drawing.Size(300, 12)
        Me.imgcopy.TabIndex = 5
        Me.imgcopy.Text = "TKFP.DLL copyright (c) Kaito. http://tkfp.example/"
        '
        'Line
        '
        Me.Line.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Line.Location = New System.Drawing.Point(12, 125)
        Me.Line.Name = "Line"
        Me.Line.Size = New System.Drawing.Size(272, 2)
        Me.Line.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 140)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(118, 12)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "秀シリーズのサポートは："
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 164)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(116, 12)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "秀シリーズの最新版は："
        '
        'BBSURL
        '
        Me.BBSURL.AutoSize = True
        Me.BBSURL.Location = New System.Drawing.Point(133, 140)
        Me.BBSURL.Name = "BBSURL"
        Me.BBSURL.Size = New System.Drawing.Size(174, 12)
        Me.BBSURL.TabIndex = 8
        Me.BBSURL.TabStop = True
        Me.BBSURL.Text = "http://www.vendor.example/support/"
        '
        'SiteURL
        '
        Me.SiteURL.AutoSize = True
        Me.SiteURL.Location = New System.Drawing.Point(133, 164)
        Me.SiteURL.Name = "SiteURL"
        Me.SiteURL.Size = New System.Drawing.Size(124, 12)
        Me.SiteURL.TabIndex = 10
        Me.SiteURL.TabStop = True
        Me.SiteURL.Text = "http://download.vendor.example/"
        '
        'MailAddress
        '
        Me.MailAddress.AutoSize = True
        Me.MailAddress.Location = New System.Drawing.Point(81, 71)
        Me.MailAddress.Name = "MailAddress"
        Me.MailAddress.Size = New System.Drawing.Size(111, 12)
        Me.MailAddress.TabIndex = 4
        Me.MailAddress.TabStop = True
        Me.MailAddress.Text = "author@mail.example"
        '
        'DLabel
        '
        Me.DLabel.AutoSize = True
        Me.DLabel.Location = New System.Drawing.Point(336, 170)
        Me.DLabel.Name = "DLabel"
        Me.DLabel.Size = New System.Drawing.Size(38, 12)
        Me.DLabel.TabIndex = 12
        Me.DLabel.Text = "Label3"
        Me.DLabel.Visible = False
        '
        'LINE2
        '
        Me.LINE2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LINE2.Location = New System.Drawing.Point(12, 225)
        Me.LINE2.Name = "LINE2"
        Me.LINE2.Size = New System.Drawing.Size(272, 2)
        Me.LINE2.TabIndex = 12
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(14, 236)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(86, 12)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "ライセンスの状態:"
        '
        'RegKey
        '
        Me.RegKey.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.RegKey.Location = New System.Drawing.Point(253, 232)
        Me.RegKey.Name = "RegKey"
        Me.RegKey.Size = New System.Drawing.Size(89, 23)
        Me.RegKey.TabIndex = 16
        Me.RegKey.Text = "送金登録(&R)..."
        Me.RegKey.UseVisualStyleBackColor = True
        '
        'RegOpt1
        '
        Me.RegOpt1.AutoSize = True
        Me.RegOpt1.Location = New System.Drawing.Point(106, 234)
        Me.RegOpt1.Name = "RegOpt1"
        Me.RegOpt1.Size = New System.Drawing.Size(70, 16)
        Me.RegOpt1.TabIndex = 14
        Me.RegOpt1.Text = "送金済み"
        Me.RegOpt1.UseVisualStyleBackColor = True
        '
        'RegOpt2
        '
        Me.RegOpt2.AutoSize = True
        Me.RegOpt2.Location = New System.Drawing.Point(182, 234)
        Me.RegOpt2.Name = "RegOpt2"
        Me.RegOpt2.Size = New System.Drawing.Size(65, 16)
        Me.RegOpt2.TabIndex = 15
        Me.RegOpt2.Text = "送金まだ"
        Me.RegOpt2.UseVisualStyleBackColor = True
        '
        'VCKey
        '
        Me.VCKey.Location = New System.Drawing.Point(135, 189)
        Me.VCKey.Name = "VCKey"
        Me.VCKey.Size = New System.Drawing.Size(174, 23)
        Me.VCKey.TabIndex = 11
        Me.VCKey.Text = "最新バージョンの確認(&V)..."
        Me.VCKey.UseVisualStyleBackColor = True
        '
        'ScaleLabel
        '
        Me.ScaleLabel.AutoSize = True
        Me.ScaleLabel.Location = New System.Drawing.Point(321, 271)
        Me.ScaleLabel.Name = "ScaleLabel"
        Me.ScaleLabel.Size = New System.Drawing.Size(60, 12)
        Me.ScaleLabel.TabIndex = 17
        Me.ScaleLabel.Text = "ScaleLabel"
        Me.ScaleLabel.Visible = False
        '
        'AboutWin
        '
        Me.AcceptButton = Me.OkKey
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.OkKey
        Me.ClientSize = New System.Drawing.Size(398, 292)
        Me.Controls.Add(Me.ScaleLabel)
        Me.Controls.Add(Me.VCKey)
        Me.Controls.Add(Me.RegOpt2)
        Me.Controls.Add(Me.RegOpt1)
        Me.Controls.Add(Me.RegKey)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.LINE2)
        Me.Controls.Add(Me.DLabel)
        Me.Controls.Add(Me.MailAddress)
        Me.Controls.Add(Me.SiteURL)
        Me.Controls.Add(Me.BBSURL)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Line)
        Me.Controls.Add(Me.imgcopy)
        Me.Controls.Add(Me.AppCopyright)
        Me.Controls.Add(Me.OkKey)
        Me.Controls.Add(Me.AppVer)
        Me.Controls.Add(Me.AppTitle)
        Me.Controls.Add(Me.AppIcon)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AboutWin"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmAboutWin"
        CType(Me.AppIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents AppIcon As System.Windows.Forms.PictureBox
    Friend WithEvents AppTitle As System.Windows.Forms.Label
    Friend WithEvents AppVer As System.Windows.Forms.Label
    Friend WithEvents OkKey As System.Windows.Forms.Button
    Friend WithEvents AppCopyright As System.Windows.Forms.Label
    Friend WithEvents imgcopy As System.Windows.Forms.Label
    Friend WithEvents Line As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents BBSURL As System.Windows.Forms.LinkLabel
    Friend WithEvents SiteURL As System.Windows.Forms.LinkLabel
    Friend WithEvents MailAddress As System.Windows.Forms.LinkLabel
    Friend WithEvents DLabel As System.Windows.Forms.Label
    Friend WithEvents LINE2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents RegKey As System.Windows.Forms.Button
    Friend WithEvents RegOpt1 As System.Windows.Forms.RadioButton
    Friend WithEvents RegOpt2 As System.Windows.Forms.RadioButton
    Friend WithEvents VCKey As System.Windows.Forms.Button
    Friend WithEvents ScaleLabel As System.Windows.Forms.Label
End Class
