' Describes one qualifications summary as a multi-language description plus an array of
' multi-language sector entries.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.CV

Namespace PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.Variables
    Public Interface ISummaryOfQualifications
        ReadOnly Property Description As IMultiLanguageString
        ReadOnly Property Sectors As IMultiLanguageString()
    End Interface
End Namespace
