Imports System.Net.Http
Imports LorviLin.Common.Network.WebRequest
Imports LorviLin.Engine.PowerPoint.TemplateWizard.WizardFields
Imports Newtonsoft.Json

Namespace PowerPoint.TemplateWizard.Apis.Methods
    ''' <summary>
    ''' Requests of the wizard's web service methods: the parameters taken from the wizard's values
    ''' (a list parameter splits a multiple selection), and the JSON answers, a failed request being
    ''' reported to the user.
    ''' </summary>
    Public NotInheritable Class ApiMethodHelper
        Private Const JsonContentType As String = "application/json"

        Private Sub New()
        End Sub

        Public Shared Function GetScalarParameters(parameters As List(Of ApiParameterDTO), valuesById As Dictionary(Of String, String)) As Dictionary(Of String, String)
            Return If(parameters, New List(Of ApiParameterDTO)).Where(Function(parameter) Not parameter.IsList).
                ToDictionary(Function(parameter) parameter.Name, Function(parameter) GetValue(parameter, valuesById))
        End Function

        Public Shared Function GetListParameters(parameters As List(Of ApiParameterDTO), valuesById As Dictionary(Of String, String)) As Dictionary(Of String, List(Of String))
            Return If(parameters, New List(Of ApiParameterDTO)).Where(Function(parameter) parameter.IsList).
                ToDictionary(Function(parameter) parameter.Name,
                             Function(parameter) GetValue(parameter, valuesById).Split({WizardFieldSearchBarMultiSelection.IdSeparator}, StringSplitOptions.RemoveEmptyEntries).ToList())
        End Function

        ''' <summary>
        ''' A JSON object with one member per parameter: a text, or an array for a list parameter.
        ''' </summary>
        Public Shared Function GetRequestContent(parameters As List(Of ApiParameterDTO), valuesById As Dictionary(Of String, String)) As String
            Dim content As New Dictionary(Of String, Object)
            For Each scalar In GetScalarParameters(parameters, valuesById)
                content(scalar.Key) = scalar.Value
            Next
            For Each list In GetListParameters(parameters, valuesById)
                content(list.Key) = list.Value
            Next
            Return JsonConvert.SerializeObject(content)
        End Function

        Public Shared Async Function GetJsonResponseWithPostAsync(route As String, webRequestWrapper As IHttpClientWrapper, content As String, apiId As String) As Task(Of String)
            Try
                Return Await webRequestWrapper.DoPostRequestAndReadResponseOrThrowAsync(route, JsonContentType, content)
            Catch ex As HttpRequestException
                Throw New TemplateWizardUserException($"Template Wizard: the request {route} of API {apiId} failed: {ex.Message}")
            End Try
        End Function

        Public Shared Async Function GetJsonResponseWithGetAsync(route As String, webRequestWrapper As IHttpClientWrapper, queryParameters As Dictionary(Of String, String), apiId As String) As Task(Of String)
            Dim query = String.Join("&", queryParameters.Select(Function(parameter) $"{Uri.EscapeDataString(parameter.Key)}={Uri.EscapeDataString(parameter.Value)}"))
            Dim url = If(query = String.Empty, route, $"{route}?{query}")
            Try
                Return Await webRequestWrapper.DoGetRequestAndReadResponseOrThrowAsync(url, JsonContentType)
            Catch ex As HttpRequestException
                Throw New TemplateWizardUserException($"Template Wizard: the request {route} of API {apiId} failed: {ex.Message}")
            End Try
        End Function

        Private Shared Function GetValue(parameter As ApiParameterDTO, valuesById As Dictionary(Of String, String)) As String
            Dim value As String = Nothing
            Return If(parameter.InputId IsNot Nothing AndAlso valuesById.TryGetValue(parameter.InputId, value), If(value, String.Empty), String.Empty)
        End Function
    End Class
End Namespace
