' Kinds of selected-item data service a wizard configuration can name: an image downloader or a
' local image.
Imports LorviLin.Common.Attributes

Namespace PowerPoint.TemplateWizard.UI.ViewModel.SelectedItemDataService
    <Serializable(), SerializedIn("Configuration", Method.Add, "wizardConfiguration.json")>
    Public Enum DataServiceTypesDTO
        ImageDownloader
        FromLocalImage
    End Enum
End Namespace
