' Choices for the recolor target value: a color, transparent, or no action.
Namespace ImportExcel.Recolor.UI.AddEdit.ViewModels
    Public Enum ToEnum
        Color
        Transparent
        DoNothing
    End Enum
End Namespace
