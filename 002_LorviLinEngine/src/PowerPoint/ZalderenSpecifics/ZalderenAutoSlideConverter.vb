' Turns the active deck into a new presentation built from the default template. Apply rejects
' decks that already carry the LORVILIN tag. It then creates an empty destination deck, copies
' every slide into it synchronously, and opens a wait window. The wait window's async action
' builds an instance and runs ConsolidateMigration inside Task.Run. Each instance holds both
' decks, the status display and the dispatcher, and all four steps share them. PrepareMigration is
' a separate static entry that Apply does not call.
Imports System.Threading.Tasks
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.PowerPoint.SelectionBackUp
Imports LorviLin.Engine.PowerPoint.SelectionWrapping
Imports LorviLin.Engine.PowerPoint.Paragraph
Imports LorviLin.Engine.PowerPoint.Paragraph.ParagraphStyles
Imports LorviLin.Engine.PowerPoint.SlideConverter.Converters
Imports LorviLin.Engine.PowerPoint.SlideConverter.Converters.DifferentPresentations
Imports LorviLin.Engine.PowerPoint.SlideConverter.MigrationOperations
Imports LorviLin.Engine.PowerPoint.SlideConverter.Tools
Imports LorviLin.Engine.PowerPoint.SlideLayout
Imports LorviLin.Engine.PowerPoint.LorviLinTheme
Imports LorviLin.Engine.PowerPoint.LorviLinTheme.ClickAndDo.Detection
Imports LorviLin.Engine.PowerPoint.LorviLinTheme.FreeLayout
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Extensions.PowerPoint
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow
Imports LorviLin.Common.Exceptions

Namespace PowerPoint.ZalderenSpecifics
 ''' <summary>
 ''' Converts an ZALDEREN deck into a new presentation built from the default template. It copies the
 ''' slides first, then runs bullets, colours, shapes and toc on a background task. Every PowerPoint
 ''' call is dispatched back to the main thread.
 ''' </summary>
 Class ZalderenAutoSlideConverter
    ''' <summary>
    ''' These are set only by the private constructor, and only StartConversionAsync calls it, so
    ''' each wait-window run gets its own instance.
    ''' </summary>
    Private ReadOnly _sourcePresentation As Microsoft.Office.Interop.PowerPoint.Presentation
    Private ReadOnly _destinationPresentation As Microsoft.Office.Interop.PowerPoint.Presentation
    Private ReadOnly _status As IStatusDisplay
    Private ReadOnly _dispatcher As IThreadDispatcher

    Private Sub New(sourcePresentation As Presentation, destinationPresentation As Presentation,
                    status As IStatusDisplay,
                    dispatcher As IThreadDispatcher)
        _sourcePresentation = sourcePresentation
        _destinationPresentation = destinationPresentation
        _status = status
        _dispatcher = dispatcher
    End Sub

    ''' <summary>
    ''' Works on the source deck. On every slide without the AGENDATYPE tag, it deletes the first
    ''' non-empty placeholder or text box whose top, height and left are within one point of the
    ''' known reminder coordinates.
    ''' </summary>
    Public Shared Sub PrepareMigration(sourcePresentation As Presentation, status As IStatusDisplay)
        ZalderenTocConverter.CleanOldReminderShapes(sourcePresentation, status)
    End Sub

    Public Shared Sub Apply(application As Application)
        Using Logger = New PerformanceLogging("ZALDEREN slide conversion")
            Dim sourcePresentation = application.ActivePresentation
            ' A deck already carrying the LORVILIN tag is rejected before any new presentation is
            ' created.
            If Not String.IsNullOrEmpty(sourcePresentation.Tags("LORVILIN")) Then
                Throw New ErrorMessageException("The presentation your are converting is already an LorviLin template.")
            End If
            ' The template creation runs through the selection backup helper, and the helper
            ' returns the new presentation unchanged.
            Dim context As New CurrentSelectionBackUp()
            Dim destinationPresentation As Presentation = context.PerformWithBackUp(Of Presentation)(Function()
                                                                                                         Return CreateNewEmptyPresentationFromDefaultTemplate(application)
                                                                                                     End Function)
            ' The slide copy finishes before the wait window is created, so the background steps
            ' always find a populated destination.
            ApplySlideConverter(sourcePresentation, destinationPresentation)
            destinationPresentation.TryActivate(3)

            Engine.Instance.DoEvents(True)
            ' The whole dialog call sits inside the Using block, so the "ZALDEREN slide
            ' conversion" timing also covers the wait-window run.
            Dim waitForm = CreateCustomConversionWaitWindow(sourcePresentation, destinationPresentation)
            waitForm.ShowTransitoryDialog(ErrorHandling.PassThrough)
        End Using
    End Sub

    Private Shared Function CreateNewEmptyPresentationFromDefaultTemplate(application As Microsoft.Office.Interop.PowerPoint.Application) As Microsoft.Office.Interop.PowerPoint.Presentation
        Dim templateListDefault = TemplateList.GetInstance(False).GetTemplateListDefault()
        Dim presentation = templateListDefault.CreatePresentationFromDefaultTemplateIfPossible(application.Presentations)
        ' Range() with no arguments covers every slide, so the template keeps its masters and
        ' layouts but holds no slides. The copier then fills it from the source.
        presentation.Slides.Range().Delete()
        Return presentation
    End Function

    Private Shared Function CreateCustomConversionWaitWindow(sourcePresentation As Microsoft.Office.Interop.PowerPoint.Presentation, destinationPresentation As Microsoft.Office.Interop.PowerPoint.Presentation) As AsyncWaitWindow
        Dim viewModel = New AsyncWaitWindowViewModel("Preparing slides conversion", "")
        ' Wraps the engine's main-thread dispatcher. The action later passes a status display and
        ' dispatcher as s and d, and StartConversionAsync forwards them into the instance.
        Dim dispatcher = New ThreadDispatcher(Engine.Instance.MainThreadDispatcher)
        Dim action = New AsyncWaitWindowAction(Async Function(s, d)
                                                   Await StartConversionAsync(sourcePresentation, destinationPresentation, s, d)
                                               End Function, viewModel, dispatcher)
        Return New AsyncWaitWindow(viewModel, action, Engine.Instance)
    End Function

    Private Shared Sub ApplySlideConverter(presentationToCopy As Presentation, targetPresentation As Presentation)
        Using New PerformanceLogging("Slide copy")

            ' All source slides are selected and pending events are pumped before the slide list
            ' is read and the copy starts.
            presentationToCopy.Slides.Range().Select()
            Engine.Instance.DoEvents(True)
            Dim slides = presentationToCopy.Slides.ToList()
            ' The sequence holds a single operation, the ZALDEREN slide copier. Paragraph styles,
            ' colours, shapes and the table of contents are handled afterwards by
            ' ConsolidateMigration.
            Dim migrationOperationSequence = New MigrationOperationSequence({OperationType.ZalderenSlideCopier})
            Dim converter = New SlideConverter.Converters.SlideConverter(
                New MigrationOperationFactory(New ParagraphStyleConversionFactory, New ClosestLayoutFinder()), True)
            Dim converterWithReport As New SlideConverterWithReport(converter)
            ' The report wrapper runs the migration of every source slide into the target.
            converterWithReport.MigrateAndComputeReport(slides, targetPresentation, migrationOperationSequence)
        End Using
    End Sub

    ''' <summary>
    ''' The four steps run in this fixed order on the Task.Run thread. Each one overwrites
    ''' _status.Details and sends its PowerPoint work through _dispatcher. The table-of-contents
    ''' step comes last; it deletes and inserts divider slides and then refreshes the whole table of
    ''' contents.
    ''' </summary>
    Private Sub ConsolidateMigration()
        ConvertBullets()
        ConvertColors()
        ConvertShapes()
        ConvertToc()
    End Sub

    Private Sub ConvertBullets()
        _status.Details = "Converting bullets"
        ' The status text just set also serves as the timing label.
        Using New PerformanceLogging(_status.Details)
            _dispatcher.Dispatch(
                Sub()
                    ' The destination deck is activated and all its slides are selected before the
                    ' inserter is built. The selection wrapper on the next lines reads that
                    ' selection, so this order must be kept.
                    _destinationPresentation.TryActivate(0)
                    Dim range = _destinationPresentation.Slides.Range()
                    range.Select()
                    Engine.Instance.DoEvents(True)

                    ' The decorators nest as follows: the baseline-offset preserver wraps the
                    ' font-style preserver, which wraps the link preserver, which wraps the
                    ' paragraph style copier. The source presentation is passed in alongside.
                    Dim paragraphInserter As New ZalderenAutoSlideConverterParagraphInserter(
                        New FontBaselineOffsetPreserver(New FontStylePreserver(New LinkPreserver(New ParagraphStyleCopier))),
                        _sourcePresentation, New ZalderenAutoSlideConverterParagraphCompatibility(), _status)
                    Dim selectionWrapper = New SelectionRangesWrapper(range.Application)
                    paragraphInserter.ApplyWithBackup(selectionWrapper)
                End Sub)
        End Using
    End Sub

    Private Sub ConvertColors()

        _status.Details = "Converting colors"
        CType(Engine.PowerPoint, IEngine).DoEvents(True)

        Using New PerformanceLogging(_status.Details)
            _dispatcher.Dispatch(Sub()
                                     ' The colour converter receives both decks and the status
                                     ' display, so it can compare source against destination.
                                     Dim converter = New ZalderenColorsConversion(_sourcePresentation, _destinationPresentation, _status)
                                     converter.ConvertColors()
                                 End Sub)
        End Using
    End Sub

    Private Sub ConvertShapes()
        _status.Details = "Converting shapes"
        Using New PerformanceLogging(_status.Details)
            _dispatcher.Dispatch(Sub()
                                     ' Only the destination deck is needed here; the source is not
                                     ' consulted.
                                     Dim shapeConverter = New ZalderenShapeConverter(_destinationPresentation)
                                     shapeConverter.ConvertShapes()
                                 End Sub)
        End Using
    End Sub

    Private Sub ConvertToc()
        _status.Details = "Converting Table of Contents"
        Using New PerformanceLogging(_status.Details)
            _dispatcher.Dispatch(Sub()
                                     ' Slides tagged with both AGENDATYPE and AGENDANAME are
                                     ' replaced by section or subsection slides, using the last
                                     ' agenda-table row with a highlighted cell. A failure on one
                                     ' slide is logged and the loop moves on. The table of
                                     ' contents is refreshed at the end.
                                     Dim tocConverter = New ZalderenTocConverter(_destinationPresentation, _status)
                                     tocConverter.ConvertToc()
                                 End Sub)
        End Using
    End Sub

    Private Shared Async Function StartConversionAsync(presentationToCopy As Microsoft.Office.Interop.PowerPoint.Presentation, destinationPresentation As Microsoft.Office.Interop.PowerPoint.Presentation,
                                                 status As IStatusDisplay, dispatcher As IThreadDispatcher) As Task
        ' The title stays fixed while each step keeps rewriting the details line below it.
        status.Title = "Slide conversion can take a few minutes"
        Dim converter = New ZalderenAutoSlideConverter(presentationToCopy, destinationPresentation, status, dispatcher)
        Await converter.ConvertSelectedSlidesAsync()
    End Function

    Private Async Function ConvertSelectedSlidesAsync() As Task
        ' ConsolidateMigration runs on a thread-pool thread. An exception from any step ends the
        ' remaining steps and surfaces through this awaited task.
        Await Task.Run(AddressOf ConsolidateMigration)
    End Function

End Class
End Namespace
