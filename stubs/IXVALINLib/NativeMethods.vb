' Stand-in for the maker's library IXVALINLib: loading a native library, by dlopen on this OS.
Imports System.Runtime.InteropServices

Namespace IO
    Public Module NativeMethods
        Private Const RTLD_NOW As Integer = 2

        <DllImport("libdl.so.2")>
        Private Function dlopen(fileName As String, flags As Integer) As IntPtr
        End Function

        ''' <summary>Loads the library at path; IntPtr.Zero when that fails.</summary>
        Public Function LoadLibrary(path As String) As IntPtr
            Return dlopen(path, RTLD_NOW)
        End Function
    End Module
End Namespace
