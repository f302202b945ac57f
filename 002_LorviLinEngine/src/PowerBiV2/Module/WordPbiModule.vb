Imports Microsoft.Office.Tools
Imports Ninject.Modules
Imports LorviLin.Engine.PowerBiV2.Helpers
Imports LorviLin.Engine.PowerBiV2.Model
Imports LorviLin.Engine.PowerBiV2.Service.Interface
Imports LorviLin.Engine.PowerBiV2.Service.Word
Imports LorviLin.Engine.PowerBiV2.View
Imports LorviLin.Engine.Tools.OfficeWrapper

Namespace PowerBiV2.Module
''' <summary>
''' Word-only bindings, combined with CorePowerBiModule in PowerBiModule.GetKernel.
''' </summary>
Public Class WordPbiModule
    Inherits NinjectModule

    Public Overrides Sub Load()
        Bind(Of MsWord.Application)().ToMethod(Function() Engine.Word.Application)
        Bind(Of CustomTaskPaneCollection)().ToMethod(Function() Engine.Word.TaskPanes)
        Bind(Of MsWord.Window)().ToMethod(Function() Engine.Word.Application.ActiveWindow).InActiveWindowScope()

        Bind(Of IImportService)().To(Of Service.ImportService)
        Bind(Of IUpdateService)().To(Of Service.UpdateService)
        Bind(Of IStatNameProvider)().To(Of StatNameProvider)
        Bind(Of ICaptureService(Of OfficeShape.IShape))().To(Of CaptureService)
        Bind(Of IShapeService)().To(Of ShapeService)
        Bind(Of IUndoService)().To(Of UndoService)
        Bind(Of IVisualService)().To(Of VisualService)
        Bind(Of AsShapeInfo)().ToMethod(Function() New AsShapeInfo(Function(shapeInfo) shapeInfo.ToObject(Of WordShapeInfo)()))

        Bind(Of IUpdatePane)().To(Of UpdatePane).InActiveWindowScope()
    End Sub
End Class
End Namespace
