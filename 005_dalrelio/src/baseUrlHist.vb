Imports System.Runtime.InteropServices

''' <summary>
''' Adds a loaded page to the system's URL history (the shell's IUrlHistoryStg), beside the
''' program's own history (basFavCode.AddRireki).
''' </summary>
Module baseUrlHist
    <ComImport(), Guid("3C374A41-BAE4-11CF-BF7D-00AA006946EE"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Private Interface IUrlHistoryStg
        Sub AddUrl(<MarshalAs(UnmanagedType.LPWStr)> pocsUrl As String, <MarshalAs(UnmanagedType.LPWStr)> pocsTitle As String, dwFlags As Integer)
    End Interface

    Private Declare Function CoCreateInstance Lib "ole32" (ByRef rclsid As Guid, ByVal pUnkOuter As IntPtr, ByVal dwClsContext As Integer, ByRef riid As Guid, <MarshalAs(UnmanagedType.IUnknown)> ByRef ppv As Object) As Integer

    Public Sub AddUrlHist(ByVal URL As String, ByVal Title As String)
        Dim objStg As Object = Nothing
        Try
            'CLSID_CUrlHistory, CLSCTX_INPROC_SERVER
            If CoCreateInstance(New Guid("3C374A40-BAE4-11CF-BF7D-00AA006946EE"), IntPtr.Zero, 1, GetType(IUrlHistoryStg).GUID, objStg) <> 0 Then Exit Sub
        Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
            ' No shell URL history here (not Windows): only the program's own history is kept.
            Exit Sub
        End Try
        CType(objStg, IUrlHistoryStg).AddUrl(URL, Title, 0)   'ADDURL_ADDTOHISTORYANDCACHE
    End Sub
End Module
