' Renames a template and replaces its details, refusing with an ErrorMessageException while the
' template is open.
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerpointToolbox.Templates

Namespace PowerPoint.Templates.Services
    Public Class TemplateRenameService
        Implements ITemplateRenameService

        Public Sub RenameTemplate(template As Template, newName As String, newDetails As String) Implements ITemplateRenameService.RenameTemplate
            If template.IsOpen() Then
                Throw New ErrorMessageException(Messages.PowerPoint.TemplateManager.CannotRenameOpenTemplate)
            End If

            ' The short name and the full name both take the same new value; no other check is
            ' made on it here.
            template.ShortName = newName
            template.FullName = newName
            template.Details = newDetails
        End Sub
    End Class
End Namespace
