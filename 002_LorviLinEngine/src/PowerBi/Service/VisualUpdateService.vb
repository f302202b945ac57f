' Refreshes a batch of previously inserted visuals in a presentation, one at a time. The
' constructor stamps each payload with its state hash and sorts the batch by a composite key.
' ProcessAsync then waits for the page to load. For each visual it re-captures the image and
' replaces the shape on the main thread. It reports every outcome through the callback and writes
' the new shape id back into the payload. After a failure or a cancellation the screenshot service
' is reloaded, so later work starts from a fresh page.
Imports System.Threading
Imports System.Threading.Tasks
Imports Microsoft.Office.Interop
Imports LorviLin.Common
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Serialization
Imports LorviLin.Engine.Jsto
Imports LorviLin.Engine.PowerBi.Model
Imports LorviLin.Stats.Tracking

Namespace PowerBi.Service

  Friend Class VisualUpdateService
    Private ReadOnly _presentation As MsPowerPoint.Presentation
    Private ReadOnly _factory As IShapeServiceFactory
    Private ReadOnly _screenshotService As IScreenshotService
    Private ReadOnly _listOfVisualsToUpdate As List(Of VisualUpdatePayload)
    ''' <summary>
    ''' This token is passed to every capture as an Aad access token.
    ''' </summary>
    Private ReadOnly _token As String
    Private ReadOnly _cancellationToken As CancellationToken

    Public Sub New(presentation As MsPowerPoint.Presentation, factory As IShapeServiceFactory, 
                   listOfVisualsToUpdate As List(Of VisualUpdatePayload),
                   screenshotService As IScreenshotService, token As String, cancellationToken As CancellationToken)
      _presentation = presentation
      _factory = factory
      ' Sorting here also mutates each payload's StateHash in place. Every capture later relies on
      ' that hash being set.
      _listOfVisualsToUpdate = SortVisuals(listOfVisualsToUpdate)
      _screenshotService = screenshotService
      _token = token
      _cancellationToken = cancellationToken
    End Sub

    Private Shared Sub LogRuntimeChange(params As VisualUpdatePayload)
      ' Payloads already captured with "CEF" are not logged. Any other runtime value logs the
      ' switch to "CEF".
      If params.Runtime = "CEF" Then Return
      Log.Info($"""{params.VisualMetadata.VisualName}"" was last updated with {params.Runtime}, using {"CEF"}")
    End Sub

    Private Function MapVisualToId(visual As VisualUpdatePayload) As String
      Dim configuration = visual.VisualConfiguration
      ' The key joins the four fields with "|", for example "r1|Page1|h9|chart". Visuals with the
      ' same Id and page therefore end up next to each other in the batch.
      Return String.Join("|", {configuration.Id, configuration.VisualPageName, configuration.StateHash, configuration.VisualName})
    End Function

    Private Function SortVisuals(visualToUpdate As List(Of VisualUpdatePayload)) As List(Of VisualUpdatePayload)
      Return visualToUpdate.Select(Function(visual)
                                     ' The hash is assigned as a side effect inside Select. ToList
                                     ' forces it to run once per payload before the sorted list is
                                     ' stored.
                                     visual.VisualConfiguration.StateHash = BookmarkService.GetHashFromEncodedString(visual.VisualConfiguration.State.State)
                                     Return visual
                                   End Function).OrderBy(AddressOf MapVisualToId).ToList()
    End Function

    Public Async Function ProcessAsync(onVisualUpdate As Action(Of ScreenshotResult)) As Task
      ' An earlier cancellation aborts before any waiting or capturing happens.
      _cancellationToken.ThrowIfCancellationRequested()
      Await _screenshotService.PageLoaded

      For Each visual As VisualUpdatePayload In _listOfVisualsToUpdate
        If _cancellationToken.IsCancellationRequested Then
          ' The service is reloaded before throwing, so no half-loaded visual is left in the page.
          Await _screenshotService.Reload()
          _cancellationToken.ThrowIfCancellationRequested()
        End If

        Dim shouldResetAfterFailure = False
        Dim shapeId As Integer = visual.ShapeId
        Try
          Dim watch = Stopwatch.StartNew()
          Dim updatedVisual = Await UpdateVisual(visual)
          onVisualUpdate.Invoke(ScreenshotResult.WithSuccess(visual.GroupId, shapeId, updatedVisual))
          StatsTracker.TrackSingleAction(LorviLinActions.PPTUpdatePbiVisual, New ScreenshotStatsMetadata(watch.ElapsedMilliseconds, _listOfVisualsToUpdate.Count))
        Catch ex As Exception
          Log.[Error]("Failed to update visual", ex)
          ' A failure carries the original payload, so the caller still has the visual's details.
          onVisualUpdate.Invoke(ScreenshotResult.WithFailure(visual.GroupId, shapeId, visual, New QueryException(ex, Nothing)))
          shouldResetAfterFailure = True
        End Try

        If shouldResetAfterFailure Then
          ' The reload happens after the Catch block, once the failure has already been reported.
          Await _screenshotService.Reload()
        End If
      Next
    End Function

    Private Async Function UpdateVisual(visualToUpdate As VisualUpdatePayload) As Task(Of VisualUpdatePayload)
      Dim visualMetadata As New VisualScreenshotData(visualToUpdate.CurrentVersion, visualToUpdate.Type, visualToUpdate.VisualConfiguration, visualToUpdate.VisualMetadata, "CEF")
      Await ReportUrlService.UpdateVisualMetadata(visualMetadata)

      LogRuntimeChange(visualToUpdate)

      Using visualResult = Await _screenshotService.LoadAndCaptureVisualAsync(visualMetadata.Type, visualMetadata.VisualConfiguration, visualMetadata.VisualMetadata.Filters, _token, TokenType.Aad, visualToUpdate.Changes)

        ' If cancellation arrives during capture, the payload is returned untouched and no shape
        ' is changed. The next loop iteration then reloads and throws.
        If _cancellationToken.IsCancellationRequested Then
          Return visualToUpdate
        End If

        ' This is Unix time in fractional seconds, taken as a Double from TotalSeconds.
        visualToUpdate.VisualMetadata.Timestamp = (DateTime.UtcNow - New DateTime(1970, 1, 1)).TotalSeconds
        ' The filters and state returned by the capture replace the stored ones, so the next
        ' update starts from what was actually rendered.
        visualToUpdate.VisualMetadata.Filters = visualResult.StateChanges.Filters
        visualToUpdate.VisualConfiguration.State.State = visualResult.StateChanges.State
        Dim metadata = JavaScriptSerializer.SerializeToJavaScriptJson(visualMetadata)
        Dim mainThreadDispatcher = Engine.Instance.MainThreadDispatcher
        ' The shape service is built from the bitmap while it is still inside the Using block.
        Dim shapeService = _factory.GetShapeService(visualResult.Bitmap, metadata)

        ' UpdateShape runs on the main thread and returns the shape's id. The id is stored back
        ' into the payload for later updates.
        Dim shapeId = Await mainThreadDispatcher.InvokeAsync(Function() shapeService.UpdateShape(_presentation, visualToUpdate.GroupId, visualToUpdate.ShapeId))
        visualToUpdate.ShapeId = shapeId
        Return visualToUpdate
      End Using
    End Function
  End Class
End Namespace
