Module basMainCode

    Public pclsREG As New clsRegistory
    Public pclsSYS As New clsSystem
    Public pclsFS As New clsFileSystem
    Public pclsOF As New clsOldFunction

    Public pstrMyPath As String = ""
    Public pbolDebugFlg As Boolean = False

    ''' <summary>
    ''' Called from the New of each COM class. pstrMyPath is the folder of this library, where
    ''' syrozo.exe is started from.
    ''' </summary>
    Public Sub Main()

        On Error Resume Next

        pstrMyPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)

    End Sub

End Module
