Imports LorviLin.Common.Event
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.BackendControllers
Imports LorviLin.Engine.Tools.NinjectHelpers

Namespace Config.UpdateSystem.Controllers.UIControllers
    ''' <summary>
    ''' Holds the unpacking of downloaded customizations, shared by every download path.
    ''' </summary>
    Public Class UICustomizationRefresher

        Private Shared _unpackerManager As UnpackerManager

        Public Shared ReadOnly Property UnpackerManager As UnpackerManager
            Get
                If _unpackerManager Is Nothing Then
                    _unpackerManager = New UnpackerManager(NinjectKernel.Get(Of IEventDispatcher)())
                End If
                Return _unpackerManager
            End Get
        End Property

        ''' <summary>
        ''' Aborts the running unpackers and starts over with a manager that tracks none.
        ''' </summary>
        Public Shared Sub TryAbortAndResetAllOngoingUpdate(abortedBy As String)
            _unpackerManager?.TryAbortAll(abortedBy)
            _unpackerManager = Nothing
        End Sub
    End Class
End Namespace
