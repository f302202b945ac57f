Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Authentication

Namespace PowerPoint.TemplateWizard.Apis
    ''' <summary>
    ''' A web service of the wizard configuration: its address, how it authenticates, the headers
    ''' sent with every request and its methods. ODataRoot is set for an OData service only.
    ''' </summary>
    <Serializable>
    <SerializedIn("Configuration", Method.Json, "wizardConfiguration.json")>
    Public Class ApiDTO
        Public Property Id As String
        Public Property Url As String
        <JsonConverter(GetType(StringEnumConverter))>
        Public Property Authentication As AuthenticationTypes
        Public Property AuthenticatorId As String
        Public Property Headers As Dictionary(Of String, String)
        Public Property ODataRoot As String
        Public Property ApiMethods As List(Of ApiMethodDTO)
    End Class
End Namespace
