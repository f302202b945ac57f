' Read-only view of one CV experience entry: three multi-language texts (name, sector, service),
' an integer count of chargeable hours and a start date.
Namespace PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.CV
    Public Interface IExperience
        ReadOnly Property Name As IMultiLanguageString
        ReadOnly Property Sector As IMultiLanguageString
        ReadOnly Property Service As IMultiLanguageString
        ReadOnly Property ChargeableHours As Integer
        ReadOnly Property StartDate As Date

    End Interface
End Namespace
