' Compares template subfolders of a source folder with same-named subfolders of a target folder.
' It returns two lists: source folders that are new or changed, and target folders that are
' changed or have no source counterpart. A pair counts as changed when its .potx file counts
' differ, or when any target file's timestamp differs from the first source file's timestamp.
' LibraryTemplateFileWrapper parses each timestamp from the file name. A target folder that holds
' a subfolder named Backup is never reported.
Imports System.Text.RegularExpressions
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Engine.PowerPoint.Templates.Repositories

Namespace Config.UpdateSystem.ConfigurationFromLibraries.Templates
    Public Class LibraryTemplateChangesDetector
        Public Shared Function GetChangesInSource(sourceFolder As IFolder, targetFolder As IFolder) As (IEnumerable(Of IFolder), IEnumerable(Of IFolder))
            ' Only immediate subfolders whose names fit the 8-4-4-4-12 wildcard shape take part,
            ' and other folders on either side are ignored.
            Dim sourceSubFolders = sourceFolder.EnumerateFolders("????????-????-????-????-????????????")
            Dim targetSubFolders = targetFolder.EnumerateFolders("????????-????-????-????-????????????")

            ' Keys are source folders, and each value is the target folder with the same name, or
            ' Nothing when the target has none.
            Dim folderPairs = sourceSubFolders.ToDictionary(
                Function(inSource) inSource,
                Function(inSource) targetSubFolders.FirstOrDefault(
                    Function(inTarget) inTarget.Name = inSource.Name))

            Dim changedFolders = folderPairs.Where(
                Function(kvp) kvp.Value IsNot Nothing AndAlso IsFolderInTargetOutdated(kvp.Value, kvp.Key)).ToList()

            Dim newFolders = folderPairs.Where(
                Function(kvp) kvp.Value Is Nothing).Select(Function(kvp) kvp.Key)

            ' First result: source folders with no target counterpart, followed by the source
            ' folders of changed pairs.
            Dim newFoldersList = newFolders.Concat(changedFolders.Select(Function(kvp) kvp.Key)).ToList()
            ' Second result: target folders of changed pairs, then target folders with no
            ' same-named source folder that hold no Backup subfolder, so backed-up folders never
            ' appear in either part.
            Dim templateFolders = changedFolders.Select(Function(kvp) kvp.Value).Concat(
                                     targetSubFolders.Where(
                                         Function(inTarget) Not HasBackupFolder(inTarget) _
                                             AndAlso Not sourceSubFolders.Any(
                                                 Function(inSource) inSource.Name = inTarget.Name))).ToList()
            Return (newFoldersList, templateFolders)
        End Function

        Private Shared Function IsFolderInTargetOutdated(inTarget As IFolder, inSource As IFolder) As Boolean
            ' A Backup subfolder marks the target as up to date whatever its files are.
            If HasBackupFolder(inTarget) Then Return False
            Dim potxFilesInSource = inSource.EnumerateFiles(TemplateRepositoryReaderBase.PotxFilesPattern).ToList()
            Dim potxFilesInTarget = inTarget.EnumerateFiles(TemplateRepositoryReaderBase.PotxFilesPattern).ToList()
            ' A count mismatch, including one side having no .potx files, means the target is
            ' outdated.
            If potxFilesInSource.Count <> potxFilesInTarget.Count Then Return True
            ' When both sides have no .potx files, the pair is treated as unchanged.
            If potxFilesInSource.Count = 0 Then Return False
            Dim template = New LibraryTemplateFileWrapper(potxFilesInSource.First())
            Dim lastEditDate = template.LastEditDate

            ' Only the first source file's timestamp is the reference. For example, source
            ' "LorviLinTemplate_11111111_222222.potx" gives "11111111_222222", and a target file
            ' ending "_11111111_222223.potx" makes the folder outdated.
            Return potxFilesInTarget.Any(Function(potxFile) New LibraryTemplateFileWrapper(potxFile).LastEditDate <> lastEditDate)
        End Function

        Private Shared Function HasBackupFolder(target As IFolder) As Boolean
            Return target.EnumerateFolders("*").Any(Function(f) f.Name = "Backup")
        End Function
    End Class

    Friend Class LibraryTemplateFileWrapper
        Private Const TimestampGroup As String = "timestamp"

        ''' <summary>
        ''' Captures the eight digits, underscore and six digits that follow "LorviLinTemplate_"
        ''' into the named timestamp group.
        ''' </summary>
        Private Shared ReadOnly TemplateFileNamePattern As String = $"LorviLinTemplate_(?<{TimestampGroup}>\d{{8}}_\d{{6}}).potx"

        Private ReadOnly _libraryTemplateFile As IFile

        Public Sub New(libraryTemplateFile As IFile)
            _libraryTemplateFile = libraryTemplateFile
        End Sub

        Public ReadOnly Property LastEditDate As String
            Get
                Dim match = Regex.Match(_libraryTemplateFile.Name, TemplateFileNamePattern)
                ' When the name does not match, the group is unsuccessful and its Value is an
                ' empty string.
                Return match.Groups(TimestampGroup).Value
            End Get
        End Property
    End Class

End Namespace
