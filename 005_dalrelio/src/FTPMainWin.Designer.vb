<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FTPMainWin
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
        Me.RemoteList = New System.Windows.Forms.ListView()
        Me.RColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.RColumnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.RColumnHeader3 = New System.Windows.Forms.ColumnHeader()
        Me.RColumnHeader4 = New System.Windows.Forms.ColumnHeader()
        Me.LocalList = New System.Windows.Forms.ListView()
        Me.LColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.LColumnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.LColumnHeader3 = New System.Windows.Forms.ColumnHeader()
        Me.FileImage = New System.Windows.Forms.ImageList(Me.components)
        Me.InfoPanel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'RemoteList
        '
        Me.RemoteList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.RColumnHeader1, Me.RColumnHeader2, Me.RColumnHeader3, Me.RColumnHeader4})
        Me.RemoteList.FullRowSelect = True
        Me.RemoteList.HideSelection = False
        Me.RemoteList.Location = New System.Drawing.Point(312, 12)
        Me.RemoteList.Name = "RemoteList"
        Me.RemoteList.Size = New System.Drawing.Size(294, 300)
        Me.RemoteList.SmallImageList = Me.FileImage
        Me.RemoteList.TabIndex = 1
        Me.RemoteList.UseCompatibleStateImageBehavior = False
        Me.RemoteList.View = System.Windows.Forms.View.Details
        '
        'RColumnHeader1
        '
        Me.RColumnHeader1.Text = "名前"
        Me.RColumnHeader1.Width = 120
        '
        'RColumnHeader2
        '
        Me.RColumnHeader2.Text = "サイズ"
        Me.RColumnHeader2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'RColumnHeader3
        '
        Me.RColumnHeader3.Text = "更新日時"
        Me.RColumnHeader3.Width = 120
        '
        'RColumnHeader4
        '
        Me.RColumnHeader4.Text = "属性"
        '
        'LocalList
        '
        Me.LocalList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.LColumnHeader1, Me.LColumnHeader2, Me.LColumnHeader3})
        Me.LocalList.FullRowSelect = True
        Me.LocalList.HideSelection = False
        Me.LocalList.Location = New System.Drawing.Point(12, 12)
        Me.LocalList.Name = "LocalList"
        Me.LocalList.Size = New System.Drawing.Size(294, 300)
        Me.LocalList.SmallImageList = Me.FileImage
        Me.LocalList.TabIndex = 0
        Me.LocalList.UseCompatibleStateImageBehavior = False
        Me.LocalList.View = System.Windows.Forms.View.Details
        '
        'LColumnHeader1
        '
        Me.LColumnHeader1.Text = "名前"
        Me.LColumnHeader1.Width = 120
        '
        'LColumnHeader2
        '
        Me.LColumnHeader2.Text = "サイズ"
        Me.LColumnHeader2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LColumnHeader3
        '
        Me.LColumnHeader3.Text = "更新日時"
        Me.LColumnHeader3.Width = 120
        '
        'FileImage
        '
        Me.FileImage.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.FileImage.ImageSize = New System.Drawing.Size(16, 16)
        Me.FileImage.TransparentColor = System.Drawing.Color.Transparent
        '
        'InfoPanel
        '
        Me.InfoPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.InfoPanel.Location = New System.Drawing.Point(12, 318)
        Me.InfoPanel.Name = "InfoPanel"
        Me.InfoPanel.Size = New System.Drawing.Size(594, 20)
        Me.InfoPanel.TabIndex = 2
        Me.InfoPanel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FTPMainWin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(618, 350)
        Me.Controls.Add(Me.InfoPanel)
        Me.Controls.Add(Me.LocalList)
        Me.Controls.Add(Me.RemoteList)
        Me.Name = "FTPMainWin"
        Me.Text = "FTPクライアント"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RemoteList As System.Windows.Forms.ListView
    Friend WithEvents RColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents RColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents RColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents RColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents LocalList As System.Windows.Forms.ListView
    Friend WithEvents LColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents LColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents LColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents FileImage As System.Windows.Forms.ImageList
    Friend WithEvents InfoPanel As System.Windows.Forms.Label
End Class
