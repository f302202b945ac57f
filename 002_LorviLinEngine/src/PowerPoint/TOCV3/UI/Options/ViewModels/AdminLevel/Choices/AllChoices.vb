' Filter that passes every choice through unchanged and returns the same sequence instance it was
' given.
Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
    Public Class AllChoices(Of T)
        Implements IChoiceFilter(Of T)

        Public Function Apply(unfilteredChoices As IEnumerable(Of ITocOptionChoice(Of T))) As IEnumerable(Of ITocOptionChoice(Of T)) Implements IChoiceFilter(Of T).Apply
            Return unfilteredChoices
        End Function
    End Class
End Namespace
