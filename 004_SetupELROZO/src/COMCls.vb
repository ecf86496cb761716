' Registers and unregisters components in two ways. Managed assemblies are loaded from a path and
' handed to RegistrationServices. For native COM DLLs, the DLL is loaded with LoadLibrary and its
' exported DllRegisterServer or DllUnregisterServer entry is called through a delegate. Each
' public method first checks that the file exists, and returns True only when every step after
' that succeeds. The native pair shares the hModule and delegate fields, so each call overwrites
' them and frees the library before it returns.
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Runtime.InteropServices.RegistrationServices

''' <summary>
''' COM及びアセンブリの登録を行うクラス
''' </summary>
''' <remarks></remarks>
Public Class COMCls

    ''' <summary>
    ''' With CharSet.Ansi the path is passed as an ANSI string, and the call resolves to the ANSI
    ''' LoadLibraryA export.
    ''' </summary>
    <DllImport("Kernel32.dll", EntryPoint:="LoadLibrary", CharSet:=CharSet.Ansi)> _
    Private Shared Function LoadLibrary(ByVal lpDllName As String) As IntPtr
    End Function
    <DllImport("Kernel32.dll", EntryPoint:="FreeLibrary", CharSet:=CharSet.Auto)> _
    Private Shared Function FreeLibrary(ByVal hModule As IntPtr) As Int32
    End Function
    ''' <summary>
    ''' GetProcAddress takes the export name as an ANSI string, which is why CharSet.Ansi is used
    ''' here.
    ''' </summary>
    <DllImport("Kernel32.dll", EntryPoint:="GetProcAddress", CharSet:=CharSet.Ansi)> _
    Private Shared Function GetProcAddress(ByVal hModule As IntPtr, ByVal lpProcName As String) As IntPtr
    End Function
    ''' <summary>
    ''' Holds the module handle of the DLL loaded by the latest RegisterCOM or UnRegisterCOM call;
    ''' each of them releases it with FreeLibrary before returning.
    ''' </summary>
    Private hModule As IntPtr

    ''' <summary>
    ''' Matches the standard COM self-registration exports: they take no arguments and return an
    ''' HRESULT as Integer, where 0 means S_OK.
    ''' </summary>
    Private Delegate Function DllRegisterServer() As Integer
    Private Delegate Function DllUnRegisterServer() As Integer
    ''' <summary>
    ''' These delegates are built from export addresses inside the loaded module, so they are
    ''' invoked before FreeLibrary releases it.
    ''' </summary>
    Private RegisterServer As DllRegisterServer
    Private UnRegisterServer As DllUnRegisterServer

    ''' <summary>
    ''' DLL(アセンブリ)の登録を行います。
    ''' </summary>
    ''' <param name="DllFilename">登録するDLL(アセンブリ)のフルパス</param>
    ''' <returns>成功:TRUE</returns>
    ''' <remarks></remarks>
    Public Function RegisterASM(ByVal DllFilename As String) As Boolean
        ' With Resume Next, any exception moves on to the next statement, so failures show up only
        ' through the checks that follow.
        On Error Resume Next

        Dim A As Assembly = Nothing
        ' RegistrationServices writes the COM registry entries for the assembly's COM-visible
        ' types. SetCodeBase also records the file path, and a False result means no types were
        ' registered.
        Dim RegisterSvr As New RegistrationServices()

        Dim FName As String = ""
        Dim fname2 As String = ""

        FName = DllFilename

        ''ファイルがない場合は失敗
        If pclsFS.CheckFile(FName) = False Then
            RegisterASM = False
            Exit Function
        End If

        ' If LoadFile throws, Resume Next skips the assignment, so A stays Nothing and the check
        ' below returns False.
        A = Nothing
        A = Assembly.LoadFile(FName)
        If A Is Nothing Then
            RegisterASM = False
            Exit Function
        End If

        ''登録する
        ''回数制限は無し
        If RegisterSvr.RegisterAssembly( _
            A, _
            AssemblyRegistrationFlags.SetCodeBase) = False Then
            ''登録ノード先を変更出来なかった場合

            RegisterASM = False
            Exit Function
        End If

        RegisterASM = True

    End Function

    ''' <summary>
    ''' DLL(アセンブリ)の登録解除を行います。
    ''' </summary>
    ''' <param name="DllFilename">登録するDLL(アセンブリ)のフルパス</param>
    ''' <returns>成功:TRUE</returns>
    ''' <remarks></remarks>
    Public Function UnRegisterASM(ByVal DllFilename As String) As Boolean
        On Error Resume Next

        Dim A As Assembly = Nothing
        ' Follows the same sequence as RegisterASM but calls UnregisterAssembly, which removes the
        ' registry entries for the assembly's types.
        Dim RegisterSvr As New RegistrationServices()
        Dim FName As String = ""
        Dim fname2 As String = ""

        FName = DllFilename

        ''ファイルがない場合は失敗
        If pclsFS.CheckFile(FName) = False Then
            UnRegisterASM = False
            Exit Function
        End If

        A = Assembly.LoadFile(FName)
        If A Is Nothing Then
            UnRegisterASM = False
            Exit Function
        End If

        ''登録解除する
        ''回数制限は無し
        If RegisterSvr.UnregisterAssembly(A) = False Then
            ''登録ノード先を変更出来なかった場合

            UnRegisterASM = False
            Exit Function
        End If

        UnRegisterASM = True

    End Function

    ''' <summary>
    ''' COMの登録を行います。
    ''' </summary>
    ''' <param name="DllFilename">登録するCOMのフルパス</param>
    ''' <returns>成功:TRUE</returns>
    ''' <remarks></remarks>
    Public Function RegisterCOM(ByVal DllFilename As String) As Boolean
        On Error Resume Next

        Dim ResultCode As Integer = -1

        'ファイルがない場合は失敗
        If CheckFile(DllFilename) = False Then
            Return False
        End If

        'ファイルをロード
        hModule = LoadLibrary(DllFilename)
        ' LoadLibrary returns a zero handle when the DLL, or a DLL it depends on, cannot be
        ' loaded.
        If hModule = System.IntPtr.Zero Then
            Return False
        End If

        Dim pFnc As IntPtr = Nothing

        '関数を取得
        '  DllRegisterServer　COM登録
        pFnc = GetProcAddress(hModule, "DllRegisterServer")
        ' A zero address means the DLL has no such export, so it cannot register itself; the
        ' library is freed before returning False.
        If pFnc <> System.IntPtr.Zero Then
            RegisterServer = _
                CType(Marshal.GetDelegateForFunctionPointer _
                (pFnc, GetType(DllRegisterServer)), DllRegisterServer)
        Else
            FreeLibrary(hModule)
            Return False
        End If

        'DLLを登録する
        ResultCode = RegisterServer.Invoke()
        'ライブラリの開放
        FreeLibrary(hModule)
        ' Only S_OK (0) counts as success; any other HRESULT, including positive success codes
        ' such as S_FALSE, gives False.
        If ResultCode = 0 Then
            'メソッド成功
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' COMの登録解除を行います。
    ''' </summary>
    ''' <param name="DllFilename">登録解除するCOMのフルパス</param>
    ''' <returns>成功:TRUE</returns>
    ''' <remarks></remarks>
    Public Function UnRegisterCOM(ByVal DllFilename As String) As Boolean
        On Error Resume Next

        Dim ResultCode As Integer = -1

        'ファイルがない場合は失敗
        If CheckFile(DllFilename) = False Then
            Return False
        End If

        'ファイルをロード
        hModule = LoadLibrary(DllFilename)
        If hModule = System.IntPtr.Zero Then
            Return False
        End If


        Dim pFnc As IntPtr = Nothing

        '関数を取得
        '  DllUnregisterServer　COM登録解除
        pFnc = GetProcAddress(hModule, "DllUnregisterServer")
        ' The export is spelled DllUnregisterServer, and GetProcAddress matches names
        ' case-sensitively, so this string must not follow the delegate type's capitalisation.
        If pFnc <> System.IntPtr.Zero Then
            UnRegisterServer = _
                CType(Marshal.GetDelegateForFunctionPointer(pFnc, GetType(DllUnRegisterServer)), DllUnRegisterServer)
        Else
            FreeLibrary(hModule)
            Return False
        End If

        'DLLを登録解除する
        ResultCode = UnRegisterServer.Invoke()
        ' The library is freed only after the call returns, because the delegate points into the
        ' loaded module.
        FreeLibrary(hModule)
        If ResultCode = 0 Then
            'メソッド成功
            Return True
        Else
            Return False
        End If

    End Function

    '----------------------------------------------------------------
    'ファイルの有無チェック
    '引数 :Filename ファイル名(フルパス)
    '戻値 :TRUE     ファイルがある(チェックOK)
    '     :FALSE    ファイルがない(チェック失敗)
    '----------------------------------------------------------------
    Private Function CheckFile(ByVal Filename As String) As Boolean
        ' Any exception raised by the check is swallowed by Resume Next, leaving the default
        ' False.
        On Error Resume Next

        If My.Computer.FileSystem.FileExists(Filename) Then
            CheckFile = True
        Else
            CheckFile = False
        End If

    End Function

End Class
