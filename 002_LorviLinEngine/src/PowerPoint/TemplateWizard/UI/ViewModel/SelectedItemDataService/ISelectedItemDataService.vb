' Fetches, asynchronously and by external id, an item's image bytes in a small or full version,
' its label and its initials.
Namespace PowerPoint.TemplateWizard.UI.ViewModel.SelectedItemDataService
    Public Interface ISelectedItemDataService
        Function GetImageAsync(externalId As String, smallVersion As Boolean) As Task(Of Byte())
        Function GetLabelAsync(externalId As String) As Task(Of String)
        Function GetInitialsAsync(externalId As String) As Task(Of String)
    End Interface
End Namespace
