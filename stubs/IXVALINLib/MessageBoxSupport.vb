' Stand-in for the maker's library IXVALINLib: a modal progress box over a background job.
Imports System.Runtime.ExceptionServices
Imports System.Threading

Namespace IXVALINGeneric
    Public Module MessageBoxSupport
        ''' <summary>
        ''' Shows an AsyncMessageBox over owner while work runs on a background thread, closes it
        ''' when work ends, and returns work's result or rethrows its exception.
        ''' </summary>
        Public Function DoWorkWithProgressMessage(Of T)(owner As IWin32Window, message As String, work As Func(Of AsyncMessageBox, T)) As T
            Dim result As T
            Dim failure As ExceptionDispatchInfo = Nothing
            Using box As New AsyncMessageBox With {.Text = message}
                AddHandler box.Shown,
                    Sub()
                        Dim worker As New Thread(
                            Sub()
                                Try
                                    result = work(box)
                                Catch ex As Exception
                                    failure = ExceptionDispatchInfo.Capture(ex)
                                End Try
                                box.BeginInvoke(New Action(AddressOf box.Close))
                            End Sub) With {.IsBackground = True}
                        worker.Start()
                    End Sub
                box.ShowDialog(owner)
            End Using
            failure?.Throw()
            Return result
        End Function
    End Module

    Public Class AsyncMessageBox
        Inherits Form

        Private ReadOnly messageLabel As New Label With {.Dock = DockStyle.Fill, .TextAlign = Drawing.ContentAlignment.MiddleCenter}

        Public Sub New()
            StartPosition = FormStartPosition.CenterParent
            FormBorderStyle = FormBorderStyle.FixedDialog
            ControlBox = False
            ShowInTaskbar = False
            Width = 360
            Height = 120
            Controls.Add(messageLabel)
        End Sub

        ''' <summary>Sets the progress text; callable from any thread.</summary>
        Public Sub SetProgressMessage(text As String)
            Invoke(Sub() messageLabel.Text = text)
        End Sub

        ''' <summary>Runs action on the box's UI thread.</summary>
        Public Overloads Sub Invoke(action As Action)
            MyBase.Invoke(action)
        End Sub

        ''' <summary>Runs func on the box's UI thread and returns its result.</summary>
        Public Overloads Function Invoke(Of T1, T2, T3, T4, TResult)(func As Func(Of T1, T2, T3, T4, TResult), arg1 As T1, arg2 As T2, arg3 As T3, arg4 As T4) As TResult
            Return MyBase.Invoke(func, arg1, arg2, arg3, arg4)
        End Function
    End Class
End Namespace
