' Implements ICvPartnerService by forwarding each call to a real service held in a Lazy. The real
' service is therefore created only on the first call to any of its methods, and that same
' instance serves all later calls. Each method reads Lazy.Value and passes its arguments through
' unchanged, returning the inner result or task as it is.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis.CvPartner
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.CV

Namespace PowerPoint.TemplateWizard.ContentProviders

    Public Class LazyCvPartnerServiceProxy

        Implements ICvPartnerService

        ''' <summary>
        ''' Created on first Value access; thread-safety and exception caching follow the mode the
        ''' caller chose when building the Lazy.
        ''' </summary>
        Private ReadOnly _cvPartnerService As Lazy(Of ICvPartnerService)

        Public Sub New(cvPartnerService As Lazy(Of ICvPartnerService))
            _cvPartnerService = cvPartnerService
        End Sub

        Public Function GetImageAsync(externalId As String, smallVersion As Boolean) As Task(Of Byte()) Implements ICvPartnerService.GetImageAsync
            ' Value is read synchronously, so an exception from creating the service is thrown by
            ' this method itself rather than carried in the returned Task; the same holds for the
            ' other async methods.
            Dim cvPartnerService = _cvPartnerService.Value
            Return cvPartnerService.GetImageAsync(externalId, smallVersion)
        End Function

        Public Function GetMemberNameToValueAsync(userExternalId As String, chosenLanguage As String) As Task(Of Dictionary(Of String, String)) Implements ICvPartnerService.GetMemberNameToValueAsync
            Dim cvPartnerService = _cvPartnerService.Value
            Return cvPartnerService.GetMemberNameToValueAsync(userExternalId, chosenLanguage)
        End Function

        Public Function GetLabelAsync(externalId As String) As Task(Of String) Implements ICvPartnerService.GetLabelAsync
            Dim cvPartnerService = _cvPartnerService.Value
            Return cvPartnerService.GetLabelAsync(externalId)
        End Function

        Public Function GetInitialsAsync(externalId As String) As Task(Of String) Implements ICvPartnerService.GetInitialsAsync
            Dim cvPartnerService = _cvPartnerService.Value
            Return cvPartnerService.GetInitialsAsync(externalId)
        End Function

        Public Function GetUserCvAsync(externalId As String, userFullName As String, preferedLanguage As String, cvFilterData As CvFilterData) As Task(Of ItemMembersValueByName) Implements ICvPartnerService.GetUserCvAsync
            Dim cvPartnerService = _cvPartnerService.Value
            Return cvPartnerService.GetUserCvAsync(externalId, userFullName, preferedLanguage, cvFilterData)
        End Function

        ''' <summary>
        ''' The one synchronous member; it too creates the service if no other method has done so
        ''' yet.
        ''' </summary>
        Public Function GetCVPartnerLanguage(chosenLanguage As String) As String Implements ICvPartnerService.GetCVPartnerLanguage
            Dim cvPartnerService = _cvPartnerService.Value
            Return cvPartnerService.GetCVPartnerLanguage(chosenLanguage)
        End Function

    End Class

End Namespace
