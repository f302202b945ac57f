Imports System.ComponentModel
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.LinkCount
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.LinkItem
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository
Imports LorviLin.Engine.ImportExcel.LorviLinLink

Namespace ExcelExport.ExcelLinkManager.IssuesPage.Container
''' <summary>
''' One issue-type group in the issues tree, keyed by LinkWithAssociatedSlide.UpdateStatus.
''' ITreeViewItemViewModel here resolves to the link-manager interface, which already brings
''' IComparable and INotifyPropertyChanged, and IsSelected and Depth.
''' </summary>
Public Interface IIssueTypeViewModel
    Inherits ITreeViewItemViewModel
    Inherits IComparable
    Inherits INotifyPropertyChanged

    ReadOnly Property Name As String
    Property IsHovered As Boolean

    Event SelectionChanged(selected As Boolean)

    ReadOnly Property IssueType As LinkWithAssociatedSlide.UpdateStatus
    ReadOnly Property NumberOfVisibleLinks As Integer
    ReadOnly Property Description As String

    ''' <summary>
    ''' Counter to be displayed in the UI
    ''' When zero there's no issue or the counter has been muted by the user
    ''' </summary>
    ReadOnly Property LinkCount As LinksCounterViewModel

    ''' <summary>
    ''' Returns the visible links only, not every link in the group.
    ''' </summary>
    Function GetVisibleLinkViewModels() As IEnumerable(Of LinkViewModel)
    Function IsEmpty() As Boolean

    Sub RemoveLinkViewModels(links As List(Of LinkWithAssociatedSlide))
    Sub RefreshContent(newLinks As IEnumerable(Of LinkWithAssociatedSlide))
    Sub UpdateLinkViewModels()

End Interface
End Namespace
