Imports LorviLin.Engine.PowerPoint.TemplateWizard
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs
Imports LorviLin.Engine.PowerPoint.TemplateWizard.SlideDeckFromLibraryVariables
Imports Xunit

Namespace PowerPoint
    ''' <summary>
    ''' How the template wizard turns the user's answers into a template, slide deck or shape name:
    ''' its correspondence table, and the multiple selections split into one answer set each.
    ''' </summary>
    Public Class TemplateWizardRulesTests
        Private Shared ReadOnly Table As New CorrespondanceTable(New List(Of Dictionary(Of String, String)) From {
            Row("FR", "L", "A"), Row("*", "L", "B"), Row("*", "*", "C")}, "test table")

        Private Shared Function Row(language As String, size As String, result As String) As Dictionary(Of String, String)
            Return New Dictionary(Of String, String) From {{"Language", language}, {"Size", size}, {CorrespondanceTable.ResultKey, result}}
        End Function

        Private Shared Function Answers(language As String, size As String) As Dictionary(Of String, String)
            Return New Dictionary(Of String, String) From {{"language", language}, {"size", size}}
        End Function

        <Fact>
        Public Sub TheFirstRowMatchingEveryAnswerWinsAndAStarMatchesAnyValue()
            Assert.Equal("A", Table.GetResult(Answers("FR", "L")))
            Assert.Equal("B", Table.GetResult(Answers("EN", "L")))
            Assert.Equal("C", Table.GetResult(Answers("EN", "S")))
            Assert.Null(New CorrespondanceTable(New List(Of Dictionary(Of String, String)), "empty table").GetResult(Answers("FR", "L")))
            Assert.Throws(Of TemplateWizardException)(Function() Table.GetResult(New Dictionary(Of String, String) From {{"Color", "Red"}}))
        End Sub

        <Fact>
        Public Sub EachValueOfAMultipleSelectionIsLookedUpOnItsOwn()
            Dim answerSets = New InputValuesSplitter(";").Split(New InputValues(Answers("FR;EN", "L")))

            Assert.Equal({"A", "B"}, answerSets.Select(AddressOf Table.GetResult).ToArray())
        End Sub
    End Class
End Namespace
