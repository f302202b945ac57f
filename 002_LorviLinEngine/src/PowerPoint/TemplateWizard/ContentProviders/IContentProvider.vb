' Supplies a wizard field's list items, refreshes them from parameter values by name, and resolves
' InputValues for one input id and its member names.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs

Namespace PowerPoint.TemplateWizard.ContentProviders
    Public Interface IContentProvider
        Function GetWizardFieldItems() As List(Of WizardListItem)
        Function GetInputValuesAsync(parametersValuesByName As Dictionary(Of String, String), inputId As String, members As List(Of String)) As Task(Of InputValues)
        Function UpdateWizardFieldItemsAsync(parametersValuesByName As Dictionary(Of String, String)) As Task

    End Interface
End Namespace
