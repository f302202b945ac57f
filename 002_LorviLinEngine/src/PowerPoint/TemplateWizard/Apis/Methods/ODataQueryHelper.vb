Imports Newtonsoft.Json.Linq

Namespace PowerPoint.TemplateWizard.Apis.Methods
    ''' <summary>
    ''' OData queries of the wizard: a $filter where each parameter equals its value (a list
    ''' parameter any of its values), a $select of the members asked for, and the items of the
    ''' answer's "value" array as texts by member.
    ''' </summary>
    Public NotInheritable Class ODataQueryHelper
        Private Sub New()
        End Sub

        Public Shared Function BuildQueryParameters(itemParameters As Dictionary(Of String, String), itemsParameters As Dictionary(Of String, List(Of String)), selectedFields As HashSet(Of String)) As Dictionary(Of String, String)
            Dim conditions = itemParameters.Where(Function(parameter) Not String.IsNullOrEmpty(parameter.Value)).
                Select(Function(parameter) EqualsCondition(parameter.Key, parameter.Value)).
                Concat(itemsParameters.Where(Function(parameter) parameter.Value.Any()).
                    Select(Function(parameter) $"({String.Join(" or ", parameter.Value.Select(Function(value) EqualsCondition(parameter.Key, value)))})")).
                ToList()
            Dim query As New Dictionary(Of String, String)
            If conditions.Any() Then query.Add("$filter", String.Join(" and ", conditions))
            If selectedFields.Any() Then query.Add("$select", String.Join(",", selectedFields))
            Return query
        End Function

        Public Shared Function DeserializeResponse(json As String) As List(Of Dictionary(Of String, String))
            Dim items = JObject.Parse(json)("value")
            If items Is Nothing Then Return New List(Of Dictionary(Of String, String))
            Return items.Children(Of JObject)().
                Select(Function(item) item.Properties().
                    Where(Function(member) TypeOf member.Value Is JValue).
                    ToDictionary(Function(member) member.Name, Function(member) CType(member.Value, JValue).Value?.ToString())).
                ToList()
        End Function

        Private Shared Function EqualsCondition(member As String, value As String) As String
            Return $"{member} eq '{value.Replace("'", "''")}'"
        End Function
    End Class
End Namespace
