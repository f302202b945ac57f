' Implements an API method that yields one value instead of a list. It posts the configured input
' parameters to a fixed route, reads the JSON reply as a flat object, and returns the member named
' by the method's key member under the caller's text variable id. The list and content-update
' members of the interface do nothing here, returning Nothing and an already completed task.
' Route, parameters and interceptors are captured in the constructor and reused on every lookup.
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Network.WebRequest
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs
Imports LorviLin.Engine.Tools.Extensions
Imports Newtonsoft.Json

Namespace PowerPoint.TemplateWizard.Apis.Methods
Public Class ApiMethodSingleValue
    Implements IApiMethod

    Private ReadOnly _valueKey As String
    Private ReadOnly _parameters As List(Of ApiParameterDTO)
    Private ReadOnly _fullRoute As String
    Private ReadOnly _interceptors As IEnumerable(Of IHttpInterceptor)
    Private ReadOnly _apiId As String

    Private Property Route As String
    Public ReadOnly Property RouteName As String Implements IApiMethod.RouteName

    Public Sub New(apiDto As ApiDTO, methodDto As ApiMethodDTO, url As String, interceptors As IEnumerable(Of IHttpInterceptor))
        _RouteName = methodDto.Id
        Route = methodDto.Route
        _parameters = methodDto.InputParameters
        _valueKey = methodDto.KeyMember

        ' Built once from the API URL and the method's route, and also returned by ToString.
        _fullRoute = url.ToStructuredPath.Combine(Route).PathAsString

        _interceptors = interceptors
        _apiId = apiDto.Id
    End Sub

    Public Function GetWizardFieldListItems() As List(Of ContentProviders.WizardListItem) Implements IApiMethod.GetWizardFieldListItems
        Return Nothing
    End Function

    Public Function UpdateContentAsync(wizardFieldValuesById As Dictionary(Of String, String), Optional requestWrapper As IHttpClientWrapper = Nothing) As Task Implements IApiMethod.UpdateContentAsync
        Return Task.FromResult(Of Object)(Nothing)
    End Function

    Public Overrides Function ToString() As String
        Return _fullRoute
    End Function

    Public Async Function GetSubstituteValuesByDynamicPartIdAsync(valuesByParameterName As Dictionary(Of String, String),
                                                                  textVariableId As String,
                                                                  members As List(Of String),
                                                                  Optional requestWrapper As IHttpClientWrapper = Nothing) As Task(Of InputValues) Implements IApiMethod.GetSubstituteValuesByDynamicPartIdAsync

        ' Obtains the HTTP client through the helper, passing the stored interceptors and the
        ' optional wrapper supplied by the caller.
        Dim webRequestWrapper = HttpClientWrapperHelper.GetConfiguredClientHandler(_interceptors, requestWrapper)
        Dim result As String = Await ApiMethodHelper.GetJsonResponseWithPostAsync(_fullRoute, webRequestWrapper, ApiMethodHelper.GetRequestContent(_parameters, valuesByParameterName), _apiId)

        Dim resultList = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(result).ToCaseInsensitiveDictionary
        ' A reply that lacks the key member is treated as a malformed response and raises
        ' TemplateWizardException rather than returning an empty value.
        If Not resultList.ContainsKey(_valueKey) Then
            Throw New TemplateWizardException(String.Format("Bad Api response: the returned value does not contain a member named {0}", _valueKey))
        Else
            Dim idAndValue = resultList(_valueKey)
            ' A member that is present but null or empty is replaced by the localized missing-data
            ' message formatted with the API id, so the text variable still receives visible text.
            If String.IsNullOrEmpty(idAndValue) Then idAndValue = String.Format(LorviLin.Common.Language.Messages.TemplateWizard.MissingDataInAPI, _apiId)

            ' The result holds exactly one entry, keyed by textVariableId.
            Return New InputValues From {{textVariableId, idAndValue}}
        End If
    End Function
End Class
End Namespace
