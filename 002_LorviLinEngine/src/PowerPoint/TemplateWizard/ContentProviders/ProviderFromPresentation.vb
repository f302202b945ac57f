' Its only output is one input value that maps the given text variable id to the literal text
' TotalNumberOfSlides. It offers no list items, and its update does nothing.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs

Namespace PowerPoint.TemplateWizard.ContentProviders
Public Class ProviderFromPresentation
    Implements IContentProvider

    Public Function GetWizardFieldItems() As List(Of WizardListItem) Implements IContentProvider.GetWizardFieldItems
        ' Returns Nothing rather than an empty list, unlike the other providers here, so code
        ' iterating the result needs a null check.
        Return Nothing
    End Function

    Public Function GetInputValuesAsync(wizardFieldValueById As Dictionary(Of String, String), textVariableId As String, members As List(Of String)) As Task(Of InputValues) Implements IContentProvider.GetInputValuesAsync
        ' The fixed text is keyed by textVariableId directly, with no prefix, and the members list
        ' is ignored.
        Dim result = New InputValues() From {{textVariableId, $"TotalNumberOfSlides"}}
        Return Task.FromResult(result)
    End Function

    Public Function UpdateWizardFieldItemsAsync(parametersValuesByName As Dictionary(Of String, String)) As Task Implements IContentProvider.UpdateWizardFieldItemsAsync
        Return Task.FromResult(Of Object)(Nothing)
    End Function

End Class
End Namespace
