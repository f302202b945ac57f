' A read-only record of one education entry, whose degree, school and description are multilingual
' texts set once in the constructor.
Namespace PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.CV
    Public Class Education
        Public ReadOnly Property Degree As IMultiLanguageString
        Public ReadOnly Property School As IMultiLanguageString
        Public ReadOnly Property Description As IMultiLanguageString

        Public Sub New(degree As IMultiLanguageString, school As IMultiLanguageString, description As IMultiLanguageString)
            _Degree = degree
            _School = school
            _Description = description
        End Sub
    End Class
End Namespace
