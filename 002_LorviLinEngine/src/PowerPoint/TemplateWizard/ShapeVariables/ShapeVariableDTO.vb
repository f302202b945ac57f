Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders

Namespace PowerPoint.TemplateWizard.ShapeVariables
    ''' <summary>
    ''' A shape whose picture the wizard fills: where the picture comes from, and which member of
    ''' the content provider gives its path or id.
    ''' </summary>
    <Serializable>
    <SerializedIn("Configuration", Method.Json, "wizardConfiguration.json")>
    Public Class ShapeVariableDTO
        Public Property Id As String
        Public Property ContentProvider As ContentProviderDTO
        <JsonConverter(GetType(StringEnumConverter))>
        Public Property ShapeVariableSource As ShapeVariableSources
        Public Property Member As String
    End Class
End Namespace
