' Holds one slide clone entry from the wizard configuration JSON, with Id and ContentProvider
' required.
Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders

Namespace PowerPoint.TemplateWizard.SlideDeckFromLibraryVariables

<Serializable>
<JsonObject(ItemRequired:=Required.Always)>
<SerializedIn("Configuration", Method.Download, "wizardConfiguration.json")>
Public Class SlideCloneVariableDTO
    Public Property Id As String
    Public Property ContentProvider As ContentProviderDTO
    ''' <summary>
    ''' These three may be absent from the JSON, leaving 0 for the integers and Nothing for
    ''' DoNotGenerateIf, which the factory treats as always generate.
    ''' </summary>
    <JsonProperty(Required:=Required.Default)>
    Public Property MaxClones As Integer
    <JsonProperty(Required:=Required.Default)>
    Public Property ClonesPerSlide As Integer
    <JsonProperty(Required:=Required.Default)>
    Public Property DoNotGenerateIf As UserInputWithValueDTO
End Class

End Namespace
