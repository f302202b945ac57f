' Guards a publish against two problems: a leftover temporary file beside the target, and a
' distant file that changed since it was cached locally. ThrowIfPublishConflictExists checks the
' temporary file first. It then compares the distant file with the local cache entry, keyed by the
' distant file's full path. Either problem raises ErrorMessageException with a localized message.
' IsOverrideUnNecessaryOrAuthorizedByUser uses the same cache lookup to decide whether to prompt
' before overwriting. The cache and the prompt service are resolved from the Ninject kernel on
' each call.
Imports System.IO
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports Messages = LorviLin.Common.Language.Messages
Imports LorviLinTheme = LorviLin.Engine.Tools.LorviLinTheme

Namespace LibraryV2.Publish.Publisher.Conflict
    Public Class PublishConflictFinder
        Implements IPublishConflictFinder

        Private ReadOnly _distantFile As IFile
        ''' <summary>
        ''' Temporary file written during a publish: a recent one blocks this publish, and an old
        ''' one is deleted.
        ''' </summary>
        Private ReadOnly _tempFile As IFile
        Private Const MaxTempFileLifetimeInMinutes As Integer = 5

        Public Sub New(distantFile As IFile, tempFile As IFile)
            _distantFile = distantFile
            _tempFile = tempFile
        End Sub

        ''' <summary>
        ''' The temporary-file check runs first, so a stale temp file is removed, and a recent one
        ''' aborts before any cache comparison.
        ''' </summary>
        Public Sub ThrowIfPublishConflictExists() Implements IPublishConflictFinder.ThrowIfPublishConflictExists
            CheckTemporaryFile()

            If PublishConflictExists() Then
                Throw New ErrorMessageException(GetCacheOutOfDateMessage())
            End If
        End Sub

        Private Sub CheckTemporaryFile()
            If _tempFile.Exists Then
                ' If the file is older than the limit, it is logged as an error and deleted, and
                ' the publish goes on; otherwise ErrorMessageException stops the publish.
                If IsTemporaryFileTooOld() Then
                    Log.Error(GetOldTemporaryFileFoundLogMessage())
                    _tempFile.Delete()
                Else
                    Throw New ErrorMessageException(GetTempFileFoundMessage())
                End If
            End If
        End Sub

        Private Function IsTemporaryFileTooOld() As Boolean
            ' Compares the age in minutes with the limit, inclusive: a file modified 7 minutes ago
            ' gives 7 >= 5 and counts as too old, while one modified 3 minutes ago does not.
            Return (Date.UtcNow - _tempFile.ModificationDate).TotalMinutes >= MaxTempFileLifetimeInMinutes
        End Function

        Public Function IsOverrideUnNecessaryOrAuthorizedByUser() As Boolean Implements IPublishConflictFinder.IsOverrideUnNecessaryOrAuthorizedByUser
            Dim localContent As ICachedStorageUnit = GetLocalContent()

            ' OrElse skips the prompt when nothing is cached for this path, so the user is asked
            ' only when a cache entry exists.
            Return localContent Is Nothing OrElse UserConfirmsOverwrite()
        End Function

        Private Function UserConfirmsOverwrite() As Boolean
            Dim message = GetOverwriteWarningMessage()
            Dim caption = Messages.LibraryV2.Publish.WarningBeforeOverwriteTitle

            Dim service = Tools.NinjectHelpers.NinjectKernel.Get(Of Tools.UI.UserPrompts.IUserPromptService)()
            ' True only when the user picks the Confirmation choice; any other answer refuses the
            ' overwrite.
            Return service.Warn(New Tools.UI.UserPrompts.Warnings.UserWarningParameters(caption, message)) =
                LorviLinTheme.Windows.Message.UserChoices.Confirmation
        End Function

        ''' <summary>
        ''' Three outcomes: no distant file means no conflict; a distant file with no cache entry is
        ''' a conflict; otherwise the modification dates decide.
        ''' </summary>
        Public Function PublishConflictExists() As Boolean Implements IPublishConflictFinder.PublishConflictExists
            If Not _distantFile.Exists Then
                Return False
            Else
                Dim localContent As ICachedStorageUnit = GetLocalContent()

                If localContent Is Nothing Then
                    Log.Info($"Conflict detected during publish: distant content found at {_distantFile.FullName}. This content doesn't exist yet in the local cache.")
                    Return True
                Else
                    ' Plain inequality, so a distant date either earlier or later than the cached
                    ' one counts as a conflict.
                    Dim conflict = _distantFile.ModificationDate <> localContent.ModificationDate

                    If conflict Then
                        Log.Info($"Conflict detected during publish: distant content found at {_distantFile.FullName}. A different content exists in the local cache.")
                    End If

                    Return conflict
                End If
            End If
        End Function

        Private Function GetLocalContent() As ICachedStorageUnit
            Dim localCache As ILocalCache = Tools.NinjectHelpers.NinjectKernel.Get(Of ILocalCache)()
            Return localCache.GetCachedStorageUnit(_distantFile.FullName)
        End Function

        Private Function GetTempFileFoundMessage() As String
            Return String.Format(Messages.LibraryV2.Publish.TempFileFoundRestartPane, _distantFile.Name, GetLastEditorMessage(_tempFile),
             _tempFile.ModificationDate.ReadableDateAgoFrom(Date.UtcNow), _tempFile.FullName)
        End Function

        Private Function GetOverwriteWarningMessage() As String
            ' Looks up the cache again and uses the result directly; this is reached only after
            ' the same lookup returned a non-Nothing entry.
            Dim localContent = GetLocalContent()
            Return String.Format(Messages.LibraryV2.Publish.WarningBeforeOverwriteMessage, localContent.Name,
             GetEditorOrYou(localContent.LastEditor), localContent.ModificationDate.ReadableDateAgoFrom(Date.UtcNow))
        End Function

        Private Function GetCacheOutOfDateMessage() As String
            Return String.Format(Messages.LibraryV2.Publish.CacheOutOfDateRestartPane, _distantFile.Name,
                                 GetLastEditorMessage(_distantFile),
                                 _distantFile.ModificationDate.ReadableDateAgoFrom(Date.UtcNow))
        End Function

        Private Function GetOldTemporaryFileFoundLogMessage() As String
            Return $"Found temp file {_tempFile.FullName} with last modification time older than {MaxTempFileLifetimeInMinutes} minutes ago, trying to delete"
        End Function

        Private Shared Function GetLastEditorMessage([file] As IFile) As String
            Dim editor = GetEditorOrYou([file].LastEditor)

            ' A blank editor yields an empty fragment, so the caller's message is still formatted,
            ' with that slot empty.
            If String.IsNullOrWhiteSpace(editor) Then
                Log.Info($"Unable to get last editor for file {[file].FullName}")
                Return String.Empty
            Else
                Return String.Format(Messages.LibraryV2.Publish.ByLastEditor, editor)
            End If
        End Function

        Private Shared Function GetEditorOrYou(editor As String) As String
            ' An editor equal to the current user name is shown as the localized word for you.
            Return If(editor = Environment.UserName, Messages.LibraryV2.Publish.You, editor)
        End Function
    End Class
End Namespace
