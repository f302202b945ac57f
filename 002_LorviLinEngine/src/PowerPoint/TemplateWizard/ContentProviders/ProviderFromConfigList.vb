' Serves a fixed list of wizard items given at construction. Its update does nothing, and input
' lookups always return an empty InputValues.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs

Namespace PowerPoint.TemplateWizard.ContentProviders
Public Class ProviderFromConfigList
    Implements IContentProvider

    Private ReadOnly _items As List(Of WizardListItem)

    Public Sub New(items As List(Of WizardListItem))
        ' The list is stored by reference, not copied, so later changes the caller makes to it
        ' show up in GetWizardFieldItems.
        _items = items
    End Sub

    Public Function GetWizardFieldItems() As List(Of WizardListItem) Implements IContentProvider.GetWizardFieldItems
        Return _items
    End Function

    Public Function UpdateWizardFieldItemsAsync(wizardFieldValuesById As Dictionary(Of String, String)) As Task Implements IContentProvider.UpdateWizardFieldItemsAsync
        Return Task.FromResult(Of Object)(Nothing)
    End Function

    Public Function GetInputValuesAsync(parametersValuesByName As Dictionary(Of String, String), inputId As String, members As List(Of String)) As Task(Of InputValues) Implements IContentProvider.GetInputValuesAsync
        Return Task.FromResult(Of InputValues)(New InputValues())
    End Function
End Class
End Namespace
