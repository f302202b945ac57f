' Describes a selectable option with a settable Selected flag.
Namespace PowerPoint.SlideConverter.Models
Public Interface IOptionModel
    Property Selected As Boolean
End Interface
End Namespace
