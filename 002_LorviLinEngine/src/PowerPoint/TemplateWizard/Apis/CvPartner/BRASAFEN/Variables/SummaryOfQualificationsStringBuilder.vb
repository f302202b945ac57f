' Turns an array of summaries into one string. The injected filter chooses the best summary, and
' the builder returns its description in the preferred language.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.CV

Namespace PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.Variables
    Public Class SummaryOfQualificationsStringBuilder
        Inherits StringVariableBuilder

        Private ReadOnly _summaryFilter As ISummaryOfQualificationsFilter

        Public Sub New(summaryFilter As ISummaryOfQualificationsFilter)
            _summaryFilter = summaryFilter
        End Sub

        Public Overloads Function Build(summaries As SummaryOfQualifications(), preferedLanguage As String, cvFilterData As CvFilterData) As String

            Dim selectedSummary As ISummaryOfQualifications = _summaryFilter.FilterSummaries(summaries, preferedLanguage, cvFilterData)
            ' Returns Nothing when the filter selects no summary, for example from an empty array,
            ' or when the chosen summary has no description.
            Return selectedSummary?.Description?.ToString(preferedLanguage)
        End Function

    End Class
End Namespace
