<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SDShareLinkDlgWin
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SDShareLinkDlgWin))
        Me.SList = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.OkKey = New System.Windows.Forms.Button()
        Me.CancelKey = New System.Windows.Forms.Button()
        Me.FileTree = New System.Windows.Forms.TreeView()
        Me.ScaleLabel = New System.Windows.Forms.Label()
        Me.ShowFileListTimer = New System.Windows.Forms.Timer(Me.components)
        Me.UploadKey = New System.Windows.Forms.Button()
        Me.NewFolderKey = New System.Windows.Forms.Button()
        Me.EditOpt = New System.Windows.Forms.CheckBox()
        Me.Dummy = New System.Windows.Forms.Label()
        Me.FileImage = New System.Windows.Forms.ImageList(Me.components)
        Me.STimer = New System.Windows.Forms.Timer(Me.components)
        Me.HelpCtl = New System.Windows.Forms.HelpProvider()
        Me.OFD = New System.Windows.Forms.OpenFileDialog()
        Me.ReloadKey = New System.Windows.Forms.Button()
        Me.DeleteKey = New System.Windows.Forms.Button()
        Me.HostListKey = New System.Windows.Forms.Button()
        Me.HelpKey = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'SList
        '
        Me.SList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SList.FormattingEnabled = True
        Me.SList.Location = New System.Drawing.Point(92, 6)
        Me.SList.Name = "SList"
        Me.SList.Size = New System.Drawing.Size(296, 20)
        Me.SList.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(82, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "接続サーバー(&I):"
        '
        'OkKey
        '
        Me.OkKey.Enabled = False
        Me.OkKey.Location = New System.Drawing.Point(394, 6)
        Me.OkKey.Name = "OkKey"
        Me.OkKey.Size = New System.Drawing.Size(140, 23)
        Me.OkKey.TabIndex = 4
        Me.OkKey.Text = "ＯＫ"
        Me.OkKey.UseVisualStyleBackColor = True
        '
        'CancelKey
        '
        Me.CancelKey.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelKey.Location = New System.Drawing.Point(394, 35)
        Me.CancelKey.Name = "CancelKey"
        Me.CancelKey.Size = New System.Drawing.Size(140, 23)
        Me.CancelKey.TabIndex = 5
        Me.CancelKey.Text = "キャンセル"
        Me.CancelKey.UseVisualStyleBackColor = True
        '
        'FileTree
        '
        Me.FileTree.HideSelection = False
        Me.FileTree.Location = New System.Drawing.Point(12, 32)
        Me.FileTree.Name = "FileTree"
        Me.FileTree.Size = New System.Drawing.Size(376, 286)
        Me.FileTree.TabIndex = 2
        '
        'ScaleLabel
        '
        Me.ScaleLabel.AutoSize = True
        Me.ScaleLabel.Location = New System.Drawing.Point(474, 249)
        Me.ScaleLabel.Name = "ScaleLabel"
        Me.ScaleLabel.Size = New System.Drawing.Size(60, 12)
        Me.ScaleLabel.TabIndex = 12
        Me.ScaleLabel.Text = "ScaleLabel"
        Me.ScaleLabel.Visible = False
        '
        'ShowFileListTimer
        '
        Me.ShowFileListTimer.Interval = 10
        '
        'UploadKey
        '
        Me.UploadKey.Enabled = False
        Me.UploadKey.Location = New System.Drawing.Point(394, 93)
        Me.UploadKey.Name = "UploadKey"
        Me.UploadKey.Size = New System.Drawing.Size(140, 23)
        Me.UploadKey.TabIndex = 7
        Me.UploadKey.Text = "ファイルをアップロード(&U)..."
        Me.UploadKey.UseVisualStyleBackColor = True
        '
        'NewFolderKey
        '
        Me.NewFolderKey.Enabled = False
        Me.NewFolderKey.Location = New System.Drawing.Point(394, 64)
        Me.NewFolderKey.Name = "NewFolderKey"
        Me.NewFolderKey.Size = New System.Drawing.Size(140, 23)
        Me.NewFolderKey.TabIndex = 6
        Me.NewFolderKey.Text = "新規フォルダの作成(&F)..."
        Me.NewFolderKey.UseVisualStyleBackColor = True
        '
        'EditOpt
        '
        Me.EditOpt.AutoSize = True
        Me.EditOpt.Enabled = False
        Me.EditOpt.Location = New System.Drawing.Point(12, 324)
        Me.EditOpt.Name = "EditOpt"
        Me.EditOpt.Size = New System.Drawing.Size(115, 16)
        Me.EditOpt.TabIndex = 3
        Me.EditOpt.Text = "編集を許可する(&E)"
        Me.EditOpt.UseVisualStyleBackColor = True
        '
        'Dummy
        '
        Me.Dummy.AutoSize = True
        Me.Dummy.Location = New System.Drawing.Point(392, 249)
        Me.Dummy.Name = "Dummy"
        Me.Dummy.Size = New System.Drawing.Size(38, 12)
        Me.Dummy.TabIndex = 11
        Me.Dummy.Text = "Label2"
        Me.Dummy.Visible = False
        '
        'FileImage
        '
        Me.FileImage.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.FileImage.ImageSize = New System.Drawing.Size(16, 16)
        Me.FileImage.TransparentColor = System.Drawing.Color.Transparent
        '
        'OFD
        '
        Me.OFD.FileName = "OpenFileDialog1"
        '
        'ReloadKey
        '
        Me.ReloadKey.Enabled = False
        Me.ReloadKey.Location = New System.Drawing.Point(394, 151)
        Me.ReloadKey.Name = "ReloadKey"
        Me.ReloadKey.Size = New System.Drawing.Size(140, 23)
        Me.ReloadKey.TabIndex = 9
        Me.ReloadKey.Text = "最新の情報に更新(&R)"
        Me.ReloadKey.UseVisualStyleBackColor = True
        '
        'DeleteKey
        '
        Me.DeleteKey.Enabled = False
        Me.DeleteKey.Location = New System.Drawing.Point(394, 122)
        Me.DeleteKey.Name = "DeleteKey"
        Me.DeleteKey.Size = New System.Drawing.Size(140, 23)
        Me.DeleteKey.TabIndex = 8
        Me.DeleteKey.Text = "削除(&D)"
        Me.DeleteKey.UseVisualStyleBackColor = True
        '
        'HostListKey
        '
        Me.HostListKey.Location = New System.Drawing.Point(394, 180)
        Me.HostListKey.Name = "HostListKey"
        Me.HostListKey.Size = New System.Drawing.Size(140, 23)
        Me.HostListKey.TabIndex = 10
        Me.HostListKey.Text = "サーバーの設定(&T)..."
        Me.HostListKey.UseVisualStyleBackColor = True
        '
        'HelpKey
        '
        Me.HelpKey.Location = New System.Drawing.Point(394, 209)
        Me.HelpKey.Name = "HelpKey"
        Me.HelpKey.Size = New System.Drawing.Size(140, 23)
        Me.HelpKey.TabIndex = 13
        Me.HelpKey.Text = "ヘルプ(&H)"
        Me.HelpKey.UseVisualStyleBackColor = True
        '
        'SDShareLinkDlgWin
        '
        Me.AcceptButton = Me.OkKey
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelKey
        Me.ClientSize = New System.Drawing.Size(546, 352)
        Me.Controls.Add(Me.HelpKey)
        Me.Controls.Add(Me.HostListKey)
        Me.Controls.Add(Me.DeleteKey)
        Me.Controls.Add(Me.ReloadKey)
        Me.Controls.Add(Me.Dummy)
        Me.Controls.Add(Me.EditOpt)
        Me.Controls.Add(Me.NewFolderKey)
        Me.Controls.Add(Me.UploadKey)
        Me.Controls.Add(Me.ScaleLabel)
        Me.Controls.Add(Me.FileTree)
        Me.Controls.Add(Me.CancelKey)
        Me.Controls.Add(Me.OkKey)
        Me.Controls.Add(Me.SList)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SDShareLinkDlgWin"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "OneDriveファイルへのリンクを挿入"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SList As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents OkKey As System.Windows.Forms.Button
    Friend WithEvents CancelKey As System.Windows.Forms.Button
    Friend WithEvents FileTree As System.Windows.Forms.TreeView
    Friend WithEvents ScaleLabel As System.Windows.Forms.Label
    Friend WithEvents ShowFileListTimer As System.Windows.Forms.Timer
    Friend WithEvents UploadKey As System.Windows.Forms.Button
    Friend WithEvents NewFolderKey As System.Windows.Forms.Button
    Friend WithEvents EditOpt As System.Windows.Forms.CheckBox
    Friend WithEvents Dummy As System.Windows.Forms.Label
    Friend WithEvents FileImage As System.Windows.Forms.ImageList
    Friend WithEvents STimer As System.Windows.Forms.Timer
    Friend WithEvents HelpCtl As System.Windows.Forms.HelpProvider
    Friend WithEvents OFD As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ReloadKey As System.Windows.Forms.Button
    Friend WithEvents DeleteKey As System.Windows.Forms.Button
    Friend WithEvents HostListKey As System.Windows.Forms.Button
    Friend WithEvents HelpKey As System.Windows.Forms.Button
End Class
