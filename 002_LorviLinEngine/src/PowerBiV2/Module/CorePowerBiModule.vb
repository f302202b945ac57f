' Registers the Power BI bindings that do not depend on the Office host. The engine and stats
' tracker come from their existing shared instances. Services and the import window are bound to
' concrete classes.
Imports LorviLin.Stats.Tracking
Imports LorviLin.Engine.PowerBiV2.Service
Imports Ninject.Modules
Imports LorviLin.Engine.PowerBiV2.Service.Interface
Imports LorviLin.Engine.PowerBiV2.View


Namespace PowerBiV2.Module
Public Class CorePowerBiModule
    Inherits NinjectModule

    Public Overrides Sub Load()
        BindEngineComponents()
        BindServices()
        BindViews()
    End Sub

    Private Sub BindEngineComponents()

        Bind(Of IEngine).ToMethod(Function() Engine.Instance)
        Bind(Of IDispatcher)().To(Of DispatcherWrapper)()

    End Sub

    Private Sub BindServices()

        Bind(Of IStatsTracker)().ToMethod(Function() StatsTracker.Instance)
        Bind(Of IPowerBiRestService)().To(Of PowerBiRestService)()

        Bind(Of IPowerBiTagParser)().To(Of PowerBiTagParser)()

        ' Singleton scope gives one instance per kernel for these four services; bindings without
        ' a scope, such as the REST service and tag parser, yield a new instance on every resolve.
        Bind(Of IReportResolveService)().To(Of ReportResolveService).InSingletonScope()
        Bind(Of IScreenshotService)().To(Of ScreenshotService).InSingletonScope()

        Bind(Of ITokenService)().To(Of TokenService).InSingletonScope()
        Bind(Of IUserEventService)().To(Of UserEventService).InSingletonScope()

        Bind(Of IUrlService)().To(Of UrlService)()

    End Sub

    Private Sub BindViews()

        ' ImportWindow is bound to itself as a kernel singleton, so every request gets the same
        ' window object.
        Bind(Of ImportWindow)().ToSelf().InSingletonScope()

    End Sub

End Class
End Namespace
