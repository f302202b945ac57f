' Innermost update command: it only invokes the supplied core update with the new value.
Namespace PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Public Class SimpleValueUpdate(Of T)
    Implements IValueUpdateCommand(Of T)

    Public Sub Execute(newValue As T, coreUpdate As Action(Of T)) Implements IValueUpdateCommand(Of T).Execute
        coreUpdate.Invoke(newValue)
    End Sub
End Class
End Namespace
