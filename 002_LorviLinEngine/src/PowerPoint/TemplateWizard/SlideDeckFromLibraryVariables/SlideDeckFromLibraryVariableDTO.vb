' JSON-bound record of a slide-library variable, holding its id, input definitions and computation
' logic.
Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs

Namespace PowerPoint.TemplateWizard.SlideDeckFromLibraryVariables
    <Serializable>
    <JsonObject(ItemRequired:=Required.Always)>
    <SerializedIn("Configuration", Method.Json, "wizardConfiguration.json")>
    Public Class SlideDeckFromLibraryVariableDTO
        Public Property Id As String
        Public Property Inputs As List(Of InputDTO)
        Public Property Logic As VariableComputationDTO
    End Class
End Namespace
