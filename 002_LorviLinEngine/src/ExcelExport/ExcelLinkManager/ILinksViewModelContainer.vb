' Declares the root of a link tree whose nodes use ICollectionView children. It adds the view
' type, the refresh state, the count of visible links, the selected visible links, a highlighted
' node path, filtering and a request to clear the filter. It is also disposable and raises
' property-change notifications.
Imports System.ComponentModel
Imports System.Windows.Input
Imports LorviLin.Common.Collections
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Filters
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.LinkItem

Namespace ExcelExport.ExcelLinkManager
Public Interface ILinksViewModelContainer
    Inherits IRootNode(Of ICollectionView)
    Inherits IDisposable
    Inherits INotifyPropertyChanged

    ReadOnly Property ViewType As ViewType
    ReadOnly Property IsRefreshing As Boolean

    ReadOnly Property TotalNumberOfVisibleLinks As Integer

    Property AllVisibleNodesAreSelected As Boolean

    Property HighlightedNodePath As NodePath

    ReadOnly Property SelectedVisibleLinks As List(Of LinkViewModel)

    Sub Filter(newfilter As IFilter)
    ReadOnly Property ClearFilterCommand As ICommand

    Event AskClearFilter()

End Interface

End Namespace
