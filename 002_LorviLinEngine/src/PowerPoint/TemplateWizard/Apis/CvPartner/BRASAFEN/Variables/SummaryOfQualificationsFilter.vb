' Picks the single summary of qualifications that best fits the CV filter data. Each summary gets
' a score: the length of its description, plus a configured bonus for an exact or partial sector
' match. The highest score wins.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.CV

Namespace PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.Variables
    Public Class SummaryOfQualificationsFilter
        Implements ISummaryOfQualificationsFilter

        Private ReadOnly _pointsExactMatching As Integer
        Private ReadOnly _pointsPartialMatching As Integer

        Public Sub New(pointsExactMatching As Integer, pointsPartialMatching As Integer)
            _pointsExactMatching = pointsExactMatching
            _pointsPartialMatching = pointsPartialMatching
        End Sub

        Public Function FilterSummaries(summaries As IEnumerable(Of ISummaryOfQualifications), preferedLanguage As String, cvFilterData As CvFilterData) As ISummaryOfQualifications Implements ISummaryOfQualificationsFilter.FilterSummaries
            ' OrderByDescending is a stable sort, so on a tie the earliest summary wins. An empty
            ' sequence gives Nothing.
            Dim result As ISummaryOfQualifications = summaries.OrderByDescending(Function(summary) SummaryMatchEvaluator(summary, preferedLanguage, cvFilterData)).FirstOrDefault()
            Return result
        End Function

        Private Function SummaryMatchEvaluator(summary As ISummaryOfQualifications, preferedLanguage As String, cvFilterData As CvFilterData) As Integer
            ' The base score is the character count of the rendered description. For example, a
            ' 120-character text with a partial match worth 50 scores 170.
            Dim score As Integer = summary.Description.ToString(preferedLanguage).Count()

            ' The exact bonus needs a sector text equal to "SectorName / SubSectorName". The
            ' partial bonus is tried only when that fails, so the two bonuses never add up.
            If summary.Sectors.Any(Function(sector) sector.MatchesInOneLanguage($"{cvFilterData.SectorName}{MultiLanguageString.SectorAndServiceSeparator}{cvFilterData.SubSectorName}")) Then
                score += _pointsExactMatching

            ElseIf summary.Sectors.Any(Function(sector) sector.PartiallyMatchesInOneLanguage(cvFilterData.SectorName)) Then
                score += _pointsPartialMatching
            End If

            Return score
        End Function
    End Class
End Namespace
