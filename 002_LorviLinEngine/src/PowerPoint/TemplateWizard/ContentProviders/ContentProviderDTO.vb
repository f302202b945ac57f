' Holds one content provider entry loaded from the wizard configuration JSON file, pairing a
' provider type with a list of string parameters.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Imports LorviLin.Common.Attributes

Namespace PowerPoint.TemplateWizard.ContentProviders
<SerializedIn("Configuration", Method.FileJson, "wizardConfiguration.json")>
<JsonObject(ItemRequired:=Required.Always)>
<Serializable>
Public Class ContentProviderDTO
    ''' <summary>
    ''' The provider type is written and read as the enum member name rather than its number.
    ''' </summary>
    <JsonConverter(GetType(StringEnumConverter))>
    Public Property ProviderType As ContentProviderTypes
    ''' <summary>
    ''' Overrides the class-wide Required.Always, so an entry may omit the Parameters key.
    ''' </summary>
    <JsonProperty(Required:=Required.Default)>
    Public Property Parameters As List(Of String)
End Class
End Namespace
