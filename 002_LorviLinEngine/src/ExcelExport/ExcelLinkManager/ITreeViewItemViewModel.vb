' Declares a link-manager tree node that is disposable, raises change notifications, can be
' ordered through IComparable and is a tree node over ICollectionView. It adds expanded, visible,
' selected and last-item flags, a read-only depth, and filter application.
Imports System.ComponentModel
Imports LorviLin.Common.Collections
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Filters

Namespace ExcelExport.ExcelLinkManager
Public Interface ITreeViewItemViewModel
    Inherits IDisposable
    Inherits INotifyPropertyChanged
    Inherits ITreeNode(Of ICollectionView)
    Inherits IComparable

    Property IsExpanded As Boolean
    Property IsVisible As Boolean
    Property IsSelected As Boolean
    Property IsLastItem As Boolean
    ReadOnly Property Depth As Integer

    Sub ApplyFilter(filter As IFilter)

End Interface
End Namespace
