Imports LorviLin.Common.Bits

Namespace Tools.AutoUpdate
    ''' <summary>
    ''' Hands each update package that BITS has finished downloading to the given action.
    ''' </summary>
    Public Class OnAfterCompleteJobStateProcessor
        Inherits DownloadJobStateProcessorBase

        Private ReadOnly _afterComplete As Action(Of IDownloadJob)

        Public Sub New(afterComplete As Action(Of IDownloadJob))
            _afterComplete = afterComplete
        End Sub

        Protected Overrides Sub AfterComplete(job As BitsJobAdapter)
            _afterComplete(job)
        End Sub
    End Class
End Namespace
