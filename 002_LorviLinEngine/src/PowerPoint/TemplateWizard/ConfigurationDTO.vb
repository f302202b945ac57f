Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders
Imports LorviLin.Engine.PowerPoint.TemplateWizard.DynamicTemplateVariables
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ShapeFromLibraryVariables
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ShapeVariables
Imports LorviLin.Engine.PowerPoint.TemplateWizard.SlideDeckFromLibraryVariables
Imports LorviLin.Engine.PowerPoint.TemplateWizard.WizardFields

Namespace PowerPoint.TemplateWizard
    ''' <summary>
    ''' The whole wizard configuration of a dynamic template, as wizardConfiguration.json holds it.
    ''' A section left out of the file stays Nothing.
    ''' </summary>
    <Serializable>
    <SerializedIn("Configuration", Method.Json, "wizardConfiguration.json")>
    Public Class ConfigurationDTO
        Public Property WizardTitle As String
        Public Property MinimumLorviLinVersion As String
        Public Property WizardFields As List(Of WizardFieldDTO)
        Public Property ConfigLists As List(Of ConfigListDTO)
        Public Property TextVariables As List(Of InputDTO)
        Public Property ShapeVariables As List(Of ShapeVariableDTO)
        Public Property ShapeFromLibraryVariables As List(Of ShapeFromLibraryVariableDTO)
        Public Property SlideDeckFromLibraryVariables As List(Of SlideDeckFromLibraryVariableDTO)
        Public Property SlideCloneVariables As List(Of SlideCloneVariableDTO)
        Public Property DynamicTemplateSelector As DynamicTemplateSelectorDTO
    End Class
End Namespace
