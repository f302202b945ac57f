Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders

Namespace PowerPoint.TemplateWizard.WizardFields
    ''' <summary>
    ''' One field of the template wizard as the wizard configuration (wizardConfiguration.json)
    ''' describes it. Id and Label are required; the others may be missing.
    ''' </summary>
    <JsonObject(ItemRequired:=Required.Default)>
    <Serializable>
    Public Class WizardFieldDTO
        <JsonProperty(Required:=Required.Always)>
        Public Property Id As String
        <JsonProperty(Required:=Required.Always)>
        Public Property Label As String
        <JsonConverter(GetType(StringEnumConverter))>
        Public Property ControlType As ControlTypes
        Public Property ContentProvider As ContentProviderDTO
        Public Property InitialValue As String
        Public Property IsOptional As Boolean
        Public Property Options As FieldOptionsDTO
    End Class

    ''' <summary>
    ''' The options of a field, by option name.
    ''' </summary>
    <Serializable>
    Public Class FieldOptionsDTO
        Inherits Dictionary(Of String, String)
    End Class
End Namespace
