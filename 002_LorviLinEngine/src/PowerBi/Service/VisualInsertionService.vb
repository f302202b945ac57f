' Captures a report visual through the screenshot service and places the resulting bitmap into an
' import target. The steps run in a fixed order. The window size comes from the visual's
' configured dimensions. The state hash is computed before the metadata is serialized, and the
' capture waits for the page to finish loading. The bitmap is inserted on the main thread.
' Afterwards the update pane gets a refresh signal and the elapsed time is tracked. The class owns
' the screenshot service and disposes it with itself.
Imports System.Drawing
Imports System.Threading.Tasks
Imports LorviLin.Common
Imports LorviLin.Common.Serialization
Imports LorviLin.Engine.PowerBi.Model
Imports LorviLin.Engine.PowerBi.Service.Import
Imports LorviLin.Stats.Tracking

Namespace PowerBi.Service

  Public Class VisualInsertionService : Implements IDisposable
    Private ReadOnly _screenshotService As IScreenshotService

    Public Sub New(screenshotService As IScreenshotService)
      _screenshotService = screenshotService
    End Sub

    Private Function GetWindowSize(screenshotData As VisualScreenshotData) As Size
      ' Dimensions are rounded up so the window never crops the visual, for example a width of
      ' 300.2 becomes 301.
      Dim height As Integer = Math.Ceiling(screenshotData.VisualConfiguration.Height)
      Dim width As Integer = Math.Ceiling(screenshotData.VisualConfiguration.Width)
      Dim windowSize = New Size(width, height)
      Return windowSize
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
      _screenshotService.Dispose()
    End Sub

    Public Async Function InsertVisualAsync(target As ImportTarget, screenshotData As VisualScreenshotData, accessToken As String) As Task
      Dim watch = Stopwatch.StartNew()
      Dim windowSize As Size = GetWindowSize(screenshotData)

      ' The hash is set before serialization so the embedded metadata JSON carries it.
      screenshotData.VisualConfiguration.StateHash = BookmarkService.GetHashFromEncodedString(screenshotData.VisualConfiguration.State.State)
      Dim metadata = JavaScriptSerializer.SerializeToJavaScriptJson(screenshotData)
      Dim mainThreadDispatcher = Engine.Instance.MainThreadDispatcher
      Await _screenshotService.PageLoaded

      ' The bitmap is only valid inside this Using block, so the insertion is awaited here before
      ' the result is disposed.
      Using visualResult = Await _screenshotService.LoadAndCaptureVisualAsync(screenshotData.Type, screenshotData.VisualConfiguration, screenshotData.VisualMetadata.Filters, accessToken, TokenType.Aad, Nothing)
        ' The target is modified only through the main thread dispatcher.
        Await mainThreadDispatcher.InvokeAsync(Sub()
                                                 target.InsertBitmap(visualResult.Bitmap, windowSize, metadata)
                                               End Sub)
      End Using

      Dim refreshVisualSignal = New BrowserSignal("@update/SHOULD_REFRESH", Nothing)
      PowerBiRibbon.Instance.SendAddedImportToUpdatePane(refreshVisualSignal)
      ' The elapsed time covers the page-load wait, the capture and the insertion, and is recorded
      ' with a count of 1.
      StatsTracker.TrackSingleAction(LorviLinActions.PPTImportPbiVisual, New ScreenshotStatsMetadata(watch.ElapsedMilliseconds, 1))
    End Function
  End Class
End Namespace
