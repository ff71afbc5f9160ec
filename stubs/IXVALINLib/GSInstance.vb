' Stand-in for the maker's library IXVALINLib: Ghostscript through its gsapi (gsdll32.dll,
' mapped to Debian's libgs.so.10 by IXVALINLib.dll.config).
Imports System.Runtime.InteropServices

Namespace Services
    Public Class GSInstance
        Implements IDisposable

        Private Const gs_error_Quit As Integer = -101
        Private instance As IntPtr

        <DllImport("gsdll32.dll")>
        Private Shared Function gsapi_new_instance(ByRef pinstance As IntPtr, caller_handle As IntPtr) As Integer
        End Function

        <DllImport("gsdll32.dll")>
        Private Shared Function gsapi_init_with_args(pinstance As IntPtr, argc As Integer, argv As String()) As Integer
        End Function

        <DllImport("gsdll32.dll")>
        Private Shared Function gsapi_exit(pinstance As IntPtr) As Integer
        End Function

        <DllImport("gsdll32.dll")>
        Private Shared Sub gsapi_delete_instance(pinstance As IntPtr)
        End Sub

        Public Sub New()
            NewInstance()
        End Sub

        Private Sub NewInstance()
            ' gsapi_new_instance reads a non-null instance as one to share its context with.
            instance = IntPtr.Zero
            Dim code = gsapi_new_instance(instance, IntPtr.Zero)
            If code < 0 Then Throw New ExternalException("Ghostscript kunde inte startas.", code)
        End Sub

        ''' <summary>
        ''' Runs pdfwrite over files into outputFile, with options as further switches. Throws when
        ''' Ghostscript reports an error in any of the files.
        ''' </summary>
        Public Sub ConvertToPDF(files As String(), outputFile As String, options As String())
            ' "nul" is Windows' null device.
            If outputFile = "nul" Then outputFile = "/dev/null"
            Dim args = {"gs", "-q", "-dNOPAUSE", "-dBATCH", "-dSAFER", "-dPDFSTOPONERROR", "-sDEVICE=pdfwrite", "-sOutputFile=" & outputFile}.Concat(If(options, {})).Concat(files).ToArray
            SyncLock Me
                ' An instance takes one run of arguments, so each run gets a fresh one.
                Dim code = gsapi_init_with_args(instance, args.Length, args)
                gsapi_exit(instance)
                gsapi_delete_instance(instance)
                NewInstance()
                If code < 0 AndAlso code <> gs_error_Quit Then Throw New ExternalException("Ghostscript rapporterade fel " & code & ".", code)
            End SyncLock
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            SyncLock Me
                If instance = IntPtr.Zero Then Return
                gsapi_delete_instance(instance)
                instance = IntPtr.Zero
            End SyncLock
        End Sub
    End Class
End Namespace
