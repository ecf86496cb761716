' Stands in for Microsoft.VisualBasic.Compatibility.VB6.Support (Microsoft.VisualBasic.Compatibility.dll,
' not on Mono): only VB6.Format, which 005 calls, handed on to Microsoft.VisualBasic.Strings.Format.
Namespace Microsoft.VisualBasic.Compatibility.VB6
    Public Module Support
        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            Return Microsoft.VisualBasic.Strings.Format(Expression, Style)
        End Function
    End Module
End Namespace
