' Declares one parameterless Execute step for operations on masters and layouts.
Namespace PowerPoint.Helpers.OperationsOnMastersAndLayouts
Public Interface IStep
    Sub Execute()
End Interface
End Namespace
