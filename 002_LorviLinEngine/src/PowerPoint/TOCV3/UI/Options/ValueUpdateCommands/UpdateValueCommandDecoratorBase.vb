' Base for decorators that add steps before and after a wrapped update command. Decorators nest,
' and each one delegates to the command it wraps.
Namespace PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Public MustInherit Class UpdateValueCommandDecoratorBase(Of T)
    Implements IValueUpdateCommand(Of T)

    Private ReadOnly Property WrappedCommand As IValueUpdateCommand(Of T)

    ''' <summary>
    ''' If the wrapped command throws, the after-step is skipped, so outer decorators never act on a
    ''' failed update.
    ''' </summary>
    Public Sub Execute(newValue As T, coreUpdate As Action(Of T)) Implements IValueUpdateCommand(Of T).Execute
        BeforeWrappedCommandExecuted(newValue)
        WrappedCommand.Execute(newValue, coreUpdate)
        AfterWrappedCommandExecuted(newValue)
    End Sub

    ''' <summary>
    ''' Both hooks are no-ops by default, so a subclass overrides only the side it needs.
    ''' </summary>
    Protected Overridable Sub AfterWrappedCommandExecuted(newValue As T)
    End Sub

    Protected Overridable Sub BeforeWrappedCommandExecuted(newValue As T)
    End Sub

    Protected Sub New(wrappedCommand As IValueUpdateCommand(Of T))
        _WrappedCommand = wrappedCommand
    End Sub
End Class
End Namespace
