<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ToolbarWin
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
        Me.TBMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TBM_Setup = New System.Windows.Forms.ToolStripMenuItem()
        Me.TBM_Reset = New System.Windows.Forms.ToolStripMenuItem()
        Me.TBImage = New System.Windows.Forms.ImageList(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SFTimer = New System.Windows.Forms.Timer(Me.components)
        Me.RRTimer = New System.Windows.Forms.Timer(Me.components)
        Me.HTTPTimer = New System.Windows.Forms.Timer(Me.components)
        Me.TBPanel = New System.Windows.Forms.Panel()
        Me.HPBar = New System.Windows.Forms.ProgressBar()
        Me.SearchBox = New System.Windows.Forms.ComboBox()
        Me.AddressBar = New System.Windows.Forms.ComboBox()
        Me.TB = New System.Windows.Forms.ToolStrip()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.AddressLabel = New System.Windows.Forms.Label()
        Me.SearchBoxLabel = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.FBox = New System.Windows.Forms.TextBox()
        Me.ScaleLabel = New System.Windows.Forms.Label()
        Me.TBMenu.SuspendLayout()
        Me.TBPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'TBMenu
        '
        Me.TBMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TBM_Setup, Me.TBM_Reset})
        Me.TBMenu.Name = "TBMenu"
        Me.TBMenu.Size = New System.Drawing.Size(179, 70)
        '
        'TBM_Setup
        '
        Me.TBM_Setup.Name = "TBM_Setup"
        Me.TBM_Setup.Size = New System.Drawing.Size(178, 22)
        Me.TBM_Setup.Text = "ツールバーの詳細(&D)..."
        '
        'TBM_Reset
        '
        Me.TBM_Reset.Name = "TBM_Reset"
        Me.TBM_Reset.Size = New System.Drawing.Size(178, 22)
        Me.TBM_Reset.Text = "リセット(&R)"
        '
        'TBImage
        '
        Me.TBImage.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.TBImage.ImageSize = New System.Drawing.Size(25, 14)
        Me.TBImage.TransparentColor = System.Drawing.Color.Silver
        '
        'Timer1
        '
        '
        'SFTimer
        '
        '
        'RRTimer
        '
        '
        'HTTPTimer
        '
        '
        'TBPanel
        '
        Me.TBPanel.BackColor = System.Drawing.SystemColors.Control
        Me.TBPanel.Controls.Add(Me.HPBar)
        Me.TBPanel.Controls.Add(Me.SearchBox)
        Me.TBPanel.Controls.Add(Me.AddressBar)
        Me.TBPanel.Controls.Add(Me.TB)
        Me.TBPanel.Controls.Add(Me.Label2)
        Me.TBPanel.Controls.Add(Me.Label1)
        Me.TBPanel.Controls.Add(Me.AddressLabel)
        Me.TBPanel.Controls.Add(Me.SearchBoxLabel)
        Me.TBPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.TBPanel.Location = New System.Drawing.Point(0, 0)
        Me.TBPanel.Name = "TBPanel"
        Me.TBPanel.Size = New System.Drawing.Size(720, 53)
        Me.TBPanel.TabIndex = 4
        '
        'HPBar
        '
        Me.HPBar.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.HPBar.Location = New System.Drawing.Point(474, 3)
        Me.HPBar.Name = "HPBar"
        Me.HPBar.Size = New System.Drawing.Size(50, 20)
        Me.HPBar.TabIndex = 8
        '
        'SearchBox
        '
        Me.SearchBox.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SearchBox.FormattingEnabled = True
        Me.SearchBox.Location = New System.Drawing.Point(221, 30)
        Me.SearchBox.Name = "SearchBox"
        Me.SearchBox.Size = New System.Drawing.Size(180, 20)
        Me.SearchBox.TabIndex = 7
        '
        'AddressBar
        '
        Me.AddressBar.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.AddressBar.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.AllUrl
        Me.AddressBar.BackColor = System.Drawing.SystemColors.Window
        Me.AddressBar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.AddressBar.FormattingEnabled = True
        Me.AddressBar.Location = New System.Drawing.Point(50, 30)
        Me.AddressBar.MaxDropDownItems = 10
        Me.AddressBar.Name = "AddressBar"
        Me.AddressBar.Size = New System.Drawing.Size(121, 20)
        Me.AddressBar.TabIndex = 5
        '
        'TB
        '
        Me.TB.AutoSize = False
        Me.TB.ContextMenuStrip = Me.TBMenu
        Me.TB.ImageScalingSize = New System.Drawing.Size(25, 14)
        Me.TB.Location = New System.Drawing.Point(0, 2)
        Me.TB.Name = "TB"
        Me.TB.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.TB.Size = New System.Drawing.Size(720, 25)
        Me.TB.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.Location = New System.Drawing.Point(0, 1)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(720, 1)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Label2"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.ButtonShadow
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(720, 1)
        Me.Label1.TabIndex = 0
        '
        'AddressLabel
        '
        Me.AddressLabel.AutoSize = True
        Me.AddressLabel.Location = New System.Drawing.Point(3, 32)
        Me.AddressLabel.Name = "AddressLabel"
        Me.AddressLabel.Size = New System.Drawing.Size(41, 12)
        Me.AddressLabel.TabIndex = 4
        Me.AddressLabel.Text = "アドレス"
        '
        'SearchBoxLabel
        '
        Me.SearchBoxLabel.AutoSize = True
        Me.SearchBoxLabel.Location = New System.Drawing.Point(186, 32)
        Me.SearchBoxLabel.Name = "SearchBoxLabel"
        Me.SearchBoxLabel.Size = New System.Drawing.Size(29, 12)
        Me.SearchBoxLabel.TabIndex = 6
        Me.SearchBoxLabel.Text = "検索"
        '
        'Timer2
        '
        Me.Timer2.Interval = 300
        '
        'FBox
        '
        Me.FBox.BackColor = System.Drawing.SystemColors.Control
        Me.FBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.FBox.Location = New System.Drawing.Point(579, 58)
        Me.FBox.Name = "FBox"
        Me.FBox.Size = New System.Drawing.Size(100, 12)
        Me.FBox.TabIndex = 9
        Me.FBox.TabStop = False
        '
        'ScaleLabel
        '
        Me.ScaleLabel.AutoSize = True
        Me.ScaleLabel.Location = New System.Drawing.Point(648, 141)
        Me.ScaleLabel.Name = "ScaleLabel"
        Me.ScaleLabel.Size = New System.Drawing.Size(60, 12)
        Me.ScaleLabel.TabIndex = 48
        Me.ScaleLabel.Text = "ScaleLabel"
        Me.ScaleLabel.Visible = False
        '
        'ToolbarWin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(720, 162)
        Me.Controls.Add(Me.ScaleLabel)
        Me.Controls.Add(Me.FBox)
        Me.Controls.Add(Me.TBPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "ToolbarWin"
        Me.Text = "frmToolbarWin"
        Me.TBMenu.ResumeLayout(False)
        Me.TBPanel.ResumeLayout(False)
        Me.TBPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TBImage As System.Windows.Forms.ImageList
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents SFTimer As System.Windows.Forms.Timer
    Friend WithEvents RRTimer As System.Windows.Forms.Timer
    Friend WithEvents HTTPTimer As System.Windows.Forms.Timer
    Friend WithEvents TBMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents TBM_Setup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TBM_Reset As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TBPanel As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents SearchBox As System.Windows.Forms.ComboBox
    Friend WithEvents AddressBar As System.Windows.Forms.ComboBox
    Friend WithEvents TB As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents HPBar As System.Windows.Forms.ProgressBar
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents FBox As System.Windows.Forms.TextBox
    Friend WithEvents SearchBoxLabel As System.Windows.Forms.Label
    Friend WithEvents AddressLabel As System.Windows.Forms.Label
    Friend WithEvents ScaleLabel As System.Windows.Forms.Label
End Class
