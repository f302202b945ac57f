Imports System.Threading.Tasks
Imports LorviLin.Common.Helpers.Tools

Namespace Tools.WindowsAPI.ClipboardAPI
    ''' <summary>
    ''' Clipboard work that another program may disturb (the clipboard is busy, or its content is
    ''' replaced between a copy and its paste): each call is tried again after short waits.
    ''' </summary>
    Public NotInheritable Class ClipboardWrapper
        ' The clipboard's own retries when it is held by another program.
        Private Const SetDataRetryTimes As Integer = 10
        Private Const SetDataRetryDelayInMs As Integer = 100

        Private Sub New()
        End Sub

        ''' <summary>A copy and the paste that takes it, tried again together.</summary>
        Public Shared Sub CopyPasteAction(copyPaste As Action)
            Call New RetryWrapper().RetryAction(copyPaste)
        End Sub

        ''' <summary>A copy and the paste that takes it, tried again together; a Nothing result is kept.</summary>
        Public Shared Function CopyPasteFunction(Of T)(copyPaste As Func(Of T)) As T
            Return New RetryWrapper().RetryFunction(copyPaste, False)
        End Function

        ''' <summary>As CopyPasteFunction, waiting between tries without blocking the thread.</summary>
        Public Shared Function CopyPasteFunctionAsync(Of T)(copyPaste As Func(Of T)) As Task(Of T)
            Return New RetryWrapper().RetryFunctionAsync(copyPaste, False)
        End Function

        ''' <summary>One clipboard step (a copy or a paste alone), tried again.</summary>
        Public Shared Sub ObsoleteRetryAction(action As Action)
            Call New RetryWrapper().RetryAction(action)
        End Sub

        ''' <summary>One clipboard step tried again; with throwIfResultIsNull a Nothing result counts as a failure.</summary>
        Public Shared Function ObsoleteRetryFunction(Of T)(func As Func(Of T), throwIfResultIsNull As Boolean) As T
            Return New RetryWrapper().RetryFunction(func, throwIfResultIsNull)
        End Function

        ''' <summary>Puts data on the clipboard, kept there after the add-in exits.</summary>
        Public Shared Sub SetDataObject(data As Object)
            Clipboard.SetDataObject(data, True, SetDataRetryTimes, SetDataRetryDelayInMs)
        End Sub

        Public Shared Sub ClearClipboard()
            Call New RetryWrapper().RetryAction(AddressOf Clipboard.Clear)
        End Sub
    End Class
End Namespace
