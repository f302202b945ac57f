' Adds the PowerPoint bindings to the Power BI kernel. It takes the Office application, task panes
' and active window from the engine. It also maps import, update, capture, shape, undo and visual
' services to their PowerPoint classes.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Tools
Imports Ninject.Modules
Imports LorviLin.Engine.PowerBiV2.Helpers
Imports LorviLin.Engine.PowerBiV2.Model
Imports LorviLin.Engine.PowerBiV2.Service.Interface
Imports LorviLin.Engine.PowerBiV2.Service.PowerPoint
Imports LorviLin.Engine.PowerBiV2.View
Imports LorviLin.Engine.Tools.OfficeWrapper

Namespace PowerBiV2.Module
Public Class PowerPointPbiModule
    Inherits NinjectModule

    Public Overrides Sub Load()
        BindEngineComponents()
        BindServices()
        BindViews()
    End Sub

    Private Sub BindEngineComponents()
        ' These factories read the engine only when a resolve happens, so they return the
        ' application and panes current at that moment.
        Bind(Of MsPowerPoint.Application)().ToMethod(Function() Engine.PowerPoint.Application())
        Bind(Of CustomTaskPaneCollection)().ToMethod(Function() Engine.PowerPoint.TaskPanes)
        ' The window shares InActiveWindowScope with the update pane binding below.
        Bind(Of MsPowerPoint.DocumentWindow)().ToMethod(Function() Engine.PowerPoint.Application.ActiveWindow).InActiveWindowScope()
    End Sub

    Private Sub BindServices()

        Bind(Of IImportService)().To(Of Service.ImportService)
        Bind(Of IUpdateService)().To(Of Service.UpdateService)

        Bind(Of IStatNameProvider)().To(Of StatNameProvider)

        ' The binding closes the generic interface over OfficeShape.IShape, so only requests with
        ' that exact type argument resolve to CaptureService.
        Bind(Of ICaptureService(Of OfficeShape.IShape))().To(Of CaptureService)
        Bind(Of IShapeService)().To(Of ShapeService)
        Bind(Of IUndoService)().To(Of UndoService)
        Bind(Of IVisualService)().To(Of VisualService)

        ' Consumers asking for AsShapeInfo get a delegate that wraps PowerPointShapeInfo.Cast, and
        ' each resolve builds a new delegate.
        Bind(Of AsShapeInfo)().ToMethod(Function() New AsShapeInfo(AddressOf PowerPointShapeInfo.Cast))

    End Sub

    Private Sub BindViews()

        Bind(Of IUpdatePane)().To(Of UpdatePane).InActiveWindowScope()

    End Sub

End Class
End Namespace
