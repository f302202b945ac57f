Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel.PathEditing
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel.Tree
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.UI.Tree.ViewModel.Folder
    ''' <summary>
    ''' A folder of a library, or the library root itself when it has no parent. Its counts add up
    ''' those of its visible children.
    ''' </summary>
    Public Class FolderViewModel
        Inherits TreeNodeViewModelBase

        ''' <summary>
        ''' The node of a library root.
        ''' </summary>
        Public Sub New(libraryRoot As ILibraryRoot, treeViewModel As ITreeViewModel)
            Me.LibraryRoot = libraryRoot
            Me.TreeViewModel = treeViewModel
            Name = libraryRoot.FriendlyName
            DistantPath = libraryRoot.Path
        End Sub

        Public Sub New(name As String, distantPath As StructuredPath, parent As FolderViewModel)
            LibraryRoot = parent.LibraryRoot
            TreeViewModel = parent.TreeViewModel
            Me.Name = name
            Me.DistantPath = distantPath
            Me.Parent = parent
        End Sub

        Public ReadOnly Property IsRoot As Boolean
            Get
                Return Parent Is Nothing
            End Get
        End Property

        ''' <summary>
        ''' A library root stays shown while it is empty, so it can be filled; otherwise it is
        ''' shown while any of its children is.
        ''' </summary>
        Public Sub RefreshIsRootVisible()
            IsVisible = Not Children.Any OrElse Children.Any(Function(child) child.IsVisible)
        End Sub

        Private Function SumOfVisibleChildren(count As Func(Of ITreeNode, Integer)) As Integer
            Return Children.Where(Function(child) child.IsVisible).Sum(count)
        End Function

        Public Overrides ReadOnly Property VisibleWorkbookCount As Integer
            Get
                Return SumOfVisibleChildren(Function(child) child.VisibleWorkbookCount)
            End Get
        End Property

        Public Overrides ReadOnly Property VisibleSheetCount As Integer
            Get
                Return SumOfVisibleChildren(Function(child) child.VisibleSheetCount)
            End Get
        End Property

        Public Overrides ReadOnly Property VisibleSlideCount As Integer
            Get
                Return SumOfVisibleChildren(Function(child) child.VisibleSlideCount)
            End Get
        End Property

        Public Overrides ReadOnly Property VisibleShapeCount As Integer
            Get
                Return SumOfVisibleChildren(Function(child) child.VisibleShapeCount)
            End Get
        End Property

        Public Overrides ReadOnly Property VisibleDocumentCount As Integer
            Get
                Return SumOfVisibleChildren(Function(child) child.VisibleDocumentCount)
            End Get
        End Property

        Public Overrides ReadOnly Property VisibleTextCount As Integer
            Get
                Return SumOfVisibleChildren(Function(child) child.VisibleTextCount)
            End Get
        End Property

        Public Overrides ReadOnly Property ItemsCount As Integer
            Get
                Return Children.Sum(Function(child) child.ItemsCount)
            End Get
        End Property

        Public Overrides ReadOnly Property ItemsIds As IEnumerable(Of String)
            Get
                Return Children.SelectMany(Function(child) child.ItemsIds)
            End Get
        End Property

        Public Overrides Function IsParentOf(path As StructuredPath) As Boolean
            Return path.Equals(DistantPath) OrElse path.IsSubPathOf(DistantPath)
        End Function

        Protected Overrides Sub ThrowIfUnreachable()
            LibraryRoot.ThrowIfFolderIsUnreachable(DistantPath)
        End Sub

        Protected Overrides Function GetRenameLorviLinAction() As LorviLinActions
            Return LorviLinActions.LibRenameFolder
        End Function

        Protected Overrides Function GetDeleteLorviLinAction() As LorviLinActions
            Return LorviLinActions.LibDeleteFolder
        End Function

        Protected Overrides Function CreateFileOrFolderEditing() As FileOrFolderPathEditing
            Return New FileOrFolderPathEditing(Name, IsExpanded, DistantPath.GetNameValidator(), LibraryRoot.GetFolder(DistantPath))
        End Function

        ''' <summary>
        ''' The children are deleted first; the folder itself goes only when all of them went. A
        ''' library root is emptied but never deleted.
        ''' </summary>
        Public Overrides Async Function DeleteNodeAndReturnIfAnyUndeletedFolderAsync() As Task(Of Boolean)
            Dim anyUndeletedFolder = False
            For Each child In Children.ToList
                If Await child.DeleteNodeAndReturnIfAnyUndeletedFolderAsync() Then anyUndeletedFolder = True
            Next
            If anyUndeletedFolder OrElse IsRoot Then Return anyUndeletedFolder
            Await LibraryRoot.DeleteFolderAsync(DistantPath)
            Return False
        End Function
    End Class
End Namespace
