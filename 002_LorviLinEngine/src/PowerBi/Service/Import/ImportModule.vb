' Ninject module that wires up the import services. The PowerPoint application comes from the
' engine's shared instance, and the screenshot service comes from its factory. The slide and
' insertion services and the target factory get ordinary bindings, and only the import window
' controller is held as one instance per kernel.
Imports Microsoft.Office.Interop
Imports Ninject
Imports Ninject.Activation
Imports Ninject.Modules
Imports LorviLin.Engine.PowerBi.Controller
Imports LorviLin.Engine.PowerBi.Service.Import

Namespace PowerBi.Service.Import

    Public Class ImportModule
        Inherits NinjectModule
        Public Overrides Sub Load()
            Bind(Of Microsoft.Office.Interop.PowerPoint.Application).ToMethod(AddressOf GetApplication)
            Bind(Of ISlideService).To(Of SlideService)()
            Bind(Of IScreenshotService).ToMethod(AddressOf GetScreenshotService)

            ' ToSelf bindings with no scope are transient in Ninject, so each resolution gets a
            ' new object.
            Bind(Of VisualInsertionService).ToSelf()
            Bind(Of ImportTargetFactory).ToSelf()
            ' Singleton scope makes every resolution from this kernel share one controller.
            Bind(Of ImportWindowController).ToSelf().InSingletonScope()
        End Sub

        Private Function GetScreenshotService(arg As IContext) As IScreenshotService
            Return ScreenshotServiceFactory.GetScreenshotService(Nothing)
        End Function

        Private Function GetApplication(arg As IContext) As Microsoft.Office.Interop.PowerPoint.Application
            Return Engine.PowerPoint.Application
        End Function
    End Class

End Namespace
