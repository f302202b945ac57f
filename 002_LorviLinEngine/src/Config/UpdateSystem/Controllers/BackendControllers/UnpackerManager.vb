' Tracks every started unpacker and dispatches CustomizationUnpacked when none of them still
' reports unpacking. Start registers the unpacker before starting it, so IsUnzipOnGoing already
' counts it.
Imports LorviLin.Common.Event
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.Interfaces
Imports LorviLin.Engine.TemplatesAndStyles.Infra.Events

Namespace Config.UpdateSystem.Controllers.BackendControllers
    Public Class UnpackerManager

        Private ReadOnly _unpackers As List(Of IUnpacker) = New List(Of IUnpacker)
        Private ReadOnly _eventDispatcher As IEventDispatcher
        Private ReadOnly _lock As New Object

        Public Sub New(eventDispatcher As IEventDispatcher)
            Me._eventDispatcher = eventDispatcher
        End Sub

        Public Sub TryAbortAll(abortedBy As String)
            For Each unpacker In Me._unpackers
                ' Each registered IUnpacker is converted to FileBackgroundUnpacker for this call.
                FileBackgroundUnpacker.TryAbort(unpacker, abortedBy)
            Next
        End Sub

        Public Function IsUnzipOnGoing() As Boolean
            Return Me._unpackers.Any(Function(unpacker) unpacker.IsUnpacking())
        End Function

        Public Sub Start(unpacker As IUnpacker)
            Me._unpackers.Add(unpacker)
            unpacker.Start(AddressOf Me.OnUnpackOver)
        End Sub

        ''' <summary>
        ''' Runs on the finishing unpacker's thread after it has cleared its busy flag; the event
        ''' fires only if no registered unpacker still reports unpacking.
        ''' </summary>
        Private Sub OnUnpackOver()
            SyncLock Me._lock
                Dim noUnpackOnGoing = Not Me.IsUnzipOnGoing()

                If noUnpackOnGoing Then
                    Me._eventDispatcher.Dispatch(New CustomizationUnpacked())
                End If
            End SyncLock
        End Sub

    End Class
End Namespace
