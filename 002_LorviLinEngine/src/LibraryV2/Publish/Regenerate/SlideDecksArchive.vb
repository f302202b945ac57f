' Rebuilds a zipped slide-deck archive against a reference presentation. A temporary copy of the
' reference is emptied of sections, slides and tags, and the archive is extracted to a temporary
' folder. The extracted Content.pptx is then opened and its slides, sections and tags are copied
' into that copy. Pasting gives slides and sections new IDs, so the old-to-new maps filled during
' copying are used to rewrite the deserialized stored content before it is saved back as
' Content.json. Thumbnails are regenerated, the copy is saved over Content.pptx, and the folder is
' zipped again to replace the archive. Any exception sets FailedToRegenerate instead of
' propagating, and the temporary folder is deleted either way.
Imports System.IO
Imports System.IO.Compression
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports Newtonsoft.Json
Imports LorviLin.Common.Config
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.FileIO
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.Insert.Slides
Imports LorviLin.Engine.LibraryV2.Publish.Thumbnail
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Slide
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent.Deserialization
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.TemporaryDocument

Namespace LibraryV2.Publish.Regenerate

Public Class SlideDecksArchive

    Private ReadOnly _originalPresentationShortName As String = $"{"Content"}.pptx"
    Private ReadOnly _archive As FileInfo
    Private ReadOnly _referencePresentation As Presentation
    Private _referencePresentationCopy As Presentation
    Private _unzipFolder As DirectoryInfo
    Private _failedToRegenerate As Boolean

    Private _storedContent As IStoredContent
    ''' <summary>
    ''' Filled by CopySlidesAsync and read by UpdateStoredContentSlides. Entries are never cleared,
    ''' so a second run on the same instance would throw on Add and be reported as a failure.
    ''' </summary>
    Private ReadOnly _slideIdsOldToNew As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)
    Private ReadOnly _sectionIdsOldToNew As Dictionary(Of String, String) = New Dictionary(Of String, String)

    Public ReadOnly Property FailedToRegenerate As Boolean
        Get
            Return _failedToRegenerate
        End Get
    End Property

    ''' <summary>
    ''' Nothing until UnzipSlideDecksArchive has created the folder.
    ''' </summary>
    Private ReadOnly Property OriginalPresentationFullPath As String
        Get
            If _unzipFolder Is Nothing Then Return Nothing
            Return Path.Combine(_unzipFolder.FullName, _originalPresentationShortName)
        End Get
    End Property

    Public Sub New(archive As FileInfo, referencePresentation As Presentation)
        Me._archive = archive
        Me._referencePresentation = referencePresentation
    End Sub

    Private Sub RemoveAllSectionsAndSlidesAndTags()

        ' Always deletes index 1, because each deletion shifts the remaining sections down. The
        ' loop bound is evaluated once, so it runs the original Count times. True also deletes
        ' each section's slides.
        Dim sections = _referencePresentationCopy.SectionProperties
        For s = 1 To sections.Count
            sections.Delete(1, True)
        Next

        If _referencePresentationCopy.HasSlides() Then
            Dim slides = _referencePresentationCopy.Slides.Range()
            slides.Delete()
        End If

        ' Names are collected into a list first so the Tags collection is not modified while it is
        ' being enumerated.
        Dim tagNames = _referencePresentationCopy.Tags.ToEnumerable().Select(Function(tag) tag.Item1).ToList()
        tagNames.ForEach(Sub(tagName) _referencePresentationCopy.Tags.Delete(tagName))
    End Sub

    Private Sub UnzipSlideDecksArchive()
        _unzipFolder = FileSystem.CreateTempSubFolder()

        Using zipArchive = ZipFile.OpenRead(_archive.FullName)
            ZipFileExtensions.ExtractToDirectory(zipArchive, _unzipFolder.FullName)
        End Using
    End Sub

    Private Sub CopySections(originalPresentation As Presentation)
        Dim originalSections = originalPresentation.SectionProperties
        Dim newSections = _referencePresentationCopy.SectionProperties
        ' Sections are recreated in their original order. An empty section (first slide -1) is
        ' added at index s, and any other section is added before the same slide index. This
        ' relies on the pasted slides sitting at the positions they had in the original.
        For s = 1 To originalSections.Count
            Dim originalSectionName = originalSections.Name(s)
            Dim originalFirstSlide = originalSections.FirstSlide(s)
            If originalFirstSlide = -1 Then
                newSections.AddSection(s, originalSectionName)
            Else
                newSections.AddBeforeSlide(originalFirstSlide, originalSectionName)
            End If
            ' Assumes the section just added sits at index s. For example, if original section 2
            ' starts at slide 5, the new section 2 is created before slide 5 and their IDs are
            ' paired.
            _sectionIdsOldToNew.Add(originalSections.SectionID(s), newSections.SectionID(s))
        Next
    End Sub

    Private Sub CopyTags(originalPresentation As Presentation)
        For Each tag In originalPresentation.Tags.ToEnumerable()
            _referencePresentationCopy.Tags.Add(tag.Item1, tag.Item2)
        Next
    End Sub

    Private Sub UpdateStoredContent()
        UpdateStoredContentSections()
        UpdateStoredContentSlides()

        Dim updatedJson = JsonConvert.SerializeObject(_storedContent)
        ' Overwrites the extracted Content.json so the new archive carries the new slide and
        ' section IDs.
        File.WriteAllText(Path.Combine(_unzipFolder.FullName, "Content.json"), updatedJson)
    End Sub

    Private Sub UpdateStoredContentSections()
        For Each storedSlideDeck In _storedContent.SlideDecks
            ' The indexer throws if a stored deck names a section that was not copied.
            ' TryRegenerateSlidesAsync catches that as a failure.
            storedSlideDeck.SectionID = _sectionIdsOldToNew(storedSlideDeck.SectionID)
        Next
    End Sub

    Private Sub UpdateStoredContentSlides()
        For Each storedSlide In _storedContent.SlideDecks.SelectMany(Function(sd) sd.SubItems)
            storedSlide.SlideID = _slideIdsOldToNew(storedSlide.SlideID)
        Next
    End Sub

    Private Sub GenerateNewThumbnails(insertedSlideRange As SlideRange)

        Dim insertedSlides = insertedSlideRange.ToList()
        Dim slideCreator = New ThumbnailCreator()
        Dim newThumbnails = slideCreator.CreateThumbnails(insertedSlides)

        ' Built after UpdateStoredContent, so its keys are the new IDs of the inserted slides.
        ' ToDictionary throws if two stored slides share an ID.
        Dim slideIdToFileName = GetSlideIdToThumbnailFileNames()

        For s = 0 To insertedSlides.Count - 1
            Dim insertedSlide = insertedSlides(s)
            ' Thumbnails come back in the same order as insertedSlides. Each one overwrites the
            ' file the stored content names for that slide.
            Dim thumbnailFileName = slideIdToFileName(insertedSlide.SlideID)
            IO.File.WriteAllBytes(thumbnailFileName, newThumbnails(s))
        Next
    End Sub

    Private Function GetSlideIdToThumbnailFileNames() As Dictionary(Of Integer, String)
        Return _storedContent.SlideDecks _
            .SelectMany(Function(sd) sd.SubItems) _
            .ToDictionary(Function(s) s.SlideID, Function(s) s.ThumbnailFullName)
    End Function

    Private Sub SaveNewPresentation()
        ' Overwrites the extracted Content.pptx, which was already closed by
        ' CopySlideDecksAndPresentationTags.
        _referencePresentationCopy.SaveCopyAs(OriginalPresentationFullPath, PpSaveAsFileType.ppSaveAsDefault, False.ToMsoTriState())
    End Sub

    Private Sub ReplaceArchive()
        Dim archiveFullName = _archive.FullName
        Dim backup = archiveFullName & ".old"

        ' Renaming frees the name for CreateFromDirectory. The backup is deleted only after the
        ' new zip has been written, so a failure while zipping leaves the .old file behind.
        File.Move(archiveFullName, backup)

        ZipFile.CreateFromDirectory(_unzipFolder.FullName, archiveFullName)

        FileDeleter.SaferDelete(backup)
    End Sub

    Public Async Function RegenerateSlidesAsync(mainThreadDispatcher As IThreadDispatcher) As Task
        ' All PowerPoint interop work runs through the supplied dispatcher.
        Await mainThreadDispatcher.DispatchAsync(AddressOf TryRegenerateSlidesAsync)
    End Function

    Private Async Function TryRegenerateSlidesAsync() As Task
        Log.Info($"Start regenerating all slides in {_archive.FullName}")

        Try
            ' Using disposes the temporary copy on both success and failure. The order below
            ' matters: the copy must be emptied before pasting, and the archive must be extracted
            ' before deserializing.
            Using newPresentationCopy As TemporaryPresentation = TemporaryPresentation.FromCopyOf(_referencePresentation, PpSaveAsFileType.ppSaveAsDefault)
                _referencePresentationCopy = newPresentationCopy.Presentation

                RemoveAllSectionsAndSlidesAndTags()
                UnzipSlideDecksArchive()

                _storedContent = New StoredContentDeserializer().Deserialize(_unzipFolder)
                Dim insertedSlides = Await CopySlideDecksAndPresentationTags()

                GenerateNewThumbnails(insertedSlides)
                SaveNewPresentation()
                ReplaceArchive()
                _referencePresentationCopy = Nothing
            End Using

            Log.Info($"Finished regenerating all slides in {_archive.FullName}")
        Catch e As Exception
            _failedToRegenerate = True
            Log.Error($"Failed to regenerate all slides in {_archive.FullName}: {e.Message}")
        Finally
            ' Null-conditional, because the failure may happen before the folder is created.
            _unzipFolder?.TrySaferDeleteFolderAndContent()
        End Try
    End Function

    Private Async Function CopySlideDecksAndPresentationTags() As Task(Of SlideRange)
        ' Opens the extracted original read-write, as a titled file, with a window. The Finally
        ' block closes it without saving.
        Dim originalPresentation As Presentation = Engine.PowerPoint.Application.Presentations _
            .Open(OriginalPresentationFullPath, MsoTriState.msoFalse, MsoTriState.msoFalse, MsoTriState.msoTrue)
        Try
            Dim insertedSlides As SlideRange = Await CopySlidesAsync(originalPresentation)

            CopySections(originalPresentation)
            CopyTags(originalPresentation)

            ' Must come after both copy steps, because it reads the slide map and the section map.
            UpdateStoredContent()
            Return insertedSlides
        Finally
            originalPresentation.CloseWithoutSaving()
        End Try
    End Function

    Private Async Function CopySlidesAsync(originalPresentation As Presentation) As Task(Of SlideRange)
        Dim originalSlidesRange = originalPresentation.Slides.Range()
        Dim insertedSlides As SlideRange = Await KeepSourceFormattingCopier.CopyPasteSlidesKeepFormattingAsync(originalSlidesRange, _referencePresentationCopy, -1, Nothing)

        Dim originalSlideIds = originalSlidesRange.ToList().Select(Function(s) s.SlideID).ToList()
        Dim insertedSlideIds = insertedSlides.ToList().Select(Function(s) s.SlideID).ToList()

        ' Pairs IDs by position, assuming the pasted range keeps the original order. For example,
        ' originals 256 and 257 pasted as 301 and 302 give 256→301 and 257→302.
        For i = 0 To originalSlideIds.Count - 1
            _slideIdsOldToNew.Add(originalSlideIds(i), insertedSlideIds(i))
        Next

        SlidesInserter.UpdateFooters(_referencePresentationCopy, insertedSlides)

        Return insertedSlides
    End Function

End Class

End Namespace
