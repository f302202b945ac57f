' Pairs a wizard user input id with a value; both are required in the JSON.
Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes

Namespace PowerPoint.TemplateWizard.SlideDeckFromLibraryVariables
<Serializable>
<JsonObject(ItemRequired:=Required.Always)>
<SerializedIn("Configuration", Method.Download, "wizardConfiguration.json")>
Public Class UserInputWithValueDTO
    Public Property InputId As String
    Public Property Value As String
End Class
End Namespace
