' Holds a single on/off option whose Selected value starts from the constructor argument.
Namespace PowerPoint.SlideConverter.Models
Public Class OptionModel
    Implements IOptionModel
    
    Public Property Selected As Boolean Implements IOptionModel.Selected
    
    Public Sub New(selected As Boolean)
        Me.Selected = selected
    End Sub
End Class
End Namespace
