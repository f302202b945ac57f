' Reduces a sequence of qualification summaries to a single ISummaryOfQualifications, given a
' preferred language string and a CvFilterData; the result is one summary, not a list.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.CV

Namespace PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.Variables
    Public Interface ISummaryOfQualificationsFilter
        Function FilterSummaries(summaries As IEnumerable(Of ISummaryOfQualifications), preferedLanguage As String, cvFilterData As CvFilterData) As ISummaryOfQualifications
    End Interface
End Namespace
