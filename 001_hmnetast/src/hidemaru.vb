''' <summary>
''' Exposes to COM clients read-only views of settings stored as values under one subkey of
''' HKEY_CURRENT_USER, turning raw registry integers into booleans and small mode codes. Creating
''' the object runs Main. Each property then points pclsREG at the same key and subkey before
''' reading its value, so the properties do not depend on the order in which they are read. A
''' missing or unreadable value yields a fixed default for each property.
''' </summary>
<ComClass(hidemaru.ClassId, hidemaru.InterfaceId, hidemaru.EventsId)> _
Public Class hidemaru
    ''' <summary>
    ''' These GUIDs give the class, its interface and its events their COM identity. Changing them
    ''' breaks clients that were registered against the current values.
    ''' </summary>
    Public Const ClassId As String = "9116d081-ce2c-4d68-bea5-94c475a3864d"
    Public Const InterfaceId As String = "ffbc751f-7442-465a-be48-281e6cf1a9d8"
    Public Const EventsId As String = "280f7398-d3ba-46ac-8e37-ce0b45555724"

    Private Const REGSUBKEY_HIDEMARU_BASE As String = "Software\Evdeza\Hidemaru"
    Private Const REGSUBKEY_HIDEMARU_ENV As String = REGSUBKEY_HIDEMARU_BASE & "\Env"

    ''' <summary>
    ''' Image mode sits in the bits masked by &amp;H7000. A set &amp;H100 bit turns smart link off
    ''' (see DalrelioDetail_SmartLink).
    ''' </summary>
    Private Const HEX_IMGMODE_MASK As Integer = &H7000
    ''' <summary>
    ''' Image mode values as they appear after masking with HEX_IMGMODE_MASK.
    ''' DalrelioDetail_ImageMode maps each one to a code from 0 to 4.
    ''' </summary>
    Private Const HEX_IMGMODE_LINK_OR_ALT As Long = &H0
    Private Const HEX_IMGMODE_DISABLE As Long = &H1000
    Private Const HEX_IMGMODE_LINK As Long = &H2000
    Private Const HEX_IMGMODE_ALT As Long = &H3000
    Private Const HEX_IMGMODE_LINK_AND_ALT As Long = &H4000
    Private Const HEX_N_SMARTLINK As Long = &H100


    ' A creatable COM class must have a Public Sub New() 
    ' with no parameters, otherwise, the class will not be 
    ' registered in the COM registry and cannot be created 
    ' via CreateObject.
    Public Sub New()
        MyBase.New()
        ' Main runs every time an instance is created, before any property can be read.
        Main()
    End Sub

    Public ReadOnly Property DalrelioBrowseMode() As Boolean
        Get
            Dim tmp As Integer
            tmp = 0

            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            pclsREG.SubKey = REGSUBKEY_HIDEMARU_ENV
            If True = pclsREG.GetValue("DalrelioBrowseMode", 0, tmp) Then
                ' Only a stored 0 turns browse mode off. A stored 1, any other number and a failed
                ' read all give True.
                Select Case tmp
                    Case 1
                        DalrelioBrowseMode = True
                    Case 0
                        DalrelioBrowseMode = False
                    Case Else
                        DalrelioBrowseMode = True
                End Select
            Else
                DalrelioBrowseMode = True
            End If
        End Get
    End Property

    Public ReadOnly Property DalrelioDetail_ImageMode() As Integer
        Get
            Dim tmp As Integer
            Dim imgmode As Integer

            tmp = 0
            imgmode = 0
            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            pclsREG.SubKey = REGSUBKEY_HIDEMARU_ENV

            If True = pclsREG.GetValue("DalrelioDetail", 0, tmp) Then

                ' Only the &H7000 bits decide the mode, so other bits such as HEX_N_SMARTLINK are
                ' ignored; &H3100 masks to &H3000 and gives 1. Masked values from &H5000 to &H7000
                ' give -1, and so does a failed read.
                imgmode = (tmp And HEX_IMGMODE_MASK)

                Select Case imgmode
                    Case HEX_IMGMODE_DISABLE
                        DalrelioDetail_ImageMode = 0
                    Case HEX_IMGMODE_ALT
                        DalrelioDetail_ImageMode = 1
                    Case HEX_IMGMODE_LINK_OR_ALT
                        DalrelioDetail_ImageMode = 2
                    Case HEX_IMGMODE_LINK
                        DalrelioDetail_ImageMode = 3
                    Case HEX_IMGMODE_LINK_AND_ALT
                        DalrelioDetail_ImageMode = 4
                    Case Else
                        DalrelioDetail_ImageMode = -1
                End Select
            Else
                DalrelioDetail_ImageMode = -1
            End If
        End Get
    End Property

    Public ReadOnly Property DalrelioDetail_SmartLink() As Boolean
        Get
            Dim tmp As Integer
            tmp = 0
            pclsREG.HKEY = clsRegistory.REGTOPKEY.HKEY_CURRENT_USER
            pclsREG.SubKey = REGSUBKEY_HIDEMARU_ENV
            If True = pclsREG.GetValue("DalrelioDetail", 0, tmp) Then
                ' A set bit means smart link is off, so &H2100 gives False and &H2000 gives True.
                ' A failed read also gives False.
                If 0 = (tmp And HEX_N_SMARTLINK) Then
                    DalrelioDetail_SmartLink = True
                Else
                    DalrelioDetail_SmartLink = False
                End If
            Else
                DalrelioDetail_SmartLink = False
            End If
        End Get
    End Property
End Class
