' Stand-in for the text editor (hidemaru.exe) whose macros create dalrelio.MainCls.
' It is no editor: one window holding a text document. Its command line is
'   hidemaru.exe [document] Method [arguments...]
' as the editor's macro would call it. It creates "dalrelio.maincls" with CreateObject, calls
' the method with its own window handle where the method takes the caller's window, prints what
' came back, and does the macro's part with the result: before SaveFile it writes its document
' to the file, after LoadFile it opens the returned file into its document.
Imports System.IO
Imports System.Reflection

Public Class EditorWin
    Inherits Form

    Private ReadOnly Document As New TextBox With {.Multiline = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Both}
    Private ReadOnly Args As New List(Of String)
    Private dalrelio As Object

    <STAThread>
    Public Shared Function Main(ByVal CommandLine As String()) As Integer
        Application.EnableVisualStyles()
        Dim win As New EditorWin(CommandLine)
        Application.Run(win)
        Return 0
    End Function

    Public Sub New(ByVal CommandLine As String())
        Text = "hidemaru"
        Controls.Add(Document)
        Args.AddRange(CommandLine)
        ' A first argument that names a file is the document the editor was opened with.
        If Args.Count > 0 AndAlso File.Exists(Args(0)) Then
            Document.Text = File.ReadAllText(Args(0))
            Args.RemoveAt(0)
        End If
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        If Args.Count > 0 Then
            Try
                RunMacro(Args(0), Args.GetRange(1, Args.Count - 1))
            Catch ex As Exception
                Console.WriteLine("error: " & ex.ToString())
            End Try
            Close()
        End If
    End Sub

    ' Prints each command that is sent to the editor's window.
    Protected Overrides Sub WndProc(ByRef m As Message)
        Const WM_COMMAND As Integer = &H111
        If m.Msg = WM_COMMAND Then Console.WriteLine("command: " & (m.WParam.ToInt64() And &HFFFF))
        ' Navigate (4113): the editor reads the address the toolbar holds.
        If m.Msg = WM_COMMAND AndAlso (m.WParam.ToInt64() And &HFFFF) = 4113 AndAlso dalrelio IsNot Nothing Then Console.WriteLine("address: " & dalrelio.ToolbarAddress)
        MyBase.WndProc(m)
    End Sub

    Private Sub RunMacro(ByVal Method As String, ByVal Values As List(Of String))
        ' A method named with its class ("hmnetast.dalrelio.RequestURL") is called on that class.
        Dim progId As String = "dalrelio.maincls"
        If Method.Contains(".") Then progId = Method.Substring(0, Method.LastIndexOf(".")) : Method = Method.Substring(Method.LastIndexOf(".") + 1)
        dalrelio = CreateObject(progId)
        Dim target As MemberInfo = dalrelio.GetType().GetMember(Method, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)(0)
        Dim result As Object
        Dim callArgs As Object() = Nothing
        If TypeOf target Is PropertyInfo Then
            result = CType(target, PropertyInfo).GetValue(dalrelio, Nothing)
        Else
            Dim parms As ParameterInfo() = CType(target, MethodInfo).GetParameters()
            Dim given As New List(Of String)(Values)
            ' The caller's window is this window's handle.
            If parms.Length > 0 AndAlso (parms(0).Name = "ParentHwnd" Or parms(0).Name = "HMMHandle" Or parms(0).Name = "HidemaruHwnd") Then given.Insert(0, Handle.ToInt32().ToString())
            ReDim callArgs(parms.Length - 1)
            For i As Integer = 0 To parms.Length - 1
                Dim kind As Type = parms(i).ParameterType
                If kind.IsByRef Then kind = kind.GetElementType()
                If i < given.Count Then
                    callArgs(i) = Convert.ChangeType(given(i), kind)
                Else
                    callArgs(i) = parms(i).DefaultValue
                End If
            Next
            If Method.ToLower() = "savefile" AndAlso callArgs.Length > 2 Then File.WriteAllText(CStr(callArgs(2)), Document.Text)
            result = CType(target, MethodInfo).Invoke(dalrelio, callArgs)
        End If
        Console.WriteLine("result: " & CStr(result))
        If callArgs IsNot Nothing Then
            For i As Integer = 0 To callArgs.Length - 1
                Console.WriteLine("arg" & i & ": " & CStr(callArgs(i)))
            Next
        End If
        If Method.ToLower() = "loadfile" AndAlso CStr(result) <> "" AndAlso File.Exists(CStr(callArgs(2))) Then
            Document.Text = File.ReadAllText(CStr(callArgs(2)))
            Console.WriteLine("document: " & Document.Text.Length & " characters")
        End If
    End Sub
End Class
