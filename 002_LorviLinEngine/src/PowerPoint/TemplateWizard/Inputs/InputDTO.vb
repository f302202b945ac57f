' Describes one wizard input read through Json.NET. Id and ContentProvider are required, while
' Members overrides that requirement and may be absent, in which case it deserializes as Nothing.
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders

Namespace PowerPoint.TemplateWizard.Inputs
    <SerializedIn("Configuration", Method.File, "wizardConfiguration.json")>
    <Newtonsoft.Json.JsonObject(ItemRequired:=Newtonsoft.Json.Required.Always)>
    <Serializable>
    Public Class InputDTO
        Public Property Id As String
        <Newtonsoft.Json.JsonProperty(Required:=Newtonsoft.Json.Required.Default)>
        Public Property Members As List(Of String)
        Public Property ContentProvider As ContentProviderDTO
    End Class
End Namespace
