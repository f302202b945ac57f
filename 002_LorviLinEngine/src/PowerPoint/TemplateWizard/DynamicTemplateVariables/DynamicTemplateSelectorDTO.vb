Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs
Imports LorviLin.Engine.PowerPoint.TemplateWizard.SlideDeckFromLibraryVariables

Namespace PowerPoint.TemplateWizard.DynamicTemplateVariables
    ''' <summary>
    ''' Chooses which template of a dynamic template folder the wizard generates from: the inputs
    ''' and the correspondence table that give the template's name.
    ''' </summary>
    <Serializable>
    <JsonObject(ItemRequired:=Required.Always)>
    <SerializedIn("Configuration", Method.Json, "wizardConfiguration.json")>
    Public Class DynamicTemplateSelectorDTO
        Public Property Inputs As List(Of InputDTO)
        Public Property Logic As VariableComputationDTO
    End Class
End Namespace
