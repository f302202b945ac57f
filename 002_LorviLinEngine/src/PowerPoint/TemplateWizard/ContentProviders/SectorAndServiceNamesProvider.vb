' Groups four hierarchical pair-field providers: sector, sub-sector, service and sub-service
' names. On request, it collects each one's filtered value into a single CvFilterData. No values
' are cached: each call to GetCvFilterData queries all four providers again.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.CV

Namespace PowerPoint.TemplateWizard.ContentProviders
Public Class SectorAndServiceNamesProvider

    Private ReadOnly _sectorNameProvider As ProviderFromHierarchicalPairField
    Private ReadOnly _subSectorNameProvider As ProviderFromHierarchicalPairField
    Private ReadOnly _serviceNameProvider As ProviderFromHierarchicalPairField
    Private ReadOnly _subServiceNameProvider As ProviderFromHierarchicalPairField

    ''' <summary>
    ''' Providers are stored without null checks, so a null one fails only when GetCvFilterData
    ''' runs.
    ''' </summary>
    Public Sub New(sectorNameProvider As ProviderFromHierarchicalPairField, subSectorNameProvider As ProviderFromHierarchicalPairField, serviceNameProvider As ProviderFromHierarchicalPairField, subServiceNameProvider As ProviderFromHierarchicalPairField)
        _sectorNameProvider = sectorNameProvider
        _subSectorNameProvider = subSectorNameProvider
        _serviceNameProvider = serviceNameProvider
        _subServiceNameProvider = subServiceNameProvider
    End Sub
    Public Function GetCvFilterData() As CvFilterData
        ' GetItemValueWithFilter is called once on each provider, in the order sector, sub-sector,
        ' service, sub-service. The results are passed positionally in that same order.
        Return New CvFilterData(_sectorNameProvider.GetItemValueWithFilter(), _subSectorNameProvider.GetItemValueWithFilter(), _serviceNameProvider.GetItemValueWithFilter(), _subServiceNameProvider.GetItemValueWithFilter())
    End Function
End Class
End Namespace
