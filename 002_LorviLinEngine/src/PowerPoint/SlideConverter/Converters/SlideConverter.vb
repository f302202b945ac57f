' Migrates a chosen set of slides into a target presentation by running a factory-built sequence
' of migration operations, one after another, on a slide range. By default the work happens on a
' hidden, untitled copy of the source presentation saved to a temp file, which is closed and
' deleted in a Finally block whatever the outcome. Locked slides skip the operations and are
' pasted into the target, then merged with the migrated slides and ordered by slide index. The
' operations run inside a wait window, each dispatched through a thread dispatcher, and the last
' range they return is selected in the target.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports System.IO
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.SlideConverter.MigrationOperations
Imports LorviLin.Engine.PowerPoint.SlideConverter.Tools
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.SlideConverter.Converters
  Public Class SlideConverter

    Public Property MigrationOperationFactory As MigrationOperationFactory
    Public Property SourcePresentation As Presentation
    Public Property SourceSlideIds As Integer()
    ''' <summary>
    ''' When False, the operations read the source presentation itself, and nothing is closed or
    ''' deleted at the end.
    ''' </summary>
    Private ReadOnly _workOnCopy As Boolean

    Public Sub New(migrationOperationFactory As MigrationOperationFactory, Optional workOnCopy As Boolean = True)
      Me.MigrationOperationFactory = migrationOperationFactory
      _workOnCopy = workOnCopy
    End Sub

    Public Function Migrate(sourceSlides As List(Of Slide),
                            targetPresentation As Presentation,
                            migrationOperationSequence As MigrationOperationSequence) As IList(Of Slide)

      ' First() throws on an empty list, so at least one slide is required; every slide is assumed
      ' to share this parent.
      SourcePresentation = CType(sourceSlides.First().Parent, Presentation)
      SourceSlideIds = sourceSlides.Select(Function(s) s.SlideID).ToArray

      ' Item1 is the temp file path and Item2 the presentation to read from; in the non-copy case
      ' the path is Nothing and Item2 is the original.
      Dim sourcePresentationCopyAndFilePath = If(_workOnCopy, CreateAndOpenHiddenCopy(), New Tuple(Of String, Presentation)(Nothing, SourcePresentation))

      ' Nothing here means no copy was made, for example when the save prompt did not succeed, and
      ' the caller gets Nothing instead of a list.
      If sourcePresentationCopyAndFilePath Is Nothing Then Return Nothing

      Dim sourcePresentationCopy = sourcePresentationCopyAndFilePath.Item2

      Dim lockedSlides = sourceSlides.Where(Function(s) s.IsLocked()).ToList
      Try
        If sourceSlides.All(Function(s) s.IsGlobalAgendaSlide) Then
          Log.error($"Slide Migration failed: there are only TOC slides")
          Throw New ErrorMessageException(String.Format(Language.Messages.PowerPoint.SlideConverter.OnlyTocSlidesFound, targetPresentation.Name))
        End If

        ' These indexes come from the original presentation but are used on the copy's Slides,
        ' which holds because the copy was saved from that same presentation.
        Dim sourceSlideIndexes = sourceSlides.Where(Function(s) Not s.IsLocked()).GetIndexes()

        ' With only locked slides, no operations run, but the Finally block still cleans up the
        ' copy.
        If Not sourceSlideIndexes.Any Then
          InsertLockedSlides(targetPresentation, lockedSlides)
          Return lockedSlides
        End If

        Dim sourceSlideRange As SlideRange = sourcePresentationCopy.Slides.Range(sourceSlideIndexes)
        Dim tocMigrator As New TocMigrator(SourcePresentation, targetPresentation)
        StatsTracker.TrackRepeatedActions(LorviLinActions.SlideBanner_O_TOC_SLIDE_DELETED, sourceSlideRange.Count, Nothing)


        Dim migratedSlides As List(Of Slide) = Migrate(sourceSlideRange, targetPresentation, migrationOperationSequence, tocMigrator)


        InsertLockedSlides(targetPresentation, lockedSlides)
        ' Locked slides were pasted at their source index, so sorting by SlideIndex interleaves
        ' them with migrated slides as they appear in the target. For example, migrated slides at
        ' 1 and 3 plus a locked slide at 2 give 1, 2, 3.
        migratedSlides = migratedSlides.
                    Concat(lockedSlides).
                    OrderBy(Function(s) s.SlideIndex).
                    ToList
        Migrate = migratedSlides
      Finally

        ' Runs after the TOC-only exception, the early return and any failure alike.
        If _workOnCopy Then

          CloseAndDelete(sourcePresentationCopyAndFilePath)
        End If
        Log.Info("Slide Migration finished")
      End Try
    End Function

    Private Shared Sub InsertLockedSlides(ByVal targetPresentation As Presentation, ByVal lockedSlides As List(Of Slide))
      For Each lockedSlide In lockedSlides
        ' An empty target has no index matching the source position, so the slide goes first;
        ' otherwise it keeps its index from the source presentation.
        Dim indexInNewPresentation As Integer = If(targetPresentation.Slides.ToList.Any, lockedSlide.SlideIndex, 1)
        lockedSlide.CopyPasteFunctionToSlides(targetPresentation.Slides, indexInNewPresentation)
      Next
    End Sub

    Private Function CreateAndOpenHiddenCopy() As Tuple(Of String, Presentation)
      Dim tempFileName As String = Global.LorviLin.Common.Config.FileSystem.CreateTempFileInfo(".pptx", False).FullName
      ' The presentation slot stays Nothing so that, if an exception occurs, CloseAndDelete only
      ' removes the temp file.
      Dim result As New Tuple(Of String, Presentation)(tempFileName, Nothing)
      Try
        Dim presentationCopy As Presentation = CreateAndOpenCopy(SourcePresentation, tempFileName)
        ' CreateAndOpenCopy returns Nothing when SaveAsIfNeeded returns False, which ends the
        ' migration without an exception.
        If presentationCopy Is Nothing Then
          Log.Error("Slide Migration : source presentation copy was nothing")
          Return Nothing
        Else
          Return New Tuple(Of String, Presentation)(tempFileName, presentationCopy)
        End If
      Catch e As Exception
        Log.Fatal("Slide Migration failed with exception", e)
        CloseAndDelete(result)
        Throw New ErrorMessageException("Migration failed", e)
      End Try
    End Function

    Private Function Migrate(sourceSlides As SlideRange,
                             targetPresentation As Presentation,
                              migrationOperationSequence As MigrationOperationSequence,
                             tocMigrator As TocMigrator) As List(Of Slide)

      Log.Info($"Slide Migration started from {SourcePresentation.Name} to {targetPresentation.Name}")

      ' The view is adjusted before any operation runs, and the result is later selected in the
      ' target's first window and pane.
      ToolsPpt.ForceViewToNormalWhenInMasterOrNote(targetPresentation)
      Try


        Dim selectedSlides As SlideRange = ExecuteMigrationOperations(sourceSlides, targetPresentation, migrationOperationSequence, tocMigrator)
        TrySelectTargetPresentation(selectedSlides, targetPresentation)
        Migrate = selectedSlides.ToList()
      Catch e As Exception
        Log.Fatal("Slide Migration failed with exception", e)
        ' Any failure, including one already wrapped, is logged and rewrapped with a generic
        ' message, keeping the original as the inner exception.
        Throw New ErrorMessageException("Migration failed", e)
      End Try
    End Function

    Private Shared Function CreateAndOpenCopy(presentation As Presentation, tempFileName As String) As Presentation
      ' A copy is only saved and opened once PromptSaveAsIfNeverSaved returns True.
      If SaveAsIfNeeded(presentation) Then
        CreateCopy(presentation, tempFileName)
        Return OpenCopy(presentation.Application, tempFileName)
      End If
      Return Nothing
    End Function

    Private Shared Function SaveAsIfNeeded(presentation As Presentation) As Boolean
      Log.Info("Slide Migration : saving the source presentation if needed")
      Return ToolsPpt.PromptSaveAsIfNeverSaved(presentation)
    End Function

    Private Shared Sub CreateCopy(presentation As Presentation, tempFileName As String)
      Log.Info("Slide Migration : creating a copy of the source presentation at: " & tempFileName)
      Try
        ' SaveCopyAs writes the file in the default format without embedding TrueType fonts and
        ' leaves the open presentation untouched.
        presentation.SaveCopyAs(tempFileName, PpSaveAsFileType.ppSaveAsDefault, MsoTriState.msoFalse)
      Catch ex As System.Exception
        Throw New ErrorMessageException(
          Language.Messages.PowerPoint.SlideConverter.SaveCopyAsFailed, ex)
      End Try
    End Sub

    Private Shared Function OpenCopy(application As Application, tempFileName As String) As Presentation
      Log.Info("Slide Migration : opening the source presentation copy")
      Dim presentations As Presentations = application.Presentations
      Try
        ' The arguments are ReadOnly false, Untitled true and WithWindow false, so the copy opens
        ' editable, untitled and without a window.
        OpenCopy = presentations.Open(tempFileName,
                                      MsoTriState.msoFalse,
                                      MsoTriState.msoTrue,
                                      MsoTriState.msoFalse)
      Catch ex As System.Exception
        Throw New ErrorMessageException(
          Language.Messages.PowerPoint.SlideConverter.CouldNotOpenSourcePresentation, ex)
      End Try
    End Function


    Private Function ExecuteMigrationOperations(sourceSlideRange As SlideRange,
                                                targetPresentation As Presentation,
                                                migrationOperationSequence As MigrationOperationSequence,
                                                tocMigrator As TocMigrator) As SlideRange

      ' Only the async action assigns this, so it stays Nothing unless the action has finished
      ' when ExecuteWithWaitWindow returns.
      Dim selectedSlides As SlideRange = Nothing


      Log.Info("Slide Migration : starting custom migration operations")
      Dim operations = MigrationOperationFactory.GetParameterizedOperations(sourceSlideRange, SourcePresentation, targetPresentation, migrationOperationSequence, tocMigrator)
      ExecuteWithWaitWindow(Async Function(status, dispatcher)
                              selectedSlides = Await MigrateAsync(sourceSlideRange, operations, status, dispatcher)
                            End Function)
      Log.Info("Slide Migration : finished custom migration operations")
      Return selectedSlides
    End Function

    Private Shared Sub ExecuteWithWaitWindow(asyncAction As Func(Of IStatusDisplay, IThreadDispatcher, Task))
      Dim initialValues As New AsyncWaitWindowViewModel(Language.Messages.PowerPoint.SlideConverter.SlideConverterWaitWindow.WaitWindowTitle, String.Empty)

      ' The operations are sent through a dispatcher built on the engine's main-thread dispatcher,
      ' not run on the wait window's own flow.
      Dim migrationDispatcher = New ThreadDispatcher(Engine.Instance.MainThreadDispatcher)

      Dim migrationAction = New AsyncWaitWindowAction(AddressOf asyncAction.Invoke, initialValues, migrationDispatcher)

      Dim asyncWaitWindow = New AsyncWaitWindow(initialValues, migrationAction, Engine.Instance)

      ' Errors raised by the action are shown through the default error window.
      asyncWaitWindow.ShowTransitoryDialog(ErrorHandling.UseDefaultErrorWindow)
    End Sub

    Private Shared Async Function MigrateAsync(slideRange As SlideRange, operations As List(Of IMigrationOperation), status As IStatusDisplay, dispatcher As IThreadDispatcher) As Task(Of SlideRange)
      ' The operations form a chain: each receives the range returned by the previous one, so
      ' their order matters. With no operations, the input range is returned unchanged.
      For Each operation In operations
        ' Shows each operation's name in the wait window while it runs.
        status.Details = operation.OperationName
        slideRange = Await ExecuteOperationOnMainThreadAsync(operation, dispatcher, slideRange)
      Next
      Return slideRange
    End Function

    Private Shared Function ExecuteOperationOnMainThreadAsync(operation As IMigrationOperation, dispatcher As IThreadDispatcher, slideRange As SlideRange) As Task(Of SlideRange)
      ' DispatchAsync runs ExecuteAsync through the dispatcher and hands back its task, so the
      ' awaited range is whatever the operation produced.
      Return dispatcher.DispatchAsync(Function() operation.ExecuteAsync(slideRange))
    End Function


    Private Shared Sub TrySelectTargetPresentation(slideRange As SlideRange, targetPresentation As Presentation)
      Log.Info("Slide Migration : Select Target Presentation")
      ' Selection problems are logged and swallowed, so a migration that succeeded is never failed
      ' here.
      Try
        Dim window = targetPresentation.Windows(1)
        window.Activate()
        Dim pane = window.Panes(1)
        pane.Activate()
        slideRange.Select()
      Catch ex As Exception
        Log.[Error]("Slide Migration : couldn't select target presentation and slides", ex)
      End Try
    End Sub

    Private Shared Sub CloseAndDelete(presentationAndFilePath As Tuple(Of String, Presentation))
      Log.Info("Slide Migration : closing source presentation copy")
      ' Closing happens before deletion, since the file is open while the presentation stays
      ' loaded.
      ClosePresentationWithoutSaving(presentationAndFilePath.Item2)
      Log.Info("Slide Migration : deleting source presentation copy")
      TryDeleteFile(presentationAndFilePath.Item1)
    End Sub

    Private Shared Sub ClosePresentationWithoutSaving(presentation As Presentation)
      If presentation IsNot Nothing Then
        presentation.CloseWithoutSaving()
      End If
    End Sub

    Private Shared Sub TryDeleteFile(filename As String)
      Try
        ' A Nothing path, as in the non-copy case, is skipped; delete errors are only logged so
        ' cleanup in a Finally block does not replace an exception already being thrown.
        If filename IsNot Nothing Then
          Dim fileInfo = New FileInfo(filename)
          fileInfo.SaferDelete()
        End If
      Catch e As Exception
        Log.[Error]("Slide Migration : couldn't delete file " & filename, e)
      End Try
    End Sub
  End Class
End Namespace
