' Specialises the base items-list API method by filling in three hooks. The route is computed once
' from the API URL and the method's route. The request is a POST whose body is built from the
' method's input parameters and the wizard field values. The JSON reply is parsed into a list of
' string-to-string dictionaries, one per item.
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Network.WebRequest
Imports Newtonsoft.Json

Namespace PowerPoint.TemplateWizard.Apis.Methods
Public Class ApiMethodItemsList
    Inherits ApiMethodItemsListBase

    Private ReadOnly _fullRoute As String

    Public Sub New(apiDto As ApiDTO, methodDto As ApiMethodDTO, url As String, interceptors As IEnumerable(Of IHttpInterceptor))
        MyBase.New(apiDto, methodDto, interceptors)
        ' The route is combined once here, so GetFullRoute returns the same string on every call
        ' without rebuilding it.
        _fullRoute = url.ToStructuredPath.Combine(methodDto.Route).PathAsString
    End Sub

    Protected Overrides Function GetFullRoute() As String
        Return _fullRoute
    End Function

    Protected Overrides Function DeserializeItems(json As String) As List(Of Dictionary(Of String, String))
        ' The reply must be a JSON array of flat objects whose member values read as strings, or
        ' deserialization fails.
        Return JsonConvert.DeserializeObject(Of List(Of Dictionary(Of String, String)))(json)
    End Function

    Protected Overrides Async Function GetJsonResponseAsync(webRequestWrapper As IHttpClientWrapper, wizardFieldValuesById As Dictionary(Of String, String)) As Task(Of String)
        Dim response = Await ApiMethodHelper.GetJsonResponseWithPostAsync(GetFullRoute, webRequestWrapper, ApiMethodHelper.GetRequestContent(InputParameters, wizardFieldValuesById), ApiId)
        Return response
    End Function
End Class
End Namespace
