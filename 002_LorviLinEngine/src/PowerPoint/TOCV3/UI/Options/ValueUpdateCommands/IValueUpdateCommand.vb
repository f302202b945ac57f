' Receives a new value and the coreUpdate delegate that performs the update, leaving it to the
' implementation when to call it.
Namespace PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Public Interface IValueUpdateCommand(Of T)
    Sub Execute(newValue As T, coreUpdate As Action(Of T))
End Interface
End Namespace
