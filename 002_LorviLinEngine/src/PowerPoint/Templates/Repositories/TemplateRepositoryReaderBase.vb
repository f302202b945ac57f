' Base for repository readers. Subclasses supply the full and deleted template lists, and every
' lookup, count and modified or new check here comes from those two methods. Change flags default
' to False and are overridden by readers that track pending changes.
Namespace PowerPoint.Templates.Repositories

    Public MustInherit Class TemplateRepositoryReaderBase
        Implements ITemplateRepositoryReader

        ''' <summary>
        ''' Interpolation yields *.potx and *.pptx, used as file search patterns by the readers and
        ''' by LibraryTemplatesPersistence.
        ''' </summary>
        Friend Shared ReadOnly PotxFilesPattern As String = $"*{".potx"}"
        Friend Shared ReadOnly PptxFilesPattern As String = $"*{".pptx"}"

        Private ReadOnly _modifiedTemplateChecker As ModifiedTemplateChecker

        Public Sub New(name As String, modifiedTemplateChecker As ModifiedTemplateChecker)
            _Name = name
            _modifiedTemplateChecker = modifiedTemplateChecker
        End Sub

        Public ReadOnly Property Name As String Implements ITemplateRepositoryReader.Name
        Public Overridable ReadOnly Property OrderHasChanged As Boolean = False Implements ITemplateRepositoryReader.OrderHasChanged
        Public Overridable ReadOnly Property DefaultHasChanged As Boolean = False Implements ITemplateRepositoryReader.DefaultHasChanged

        ''' <summary>
        ''' Enumerates the whole list on each call; for the general reader this queries the shared
        ''' list again.
        ''' </summary>
        Public Function GetTemplatesCount() As Integer Implements ITemplateRepositoryReader.GetTemplatesCount
            Return GetAllTemplates().Count()
        End Function

        Public MustOverride Function GetAllTemplates() As IEnumerable(Of LorviLin.Engine.PowerpointToolbox.Templates.Template) Implements ITemplateRepositoryReader.GetAllTemplates

        ''' <summary>
        ''' Linear search returning the first template with a matching ID, or Nothing when none
        ''' matches.
        ''' </summary>
        Public Function GetTemplate(templateId As String) As LorviLin.Engine.PowerpointToolbox.Templates.Template Implements ITemplateRepositoryReader.GetTemplate
            Return GetAllTemplates().FirstOrDefault(Function(template) template.ID = templateId)
        End Function

        Public MustOverride Function GetDeletedTemplates() As IEnumerable(Of PowerpointToolbox.Templates.TemplateDTO) Implements ITemplateRepositoryReader.GetDeletedTemplates

        ''' <summary>
        ''' The ID is resolved through GetTemplate first, so an unknown ID passes Nothing to the
        ''' checker.
        ''' </summary>
        Public Function HasTemplateBeenModified(templateId As String) As Boolean Implements ITemplateRepositoryReader.HasTemplateBeenModified
            Return _modifiedTemplateChecker.HasTemplateBeenModified(GetTemplate(templateId))
        End Function

        Public Function IsTemplateNew(templateId As String) As Boolean Implements ITemplateRepositoryReader.IsTemplateNew
            Return _modifiedTemplateChecker.IsTemplateNew(GetTemplate(templateId))
        End Function

        ''' <summary>
        ''' Any stops at the first deleted template found, but folders are still scanned up to that
        ''' point.
        ''' </summary>
        Public Function HasDeletedTemplate() As Boolean Implements ITemplateRepositoryReader.HasDeletedTemplate
            Return GetDeletedTemplates().Any()
        End Function
    End Class
End Namespace
