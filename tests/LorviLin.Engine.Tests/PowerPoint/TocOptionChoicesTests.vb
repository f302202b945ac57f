Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
Imports Xunit

Namespace PowerPoint
    ''' <summary>
    ''' The agenda options offered as choices: each choice stands for the option values it sets.
    ''' </summary>
    Public Class TocOptionChoicesTests
        <Fact>
        Public Sub TwoColumnChoicesCoverTheFlagPairsTheAgendaUses()
            Dim provider As ITocOptionChoiceProvider(Of AgendaOnTwoColumnsChoiceValue) = New AgendaOnTwoColumnsChoiceProvider()
            Dim choices = provider.GetFilteredValues(New AllChoices(Of AgendaOnTwoColumnsChoiceValue))

            Assert.Equal(3, choices.Count)
            Assert.Equal(provider.AllChoices.Count, choices.Count)
            Assert.Equal(choices(1).Value, provider.FromValue(New AgendaOnTwoColumnsChoiceValue(True, False)).Value)
            Assert.Equal(New AgendaOnTwoColumnsChoiceValue(False, False), choices(2).Value)
            Assert.Throws(Of InvalidOperationException)(Function() provider.FromValue(New AgendaOnTwoColumnsChoiceValue(False, True)))
        End Sub
    End Class
End Namespace
