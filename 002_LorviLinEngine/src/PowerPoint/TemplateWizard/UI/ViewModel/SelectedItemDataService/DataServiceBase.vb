' Base for services that return a wizard item's label, initials and image by its external id,
' reading named entries from the item's Data. The entry names are fixed at construction.
' Subclasses implement only how the image entry becomes bytes. Lookups are synchronous and are
' returned as completed tasks.
Imports System.Threading.Tasks
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders

Namespace PowerPoint.TemplateWizard.UI.ViewModel.SelectedItemDataService

    Public MustInherit Class DataServiceBase
        Implements ISelectedItemDataService

        Protected ReadOnly ImageField As String
        Private ReadOnly _labelField As String
        Private ReadOnly _initialsField As String

        Private ReadOnly _contentProvider As IContentProvider

        Public Sub New(imageField As String,
                       labelField As String,
                       initialsField As String,
                       contentProvider As IContentProvider)
            Me.ImageField = imageField
            Me._labelField = labelField
            Me._initialsField = initialsField
            Me._contentProvider = contentProvider
        End Sub

        Protected Function GetCurrentItem(externalId As String) As WizardListItem
            ' Gets the full item list from the provider on every call and returns the first item
            ' whose KeyString equals the id. First throws InvalidOperationException when no item
            ' matches.
            Dim allItems As List(Of WizardListItem) = _contentProvider?.GetWizardFieldItems()
            Return allItems.First(Function(item) item.KeyString = externalId)
        End Function

        Public Overridable Function GetLabelAsync(externalId As String) As Task(Of String) Implements ISelectedItemDataService.GetLabelAsync
            Dim label As String = GetCurrentItem(externalId).Data.GetValueOrDefault(_labelField)
            Return Task.FromResult(label)
        End Function

        Public Overridable Function GetInitialsAsync(externalId As String) As Task(Of String) Implements ISelectedItemDataService.GetInitialsAsync
            ' When no initials entry name is configured, this returns an empty string without
            ' looking up the item, so an unknown id does not throw here.
            Dim initials As String =
                    If(String.IsNullOrEmpty(_initialsField),
                       String.Empty,
                       GetCurrentItem(externalId).Data.GetValueOrDefault(_initialsField))
            Return Task.FromResult(initials)
        End Function

        Public MustOverride Function GetImageAsync(externalId As String, smallVersion As Boolean) As Threading.Tasks.Task(Of Byte()) Implements ISelectedItemDataService.GetImageAsync

    End Class

End Namespace
