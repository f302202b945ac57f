' Copies a range of slides into a target PowerPoint presentation as one migration operation. It
' then maps each pasted slide onto a layout of the target and removes the layouts the paste
' brought in. ExecuteAsync does all the work synchronously and hands back an already finished
' task. When ConvertFont is set, the target's fonts are captured before the paste and any added
' fonts are replaced afterwards. The paste runs inside a wait window whose async action sends its
' PowerPoint calls through a thread dispatcher, and its result reaches the caller through the
' _pastedSlides field.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common
Imports LorviLin.Engine.PowerPoint.SlideConverter
Imports LorviLin.Engine.PowerPoint.SlideConverter.Models
Imports LorviLin.Engine.PowerPoint.SlideConverter.MigrationOperations
Imports LorviLin.Engine.PowerPoint.SlideConverter.Tools
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow

Namespace PowerPoint.ZalderenSpecifics
    Friend Class ZalderenSlideCopier
        Implements IMigrationOperation

        Private ReadOnly Property TargetPresentation As Presentation

        Private ReadOnly Property ConvertFont As Boolean

        ''' <summary>
        ''' Set by InsertInTargetPresentationAsync while the wait window runs, and read by
        ''' InsertInTargetPresentation once the dialog call returns, because the dialog itself
        ''' yields no slides.
        ''' </summary>
        Private _pastedSlides As SlideRange

        Public Sub New(targetPresentation As Presentation, convertFont As Boolean)
            Me.TargetPresentation = targetPresentation
            Me.ConvertFont = convertFont
        End Sub

        Public ReadOnly Property OperationName As String = Language.Messages.PowerPoint.SlideConverter.SlideConverterWaitWindow.CopyingSlides Implements IMigrationOperation.OperationName

        ''' <summary>
        ''' The copy finishes before the Task is created, so callers awaiting the result get a
        ''' completed task carrying the pasted range.
        ''' </summary>
        Public Function ExecuteAsync(slideRange As SlideRange) As Task(Of SlideRange) Implements IMigrationOperation.ExecuteAsync

            If ConvertFont Then
                Return Task.FromResult(Of SlideRange)(RunWithLogs(Function() Me.CopyPasteAndRestoreFonts(slideRange))())
            Else
                Return Task.FromResult(Of SlideRange)(RunWithLogs(Function() Me.CopyPaste(slideRange))())
            End If

        End Function

        ''' <summary>
        ''' Returns a deferred function that logs around the call, and ExecuteAsync invokes it at
        ''' once with the trailing parentheses.
        ''' </summary>
        Private Shared Function RunWithLogs(func As Func(Of SlideRange)) As Func(Of SlideRange)

            Return Function()

                       Logging.Log.Info("Slide Migration Operations : Executing SlideCopier")
                       Dim res As SlideRange = func()
                       Logging.Log.Info("Slide Migration Operations : Finished Executing SlideCopier")
                       Return res
                   End Function
        End Function


        ''' <summary>
        ''' The font wrapper must be built before CopyPaste so that ReplaceAddedFonts can tell which
        ''' fonts the paste introduced.
        ''' </summary>
        Private Function CopyPasteAndRestoreFonts(slides As SlideRange) As SlideRange
            Dim presentationFonts = New PresentationFontsWrapper(TargetPresentation)
            Dim pastedSlides As SlideRange = CopyPaste(slides)
            presentationFonts.ReplaceAddedFonts()
            Return pastedSlides
        End Function

        Private Function CopyPaste(slides As SlideRange) As SlideRange
            Return InsertWithCorrectLayout(slides)
        End Function

        ''' <summary>
        ''' Inside InsertInTargetPresentation the pasted slides are already moved to conversion
        ''' layouts, so the layouts the paste imported are by then candidates for removal.
        ''' </summary>
        Private Function InsertWithCorrectLayout(slides As SlideRange) As SlideRange
            Logging.Log.Info("Slide Migration : InsertWithCorrectLayout")
            Dim layoutsBeforePaste = TargetPresentation.LayoutsList(False)
            slides = InsertInTargetPresentation(slides)
            Dim layoutsAfterPaste = TargetPresentation.LayoutsList(False)
            Dim addedLayouts = GetAddedLayouts(before:=layoutsBeforePaste, after:=layoutsAfterPaste)
            ' For example, if the target held layouts A and B before the paste and A, B and C
            ' after it, only C is passed for deletion.
            TryToDeleteLayoutsFromTargetPresentation(addedLayouts)
            Return slides
        End Function

        Private Shared Function GetAddedLayouts(before As List(Of CustomLayout),
                                                after As List(Of CustomLayout)) As List(Of CustomLayout)
            Return (From layout As CustomLayout In after Where Not before.Contains(layout)).ToList
        End Function

        ''' <summary>
        ''' Each layout is tried separately, so one failing Delete does not stop the rest.
        ''' </summary>
        Private Shared Sub TryToDeleteLayoutsFromTargetPresentation(layoutsToRemove As List(Of CustomLayout))
            For Each layout As CustomLayout In layoutsToRemove
                TryDelete(layout)
            Next
        End Sub

        ''' <summary>
        ''' Any exception from Delete is swallowed and that layout stays in the presentation.
        ''' </summary>
        Private Shared Sub TryDelete(layoutToRemove As CustomLayout)
            Try
                layoutToRemove.Delete()
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Pairs source slides, sorted by SlideIndex, with pasted slides by position, which assumes
        ''' the pasted range keeps that same order.
        ''' </summary>
        Private Sub AdjustSlides(pastedSlides As SlideRange, orderedSlides As List(Of Slide))
            Logging.Log.Info("Slide Migration : Adjust slides")
            Dim conversions As List(Of LayoutConversionModel) = New ZalderenLayoutsConverter().ComputeConversionsForEachLayout(orderedSlides, TargetPresentation)

            For indexSlide As Integer = 0 To orderedSlides.Count - 1
                Dim slideBeforePaste = orderedSlides(indexSlide)
                ' SlideRange indexing is 1-based while the list is 0-based, hence the +1.
                Dim slideAfterPaste = pastedSlides(indexSlide + 1)
                ' Agenda and section or subsection divider slides keep whatever layout the paste
                ' gave them.
                If Not slideBeforePaste.IsAgendaSlideOrSectionOrSubsectionDivider Then
                    ApplyLayoutConversion(slideBeforePaste, slideAfterPaste, conversions)
                End If
            Next
        End Sub

        Private Sub ApplyLayoutConversion(slideBeforePaste As Slide, slideAfterPaste As Slide, layoutConversions As List(Of LayoutConversionModel))
            Dim layoutBeforePaste = New LayoutModel(slideBeforePaste.CustomLayout)
            Dim layoutToApply = GetmatchingLayout(layoutBeforePaste, layoutConversions)
            If layoutToApply IsNot Nothing Then slideAfterPaste.CustomLayout = layoutToApply

        End Sub

        Private Function GetmatchingLayout(layoutBeforePaste As LayoutModel, conversions As List(Of LayoutConversionModel)) As CustomLayout

            ' SingleOrDefault throws if more than one conversion has a source with the same full
            ' name, and returns Nothing when there is none, leaving the slide unchanged.
            Dim matchingConversion = conversions.SingleOrDefault(Function(conversion) conversion.Source.HasSameFullNameAs(layoutBeforePaste))
            If matchingConversion Is Nothing Then
                Return Nothing
            Else
                Dim targetLayout = matchingConversion.Target.FindCustomLayoutOrNothing(TargetPresentation)
                Dim actualLayoutWasDeletedAfterPaste = (targetLayout Is Nothing)
                If actualLayoutWasDeletedAfterPaste Then
                    'Happens with the April 2013 Financial Theme, due to multiple Closing layouts with the same name. In this case, 1 is deleted when inserting slides in target
                    Logging.Log.Info($"Slide converter: target layout ({matchingConversion.Target.FullName}) was deleted, fall back on closest layout.")
                    Dim converter As ZalderenLayoutsConverter = New ZalderenLayoutsConverter()
                    ' The lookup is recomputed by layout type for this single source only, and its
                    ' one result's target is looked up again, which can still yield Nothing.
                    Dim sameTargetOrClosestSourceConversion = converter.ComputeConversionsForEachLayoutType(
                        {matchingConversion.Source}.ToList, TargetPresentation)
                    Return sameTargetOrClosestSourceConversion.Single.Target.FindCustomLayoutOrNothing(TargetPresentation)
                Else
                    Return targetLayout
                End If
            End If
        End Function

        ''' <summary>
        ''' The wait window runs InsertInTargetPresentationAsync, and any error it raises is shown
        ''' in the default error window.
        ''' </summary>
        Private Function InsertInTargetPresentation(slideRange As SlideRange) As SlideRange
            CreateWaitWindow(slideRange).ShowTransitoryDialog(ErrorHandling.UseDefaultErrorWindow)
            Return _pastedSlides
        End Function

        Private Function CreateWaitWindow(slideRange As SlideRange) As AsyncWaitWindow
            Dim viewModel = New AsyncWaitWindowViewModel("Preparing slides conversion", "")
            Dim dispatcher = New ThreadDispatcher(Engine.Instance.MainThreadDispatcher)
            ' The dispatcher wraps the engine's main-thread dispatcher so that the async action
            ' can run PowerPoint calls there.
            Dim waitWindowAction As AsyncWaitWindowAction = New AsyncWaitWindowAction(Function(s, d) InsertInTargetPresentationAsync(slideRange, s, d), viewModel, dispatcher)
            Return New AsyncWaitWindow(viewModel, waitWindowAction, Engine.Instance)
        End Function

        ''' <summary>
        ''' Sorting by SlideIndex gives the source slides in presentation order, whatever order the
        ''' range listed them in.
        ''' </summary>
        Private Shared Function GetOrderedSlides(slideRange As SlideRange) As List(Of Slide)
            Return slideRange.ToList.OrderBy(Function(s) s.SlideIndex).ToList
        End Function

        Private Async Function InsertInTargetPresentationAsync(slideRange As SlideRange, status As IStatusDisplay, dispatcher As IThreadDispatcher) As Task
            Dim orderedSlides As List(Of Slide)
            With status
                ' The insertion point is taken from the first window of the target presentation,
                ' after its first selected slide.
                Dim insertPosition As Integer = dispatcher.Dispatch(Function() ToolsPpt.GetInsertionLocationAfterFirstSelectedSlide(TargetPresentation.Windows(1)))
                .Details = "Copying Slides"
                Me._pastedSlides = Await CopyPasteToAsync(slideRange, insertPosition, dispatcher)
                ' Ordered source slides are collected after the paste and passed to AdjustSlides,
                ' which needs them to read the layouts the slides had before pasting.
                orderedSlides = dispatcher.Dispatch(Function() GetOrderedSlides(slideRange))
                ' PrepareMigration runs before AdjustSlides, so the layout conversions are
                ' computed on the prepared target.
                dispatcher.Dispatch(Sub() ZalderenAutoSlideConverter.PrepareMigration(TargetPresentation, status))
                .Details = "Adjusting Slides to new Layouts"
                dispatcher.Dispatch(Sub() AdjustSlides(_pastedSlides, orderedSlides))
            End With
        End Function

        ''' <summary>
        ''' Pastes the same range twice at the same insert position, then deletes the first pasted
        ''' range and returns the second.
        ''' </summary>
        Private Async Function CopyPasteToAsync(slideRange As SlideRange, insertPosition As Integer, dispatcher As IThreadDispatcher) As Task(Of SlideRange)
            Dim pastedSlidesWithPDimensions = Await CopyPasteToTargetPositionAsync(slideRange, insertPosition, dispatcher)

            Dim pastedSlides = Await CopyPasteToTargetPositionAsync(slideRange, insertPosition, dispatcher)
            dispatcher.Dispatch(Sub() pastedSlidesWithPDimensions.Delete())
            Return pastedSlides
        End Function

        ''' <summary>
        ''' The clipboard copy and paste run through DispatchAsync, and the awaited result is the
        ''' range created in the target's slides.
        ''' </summary>
        Private Async Function CopyPasteToTargetPositionAsync(slides As SlideRange, insertPosition As Integer, dispatcher As IThreadDispatcher) As Task(Of SlideRange)
            Logging.Log.Info("Slide Migration : SafeClipBoardOperations Copy / Paste")
            Dim result = Await dispatcher.DispatchAsync(
                Function() slides.CopyPasteFunctionToSlidesAsync(TargetPresentation.Slides, insertPosition))
            Return result
        End Function

    End Class
End Namespace
