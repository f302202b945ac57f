' Contract for one named API route used by the template wizard: it lists WizardListItem entries
' for a field, refreshes its content from field values keyed by id, and returns InputValues for
' one text variable and its requested members.
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Network.WebRequest
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs

Namespace PowerPoint.TemplateWizard.Apis.Methods
    Public Interface IApiMethod
        ReadOnly Property RouteName() As String
        Function GetWizardFieldListItems() As List(Of WizardListItem)
        Function UpdateContentAsync(wizardFieldValuesById As Dictionary(Of String, String), Optional ByVal requestWrapper As IHttpClientWrapper = Nothing) As Task
        Function GetSubstituteValuesByDynamicPartIdAsync(valuesByParameterName As Dictionary(Of String, String), textVariableId As String, members As List(Of String), Optional ByVal requestWrapper As IHttpClientWrapper = Nothing) As Task(Of InputValues)
    End Interface
End Namespace
