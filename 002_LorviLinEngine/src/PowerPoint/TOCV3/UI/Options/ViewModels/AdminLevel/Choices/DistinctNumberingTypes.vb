' Filters numbering-type choices so that only one choice remains for each display name. Types that
' render identical sample labels then appear only once.
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerPoint.TOCV3.Options.NumberingTypes

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
    Public Class DistinctNumberingTypes
        Implements IChoiceFilter(Of INumberingType)

        Public Function Apply(unfilteredChoices As IEnumerable(Of ITocOptionChoice(Of INumberingType))) As IEnumerable(Of ITocOptionChoice(Of INumberingType)) Implements IChoiceFilter(Of INumberingType).Apply
            Return unfilteredChoices.DistinctBy(Function(choice) choice.DisplayName)
        End Function
    End Class
End Namespace
