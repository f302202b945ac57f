' Reads the general PowerPoint template repository. Current templates come from the shared
' template list, while deleted ones are folders on disk that lost their template files but still
' hold a backup record. Pending default-template and order changes are reported by the change
' handler given to the constructor, not tracked here. Modified and new checks run through the base
' class and its ModifiedTemplateChecker.
Imports LorviLin.Common
Imports LorviLin.Common.FileOrFolder

Namespace PowerPoint.Templates.Repositories

    Public Class GeneralTemplatesRepositoryReader
        Inherits TemplateRepositoryReaderBase

        Protected ReadOnly TemplateList As LorviLin.Engine.PowerpointToolbox.Templates.ITemplateList
        Private ReadOnly _templateBackupInfoService As TemplateBackupInfoService
        Protected ReadOnly TemplatesAndStylesChangeHandler As LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange.ITemplatesAndStylesChangeHandler

        ''' <summary>
        ''' Overrides the base default of False, so pending default changes reported by the change
        ''' handler reach ITemplateRepositoryReader callers.
        ''' </summary>
        Public Overrides ReadOnly Property DefaultHasChanged As Boolean
            Get
                Return TemplatesAndStylesChangeHandler.HasPendingPowerPointDefaultTemplateChanges
            End Get
        End Property

        Public Overrides ReadOnly Property OrderHasChanged As Boolean
            Get
                Return TemplatesAndStylesChangeHandler.HasPendingPowerPointTemplatesOrderChanges
            End Get
        End Property

        Public Sub New(ByVal templateList As LorviLin.Engine.PowerpointToolbox.Templates.ITemplateList, modifiedTemplateChecker As ModifiedTemplateChecker, templateBackupInfoService As TemplateBackupInfoService, templatesAndStylesChangeHandler As OfficeAddin.TemplatesAndStylesChange.ITemplatesAndStylesChangeHandler)
            MyBase.New(GeneralTemplatesRepository.RepositoryName, modifiedTemplateChecker)
            Me.TemplateList = templateList
            _templateBackupInfoService = templateBackupInfoService
            Me.TemplatesAndStylesChangeHandler = templatesAndStylesChangeHandler
        End Sub

        ''' <summary>
        ''' Goes through the shared TemplateList.GetAllTemplates on the type rather than the
        ''' instance held in the TemplateList field.
        ''' </summary>
        Public Overrides Function GetAllTemplates() As IEnumerable(Of LorviLin.Engine.PowerpointToolbox.Templates.Template)
            Return PowerpointToolbox.Templates.TemplateList.GetAllTemplates(True)
        End Function

        ''' <summary>
        ''' A subfolder counts as deleted when it holds neither .potx nor .pptx files, and its
        ''' backup info is then loaded. Folders without a backup file yield Nothing and are dropped.
        ''' The query is deferred, so the folder is rescanned each time the result is enumerated.
        ''' </summary>
        Public Overrides Function GetDeletedTemplates() As IEnumerable(Of LorviLin.Engine.PowerpointToolbox.Templates.TemplateDTO)
            Dim localTemplatesFolder = New LocalFolder(Common.Config.FileSystem.PowerPointTemplates(True))

            Return (localTemplatesFolder.EnumerateFolders("*").
                    Where(Function(f) f.EnumerateFiles(PotxFilesPattern).Union(f.EnumerateFiles(PptxFilesPattern)).Count() = 0).
                    Select(Function(templateFolder) _templateBackupInfoService.GetTemplateInfoBackup(templateFolder.FullName)).
                    Where(Function(templateDTO) templateDTO IsNot Nothing))
        End Function

    End Class

End Namespace
