Imports System.Runtime.InteropServices

''' <summary>
''' A native library loaded from a full path, whose exports are bound to delegates by name. Windows
''' loads it with LoadLibrary; elsewhere (Mono on Linux) with dlopen.
''' </summary>
Public Class UnmanagedLibrary

    Private ReadOnly _handle As IntPtr

    ''' <summary>
    ''' Loads the library; throws when it cannot be loaded.
    ''' </summary>
    Public Sub New(fileName As String)
        If IsWindows Then
            _handle = LoadLibrary(fileName)
        Else
            _handle = dlopen(fileName, RTLD_NOW)
        End If
        If _handle = IntPtr.Zero Then
            Throw New DllNotFoundException("Unable to load " & fileName)
        End If
    End Sub

    ''' <summary>
    ''' Binds the named export to a delegate of type TDelegate; throws when the export is missing.
    ''' </summary>
    Public Function GetUnmanagedFunction(Of TDelegate As Class)(functionName As String) As TDelegate
        Dim p As IntPtr
        If IsWindows Then
            p = GetProcAddress(_handle, functionName)
        Else
            p = dlsym(_handle, functionName)
        End If
        If p = IntPtr.Zero Then
            Throw New EntryPointNotFoundException(functionName)
        End If
        Return CType(CObj(Marshal.GetDelegateForFunctionPointer(p, GetType(TDelegate))), TDelegate)
    End Function

    Private Shared ReadOnly Property IsWindows As Boolean
        Get
            Return Environment.OSVersion.Platform = PlatformID.Win32NT
        End Get
    End Property

    Private Const RTLD_NOW As Integer = 2

    <DllImport("kernel32", CharSet:=CharSet.Ansi, SetLastError:=True)>
    Private Shared Function LoadLibrary(fileName As String) As IntPtr
    End Function

    <DllImport("kernel32", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
    Private Shared Function GetProcAddress(handle As IntPtr, procName As String) As IntPtr
    End Function

    <DllImport("libdl.so.2")>
    Private Shared Function dlopen(fileName As String, flags As Integer) As IntPtr
    End Function

    <DllImport("libdl.so.2")>
    Private Shared Function dlsym(handle As IntPtr, symbol As String) As IntPtr
    End Function

End Class
