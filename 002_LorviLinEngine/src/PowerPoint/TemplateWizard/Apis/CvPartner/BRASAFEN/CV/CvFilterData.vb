' Carries four plain-string filter values, a sector and sub-sector plus a service and sub-service.
' They are set once by the constructor and exposed read-only.
Namespace PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.CV
Public Class CvFilterData
    Public ReadOnly Property SectorName As String
    Public ReadOnly Property SubSectorName As String
    Public ReadOnly Property ServiceName As String
    Public ReadOnly Property SubServiceName As String

    Public Sub New(sectorName As String, subSectorName As String, serviceName As String, subServiceName As String)
        _SectorName = sectorName
        _SubSectorName = subSectorName
        _ServiceName = serviceName
        _SubServiceName = subServiceName
    End Sub
End Class
End Namespace
