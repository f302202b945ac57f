' Search bar field that allows several selections, stored in Value as keys joined by IdSeparator.
' Its view model receives a selected-item data service: one built by DataServiceFactory from the
' field's options and content provider when options exist, otherwise the given CvPartner service.
' The field also publishes the display names of the selected items as extra values. These always
' go under the field id plus DisplaySuffix, joined by a comma and space, and also under a
' ProviderFromApi display-names key, joined by semicolons, when such a key is set.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis.CvPartner
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders
Imports LorviLin.Engine.PowerPoint.TemplateWizard.UI.ViewModel
Imports LorviLin.Engine.PowerPoint.TemplateWizard.UI.ViewModel.SelectedItemDataService

Namespace PowerPoint.TemplateWizard.WizardFields
    Public Class WizardFieldSearchBarMultiSelection
        Inherits WizardField
        Implements IWizardFieldWithList
        Implements IWizardFieldWithAdditionalValues

        Public Sub New(fieldDTO As WizardFieldDTO, cvPartnerService As ICvPartnerService,
                       Optional contentProvider As IContentProvider = Nothing)
            ' The option keys that DataServiceFactory recognises form the supported set, so only
            ' other keys are logged.
            MyBase.New(fieldDTO, contentProvider, DataServiceFactory.GetSupportedOptions())

            ' Any non-Nothing options object, even an empty one, selects the factory-built service
            ' over cvPartnerService.
            If fieldDTO.Options IsNot Nothing Then
                _selectedItemDataService = DataServiceFactory.Create(fieldDTO.Options, contentProvider)
            Else
                _selectedItemDataService = cvPartnerService
            End If

            _Update = New FieldUpdateStatus()
        End Sub

        Public Overrides Function CreateViewModel() As WizardFieldViewModel
            Return New WizardFieldSearchBarMultiSelectionViewModel(Me, _selectedItemDataService)
        End Function

        Private ReadOnly _selectedItemDataService As ISelectedItemDataService

        Public Const IdSeparator As Char = ";"c
        Private Const DisplaySuffix = ".SelectedLabels"

        Public Function GetAdditionalValuesById() As Dictionary(Of String, String) Implements IWizardFieldWithAdditionalValues.GetAdditionalValuesById
            Dim ids = New Dictionary(Of String, String)()

            ' An empty provider yields no extra values, not even the label key.
            If TypeOf ContentProvider Is EmptyContentProvider Then
                Return ids
            End If

            ' Example: Id Team with selected items labelled A and B adds Team.SelectedLabels = "A,
            ' B".
            ids.Add($"{Id}{DisplaySuffix}", GetSelectedDisplayNames(", "))

            ' TryCast gives Nothing for other provider types, so those providers return only the
            ' label key.
            Dim providerAPI = TryCast(ContentProvider, ProviderFromApi)
            If providerAPI Is Nothing OrElse String.IsNullOrEmpty(providerAPI.DisplayNamesKey) Then
                Return ids
            End If
            ids.Add(providerAPI.DisplayNamesKey, GetSelectedDisplayNames(";"))

            Return ids
        End Function

#Region "Helpers"
        Private Function GetSelectedDisplayNames(separator As String) As String
            If String.IsNullOrEmpty(Value) OrElse Ignored Then
                Return String.Empty
            End If

            ' Example: Value "k1;k2" yields the keys k1 and k2, looked up in that order; a
            ' repeated key repeats its name.
            Dim keys = Value.Split(IdSeparator)

            ' The provider is asked for its items on every call, so one GetAdditionalValuesById
            ' call can ask twice.
            Dim allItems = ContentProvider.GetWizardFieldItems()
            ' First throws when a key has no item with a matching KeyString, so every stored key
            ' must exist in the provider's items.
            Return String.Join(separator, keys.Select(Function(key) allItems.First(Function(item) item.KeyString = key).DisplayName))
        End Function
#End Region

        Private ReadOnly _Update As FieldUpdateStatus
        Public ReadOnly Property Update As FieldUpdateStatus Implements IWizardFieldWithList.Update
            Get
                Return _Update
            End Get
        End Property
    End Class

End Namespace
