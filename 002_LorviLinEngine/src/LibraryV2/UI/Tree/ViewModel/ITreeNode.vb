Imports System.Windows.Input
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel

Namespace LibraryV2.UI.Tree.ViewModel

    ''' <summary>
    ''' A node in the library tree. Parent and Children link it in both directions.
    ''' </summary>
    Public Interface ITreeNode

        ReadOnly Property Children As IList(Of ITreeNode)

        ''' <summary>
        ''' These counts cover only visible items, so they change when a filter is applied.
        ''' </summary>
        ReadOnly Property VisibleWorkbookCount As Integer
        ReadOnly Property VisibleSheetCount As Integer
        ReadOnly Property VisibleSlideCount As Integer
        ReadOnly Property VisibleShapeCount As Integer
        ReadOnly Property VisibleDocumentCount As Integer
        ReadOnly Property VisibleTextCount As Integer

        ReadOnly Property ItemsCount As Integer
        ''' <summary>
        ''' ItemsIds goes with ItemsCount.
        ''' </summary>
        ReadOnly Property ItemsIds As IEnumerable(Of String)

        ReadOnly Property StartRenaming As ICommand
        ReadOnly Property DeleteCommand As ICommand

        Property Name As String
        ''' <summary>
        ''' Parent can be set, so moving a node means updating both its Parent and its old and new
        ''' Children.
        ''' </summary>
        Property Parent As ITreeNode


        ''' <summary>
        ''' Determines if this item is expanded
        ''' </summary>
        Property IsExpanded As Boolean

        ''' <summary>
        ''' Determines if this item is selected
        ''' </summary>
        Property IsSelected As Boolean

        ''' <summary>
        ''' When a filter is applied, it'll be highlighted
        ''' </summary>
        Property IsHighlighted As Boolean
        ''' <summary>
        ''' Set on ancestors when a descendant is highlighted.
        ''' </summary>
        Property HasChildHighlighted As Boolean

        Property DistantPath As StructuredPath

        ''' <summary>
        ''' Filters can be applied, this variable will be true only when displayed
        ''' </summary>
        Property IsVisible As Boolean

        Property IsBeingSynchronized As Boolean
        ''' <summary>
        ''' Recomputes the flag, which can be set directly as well.
        ''' </summary>
        Sub RefreshIsBeingSynchronized()

        ''' <summary>
        ''' Takes a path, so it checks ancestry without needing the other node.
        ''' </summary>
        Function IsParentOf(path As StructuredPath) As Boolean

        ''' <summary>
        ''' There are two directions, up to ancestors and down to descendants. Call the one whose
        ''' displayed values depend on this node.
        ''' </summary>
        Sub NotifyAncestorsPropertiesChanged()
        Sub NotifyDescendantsPropertiesChanged()

        ''' <summary>
        ''' The Boolean result reports whether any folder was left undeleted.
        ''' </summary>
        Function DeleteNodeAndReturnIfAnyUndeletedFolderAsync() As Task(Of Boolean)

    End Interface

End Namespace
