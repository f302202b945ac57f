' Runs the shared steps for finalizing a PowerPoint presentation and leaves the output file name
' and the export step to subclasses. FinalizePresentationBase rejects presentations that are
' marked final or have no slides, optionally refreshes the table of contents and cross references,
' then edits a temporary presentation built from the original. Each cleanup step on that copy runs
' only when its FinalizeOptions flag asks for it. The copy is then saved and passed to
' ExportFileToExpectedFormat. The output path is fixed once, in the constructor.
Imports System.IO
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.PowerBi.Service
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Wrappers
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Update
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.TemporaryDocument

Namespace PowerPoint.Finalization
    Public MustInherit Class FinalizerBase
        Implements IFinalizer

        Private ReadOnly _originalPresentation As Presentation
        Protected ReadOnly _finalNameWithoutExtension As String
        Protected ReadOnly Options As FinalizeOptions
        Protected ReadOnly FinalFilePath As String
        Protected ReadOnly ApplicationPpt As Application

        ''' <summary>
        ''' Called from the constructor to build FinalFilePath from the base name.
        ''' </summary>
        Protected MustOverride Function GenerateFileNameWithExtension(nameWithoutExtension As String) As String
        ''' <summary>
        ''' Receives the temporary presentation after it has been saved, inside the Using block of
        ''' FinalizeAndExport, so the export must finish before the copy is disposed.
        ''' </summary>
        Protected MustOverride Sub ExportFileToExpectedFormat(temporaryPresentation As Presentation)
        Public MustOverride Function FinalizePresentation() As IFinalizedPresentation Implements IFinalizer.FinalizePresentation

        Public Sub New(originalPresentation As Presentation, options As FinalizeOptions, nameWithoutExtension As String, folderPath As String, application As Application)
            _finalNameWithoutExtension = nameWithoutExtension
            _originalPresentation = originalPresentation
            Me.Options = options
            Me.ApplicationPpt = application

            FinalFilePath = GenerateFilePath(folderPath)
        End Sub

        ''' <summary>
        ''' Both checks throw ErrorMessageException before anything is logged or changed. The table
        ''' of contents update runs before FinalizeAndExport creates the temporary presentation.
        ''' </summary>
        Protected Sub FinalizePresentationBase()
            ThrowIfPresentationIsFinal()
            ThrowIfPresentationIsEmpty()

            Log.Info("Start finalization")

            UpdateTocIfNeeded()
            FinalizeAndExport()

            Log.Info("End finalization")
        End Sub

        Private Function GenerateFilePath(folderPath As String) As String
            ' A folder path of Nothing falls back to the system temp folder. For example, Nothing
            ' with the file name "Deck.pdf" gives the temp folder combined with "Deck.pdf".
            Dim destinationFolder As String = If(folderPath, Path.GetTempPath())
            Dim realFileName As String = GenerateFileNameWithExtension(_finalNameWithoutExtension)

            Return destinationFolder.ToStructuredPath().Combine(realFileName).ToString()
        End Function

        Private Sub ThrowIfPresentationIsFinal()
            If _originalPresentation.Final Then
                Throw New ErrorMessageException(Messages.FinalizeWindow.CannotFinalizePresentationsThatAreMarkedFinal)
            End If
        End Sub

        Private Sub ThrowIfPresentationIsEmpty()
            If _originalPresentation.Slides.Count = 0 Then
                Throw New ErrorMessageException(Messages.FinalizeWindow.PresentationIsEmpty)
            End If
        End Sub

        Private Sub UpdateTocIfNeeded()
            If Not Options.ShouldUpdate Then
                Return
            End If

            Log.Info("Updating presentation...")

            ' Neither call takes a presentation, and both run before the temporary copy exists.
            TocInterface.RefreshSlides()
            UpdaterInterface.UpdateCrossReferences(New TocProvider())
        End Sub

        ''' <summary>
        ''' If reading TextToDisplay throws, the catch returns an empty string, so the "#REF" test
        ''' just fails and removal carries on. The attribute keeps the debugger from stopping inside
        ''' this method.
        ''' </summary>
        <DebuggerNonUserCode>
        Private Shared Function TryGetTextToDisplay(hyperlink As Hyperlink) As String
            Try
                Return hyperlink.TextToDisplay
            Catch
                Return ""
            End Try
        End Function

        Private Sub RemoveCrossRefsIfNeeded(presentation As Presentation)
            If Not Options.ShouldRemoveCrossRef Then
                Return
            End If

            Log.Info("Removing cross references...")

            ' Matching hyperlinks are collected into a list before any is deleted, so deleting
            ' does not change the sequence being filtered.
            For Each slide As Slide In presentation.Slides
                Dim validHyperlinks As List(Of Hyperlink) = slide.ValidHyperlinks().
                                                                  Where(Function(hyperlink)
                                                                            Return ShouldRemoveHyperlink(hyperlink)
                                                                        End Function).
                                                                  ToList()

                validHyperlinks.ForEach(Sub(hyperlink) hyperlink.Delete())
            Next
        End Sub

        ''' <summary>
        ''' A hyperlink is removed when the wrapper reports a void or non-void cross reference, or
        ''' when its display text is exactly "#REF".
        ''' </summary>
        Private Shared Function ShouldRemoveHyperlink(hyperlink As Hyperlink) As Boolean
            Dim wrappedHyperlink As HyperlinkWrapper = New HyperlinkWrapper(hyperlink)

            Return wrappedHyperlink.IsVoidCrossReference OrElse
                   wrappedHyperlink.IsNonVoidCrossReference OrElse
                   TryGetTextToDisplay(hyperlink) = "#REF"
        End Function

        Private Sub RemoveRedundantDividersIfNeeded(presentation As Presentation)
            If Not Options.ShouldRemoveDividers Then
                Return
            End If

            Log.Info("Removing redundant dividers...")

            ' Gets the table of contents controller for the copy, refreshes it and then removes
            ' redundant sections, in that order.
            Dim controller As TocController = TocControllerProvider.GetActiveController(presentation)

            controller.RefreshToc(False, True, False, False)
            controller.RemoveRedundantSections(True)
        End Sub

        Private Sub BreakExcelLinksIfNeeded(presentation As Presentation)
            If Not Options.ShouldDeleteExcelExport Then
                Return
            End If

            ' Stored image link information is removed slide by slide, then hyperlinks recognised
            ' as LorviLin links are deleted.
            BreakImageLinks(presentation)
            BreakTextLinks(presentation)
        End Sub

        Private Shared Sub BreakTextLinks(presentation As Presentation)
            For Each slide As Slide In presentation.Slides
                Dim validHyperlinks As List(Of Hyperlink) = slide.ValidHyperlinks().
                                                                  Where(Function(hyperlink) hyperlink.IsLorviLinLink()).
                                                                  ToList()

                validHyperlinks.ForEach(Sub(hyperlink) hyperlink.Delete())
            Next
        End Sub

        Private Shared Sub BreakImageLinks(presentation As Presentation)
            For Each slide As Slide In presentation.Slides
                LinkStoredInformation.RemoveAllLinkInformation(slide)
            Next
        End Sub

        Private Sub BreakPowerBiLinksIfNeeded(presentation As Presentation)
            If Not Options.ShouldDeletePowerBiExport Then
                Return
            End If

            For Each slide As Slide In presentation.Slides
                ' The shapes are copied to a list first, so BreakPowerBiLink walks a fixed set of
                ' shapes.
                For Each shape In slide.Shapes.ToList()
                    ShapeTagService.BreakPowerBiLink(shape)
                Next
            Next
        End Sub

        Private Shared Sub RemoveCommentsFrom(presentation As Presentation)
            For Each slide As Slide In presentation.SlideList()
                For Each comment In slide.CommentList()
                    comment.Delete()
                Next
            Next
        End Sub

        Private Sub RemoveNonSelectedSlidesIfNeeded(temporaryPresentation As Presentation)
            ' Only SelectedSlides mode trims the copy. Any other mode keeps every slide.
            If Options.SlideSelectionMode = SlidesSelectionMode.SelectedSlides Then
                RemoveNotSelectedSlides(temporaryPresentation)
            End If
        End Sub

        Private Sub RemoveNotSelectedSlides(pres As Presentation)
            Dim slidesToKeep As Integer() = GetSlidesToKeep()

            DeleteSlides(pres, slidesToKeep)
        End Sub

        ''' <summary>
        ''' Builds a 0/1 mask sized to the original presentation and marks each selected slide by
        ''' its 1-based SlideIndex. For example, four slides with slides 2 and 4 selected give {0,
        ''' 1, 0, 1}. The selection is read from the original's active window, so the copy must have
        ''' the same slide order for the mask to line up.
        ''' </summary>
        Private Function GetSlidesToKeep() As Integer()
            Dim selectedSlides As IList(Of Slide) = GetSelectedSlides()
            Dim slidesToKeep As Integer() = New Integer(_originalPresentation.Slides.Count - 1) {}

            For Each slide In selectedSlides
                slidesToKeep(slide.SlideIndex - 1) = 1
            Next

            Return slidesToKeep
        End Function

        Private Function GetSelectedSlides() As IList(Of Slide)
            Return _originalPresentation.
                        Application.
                        ActiveWindow.
                        Selection.
                        SaferSlides()
        End Function

        Private Sub RemoveNotesAndCommentsIfNeeded(temporaryPresentation As Presentation)
            If Options.ShouldRemoveNotesAndComments Then
                RemoveNotesFrom(temporaryPresentation)
                RemoveCommentsFrom(temporaryPresentation)
            End If
        End Sub

        Private Shared Sub DeleteSlides(pres As Presentation, slidesToKeep As Integer())
            Dim numberOfSlides As Integer = pres.Slides.Count

            ' Walking from the last slide to the first keeps the indices of slides not yet visited
            ' stable. With the mask {0, 1, 0, 1}, it deletes slide 3 and then slide 1, leaving the
            ' former slides 2 and 4. Deleting forwards would shift later slides down and remove
            ' the wrong ones.
            For i As Integer = numberOfSlides To 1 Step -1
                If slidesToKeep(i - 1) = 0 Then
                    pres.Slides(i).Delete()
                End If
            Next
        End Sub

        Private Shared Sub RemoveNotesFrom(presentation As Presentation)
            For Each slide As Slide In presentation.SlideList()
                ' The notes shapes are kept but emptied, and only shapes that have text are
                ' touched.
                For Each shape As Shape In slide.NotesPage.Shapes
                    If shape.TextFrame.HasText.ToBoolean() Then
                        shape.SetText("")
                    End If
                Next
            Next
        End Sub

        Private Sub FinalizeAndExport()
            ' Every removal step edits the temporary presentation, never _originalPresentation.
            ' Slide trimming and the removal of notes and comments run after the link and divider
            ' steps. The copy is saved before ExportFileToExpectedFormat runs.
            Using temporaryp As TemporaryPresentation = TemporaryPresentation.PptxFromCopyOf(_originalPresentation)
                Dim temporaryPresentation As Presentation = temporaryp.Presentation
                RemoveCrossRefsIfNeeded(temporaryPresentation)
                RemoveRedundantDividersIfNeeded(temporaryPresentation)
                BreakExcelLinksIfNeeded(temporaryPresentation)
                BreakPowerBiLinksIfNeeded(temporaryPresentation)

                RemoveNonSelectedSlidesIfNeeded(temporaryPresentation)
                RemoveNotesAndCommentsIfNeeded(temporaryPresentation)

                temporaryPresentation.Save()

                ExportFileToExpectedFormat(temporaryPresentation)
            End Using
        End Sub
    End Class
End Namespace
