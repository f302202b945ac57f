Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs
Imports LorviLin.Engine.PowerPoint.TemplateWizard.SlideDeckFromLibraryVariables

Namespace PowerPoint.TemplateWizard.ShapeFromLibraryVariables
    ''' <summary>
    ''' A shape taken from the library: the inputs and the correspondence table that give its id.
    ''' </summary>
    <Serializable>
    <JsonObject(ItemRequired:=Required.Always)>
    <SerializedIn("Configuration", Method.Json, "wizardConfiguration.json")>
    Public Class ShapeFromLibraryVariableDTO
        Public Property Id As String
        Public Property Inputs As List(Of InputDTO)
        Public Property Logic As VariableComputationDTO
    End Class
End Namespace
