' Wraps each supplied numbering type in a NumberingTypeChoice, using the type's Name as the
' tooltip. The resulting list is set once in the constructor.
Imports LorviLin.Engine.PowerPoint.TOCV3.Options.NumberingTypes
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
    Public Class NumberingTypeChoiceProvider
        Inherits TocOptionChoiceProviderBase(Of INumberingType)

        Public Sub New(numberingTypes As List(Of INumberingType))
            ' Choices keep the input order. A null list throws here. Duplicates are kept, and
            ' DistinctNumberingTypes can merge entries that have the same label.
            AllChoices = numberingTypes.Select(Function(numberingType) ToNumberingTypeChoice(numberingType)).ToList()
        End Sub

        Public Overrides ReadOnly Property AllChoices As List(Of ITocOptionChoice(Of INumberingType))

        Private Shared Function ToNumberingTypeChoice(numberingType As INumberingType) As ITocOptionChoice(Of INumberingType)
            Return New NumberingTypeChoice(numberingType, numberingType.Name)
        End Function
    End Class
End Namespace
