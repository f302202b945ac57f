' Builds the standard chain of update commands for option view models, bound to one presentation.
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Public Class UpdateCommandFactory
    Private ReadOnly _presentationAsTocItem As IPresentationAsTocItem

    Public Sub New(presentationAsTocItem As IPresentationAsTocItem)
        _presentationAsTocItem = presentationAsTocItem
    End Sub

    Public Function Create(Of T)() As IValueUpdateCommand(Of T)
        ' On Execute the core update runs first, then MarkForHardRefresh, then SaveOptions,
        ' because each decorator's after-step runs only once its inner command returns.
        Return New WithSave(Of T)(
            new WithHardRefreshMarking(Of T)(
                New SimpleValueUpdate(Of T)(), _presentationAsTocItem), _presentationAsTocItem)
    End Function
End Class
End Namespace
