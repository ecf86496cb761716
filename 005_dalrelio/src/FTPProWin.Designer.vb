<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FTPProWin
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
        Me.STree = New System.Windows.Forms.TreeView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Password2 = New System.Windows.Forms.TextBox()
        Me.HostName2 = New System.Windows.Forms.TextBox()
        Me.ServerType = New System.Windows.Forms.ComboBox()
        Me.ServerTypeLabel = New System.Windows.Forms.Label()
        Me.ConvAddressOpt = New System.Windows.Forms.CheckBox()
        Me.LFOpt = New System.Windows.Forms.CheckBox()
        Me.InitDir = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.SaveOpt = New System.Windows.Forms.CheckBox()
        Me.AuthNowButton = New System.Windows.Forms.Button()
        Me.EMailOpt = New System.Windows.Forms.CheckBox()
        Me.Password = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.UserName = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.HostName = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Title = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LoginOpt = New System.Windows.Forms.CheckBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.ListType = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.SDir = New System.Windows.Forms.TextBox()
        Me.RDir = New System.Windows.Forms.TextBox()
        Me.FKey = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.SyncOpt = New System.Windows.Forms.CheckBox()
        Me.TFDOpt = New System.Windows.Forms.CheckBox()
        Me.ListCOpt = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.CCode = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.PassiveOpt = New System.Windows.Forms.CheckBox()
        Me.PortNo = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.OkKey = New System.Windows.Forms.Button()
        Me.CancelKey = New System.Windows.Forms.Button()
        Me.HelpKey = New System.Windows.Forms.Button()
        Me.HelpCtl = New System.Windows.Forms.HelpProvider()
        Me.FBD = New System.Windows.Forms.FolderBrowserDialog()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.FileTransferSSLOpt = New System.Windows.Forms.CheckBox()
        Me.ListTransferSSLOpt = New System.Windows.Forms.CheckBox()
        Me.SSLType = New System.Windows.Forms.ComboBox()
        Me.SSLOpt = New System.Windows.Forms.CheckBox()
        Me.ScaleLabel = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'STree
        '
        Me.STree.HideSelection = False
        Me.STree.Location = New System.Drawing.Point(12, 24)
        Me.STree.Name = "STree"
        Me.STree.Size = New System.Drawing.Size(100, 238)
        Me.STree.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(77, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "設定の一覧(&L)"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Password2)
        Me.Panel1.Controls.Add(Me.HostName2)
        Me.Panel1.Controls.Add(Me.ServerType)
        Me.Panel1.Controls.Add(Me.ServerTypeLabel)
        Me.Panel1.Controls.Add(Me.ConvAddressOpt)
        Me.Panel1.Controls.Add(Me.LFOpt)
        Me.Panel1.Controls.Add(Me.InitDir)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.SaveOpt)
        Me.Panel1.Controls.Add(Me.AuthNowButton)
        Me.Panel1.Controls.Add(Me.EMailOpt)
        Me.Panel1.Controls.Add(Me.Password)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.UserName)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.HostName)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Title)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.LoginOpt)
        Me.Panel1.Location = New System.Drawing.Point(118, 24)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(326, 238)
        Me.Panel1.TabIndex = 2
        '
        'Password2
        '
        Me.Password2.BackColor = System.Drawing.SystemColors.Control
        Me.Password2.Location = New System.Drawing.Point(88, 157)
        Me.Password2.Name = "Password2"
        Me.Password2.ReadOnly = True
        Me.Password2.Size = New System.Drawing.Size(104, 19)
        Me.Password2.TabIndex = 13
        Me.Password2.TabStop = False
        Me.Password2.Visible = False
        '
        'HostName2
        '
        Me.HostName2.BackColor = System.Drawing.SystemColors.Control
        Me.HostName2.Location = New System.Drawing.Point(108, 76)
        Me.HostName2.Name = "HostName2"
        Me.HostName2.ReadOnly = True
        Me.HostName2.Size = New System.Drawing.Size(206, 19)
        Me.HostName2.TabIndex = 6
        Me.HostName2.TabStop = False
        Me.HostName2.Visible = False
        '
        'ServerType
        '
        Me.ServerType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ServerType.FormattingEnabled = True
        Me.ServerType.Location = New System.Drawing.Point(88, 12)
        Me.ServerType.Name = "ServerType"
        Me.ServerType.Size = New System.Drawing.Size(226, 20)
        Me.ServerType.TabIndex = 1
        '
        'ServerTypeLabel
        '
        Me.ServerTypeLabel.AutoSize = True
        Me.ServerTypeLabel.Location = New System.Drawing.Point(5, 15)
        Me.ServerTypeLabel.Name = "ServerTypeLabel"
        Me.ServerTypeLabel.Size = New System.Drawing.Size(89, 12)
        Me.ServerTypeLabel.TabIndex = 0
        Me.ServerTypeLabel.Text = "サーバータイプ(&O):"
        '
        'ConvAddressOpt
        '
        Me.ConvAddressOpt.AutoSize = True
        Me.ConvAddressOpt.Location = New System.Drawing.Point(74, 98)
        Me.ConvAddressOpt.Name = "ConvAddressOpt"
        Me.ConvAddressOpt.Size = New System.Drawing.Size(170, 16)
        Me.ConvAddressOpt.TabIndex = 7
        Me.ConvAddressOpt.Text = "登録名に変換して運用する(&C)"
        Me.ConvAddressOpt.UseVisualStyleBackColor = True
        '
        'LFOpt
        '
        Me.LFOpt.AutoSize = True
        Me.LFOpt.Location = New System.Drawing.Point(86, 217)
        Me.LFOpt.Name = "LFOpt"
        Me.LFOpt.Size = New System.Drawing.Size(197, 16)
        Me.LFOpt.TabIndex = 19
        Me.LFOpt.Text = "前回接続時のフォルダを復元する(&G)"
        Me.LFOpt.UseVisualStyleBackColor = True
        '
        'InitDir
        '
        Me.InitDir.Location = New System.Drawing.Point(88, 192)
        Me.InitDir.Name = "InitDir"
        Me.InitDir.Size = New System.Drawing.Size(192, 19)
        Me.InitDir.TabIndex = 18
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(3, 195)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(81, 12)
        Me.Label6.TabIndex = 17
        Me.Label6.Text = "開始フォルダ(&F):"
        '
        'SaveOpt
        '
        Me.SaveOpt.AutoSize = True
        Me.SaveOpt.Location = New System.Drawing.Point(73, 170)
        Me.SaveOpt.Name = "SaveOpt"
        Me.SaveOpt.Size = New System.Drawing.Size(138, 16)
        Me.SaveOpt.TabIndex = 16
        Me.SaveOpt.Text = "パスワードを保存する(&S)"
        Me.SaveOpt.UseVisualStyleBackColor = True
        '
        'AuthNowButton
        '
        Me.AuthNowButton.Location = New System.Drawing.Point(196, 148)
        Me.AuthNowButton.Name = "AuthNowButton"
        Me.AuthNowButton.Size = New System.Drawing.Size(118, 23)
        Me.AuthNowButton.TabIndex = 15
        Me.AuthNowButton.Text = "キー取得(&K)..."
        Me.AuthNowButton.UseVisualStyleBackColor = True
        '
        'EMailOpt
        '
        Me.EMailOpt.AutoSize = True
        Me.EMailOpt.Location = New System.Drawing.Point(183, 147)
        Me.EMailOpt.Name = "EMailOpt"
        Me.EMailOpt.Size = New System.Drawing.Size(105, 16)
        Me.EMailOpt.TabIndex = 14
        Me.EMailOpt.Text = "メールアドレス(&M)"
        Me.EMailOpt.UseVisualStyleBackColor = True
        '
        'Password
        '
        Me.Password.Location = New System.Drawing.Point(73, 145)
        Me.Password.Name = "Password"
        Me.Password.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.Password.Size = New System.Drawing.Size(104, 19)
        Me.Password.TabIndex = 12
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(3, 148)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(69, 12)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "パスワード(&P):"
        '
        'UserName
        '
        Me.UserName.Location = New System.Drawing.Point(74, 120)
        Me.UserName.Name = "UserName"
        Me.UserName.Size = New System.Drawing.Size(109, 19)
        Me.UserName.TabIndex = 9
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(3, 123)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(65, 12)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "ユーザ名(&U):"
        '
        'HostName
        '
        Me.HostName.Location = New System.Drawing.Point(74, 73)
        Me.HostName.Name = "HostName"
        Me.HostName.Size = New System.Drawing.Size(206, 19)
        Me.HostName.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 76)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(59, 12)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "アドレス(&H):"
        '
        'Title
        '
        Me.Title.Location = New System.Drawing.Point(74, 48)
        Me.Title.Name = "Title"
        Me.Title.Size = New System.Drawing.Size(206, 19)
        Me.Title.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 51)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(58, 12)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "登録名(&T):"
        '
        'LoginOpt
        '
        Me.LoginOpt.AutoSize = True
        Me.LoginOpt.Location = New System.Drawing.Point(183, 123)
        Me.LoginOpt.Name = "LoginOpt"
        Me.LoginOpt.Size = New System.Drawing.Size(97, 16)
        Me.LoginOpt.TabIndex = 10
        Me.LoginOpt.Text = "anonymous(&A)"
        Me.LoginOpt.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.ListType)
        Me.Panel2.Controls.Add(Me.Label12)
        Me.Panel2.Controls.Add(Me.SDir)
        Me.Panel2.Controls.Add(Me.RDir)
        Me.Panel2.Controls.Add(Me.FKey)
        Me.Panel2.Controls.Add(Me.Label11)
        Me.Panel2.Controls.Add(Me.Label10)
        Me.Panel2.Controls.Add(Me.SyncOpt)
        Me.Panel2.Controls.Add(Me.TFDOpt)
        Me.Panel2.Controls.Add(Me.ListCOpt)
        Me.Panel2.Controls.Add(Me.Label9)
        Me.Panel2.Controls.Add(Me.CCode)
        Me.Panel2.Controls.Add(Me.Label8)
        Me.Panel2.Controls.Add(Me.PassiveOpt)
        Me.Panel2.Controls.Add(Me.PortNo)
        Me.Panel2.Controls.Add(Me.Label7)
        Me.Panel2.Location = New System.Drawing.Point(12, 312)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(312, 218)
        Me.Panel2.TabIndex = 3
        Me.Panel2.Visible = False
        '
        'ListType
        '
        Me.ListType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListType.FormattingEnabled = True
        Me.ListType.Location = New System.Drawing.Point(158, 94)
        Me.ListType.Name = "ListType"
        Me.ListType.Size = New System.Drawing.Size(121, 20)
        Me.ListType.TabIndex = 8
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(14, 97)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(106, 12)
        Me.Label12.TabIndex = 7
        Me.Label12.Text = "ファイルリストタイプ(&F):"
        '
        'SDir
        '
        Me.SDir.Location = New System.Drawing.Point(147, 196)
        Me.SDir.Name = "SDir"
        Me.SDir.Size = New System.Drawing.Size(103, 19)
        Me.SDir.TabIndex = 14
        '
        'RDir
        '
        Me.RDir.Location = New System.Drawing.Point(147, 171)
        Me.RDir.Name = "RDir"
        Me.RDir.Size = New System.Drawing.Size(103, 19)
        Me.RDir.TabIndex = 12
        '
        'FKey
        '
        Me.FKey.Location = New System.Drawing.Point(286, 196)
        Me.FKey.Name = "FKey"
        Me.FKey.Size = New System.Drawing.Size(19, 19)
        Me.FKey.TabIndex = 15
        Me.FKey.Text = "..."
        Me.FKey.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(15, 199)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(94, 12)
        Me.Label11.TabIndex = 13
        Me.Label11.Text = "保存先フォルダ(&G):"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(15, 174)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(136, 12)
        Me.Label10.TabIndex = 11
        Me.Label10.Text = "サーバーのルートフォルダ(&R):"
        '
        'SyncOpt
        '
        Me.SyncOpt.AutoSize = True
        Me.SyncOpt.Location = New System.Drawing.Point(10, 149)
        Me.SyncOpt.Name = "SyncOpt"
        Me.SyncOpt.Size = New System.Drawing.Size(238, 16)
        Me.SyncOpt.TabIndex = 10
        Me.SyncOpt.Text = "ファイル保存時に指定フォルダにも保存する(&S)"
        Me.SyncOpt.UseVisualStyleBackColor = True
        '
        'TFDOpt
        '
        Me.TFDOpt.AutoSize = True
        Me.TFDOpt.Location = New System.Drawing.Point(10, 127)
        Me.TFDOpt.Name = "TFDOpt"
        Me.TFDOpt.Size = New System.Drawing.Size(182, 16)
        Me.TFDOpt.TabIndex = 9
        Me.TFDOpt.Text = "Tiny FTP Daemonのサーバー(&D)"
        Me.TFDOpt.UseVisualStyleBackColor = True
        '
        'ListCOpt
        '
        Me.ListCOpt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListCOpt.FormattingEnabled = True
        Me.ListCOpt.Location = New System.Drawing.Point(156, 68)
        Me.ListCOpt.Name = "ListCOpt"
        Me.ListCOpt.Size = New System.Drawing.Size(121, 20)
        Me.ListCOpt.TabIndex = 6
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(12, 71)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(141, 12)
        Me.Label9.TabIndex = 5
        Me.Label9.Text = "ファイルリスト取得コマンド(&M):"
        '
        'CCode
        '
        Me.CCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CCode.FormattingEnabled = True
        Me.CCode.Location = New System.Drawing.Point(160, 42)
        Me.CCode.Name = "CCode"
        Me.CCode.Size = New System.Drawing.Size(100, 20)
        Me.CCode.TabIndex = 4
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 45)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(142, 12)
        Me.Label8.TabIndex = 3
        Me.Label8.Text = "ファイルリストの文字コード(&C):"
        '
        'PassiveOpt
        '
        Me.PassiveOpt.AutoSize = True
        Me.PassiveOpt.Location = New System.Drawing.Point(134, 11)
        Me.PassiveOpt.Name = "PassiveOpt"
        Me.PassiveOpt.Size = New System.Drawing.Size(97, 16)
        Me.PassiveOpt.TabIndex = 2
        Me.PassiveOpt.Text = "PASVモード(&P)"
        Me.PassiveOpt.UseVisualStyleBackColor = True
        '
        'PortNo
        '
        Me.PortNo.Location = New System.Drawing.Point(88, 12)
        Me.PortNo.Name = "PortNo"
        Me.PortNo.Size = New System.Drawing.Size(40, 19)
        Me.PortNo.TabIndex = 1
        Me.PortNo.Text = "21"
        Me.PortNo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 15)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(75, 12)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "ポート番号(&N):"
        '
        'OkKey
        '
        Me.OkKey.Location = New System.Drawing.Point(144, 272)
        Me.OkKey.Name = "OkKey"
        Me.OkKey.Size = New System.Drawing.Size(75, 23)
        Me.OkKey.TabIndex = 5
        Me.OkKey.Text = "OK"
        Me.OkKey.UseVisualStyleBackColor = True
        '
        'CancelKey
        '
        Me.CancelKey.Location = New System.Drawing.Point(229, 272)
        Me.CancelKey.Name = "CancelKey"
        Me.CancelKey.Size = New System.Drawing.Size(75, 23)
        Me.CancelKey.TabIndex = 6
        Me.CancelKey.Text = "キャンセル"
        Me.CancelKey.UseVisualStyleBackColor = True
        '
        'HelpKey
        '
        Me.HelpKey.Location = New System.Drawing.Point(310, 272)
        Me.HelpKey.Name = "HelpKey"
        Me.HelpKey.Size = New System.Drawing.Size(75, 23)
        Me.HelpKey.TabIndex = 7
        Me.HelpKey.Text = "ヘルプ(&H)"
        Me.HelpKey.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.FileTransferSSLOpt)
        Me.Panel3.Controls.Add(Me.ListTransferSSLOpt)
        Me.Panel3.Controls.Add(Me.SSLType)
        Me.Panel3.Controls.Add(Me.SSLOpt)
        Me.Panel3.Location = New System.Drawing.Point(340, 312)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(285, 218)
        Me.Panel3.TabIndex = 4
        Me.Panel3.Visible = False
        '
        'FileTransferSSLOpt
        '
        Me.FileTransferSSLOpt.AutoSize = True
        Me.FileTransferSSLOpt.Checked = True
        Me.FileTransferSSLOpt.CheckState = System.Windows.Forms.CheckState.Checked
        Me.FileTransferSSLOpt.Location = New System.Drawing.Point(30, 78)
        Me.FileTransferSSLOpt.Name = "FileTransferSSLOpt"
        Me.FileTransferSSLOpt.Size = New System.Drawing.Size(192, 16)
        Me.FileTransferSSLOpt.TabIndex = 3
        Me.FileTransferSSLOpt.Text = "ファイルの送受信を暗号化します(&T)"
        Me.FileTransferSSLOpt.UseVisualStyleBackColor = True
        '
        'ListTransferSSLOpt
        '
        Me.ListTransferSSLOpt.AutoSize = True
        Me.ListTransferSSLOpt.Checked = True
        Me.ListTransferSSLOpt.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ListTransferSSLOpt.Location = New System.Drawing.Point(30, 56)
        Me.ListTransferSSLOpt.Name = "ListTransferSSLOpt"
        Me.ListTransferSSLOpt.Size = New System.Drawing.Size(204, 16)
        Me.ListTransferSSLOpt.TabIndex = 2
        Me.ListTransferSSLOpt.Text = "ファイルリストの取得を暗号化します(&F)"
        Me.ListTransferSSLOpt.UseVisualStyleBackColor = True
        '
        'SSLType
        '
        Me.SSLType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SSLType.FormattingEnabled = True
        Me.SSLType.Location = New System.Drawing.Point(30, 30)
        Me.SSLType.Name = "SSLType"
        Me.SSLType.Size = New System.Drawing.Size(121, 20)
        Me.SSLType.TabIndex = 1
        '
        'SSLOpt
        '
        Me.SSLOpt.AutoSize = True
        Me.SSLOpt.Location = New System.Drawing.Point(12, 12)
        Me.SSLOpt.Name = "SSLOpt"
        Me.SSLOpt.Size = New System.Drawing.Size(123, 16)
        Me.SSLOpt.TabIndex = 0
        Me.SSLOpt.Text = "SSL暗号化を行う(&S)"
        Me.SSLOpt.UseVisualStyleBackColor = True
        '
        'ScaleLabel
        '
        Me.ScaleLabel.AutoSize = True
        Me.ScaleLabel.Location = New System.Drawing.Point(391, 277)
        Me.ScaleLabel.Name = "ScaleLabel"
        Me.ScaleLabel.Size = New System.Drawing.Size(60, 12)
        Me.ScaleLabel.TabIndex = 35
        Me.ScaleLabel.Text = "ScaleLabel"
        Me.ScaleLabel.Visible = False
        '
        'FTPProWin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(743, 540)
        Me.Controls.Add(Me.ScaleLabel)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.HelpKey)
        Me.Controls.Add(Me.CancelKey)
        Me.Controls.Add(Me.OkKey)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.STree)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FTPProWin"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmFTPAddWin"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents STree As System.Windows.Forms.TreeView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Title As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LFOpt As System.Windows.Forms.CheckBox
    Friend WithEvents InitDir As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents SaveOpt As System.Windows.Forms.CheckBox
    Friend WithEvents EMailOpt As System.Windows.Forms.CheckBox
    Friend WithEvents Password As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents LoginOpt As System.Windows.Forms.CheckBox
    Friend WithEvents UserName As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents HostName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents FKey As System.Windows.Forms.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents SyncOpt As System.Windows.Forms.CheckBox
    Friend WithEvents TFDOpt As System.Windows.Forms.CheckBox
    Friend WithEvents ListCOpt As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents CCode As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents PassiveOpt As System.Windows.Forms.CheckBox
    Friend WithEvents PortNo As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents OkKey As System.Windows.Forms.Button
    Friend WithEvents CancelKey As System.Windows.Forms.Button
    Friend WithEvents HelpKey As System.Windows.Forms.Button
    Friend WithEvents HelpCtl As System.Windows.Forms.HelpProvider
    Friend WithEvents FBD As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents SDir As System.Windows.Forms.TextBox
    Friend WithEvents RDir As System.Windows.Forms.TextBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents SSLType As System.Windows.Forms.ComboBox
    Friend WithEvents SSLOpt As System.Windows.Forms.CheckBox
    Friend WithEvents ListType As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents FileTransferSSLOpt As System.Windows.Forms.CheckBox
    Friend WithEvents ListTransferSSLOpt As System.Windows.Forms.CheckBox
    Friend WithEvents ConvAddressOpt As System.Windows.Forms.CheckBox
    Friend WithEvents ServerType As System.Windows.Forms.ComboBox
    Friend WithEvents ServerTypeLabel As System.Windows.Forms.Label
    Friend WithEvents Password2 As System.Windows.Forms.TextBox
    Friend WithEvents HostName2 As System.Windows.Forms.TextBox
    Friend WithEvents ScaleLabel As System.Windows.Forms.Label
    Friend WithEvents AuthNowButton As System.Windows.Forms.Button
End Class
