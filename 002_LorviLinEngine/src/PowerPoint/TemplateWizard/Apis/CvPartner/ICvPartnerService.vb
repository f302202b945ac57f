' Inherits image, label and initials lookups from ISelectedItemDataService and adds CV reads keyed
' by a user's external id and a language.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.CV
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.Variables
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders
Imports LorviLin.Engine.PowerPoint.TemplateWizard.UI.ViewModel.SelectedItemDataService

Namespace PowerPoint.TemplateWizard.Apis.CvPartner
    Public Interface ICvPartnerService
        Inherits ISelectedItemDataService

        Function GetMemberNameToValueAsync(userExternalId As String, chosenLanguage As String) As Task(Of Dictionary(Of String, String))
        ''' <summary>
        ''' Unlike GetMemberNameToValueAsync, also takes the user's full name and a CvFilterData,
        ''' and yields an ItemMembersValueByName rather than a dictionary.
        ''' </summary>
        Function GetUserCvAsync(externalId As String, userFullName As String, preferedLanguage As String, cvFilterData As CvFilterData) As Task(Of ItemMembersValueByName)
        Function GetCVPartnerLanguage(chosenLanguage As String) As String
    End Interface

End Namespace
