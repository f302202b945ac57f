' Message area for the tombstone pane that adds a shortcut to show a monitored task's error as a
' failure message.
Imports LorviLin.ContentRepository
Imports LorviLin.Engine.Tools.UI.WPF
Imports LorviLin.Engine.Tools.UI.WPF.AsyncTask

Namespace PowerpointToolbox.Tombstone.Pane.ViewModels

    ''' <summary>
    ''' ViewModel for <see cref="TombstoneMessageAreaView"/>
    ''' </summary>
    Public Class TombstoneMessageAreaViewModel
        Inherits MessageAreaViewModel

        Friend Sub New()
            ' Nothing
        End Sub

        ''' <summary>
        ''' The generic parameter only lets monitors of any result type be accepted. The third
        ''' argument to UpdateMessage is always passed as Nothing.
        ''' </summary>
        Friend Sub UpdateFailureMessage(Of T)(taskMonitor As TaskMonitorBase(Of T))
            UpdateMessage(taskMonitor.ErrorMessage, MessageType.Failure, Nothing)
        End Sub

    End Class

End Namespace
