' Exposes a COM-visible class, identified by the three GUIDs below, through which scripts set the
' shared LiveParam client credentials. The constructor prepares the error log path under the
' user's application data folder and creates the folder when it is absent. Setting ClientID also
' decides pbolRunFlg.
Namespace pelnevex
<ComClass(OutLook.ClassId, OutLook.InterfaceId, OutLook.EventsId)> _
Public Class OutLook

    Public Const ClassId As String = "5fbd9464-3d9e-4a7e-9d8b-08c43b56cddd"
    Public Const InterfaceId As String = "62aa2861-4ca6-4100-8b8b-bb4f7801c5fc"
    Public Const EventsId As String = "8c3b85cc-ea49-406a-b1f1-d9577a8a2fd7"

    Private mstrErrorLogFileName As String = ""
    Private mstrDefErrorLogFileName As String = ""       'デフォルトのエラーログファイル名
    Private mbolOutputLogFlg As Boolean = False     'エラーログを記録するか？

    Public Sub New()
        '初期化
        'ErrerLogListがない場合は生成する
        mstrErrorLogFileName = pclsSYS.GetSpecialFolder(clsSystem.GSF.ApplicationData, True) & "\Hidemaruo\pelnevex"
        If pclsFS.CheckFolder(mstrErrorLogFileName) = False Then
            pclsFS.CreateFolder(mstrErrorLogFileName)
        End If
        ' The file name is appended after the folder check, so only the folder gets created; the
        ' full path is also kept as the default.
        mstrErrorLogFileName = mstrErrorLogFileName & "\pelnevex.err"
        mstrDefErrorLogFileName = mstrErrorLogFileName
    End Sub

    Public Property ClientSecret() As String
        Get
            Return LiveParam.ClientSecret
        End Get
        Set(ByVal value As String)
            LiveParam.ClientSecret = value
        End Set
    End Property

    Public Property ClientID() As String
        Get
            Return LiveParam.ClientID
        End Get
        Set(ByVal value As String)
            LiveParam.ClientID = value
            ' The key is recomputed only for a non-empty ID; otherwise the previous ClientIDKey is
            ' the one tested below.
            If LiveParam.ClientID <> "" Then
                LiveParam.ClientIDKey = MakeClientIDKey(LiveParam.ClientID)
            End If
            ' Only an ID whose key equals this one fixed value is kept and sets pbolRunFlg. Any
            ' other ID clears both ID and key and sets pbolRunFlg to False.
            Select Case LiveParam.ClientIDKey
                Case "a12a940b87146a6160971fe810b866e9"
                    pbolRunFlg = True
                Case Else
                    LiveParam.ClientID = ""
                    LiveParam.ClientIDKey = ""
                    pbolRunFlg = False
            End Select
        End Set
    End Property

    ''' <summary>
    ''' スクリプトからプラグインを動かすメソッド
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Main()

    End Sub

End Class
End Namespace
