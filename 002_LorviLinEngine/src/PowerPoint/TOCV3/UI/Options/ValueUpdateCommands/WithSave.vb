' Decorator that saves the presentation's options after the wrapped update has run, so an option
' change is persisted right after it is applied.
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Public Class WithSave(Of T)
    Inherits UpdateValueCommandDecoratorBase(Of T)

    Private ReadOnly _presentationAsTocItem as IPresentationAsTocItem

    Public Sub New(wrappedCommand As IValueUpdateCommand(Of T), presentationAsTocItem As IPresentationAsTocItem)
        MyBase.New(wrappedCommand)
        _presentationAsTocItem = presentationAsTocItem
    End Sub

    Protected Overrides Sub AfterWrappedCommandExecuted(newValue As T)
        _presentationAsTocItem.SaveOptions()
    End Sub
End Class
End Namespace
