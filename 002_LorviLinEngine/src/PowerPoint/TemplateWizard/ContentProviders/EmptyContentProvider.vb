' Implements both the content and clones contracts but supplies nothing: no list items, empty
' input values, no clones, and an update that does no work.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs

Namespace PowerPoint.TemplateWizard.ContentProviders
Public Class EmptyContentProvider
    Implements IContentProvider
    Implements IClonesProvider

    Public ReadOnly Property LineBreaksAlreadyFormatted As Boolean = False Implements IClonesProvider.LineBreaksAlreadyFormatted

    Public Function GetWizardFieldItems() As List(Of WizardListItem) Implements IContentProvider.GetWizardFieldItems
        Return New List(Of WizardListItem)
    End Function

    Public Function GetInputValuesAsync(parametersValuesByName As Dictionary(Of String, String), inputId As String, members As List(Of String)) As Task(Of InputValues) Implements IContentProvider.GetInputValuesAsync
        Return Task.FromResult(Of InputValues)(New InputValues())
    End Function

    Public Function UpdateWizardFieldItemsAsync(parametersValuesByName As Dictionary(Of String, String)) As Task Implements IContentProvider.UpdateWizardFieldItemsAsync
        ' A completed Task(Of Object) satisfies the non-generic Task return type, because Task(Of
        ' Object) derives from Task.
        Return Task.FromResult(Of Object)(Nothing)

    End Function

    ''' <summary>
    ''' Returns a fresh empty list on each call, so a caller that adds to it does not affect later
    ''' calls.
    ''' </summary>
    Public Function GetClonesAsync(wizardFieldValuesById As Dictionary(Of String, String)) As Task(Of List(Of ItemMembersValueByName)) Implements IClonesProvider.GetClonesAsync
        Return Task.FromResult(New List(Of ItemMembersValueByName)())
    End Function

End Class
End Namespace
