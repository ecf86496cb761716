' Partial Windows Forms class holding a form's per-instance state: a mode integer, two integers, a
' set of integer colors with a font name and size (all starting at zero or empty), and string
' constants used as TreeNode keys. The constructor runs InitializeComponent, and Dispose releases
' the components container before handing off to the base Form.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Web
Imports System.Windows.Forms
Imports System.Drawing.Icon

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class SetupEnvWin
    Inherits System.Windows.Forms.Form

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    '共通枠モード
    Private mintHMWindowMode As Integer = 0

    'なんか変なので．．．
    '（変えたのは向こう？
    Private mintOldFV As Integer = 0
    Private mintOldRSSVT As Integer = 0

    'お気に入り色設定保留用
    Private mintOrgFavTreeBackColor As Integer = 0
    ''' <summary>
    ''' Every one of these stays zero or empty until code elsewhere in the class assigns it.
    ''' </summary>
    Private mintOrgFavTreeForeColor As Integer = 0
    Private mstrOrgFavTreeFontName As String = "" '2005.04.20 add
    Private mintOrgFavTreeFontSize As Integer = 0 '2005.04.20 add
    Private mintOrgFavTreeSelectBackColor As Integer = 0
    Private mintOrgFavTreeSelectForeColor As Integer = 0
    Private mintOrgFavTreeSelectBackColor2 As Integer = 0
    Private mintOrgFavTreeSelectForeColor2 As Integer = 0

    ''' <summary>
    ''' All eleven constants are private, so only code in this class can refer to them by name.
    ''' </summary>
    Private Const TREENODEKEY_FTPCONFIG As String = "FTPConfig"             'ＦＴＰ設定を示すTreeNodeのキー名
    Private Const TREENODEKEY_CACHECONFIG As String = "CacheConfig"         'キャッシュ設定を示すTreeNodeのキー名
    Private Const TREENODEKEY_HTTPCONFIG As String = "HTTPConfig"           'ＨＴＴＰ設定を示すTreeNodeのキー名
    Private Const TREENODEKEY_FAVOPT As String = "FavOpt"                   'お気に入りオプションを示すTreeNodeのキー名
    Private Const TREENODEKEY_SEARCHBOX As String = "SearchBox"             '検索ボックスを示すTreeNodeのキー名
    Private Const TREENODEKEY_EXPHTMLDLL As String = "ExpHTMLDLL"           '拡張HTML HTMLオプションを示すTreeNodeのキー名
    Private Const TREENODEKEY_PRIVACY As String = "Privacy"                 'プライバシーを示すTreeNodeのキー名
    Private Const TREENODEKEY_ETCCONFIG As String = "ETCConfig"             'その他を示すTreeNodeのキー名
    Private Const TREENODEKEY_VIEWCONFIG As String = "ViewConfig"           '表示関連を示すTreeNodeのキー名
    Private Const TREENODEKEY_RSSOPT As String = "RSSOpt"                   '拡張RSS HTMLオプションを示すTreeNodeのキー名
    Private Const TREENODEKEY_HTTPKEYPANEL As String = "HTTPKeyPanel"       '拡張HTML HTTPオプションを示すTreeNodeのキー名

    ''' <summary>
    ''' InitializeComponent must run first, before any other use of the form.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes the base Form's Dispose run even if releasing the components throws.
        Try
            ' Components are released only on an explicit dispose (disposing True) and only when
            ' the container exists.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
