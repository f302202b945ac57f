' A read-only project experience that exposes, through IExperience, its name, sector and service
' as multilingual texts, plus its chargeable hours and start date.
Namespace PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.CV
    Public Class ProjectExperience
        Implements IExperience

        Public ReadOnly Property Name As IMultiLanguageString Implements IExperience.Name
        Public ReadOnly Property Sector As IMultiLanguageString Implements IExperience.Sector
        Public ReadOnly Property Service As IMultiLanguageString Implements IExperience.Service
        Public ReadOnly Property ChargeableHours As Integer Implements IExperience.ChargeableHours
        Public ReadOnly Property StartDate As DateTime Implements IExperience.StartDate

        ''' <summary>
        ''' The startDate parameter is Date, which is the same type as the DateTime property.
        ''' </summary>
        Public Sub New(name As IMultiLanguageString, sector As IMultiLanguageString, service As IMultiLanguageString, chargeableHours As Integer, startDate As Date)
            _Name = name
            _Sector = sector
            _Service = service
            _ChargeableHours = chargeableHours
            _StartDate = startDate
        End Sub
    End Class
End Namespace
