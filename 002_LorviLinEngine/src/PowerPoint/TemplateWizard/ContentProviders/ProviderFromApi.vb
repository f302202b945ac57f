' Adapts an API method to the wizard's content-provider and clones-provider interfaces by
' forwarding each call to the wrapped IApiMethod. Field list items and content updates pass
' straight through. Input values fall back to an empty InputValues when the API raises
' TemplateWizardUserException, which is logged first. Clones require the wrapped method to be an
' ApiMethodItemsListBase.
Imports System.Threading.Tasks
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis.Methods
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders

Namespace PowerPoint.TemplateWizard.ContentProviders
Public Class ProviderFromApi
    Implements IContentProvider
    Implements IClonesProvider

    Public ReadOnly Property ApiMethod As IApiMethod

    Public ReadOnly Property DisplayNamesKey As String

    ''' <summary>
    ''' Always True here: the constructor never changes it, so clone values from the API are
    ''' reported as already carrying their line breaks.
    ''' </summary>
    Public ReadOnly Property LineBreaksAlreadyFormatted As Boolean = True Implements IClonesProvider.LineBreaksAlreadyFormatted

    Public Sub New(apiMethod As IApiMethod, displayNamesKey As String)
        _ApiMethod = apiMethod
        _DisplayNamesKey = displayNamesKey
    End Sub

    Public Function GetWizardFieldItems() As List(Of WizardListItem) Implements IContentProvider.GetWizardFieldItems
        Return ApiMethod.GetWizardFieldListItems()
    End Function

    Public Overrides Function ToString() As String
        Return ApiMethod.ToString()
    End Function

    Public Async Function UpdateWizardFieldItemsAsync(wizardFieldValuesById As Dictionary(Of String, String)) As Task Implements IContentProvider.UpdateWizardFieldItemsAsync
        Await ApiMethod.UpdateContentAsync(wizardFieldValuesById, Nothing)
    End Function

    Public Async Function GetInputValuesAsync(parametersValuesByName As Dictionary(Of String, String), inputId As String, members As List(Of String)) As Task(Of InputValues) Implements IContentProvider.GetInputValuesAsync
        ' Only TemplateWizardUserException is caught; any other exception propagates to the
        ' caller.
        Try
            Return Await ApiMethod.GetSubstituteValuesByDynamicPartIdAsync(parametersValuesByName, inputId, members, Nothing)
        Catch ex As TemplateWizardUserException
            Log.Error($"Template Wizard: a problem occurred while trying to get value for text part {inputId}", ex)
        End Try

        Return New InputValues()
    End Function

    Public Async Function GetClonesAsync(wizardFieldValuesById As Dictionary(Of String, String)) As Task(Of List(Of ItemMembersValueByName)) Implements IClonesProvider.GetClonesAsync
        ' DirectCast throws InvalidCastException if the method is not an ApiMethodItemsListBase,
        ' so only list-style API methods can supply clones.
        Dim itemsListBase = DirectCast(ApiMethod, ApiMethodItemsListBase)
        Dim items = Await itemsListBase.GetItemsAsync(wizardFieldValuesById, Nothing)
        Return items
    End Function
End Class
End Namespace
