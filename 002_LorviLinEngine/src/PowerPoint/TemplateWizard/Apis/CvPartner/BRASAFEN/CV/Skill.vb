' A read-only skill whose name and category are multilingual texts.
Namespace PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.CV
    Public Class Skill
        Public ReadOnly Property Name As IMultiLanguageString
        Public ReadOnly Property Category As IMultiLanguageString

        Public Sub New(name As IMultiLanguageString, category As IMultiLanguageString)
            _Name = name
            _Category = category
        End Sub
    End Class
End Namespace
