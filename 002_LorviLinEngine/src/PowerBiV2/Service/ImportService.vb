Imports System.Threading
Imports Ninject
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Serialization
Imports LorviLin.Engine.JstoV2
Imports LorviLin.Engine.PowerBiV2.Model
Imports LorviLin.Engine.PowerBiV2.Model.Tag
Imports LorviLin.Engine.PowerBiV2.Service.Interface
Imports LorviLin.Engine.PowerBiV2.View
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeShape
Imports LorviLin.Stats.Tracking

Namespace PowerBiV2.Service
    ''' <summary>
    ''' Inserts a visual or page the user picked: the target is taken when asked (the selection of
    ''' that moment), the capture is inserted there as one undo step with the link tag, and the
    ''' update pane is shown with the new visual.
    ''' </summary>
    Friend Class ImportService
        Implements IImportService

        Private Const PowerBiLinkTag As String = "LORVILIN_POWERBI_LINK"

        Private ReadOnly _screenshotService As IScreenshotService
        Private ReadOnly _tokenService As ITokenService
        Private ReadOnly _captureService As ICaptureService(Of IShape)
        Private ReadOnly _undoService As IUndoService
        Private ReadOnly _dispatcher As IDispatcher
        Private ReadOnly _statsTracker As IStatsTracker
        Private ReadOnly _statProvider As IStatNameProvider
        Private ReadOnly _kernel As IKernel

        Public Sub New(screenshotService As IScreenshotService, tokenService As ITokenService, captureService As ICaptureService(Of IShape), undoService As IUndoService, dispatcher As IDispatcher, statsTracker As IStatsTracker, statProvider As IStatNameProvider, kernel As IKernel)
            _screenshotService = screenshotService
            _tokenService = tokenService
            _captureService = captureService
            _undoService = undoService
            _dispatcher = dispatcher
            _statsTracker = statsTracker
            _statProvider = statProvider
            _kernel = kernel
        End Sub

        Public Async Function ImportVisualAsync(params As PowerBiTag, wpfWindow As IntPtr) As Task Implements IImportService.ImportVisualAsync
            Dim timer = Stopwatch.StartNew()
            Dim insert = Await _dispatcher.InvokeAsync(Function() _captureService.Capture())
            Dim token = Await _tokenService.GetTokenAsync(TokenService.PowerBiScopes, TokenOptions.Any, wpfWindow)
            params.Runtime = EdgeRuntime.GetRuntimeTag()
            Dim tag = JavaScriptSerializer.SerializeToJavaScriptJson(params)

            Using result = Await _screenshotService.CaptureVisualAsync(New ScreenshotPayload(params.Type, params.VisualConfiguration, params.VisualMetadata.Filters, token), CancellationToken.None)
                Await _dispatcher.InvokeAsync(Sub() _undoService.WrapAction(Sub()
                                                                                Dim shape = insert(result)
                                                                                shape(PowerBiLinkTag) = tag
                                                                            End Sub))
            End Using

            Dim importStat = _statProvider.GetImportStat(params.Type)
            If importStat.HasValue Then _statsTracker.Track(importStat.Value, 1, New ScreenshotStatsMetadata(timer.ElapsedMilliseconds))
            If Not String.IsNullOrEmpty(params.VisualConfiguration.Locale) Then _statsTracker.Track(_statProvider.GetImportLanguageStat(), 1, Nothing)

            Await _dispatcher.InvokeAsync(Sub() _kernel.Get(Of IUpdatePane)().ShowAndReload())
        End Function

        Public Sub InvalidateReport(reportId As String) Implements IImportService.InvalidateReport
            _screenshotService.InvalidateReport(reportId)
        End Sub
    End Class
End Namespace
