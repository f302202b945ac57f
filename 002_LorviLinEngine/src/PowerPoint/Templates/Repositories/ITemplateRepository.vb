Namespace PowerPoint.Templates.Repositories
    ''' <summary>
    ''' Adds create, rename, replace, delete, move and restore operations to the read side.
    ''' </summary>
    Public Interface ITemplateRepository
        Inherits ITemplateRepositoryReader

        Event HasNewTemplate()

        ' Functions

        Function CreateStaticTemplate(presentation As Microsoft.Office.Interop.PowerPoint.Presentation, templateName As String, details As String) As Boolean
        Sub Rename(templateId As String, newName As String, newDetails As String)
        Function ReplaceTemplateWithPresentation(templateId As String, presentation As Microsoft.Office.Interop.PowerPoint.Presentation) As Boolean
        Sub Delete(templateId As String)
        ''' <summary>
        ''' Unlike the static variant, takes no name or details.
        ''' </summary>
        Function CreateDynamicTemplate(presentation As Microsoft.Office.Interop.PowerPoint.Presentation) As Boolean
        Sub CreateDynamicTemplateFromFolder(templateName As String, description As String, folderPath As String)

        ''' <summary>
        ''' Save the template can save the template list and update the status of the templates
        ''' </summary>
        Sub SaveTemplateList()

        ''' <summary>
        ''' destinationRepository is a name here, while ITemplateMoveService takes repository
        ''' objects.
        ''' </summary>
        Sub Move(templateId As String, destinationRepository As String)

        ''' <summary>
        ''' Restore the template from the basket into the true template list
        ''' </summary>
        ''' <param name="itemId">Item id.</param>
        Sub RestoreTemplate(itemId As String)
    End Interface
End Namespace
