' Filters a sequence of ITocOptionChoice values for an option of type T.
Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
Public Interface IChoiceFilter(Of T)
    Function Apply(unfilteredChoices As IEnumerable(Of ITocOptionChoice(Of T))) As IEnumerable(Of ITocOptionChoice(Of T))

End Interface
End Namespace
