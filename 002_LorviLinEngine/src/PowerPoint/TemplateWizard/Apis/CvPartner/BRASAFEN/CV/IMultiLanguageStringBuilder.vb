' Turns a MultiLanguageStringDTO into an IMultiLanguageString, and also exposes an Empty instance.
Namespace PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.CV
    Public Interface IMultiLanguageStringBuilder
        Function Build(multiLanguageStringDTO As MultiLanguageStringDTO) As IMultiLanguageString
        ReadOnly Property Empty As IMultiLanguageString
    End Interface
End Namespace
