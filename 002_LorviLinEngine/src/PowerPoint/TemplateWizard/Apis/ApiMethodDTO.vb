Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Imports LorviLin.Common.Attributes

Namespace PowerPoint.TemplateWizard.Apis
    ''' <summary>
    ''' A method of a web service: its route, whether it answers one value or a list of items, the
    ''' parameters it takes from the wizard, and the members of its items: the key, the one shown
    ''' in lists, those asked for, and the ones made by joining others (name, separator, members).
    ''' </summary>
    <Serializable>
    <SerializedIn("Configuration", Method.Json, "wizardConfiguration.json")>
    Public Class ApiMethodDTO
        Public Property Id As String
        Public Property Route As String
        <JsonConverter(GetType(StringEnumConverter))>
        Public Property ResponseType As ApiResponseTypes
        Public Property InputParameters As List(Of ApiParameterDTO)
        Public Property KeyMember As String
        Public Property DisplayMember As String
        Public Property Members As List(Of String)
        Public Property ConcatMembers As List(Of List(Of String))
    End Class
End Namespace
