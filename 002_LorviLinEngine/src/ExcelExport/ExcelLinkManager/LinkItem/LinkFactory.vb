' Builds LinkViewModel instances for links, handing each one the same selection, PowerPoint
' application and navigation service supplied once at construction. Callers pass only the per-link
' data and the tree node it belongs to.
Imports LorviLin.Common.Collections
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.LinkSelection
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository

Namespace ExcelExport.ExcelLinkManager.LinkItem
Partial Public Class LinkFactory
    Implements ILinkFactory

    Private ReadOnly _lorvilinLinkSelection As LinkSelection.ILorvilinLinkSelection
    Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application
    Private ReadOnly _excelLinkManagerNavigationService As IExcelLinkManagerNavigationService

    Public Sub New(lorvilinLinkSelection As ILorvilinLinkSelection, application As Microsoft.Office.Interop.PowerPoint.Application, excelLinkManagerNavigationService As IExcelLinkManagerNavigationService)
        _lorvilinLinkSelection = lorvilinLinkSelection
        _application = application
        _excelLinkManagerNavigationService = excelLinkManagerNavigationService
    End Sub

    ''' <summary>
    ''' Creates a new view model on every call with no caching, so repeated calls for the same link
    ''' yield distinct instances.
    ''' </summary>
    Public Function Create(link As LinkWithAssociatedSlide, parentNode As ITreeNode(Of System.ComponentModel.ICollectionView)) As LinkViewModel _
        Implements ILinkFactory.Create
        Return New LinkViewModel(link, _lorvilinLinkSelection, parentNode, _application, _excelLinkManagerNavigationService)
    End Function

End Class
End Namespace
