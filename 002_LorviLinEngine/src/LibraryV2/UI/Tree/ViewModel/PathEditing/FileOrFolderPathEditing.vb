' Renames or moves a library file or folder and refuses to go on once the item has gone or changed
' on disk. Register snapshots the item's creation and modification dates, and
' PromptAndThrowIfOutdated compares them and the item's existence against the live item, throwing
' an ErrorMessageException that names the node. Rename and Move both snapshot first, check again
' before touching the disk, and check once more when the operation itself fails. On success, the
' resulting path is recorded so the tree selects it afterwards with the same expansion state.
' MoveMetadata labels the move-tracking event with the item's kind.
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Common.Helpers
Imports Messages = LorviLin.Common.Language.Messages.LibraryV2.UI
Imports LorviLin.Common.PathAndNameValidation
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.UI.Tree.ViewModel.PathEditing

    Public Class MoveMetadata
        Implements IMetadata

        ''' <summary>
        ''' Metadata always holds exactly one entry, either "itemType: file" or "itemType: folder".
        ''' </summary>
        Public Sub New(isFile As Boolean)
            Dim itemType = If(isFile, "file", "folder")
            Dim itemTypeMetaString = $"itemType: {itemType}"
            Metadata = {itemTypeMetaString}
        End Sub

        Public ReadOnly Property Metadata As String() Implements IMetadata.Metadata

    End Class

    Public Class FileOrFolderPathEditing

        Private ReadOnly _currentNodeName As String
        Private ReadOnly _isNodeExpanded As Boolean
        Private ReadOnly _validator As INameValidator
        Private ReadOnly _fileOrFolder As IFileOrFolder
        Private _creationTimeUtc As Date
        Private _lastWriteTimeUtc As Date

        Public Sub New(currentNodeName As String, isNodeExpanded As Boolean, validator As INameValidator,
                       fileOrFolder As IFileOrFolder)
            _currentNodeName = currentNodeName
            _isNodeExpanded = isNodeExpanded
            _validator = validator
            _fileOrFolder = fileOrFolder
        End Sub

        Public Sub Rename(newName As String)
            Try
                Register()
                ' Trimming comes before validation, so leading or trailing spaces and newlines
                ' neither fail the validator nor end up in the new name.
                newName = newName.TrimSpacesAndNewLines()
                _validator.ThrowIfInvalid(newName)
                PromptAndThrowIfOutdated()
                Dim renamedNodeDistantPath As StructuredPath = _fileOrFolder.RenameNode(newName)
                LastPublishAction.RecordNodeToBeSelectedAfterAction(renamedNodeDistantPath, _isNodeExpanded)
            Catch ex As ErrorMessageException
                Throw
            Catch
                PromptAndThrowIfOutdated()
                Throw
            End Try
        End Sub

        Public Sub Move(newPath As StructuredPath)
            Try
                Register()
                PromptAndThrowIfOutdated()
                _fileOrFolder.MoveNode(newPath.PathAsString)
                ' The kind is decided by the runtime type of the wrapped item, not by the path.
                Dim isFile = TypeOf _fileOrFolder Is IFile
                StatsTracker.TrackSingleAction(
                    LorviLinActions.LibItemMoved, New MoveMetadata(isFile))
                LastPublishAction.RecordNodeToBeSelectedAfterAction(newPath, _isNodeExpanded)
            Catch ex As ErrorMessageException
                Throw
            Catch
                PromptAndThrowIfOutdated()
                Throw
            End Try
        End Sub

        Private Sub PromptAndThrowIfOutdated()
            If Not IsOutdated() Then Return
            Dim message As String = String.Format(Messages.ItemIsOutdated, _currentNodeName)
            Throw New ErrorMessageException(message)
        End Sub

        Private Sub Register()
            _creationTimeUtc = _fileOrFolder.CreationDate
            _lastWriteTimeUtc = _fileOrFolder.ModificationDate
        End Sub

        Private Function IsOutdated() As Boolean
            ' Date.Compare needs an exact match, so a difference of a single tick in either date
            ' counts as outdated.
            Return Not _fileOrFolder.Exists OrElse Date.Compare(_creationTimeUtc, _fileOrFolder.CreationDate) <> 0 OrElse
                   Date.Compare(_lastWriteTimeUtc, _fileOrFolder.ModificationDate) <> 0
        End Function

    End Class

End Namespace
