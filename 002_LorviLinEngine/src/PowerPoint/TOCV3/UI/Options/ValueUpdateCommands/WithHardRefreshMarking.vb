' Decorator that marks the presentation for a hard refresh once the wrapped update has completed.
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Public Class WithHardRefreshMarking(Of T)
    Inherits UpdateValueCommandDecoratorBase(Of T)
    Private ReadOnly _presentationAsTocItem As IPresentationAsTocItem

    Public Sub New(wrappedCommand As IValueUpdateCommand(Of T), presentationAsTocItem As IPresentationAsTocItem)
        MyBase.New(wrappedCommand)

        _presentationAsTocItem = presentationAsTocItem
    End Sub

    Protected Overrides Sub AfterWrappedCommandExecuted(newValue As T)
        ' Reached only when the wrapped command returned without throwing.
        _presentationAsTocItem.MarkForHardRefresh()
    End Sub
End Class
End Namespace
