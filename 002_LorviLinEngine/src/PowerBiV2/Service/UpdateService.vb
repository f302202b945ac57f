Imports VisualStateChanges = LorviLin.Engine.PowerBi.Model.VisualStateChanges
Imports System.Threading
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.JstoV2
Imports LorviLin.Engine.JstoV2.Exceptions
Imports LorviLin.Engine.PowerBiV2.Model
Imports LorviLin.Engine.PowerBiV2.Model.Tag
Imports LorviLin.Engine.PowerBiV2.Service.Interface
Imports LorviLin.Engine.PowerBiV2.Type
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeShape
Imports LorviLin.Stats.Tracking

Namespace PowerBiV2.Service
''' <summary>
''' Orchestrates visual updates against the PowerBI report: batches updates, manages the CancellationToken,
''' applies state changes to shapes/Visual/State (tags) per visual.
''' </summary>
Friend Class UpdateService
    Implements IUpdateService
    Private ReadOnly _screenshotService As IScreenshotService
    Private ReadOnly _tokenService As ITokenService
    Private ReadOnly _visualService As IVisualService
    Private ReadOnly _dispatcher As IDispatcher
    Private ReadOnly _statsTracker As IStatsTracker
    Private ReadOnly _reportResolveService As IReportResolveService
    Private ReadOnly _statProvider As IStatNameProvider
    Private ReadOnly _asShapeInfo As Helpers.AsShapeInfo
    Private ReadOnly _undoService As IUndoService
    Private ReadOnly _shapeService As IShapeService

    Private _cancellationTokenSource As CancellationTokenSource
    Private _updating As Boolean
    Public ReadOnly Property Updating As Boolean Implements IUpdateService.Updating
        Get
            Return _updating
        End Get
    End Property

    Public Sub New(screenshotService As IScreenshotService, tokenService As ITokenService, visualService As IVisualService, dispatcher As IDispatcher, statsTracker As IStatsTracker, reportResolveService As IReportResolveService, statProvider As IStatNameProvider, asShapeInfo As Helpers.AsShapeInfo, undoService As IUndoService, shapeService As IShapeService)
        _screenshotService = screenshotService
        _tokenService = tokenService
        _visualService = visualService
        _dispatcher = dispatcher
        _statsTracker = statsTracker
        _reportResolveService = reportResolveService
        _statProvider = statProvider
        _asShapeInfo = asShapeInfo
        _undoService = undoService
        _shapeService = shapeService
    End Sub

    Public Event VisualUpdate As IUpdateService.VisualUpdateEventHandler Implements IUpdateService.VisualUpdate

    Public Sub CancelUpdate() Implements IUpdateService.CancelUpdate
        ' Nothing here until a batch has started.
        _cancellationTokenSource?.Cancel()
    End Sub

    Private Sub TrackSlicerStats(editSlicerStats As Dictionary(Of SlicerType, Integer))
        For Each pair In editSlicerStats
            Dim stat = _statProvider.GetEditSlicerStat(pair.Key)
            ' Slicer types with no matching stat are skipped.
            If stat.HasValue Then _statsTracker.Track(stat.Value, pair.Value, Nothing)
        Next
    End Sub

    Private Shared Sub LogRuntimeChange(params As VisualUpdateParams)
        ' Nothing is logged when the runtime is unchanged. A missing runtime on the stored tag is
        ' reported as CEF.
        If params.Runtime = EdgeRuntime.GetRuntimeTag() Then Return
        Log.Info($"""{params.VisualMetadata.VisualName}"" was last updated with {If(params.Runtime, "CEF")}, using {EdgeRuntime.GetRuntimeTag()}")
    End Sub

    Private Function UpdateVisualShapeAndTag(params As VisualUpdateParams, bitmap As Bitmap, stateChanges As VisualStateChanges) As PowerBiTagWithShapeInfos
        ' The tag stores the current runtime tag. On the next update, LogRuntimeChange compares
        ' against it.
        Dim tag As New Model.Tag.PowerBiTag(PowerBiTagBase.CurrentVersion, params.Type, params.VisualConfiguration.WithState(stateChanges.State), params.VisualMetadata.WithUpdatedFilters(stateChanges.Filters), EdgeRuntime.GetRuntimeTag())
        Dim shapeInfo = _asShapeInfo.Invoke(params.ShapeInfo)
        ' Shape and tag changes run through the dispatcher and inside an undo wrapper, so the
        ' slide edit happens on the dispatcher's thread and can be undone.
        Return _dispatcher.Invoke(Function() _undoService.WrapAction(Function() _visualService.UpdateVisual(shapeInfo, bitmap, tag)))
    End Function

    Private Shared Function GetVisualSortKey(visual As VisualUpdateParams) As String
        Dim conf = visual.VisualConfiguration
        ' Produces a key such as "id|page|hash|name", grouping visuals by report, then page, then
        ' state, then name.
        Return String.Join("|", conf.Id, conf.VisualPageName, conf.StateHash, conf.VisualName)
    End Function

    Public Async Function UpdateVisualsAsync(paramsList As List(Of VisualUpdateParams), editSlicerStats As Dictionary(Of SlicerType, Integer)) As Task Implements IUpdateService.UpdateVisualsAsync
        _updating = True

        If editSlicerStats IsNot Nothing Then TrackSlicerStats(editSlicerStats)
        Dim token = Await _tokenService.GetTokenAsync(TokenService.PowerBiScopes, TokenOptions.ReturnDummyTokenIfEmpty)
        Try
            ' A fresh source is created for each batch. Before the first batch, CancelUpdate does
            ' nothing because the field is still Nothing.
            _cancellationTokenSource = New CancellationTokenSource()

            Dim orderedParams = Await ArrangeVisualParamsAsync(paramsList)

            ' Chaque mise à jour de visuel va rafraîchir le report, s'assurer que c'est capturable avant de lancer les requêtes
            Await _screenshotService.ReloadAsync()

            ' Add to the visual's config the current crop
            Dim upgradedParams As VisualUpdateParams() = Await Task.WhenAll(orderedParams.Select(AddressOf AppendParamsWithCurrentCrop))

            ' Launch the update of each visual
            Await Task.WhenAll(upgradedParams.Select(Function(p) UpdateSingleVisualAsync(p, token, paramsList.Count, _cancellationTokenSource.Token)))

            ' Cancellations inside each visual's task are swallowed so that the other tasks keep
            ' running. This check is the single place where a cancelled batch is reported to the
            ' caller, after every task has finished.
            If _cancellationTokenSource.IsCancellationRequested Then Throw New OperationCanceledException
        Finally
            _updating = False
        End Try
    End Function

    Private Async Function AppendParamsWithCurrentCrop(params As VisualUpdateParams) As Task(Of VisualUpdateParams)
        Dim cropDimensions = Await _dispatcher.InvokeAsync(Function()
                                                              Dim shape As IShape = _shapeService.GetShape(params.ShapeInfo)
                                                              ' The stored crop is passed in so that the shape can
                                                              ' derive its current crop dimensions from it.
                                                              Return shape.GetCropDimensions(params.VisualConfiguration.Crop)
                                                          End Function)
        ' The same instance is mutated and returned, so the caller's list sees the new crop.
        params.VisualConfiguration.Crop = cropDimensions
        Return params
    End Function

    ''' <summary>
    ''' Preloads the report resolution information, refreshes the state hash of each visual
    ''' and orders the visuals by report, page, state and visual name.
    ''' </summary>
    Private Async Function ArrangeVisualParamsAsync(paramsList As List(Of VisualUpdateParams)) As Task(Of List(Of VisualUpdateParams))
        Await _reportResolveService.PreloadAsync()
        ' The state hash is part of the sort key, so it must be refreshed before ordering.
        ' Otherwise visuals would be grouped by stale state.
        paramsList.ForEach(Sub(params) params.VisualConfiguration.UpdateStateHash())

        Return paramsList.OrderBy(AddressOf GetVisualSortKey).ToList()
    End Function

    Private Async Function UpdateSingleVisualAsync(params As VisualUpdateParams, accessToken As String, batchSize As Integer, cancellationToken As CancellationToken) As Task
        Try
            ' On track la durée de capture et mise à jour du visuel
            Await TrackUpdateAsync(Async Function()
                                       ' On vérifie que l'information de domaine est présente avant de capturer le visuel
                                       Await UpdateReportResolutionInfoAsync(params)
                                       LogRuntimeChange(params)

                                       ' On capture le visuel
                                       Dim screenshotResult = Await _screenshotService.CaptureVisualAsync(New ScreenshotPayload(params.Type, params.VisualConfiguration, params.VisualMetadata.Filters, accessToken, params.Changes, TokenType.Aad), cancellationToken)
                                       ' On met à jour l'image du visuel sur la slide, ainsi que son tag, si ça ne lève pas d'exception
                                       Dim tagAndInfo = UpdateVisualShapeAndTag(params, screenshotResult.Bitmap, screenshotResult.StateChanges)

                                       RaiseEvent VisualUpdate(VisualUpdateResult.Success(params, tagAndInfo))
                                   End Function, batchSize)
        Catch ex As OperationCanceledException
            ' UpdateSingleVisualAsync gets called using WhenAll. In case of an OperationCanceledException, we just ignore it here to avoid rethrowing and cancelling other tasks
        Catch ex As Exception
            ' A failure is reported through the event rather than rethrown, so one failing visual
            ' does not fault the WhenAll for the rest of the batch.
            RaiseEvent VisualUpdate(VisualUpdateResult.Failure(params, New QueryException(ex, Nothing)))
        End Try
    End Function

    Private Async Function UpdateReportResolutionInfoAsync(params As VisualUpdateParams) As Task
        ' Call the service that loads the necessary information for the domain of this visual
        Dim resolveInfo = Await _reportResolveService.GetReportResolveInfoAsync(params.VisualConfiguration.Id)

        ' Add the workspace name and embed url to the visual parameters 
        params.VisualMetadata.WorkspaceName = resolveInfo.WorkspaceName
        ' EmbedUrl is written into the configuration here because the screenshot payload built
        ' afterwards reads it from that configuration.
        params.VisualConfiguration.EmbedUrl = resolveInfo.EmbedUrl
    End Function

    Private Async Function TrackUpdateAsync(callback As Func(Of Task), batchSize As Integer) As Task
        Dim timer = Stopwatch.StartNew()
        Await callback.Invoke()
        ' This line is reached only when the callback completes without throwing, so only
        ' successful updates are counted. The measured time covers resolution, capture and the
        ' shape update.
        _statsTracker.Track(_statProvider.GetUpdateStat(), 1, New ScreenshotStatsMetadata(timer.ElapsedMilliseconds, batchSize))
    End Function
End Class
End Namespace
