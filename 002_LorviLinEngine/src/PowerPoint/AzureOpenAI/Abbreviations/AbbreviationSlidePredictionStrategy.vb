' Collects the text of each given slide into one string, sends every string to the query strategy
' concurrently, and merges the returned predictions so each abbreviation appears once.
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.AzureOpenAI.Abbreviations

    Public Class AbbreviationSlidePredictionStrategy
        Implements IAbbreviationPredictionStrategy

        Private ReadOnly _queryStrategy As IAbbreviationQueryStrategy

        Public Sub New(queryStrategy As IAbbreviationQueryStrategy)
            _queryStrategy = queryStrategy
        End Sub

        Public Async Function FindAbbreviationsAsync(slides As IEnumerable(Of Microsoft.Office.Interop.PowerPoint.Slide)) As Task(Of IEnumerable(Of AbbreviationPrediction)) Implements IAbbreviationPredictionStrategy.FindAbbreviationsAsync
            Dim entries As New List(Of String)

            For Each slide As Microsoft.Office.Interop.PowerPoint.Slide In slides
                ' Distinct shape texts are joined with no separator, e.g. "Agenda" and "KPI"
                ' become "AgendaKPI"; a seedless Aggregate needs each slide to have at least one
                ' shape.
                Dim entry As String = slide.ShapeList.Select(Function(shape) shape.Text).Distinct.Aggregate(Function(c, n) c + n)
                entries.Add(entry)
            Next

            Dim tasks = entries.Select(Function(entry) _queryStrategy.QueryAsync(entry))
            ' WhenAll waits for all queries and returns their lists in slide order.
            Dim results As List(Of AbbreviationPrediction)() = Await Task.WhenAll(tasks)

            ' Lists that came back as Nothing are skipped, and HighestConfidence reduces each
            ' abbreviation's predictions pairwise to one.
            Return results.Where(Function(data) data IsNot Nothing).SelectMany(Function(data) data).GroupBy(Function(data) data.Abbreviation).Select(Function(group) group.Aggregate(AddressOf AbbreviationPrediction.HighestConfidence))
        End Function

    End Class

End Namespace
