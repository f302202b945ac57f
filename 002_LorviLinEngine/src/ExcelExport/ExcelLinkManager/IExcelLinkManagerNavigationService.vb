' Declares page navigation for the link manager. It exposes the current page view model and a
' CurrentPageChanged event, resolve pages take one link or a sequence of links, going back takes
' the calling page, and the service is disposable.
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository

Namespace ExcelExport.ExcelLinkManager
Public Interface IExcelLinkManagerNavigationService
    Inherits IDisposable

    Event CurrentPageChanged()

    Sub NavigateToIssuePage()
    Sub NavigateNoLinksPage()
    Sub NavigateToUpdatePage()


    Sub NavigateToPreviousPage(pageCaller As IPageViewModel)
    Sub NavigateToResolvePage(link As LinkWithAssociatedSlide)
    Sub NavigateToBulkResolvePage(links As IEnumerable(Of LinkWithAssociatedSlide))

    ReadOnly Property CurrentPage As IPageViewModel
End Interface
End Namespace
