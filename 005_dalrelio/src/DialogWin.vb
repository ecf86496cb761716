' Declares the dialog form's menu items, label, state fields and caption constants; the
' constructor builds the controls through InitializeComponent, and Dispose frees the component
' container before the base form cleans up.
Option Strict Off
Option Explicit On 

Imports pelnevex.clsFTPAdapter

Imports System.Security
Imports System.Runtime.CompilerServices
Imports System.Web ''Ver.6.0.2-③

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class DialogWin
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents FPM_ShowRevisions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ScaleLabel As System.Windows.Forms.Label
    Friend WithEvents FPM_GetShareLink As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FPM_DeleteShare As System.Windows.Forms.ToolStripMenuItem

    Dim mbolloadFlg As Boolean = False      '' ロードフラグ
    Dim mbolDCancelFlg As Boolean = False   '' ディレクトリ選択キャンセルフラグ

    Dim mstrRootDir As String = ""          '' ルートディレクトリ
    Dim mintHMWindowMode As Integer = 0     '' ウィンドウモード
    Dim mintOriginalHandle As Integer = 0   '' オリジナルウィンドウハンドル
    Dim mstrProtcol As String = ""
    Dim mstrCloseIconKey As String = ""
    Dim mstrOpenIconKey As String = ""
    Dim mstrBaseCaption As String = ""
    ''' <summary>
    ''' Starts as Nothing rather than an empty array, so code reading it must check for Nothing
    ''' before taking its length.
    ''' </summary>
    Dim marrstrFTPServerList() As String = Nothing  '' FTPサーバー一覧
    Dim mbolOkkeyClick As Boolean = False

    Const IDM_SWDLG As Integer = 1013
    Const IDM_SWDLG_LINE As Integer = 1014

    '--- 定数定義 --------------------------------------------------------------------
    'ダイアログキャプション

    Const CAPTION_BASE_FTPOPEN As String = "FTPで開く"
    Const CAPTION_BASE_SAVE As String = "FTPで名前を付けて保存"

    Dim strPrevNodeKey As String = ""

    ''' <summary>
    ''' InitializeComponent must run first so the WithEvents controls exist before anything touches
    ''' them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally ensures MyBase.Dispose still runs if disposing the components throws.
        Try
            ' When disposing is False, managed components are left alone; the Nothing check covers
            ' an uncreated container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
