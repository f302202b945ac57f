' Holds all choices for an option of type T, returns those that pass an IChoiceFilter, and maps a
' value back to its choice.
Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
Public Interface ITocOptionChoiceProvider(Of T)
    ReadOnly Property AllChoices As List(Of ITocOptionChoice(Of T))
    Function GetFilteredValues(filter As IChoiceFilter(Of T)) As List(Of ITocOptionChoice(Of T))
    Function FromValue(value As T) As ITocOptionChoice(Of T)
End Interface
End Namespace
