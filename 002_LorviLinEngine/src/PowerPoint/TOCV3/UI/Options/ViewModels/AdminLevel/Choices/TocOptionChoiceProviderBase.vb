' Base for choice providers: subclasses supply the full list, and this class derives filtered
' lists and value lookups from it, reading AllChoices again on each call.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
    Public MustInherit Class TocOptionChoiceProviderBase(Of T)
        Implements ITocOptionChoiceProvider(Of T)

        Public MustOverride ReadOnly Property AllChoices As List(Of ITocOptionChoice(Of T)) Implements ITocOptionChoiceProvider(Of T).AllChoices

        Public Function GetFilteredValues(filter As IChoiceFilter(Of T)) As List(Of ITocOptionChoice(Of T)) Implements ITocOptionChoiceProvider(Of T).GetFilteredValues
            Return filter.Apply(AllChoices).ToList()
        End Function

        Public Function FromValue(value As T) As ITocOptionChoice(Of T) Implements ITocOptionChoiceProvider(Of T).FromValue
            ' Returns the first choice whose Value.Equals the argument. If nothing matches, First
            ' throws InvalidOperationException.
            Return AllChoices.First(Function(c) c.Value.Equals(value))
        End Function
    End Class
End Namespace
