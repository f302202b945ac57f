' Keeps one restorable copy of a template folder inside that folder, in a subfolder named Backup,
' and can later swap that copy back in. TemplateBackupFactory gives each template a
' TemplateBackup. CreateBackupIfNotExists copies the folder and writes a TemplateInfoBackup.json
' holding the template's name, details, thumbnail, dynamic flag, template file name and ID, with
' the same fields as TemplateDTO. RestoreTemplate loads that info back onto the Template object,
' removes the JSON and replaces the live folder with the Backup folder. Shared cleanup methods
' walk the general and library template roots, deleting Backup subfolders and template folders
' left empty; the general variant sends them to the install-folder recycle bin and returns
' DeletedBackupInfo records that RestoreDeletedBackupsFromRecycleBin can use to move them back.
Imports System.IO
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Serialization
Imports LorviLin.Engine.Config.UpdateSystem.Controllers
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerpointToolbox.Templates

    ''' <summary>
    ''' Pairs the location a folder was given in the install-folder recycle bin with the path it was
    ''' removed from, so RestoreBackupFromRecycleBin can move it back there.
    ''' </summary>
    Public Class DeletedBackupInfo
        Public ReadOnly PathInRecycleBin As String
        Public ReadOnly OriginalPath As String

        Public Sub New(pathInRecycleBin As String, originalPath As String)
            Me.PathInRecycleBin = pathInRecycleBin
            Me.OriginalPath = originalPath
        End Sub
    End Class

    Public Class TemplateBackupFactory
        Implements ITemplateBackupFactory

        Private ReadOnly _templateBackupInfoService As PowerPoint.Templates.Repositories.TemplateBackupInfoService

        Public Sub New(templateBackupInfoService As PowerPoint.Templates.Repositories.TemplateBackupInfoService)
            _templateBackupInfoService = templateBackupInfoService
        End Sub

        ''' <summary>
        ''' A new JsonFileSerializationService is created for every backup; only the backup info
        ''' service is shared between the backups this factory creates.
        ''' </summary>
        Public Function Create(template As Template) As ITemplateBackup Implements ITemplateBackupFactory.Create
            Return New TemplateBackup(template, New JsonFileSerializationService, _templateBackupInfoService)
        End Function
    End Class

    Public Class TemplateBackup
        Implements ITemplateBackup

        ''' <summary>
        ''' Used both as the name of the backup subfolder and as the suffix of the temporary sibling
        ''' folder built in CreateBackupIfNotExists.
        ''' </summary>
        Public Const BackupFolderName = "Backup"
        Public Const TemplateInfoBackupJson = "TemplateInfoBackup.json"
        ''' <summary>
        ''' Appended to the template folder path during RestoreTemplateFolder to move the live
        ''' folder out of the way.
        ''' </summary>
        Public Const Discarded = "_Discarded"

        ReadOnly _template As Template
        ReadOnly _fileSerializationService As IFileSerializationService
        ReadOnly _templateFolderPath As String
        ''' <summary>
        ''' Always the template folder plus Backup, computed once in the constructor from
        ''' TemplateFolder, so later changes to the template's folder are not seen by this instance.
        ''' </summary>
        ReadOnly _backupDirectoryPath As String
        ReadOnly _templateBackupInfoService As PowerPoint.Templates.Repositories.TemplateBackupInfoService

        ''' <summary>
        ''' Builds a fresh DirectoryInfo on every access, so Exists and IsEmpty report the state of
        ''' the disk at the time of the call instead of a cached value.
        ''' </summary>
        Private ReadOnly Property BackupDirectoryInfo As DirectoryInfo
            Get
                Return New DirectoryInfo(_backupDirectoryPath)
            End Get
        End Property

        Public ReadOnly Property Exists As Boolean Implements ITemplateBackup.Exists
            Get
                Return BackupDirectoryInfo.Exists
            End Get
        End Property

        Public Sub New(template As Template, fileSerializationService As IFileSerializationService,
                       templateBackupInfoService As PowerPoint.Templates.Repositories.TemplateBackupInfoService)
            _template = template
            _fileSerializationService = fileSerializationService
            _templateBackupInfoService = templateBackupInfoService
            _templateFolderPath = template.TemplateFolder
            _backupDirectoryPath = GetBackupFolderPath(_templateFolderPath)
        End Sub

        ''' <summary>
        ''' For example, a template folder C:\T\Foo gives C:\T\Foo\Backup.
        ''' </summary>
        Friend Shared Function GetBackupFolderPath(templateFolderPath As String) As String
            Return Path.Combine(templateFolderPath, BackupFolderName)
        End Function


        ''' <summary>
        ''' Creates a backup folder (If not already existing) from the template.
        ''' </summary>
        Public Sub CreateBackupIfNotExists() Implements ITemplateBackup.CreateBackupIfNotExists
            'We do not create a backup of the previous backup
            If Exists Then
                Return
            End If

            Dim templateFolder As New DirectoryInfo(_templateFolderPath)
            Dim templateParentFolder As String = Common.Helpers.PathHelper.GetParentPath(_templateFolderPath)

            ' The copy is first built next to the template folder and named from ShortName, so the
            ' destination lies outside the folder being copied. For example, folder C:\T\Foo with
            ' ShortName Bar is copied to C:\T\Bar_Backup, and only the finished copy is moved
            ' inside as C:\T\Foo\Backup.
            Dim backupFolderPath As String = Path.Combine(templateParentFolder, $"{_template.ShortName}_{BackupFolderName}")
            Dim backupFolder As New DirectoryInfo(backupFolderPath)

            templateFolder.CopyTo(backupFolder)
            ' The JSON is written into the copy before the move, so the info file travels inside
            ' the backup, where DeleteJsonInBackupFolder later looks for it.
            CreateTemplateInfoBackupJson(backupFolderPath)
            backupFolder.MoveTo(_backupDirectoryPath)
        End Sub

        Public Sub CreateEmptyBackupFolder() Implements ITemplateBackup.CreateEmptyBackupFolder
            BackupDirectoryInfo.Create()
        End Sub

        ''' <summary>
        ''' Moves each record's folder from the recycle bin back to its OriginalPath, in input
        ''' order. The list returned by RemoveGeneralBackupsAndDeletedTemplateFolders is already
        ''' materialized, so passing it here does not repeat the deletions.
        ''' </summary>
        Public Shared Sub RestoreDeletedBackupsFromRecycleBin(deletedBackups As IEnumerable(Of DeletedBackupInfo))
            For Each deletedBackup In deletedBackups
                RestoreBackupFromRecycleBin(deletedBackup)
            Next
        End Sub

        Private Shared Sub RestoreBackupFromRecycleBin(deletedBackup As DeletedBackupInfo)
            BackendControllers.InstallFolderRecycleBin.RestoreFolder(deletedBackup.PathInRecycleBin, deletedBackup.OriginalPath)
        End Sub

        Private Sub CreateTemplateInfoBackupJson(templateBackupPath As String)
            ' Writes the same fields as TemplateDTO.FromTemplate: FullName is set from ShortName,
            ' and the potx file name is the last segment of TemplatePath.
            Dim templateDto = New TemplateDTO(_template.ShortName, _template.Details, _template.ThumbNail, _template.IsDynamic,
                                              _template.TemplatePath.ToStructuredPath.FileOrFolderName, _template.ID)
            Dim file = Path.Combine(templateBackupPath, TemplateInfoBackupJson)
            _fileSerializationService.SaveTo(templateDto, file)
        End Sub

        Public Sub RestoreTemplate() Implements ITemplateBackup.RestoreTemplate
            ' Order matters. The template's properties are loaded from the saved info first, while
            ' it still exists. The JSON is then removed from Backup so it is not carried into the
            ' restored folder, and only after that is the folder swapped. FullName takes the saved
            ' ShortName, and a new TemplateFileManager is built for the current folder path with
            ' the saved dynamic flag and file name.
            Dim templateInfoBackup = _templateBackupInfoService.GetTemplateInfoBackup(_templateFolderPath)

            _template.ShortName = templateInfoBackup.ShortName
            _template.FullName = templateInfoBackup.ShortName
            _template.Details = templateInfoBackup.Details
            _template.ThumbNail = templateInfoBackup.Thumbnail
            _template.FileManager = New TemplateFileManager(
                templateInfoBackup.IsDynamic, _templateFolderPath, templateInfoBackup.PotxTemplateFileName)
            DeleteJsonInBackupFolder()
            RestoreTemplateFolder()
        End Sub

        Public Function IsEmpty() As Boolean Implements ITemplateBackup.IsEmpty
            Return BackupDirectoryInfo.IsEmpty
        End Function

        Private Sub DeleteJsonInBackupFolder()
            Dim backupDirInfo As DirectoryInfo = BackupDirectoryInfo
            ' SingleOrDefault yields Nothing when the file is absent, and in that case nothing is
            ' deleted.
            Dim jsonInfoBackupInfo As FileInfo = backupDirInfo.EnumerateFiles(TemplateInfoBackupJson).SingleOrDefault
            If Not jsonInfoBackupInfo Is Nothing Then
                jsonInfoBackupInfo.TrySaferDelete()
            End If
        End Sub

        Private Sub RestoreTemplateFolder()
            ' The backup lives inside the template folder, so it cannot be moved onto the template
            ' path while that folder exists; renaming the folder first frees the path. Example:
            ' C:\T\Foo becomes C:\T\Foo_Discarded, C:\T\Foo_Discarded\Backup is moved to C:\T\Foo,
            ' and C:\T\Foo_Discarded is deleted with whatever it still holds.
            Dim templateFolderInfo As New DirectoryInfo(_templateFolderPath)

            'Rename base template folder to something not existing
            Dim toBeDeletedFolderPath As String = $"{_templateFolderPath}{Discarded}"
            templateFolderInfo.MoveTo(toBeDeletedFolderPath)

            'Move the backup folder to the base template folder
            Dim backupFolderPathInToBeDeletedOne = Path.Combine(toBeDeletedFolderPath, BackupFolderName)
            Dim backupFolderInfo As New DirectoryInfo(backupFolderPathInToBeDeletedOne)
            backupFolderInfo.MoveTo(_templateFolderPath)

            'Delete the original template folder
            Dim toBeDeletedDirectoryInfo As New DirectoryInfo(toBeDeletedFolderPath)
            ' This runs only after the backup has been moved out, so the restored content is not
            ' removed together with the discarded folder.
            toBeDeletedDirectoryInfo.TrySaferDeleteFolderAndContent()
            UpdateThumbnailWriteTime()
        End Sub

        Private Sub UpdateThumbnailWriteTime()
            ' Only a file named thumbnail.png directly in the restored folder is touched: its last
            ' write time is set to now, and a missing file is skipped silently.
            Dim thumbnailPath = Path.Combine(_templateFolderPath, "thumbnail.png")
            If Not File.Exists(thumbnailPath) Then
                Return
            End If

            File.SetLastWriteTime(thumbnailPath, DateTime.Now)
        End Sub

        Public Shared Sub RemoveAllGeneralTemplateBackups()
            ' Visits only the direct subfolders of the general templates root. In each one, the
            ' Backup subfolder is deleted, and the folder itself is deleted when nothing remains,
            ' so a folder that held only a backup disappears entirely.
            Dim generalFolderInfo As DirectoryInfo = New DirectoryInfo(Common.Config.FileSystem.PowerPointTemplates(True))
            Dim subfolderInfos As IEnumerable(Of DirectoryInfo) = generalFolderInfo.EnumerateDirectories()
            subfolderInfos.ForEach(Sub(directoryInfo)
                                       RemoveBackupFolderIn(directoryInfo)
                                       If directoryInfo.IsEmpty Then
                                           directoryInfo.SaferDeleteFolderAndContent()
                                       End If
                                   End Sub)
        End Sub

        Public Shared Sub RemoveLibraryBackupsAndDeletedTemplateFolders()
            ' For each template folder in library template folder (Users/Admin/XXX/LorviLin/Templates)
            ' delete templates backup folders
            ' If a folder is empty, delete it
            Dim templatesFromLibrary As IEnumerable(Of DirectoryInfo) = Common.Config.FileSystem.ExistingCurrentTemplatesFolder.EnumerateDirectories()
            ' Walks two levels: each library folder under the current templates folder, then each
            ' template folder inside it. Library folders themselves are never deleted here, even
            ' when they end up empty.
            templatesFromLibrary.ForEach(Sub(templateLibrary)
                                             Dim templates As IEnumerable(Of DirectoryInfo) = templateLibrary.EnumerateDirectories()
                                             templates.ForEach(Sub(template)
                                                                   RemoveBackupFolderIn(template)
                                                                   If template.IsEmpty Then
                                                                       template.SaferDeleteFolderAndContent()
                                                                   End If
                                                               End Sub)
                                         End Sub)
        End Sub

        Private Shared Sub RemoveBackupFolderIn(directory As DirectoryInfo)
            Dim subFolderInfos = directory.EnumerateDirectories()
            ' Matches only a subfolder named BackupFolderName; a folder without one is left
            ' untouched.
            Dim backupDirInfo As DirectoryInfo = subFolderInfos.SingleOrDefault(Function(subDirInfo) subDirInfo.Name = BackupFolderName)
            If Not backupDirInfo Is Nothing Then
                backupDirInfo.TrySaferDeleteFolderAndContent()
            End If
        End Sub

        ''' <summary>
        ''' For each template folder in general template folder (Users/Admin/XXX/LorviLin/Templates/In/General)
        ''' delete templates backup folders
        ''' If a folder is empty, delete it
        ''' </summary>
        Public Shared Function RemoveGeneralBackupsAndDeletedTemplateFolders() As IEnumerable(Of DeletedBackupInfo)
            Dim generalFolderInfo As DirectoryInfo = New DirectoryInfo(Common.Config.FileSystem.PowerPointTemplates(True))
            Dim subfolderInfos As IEnumerable(Of DirectoryInfo) = generalFolderInfo.EnumerateDirectories()
            ' Select is lazy, so ToList makes every move into the recycle bin happen during this
            ' call, exactly once, and not again each time the result is enumerated. Template
            ' folders without a Backup yield Nothing and are filtered out.
            Dim deletedBackupInfos = subfolderInfos.
                Select(AddressOf GetDeletedBackupInfoForTemplateFolder).
                Where(Function(backupInfo) Not backupInfo Is Nothing)
            Return deletedBackupInfos.ToList()
        End Function

        Private Shared Function GetDeletedBackupInfoForTemplateFolder(templateDirectory As DirectoryInfo) As DeletedBackupInfo
            Dim subDirInfos = templateDirectory.EnumerateDirectories()
            Dim backupDirInfo = subDirInfos.SingleOrDefault(Function(subDirectory) subDirectory.Name = BackupFolderName)

            If backupDirInfo Is Nothing Then
                Return Nothing
            End If

            ' If Backup is the only subfolder and the template folder holds no files, the whole
            ' template folder is recycled and its path recorded; otherwise only the Backup folder
            ' is. Example: General\Foo containing only Backup sends General\Foo, while General\Foo
            ' holding Backup and a .potx file sends General\Foo\Backup.
            Dim templateDirInfo = If(subDirInfos.Count() = 1 AndAlso Not templateDirectory.EnumerateFiles().Any(),
                                     templateDirectory.ToStructuredPath.PathAsString,
                                     backupDirInfo.ToStructuredPath.PathAsString)
            ' The returned location is kept with the original path so
            ' RestoreDeletedBackupsFromRecycleBin can reverse the move.
            Dim pathInRecycleBin = BackendControllers.InstallFolderRecycleBin.BackupFolder(templateDirInfo, False)
            Return New DeletedBackupInfo(pathInRecycleBin, templateDirInfo)
        End Function
    End Class

    ''' <summary>
    ''' Shape of the template info saved to TemplateInfoBackup.json. The thumbnail image is written
    ''' through JsonImageConverter.
    ''' </summary>
    <Serializable>
    <Common.Attributes.SerializedIn("TemplateList", Common.Attributes.Method.Document, "")>
    Public Class TemplateDTO
        Inherits Common.Serialization.ConfigurationVersionDTO

        Public ShortName As String
        Public FullName As String
        Public Details As String
        <Newtonsoft.Json.JsonConverter(GetType(Common.Serialization.JsonImageConverter))>
        Public Thumbnail As System.Drawing.Image
        Public IsDynamic As Boolean
        Public PotxTemplateFileName As String
        Public UID As String

        Public Sub New(publicName As String, details As String, thumbnail As Drawing.Image, isDynamic As Boolean,
                       potxTemplateFileName As String, uid As String)
            ' FullName always starts equal to ShortName, since both are taken from publicName.
            Me.ShortName = publicName
            Me.FullName = publicName
            Me.Details = details
            Me.Thumbnail = thumbnail
            Me.IsDynamic = isDynamic
            Me.PotxTemplateFileName = potxTemplateFileName
            Me.UID = uid
        End Sub

        Public Shared Function FromTemplate(template As Template) As TemplateDTO
            Return New TemplateDTO(template.ShortName, template.Details, template.ThumbNail, template.IsDynamic,
                                   template.TemplatePath.ToStructuredPath.FileOrFolderName, template.ID)
        End Function
    End Class
End Namespace
