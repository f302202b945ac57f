' Gives a template a new name and new details in one call.
Imports LorviLin.Engine.PowerpointToolbox.Templates

Namespace PowerPoint.Templates.Services
    Public Interface ITemplateRenameService
        Sub RenameTemplate(template As Template, newName As String, newDetails As String)
    End Interface
End Namespace
