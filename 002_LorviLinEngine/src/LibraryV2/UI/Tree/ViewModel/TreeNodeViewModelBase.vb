Imports System.Windows.Input
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Input
Imports LorviLin.Engine.Tools.UI.Validation
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.UI.ActionCommands
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel.PathEditing
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel.Tree
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.UI.Tree.ViewModel
    ''' <summary>
    ''' What folder and storage unit nodes of the library tree share: their place in the tree,
    ''' their display state, and renaming and deleting through the library root.
    ''' </summary>
    Public MustInherit Class TreeNodeViewModelBase
        Inherits NotifyPropertyChangedBase
        Implements ITreeNode

        Private _name As String
        Private _isExpanded As Boolean
        Private _isSelected As Boolean
        Private _isHighlighted As Boolean
        Private _hasChildHighlighted As Boolean
        Private _isVisible As Boolean = True
        Private _isBeingSynchronized As Boolean
        Private _libraryRoot As ILibraryRoot

        Public Property TreeViewModel As ITreeViewModel

        Public Property LibraryRoot As ILibraryRoot
            Get
                Return _libraryRoot
            End Get
            Set(value As ILibraryRoot)
                _libraryRoot = value
            End Set
        End Property

        ''' <summary>
        ''' Only the library's administrators may change it.
        ''' </summary>
        Public ReadOnly Property UserIsAdmin As Boolean
            Get
                Return LibraryRoot IsNot Nothing AndAlso LibraryRoot.Accessibility.UserIsAdmin
            End Get
        End Property

        ''' <summary>
        ''' Libraries kept in Azure blob storage are read only.
        ''' </summary>
        Public ReadOnly Property IsEditable As Boolean
            Get
                Return LibraryRoot IsNot Nothing AndAlso Not PathHelper.IsAzureBlobStoragePath(LibraryRoot.Path.PathAsString)
            End Get
        End Property

        Public Property Children As IList(Of ITreeNode) = New List(Of ITreeNode) Implements ITreeNode.Children
        Public Property Parent As ITreeNode Implements ITreeNode.Parent
        Public Property DistantPath As StructuredPath Implements ITreeNode.DistantPath

        Public Property Name As String Implements ITreeNode.Name
            Get
                Return _name
            End Get
            Set(value As String)
                _name = value
                NotifyPropertyChanged(NameOf(Name))
            End Set
        End Property

        Public Property IsExpanded As Boolean Implements ITreeNode.IsExpanded
            Get
                Return _isExpanded
            End Get
            Set(value As Boolean)
                _isExpanded = value
                NotifyPropertyChanged(NameOf(IsExpanded))
            End Set
        End Property

        Public Overridable Property IsSelected As Boolean Implements ITreeNode.IsSelected
            Get
                Return _isSelected
            End Get
            Set(value As Boolean)
                If _isSelected = value Then Return
                _isSelected = value
                NotifyPropertyChanged(NameOf(IsSelected))
                ' Selecting a node makes it the tree's selection, which filters the results.
                If value AndAlso TreeViewModel IsNot Nothing Then TreeViewModel.SelectedItem = Me
            End Set
        End Property

        Public Property IsHighlighted As Boolean Implements ITreeNode.IsHighlighted
            Get
                Return _isHighlighted
            End Get
            Set(value As Boolean)
                _isHighlighted = value
                NotifyPropertyChanged(NameOf(IsHighlighted))
                Dim ancestor = Parent
                While ancestor IsNot Nothing
                    ancestor.HasChildHighlighted = value
                    ancestor = ancestor.Parent
                End While
            End Set
        End Property

        Public Property HasChildHighlighted As Boolean Implements ITreeNode.HasChildHighlighted
            Get
                Return _hasChildHighlighted
            End Get
            Set(value As Boolean)
                _hasChildHighlighted = value
                NotifyPropertyChanged(NameOf(HasChildHighlighted))
            End Set
        End Property

        Public Property IsVisible As Boolean Implements ITreeNode.IsVisible
            Get
                Return _isVisible
            End Get
            Set(value As Boolean)
                _isVisible = value
                NotifyPropertyChanged(NameOf(IsVisible))
            End Set
        End Property

        Public Property IsBeingSynchronized As Boolean Implements ITreeNode.IsBeingSynchronized
            Get
                Return _isBeingSynchronized
            End Get
            Set(value As Boolean)
                _isBeingSynchronized = value
                NotifyPropertyChanged(NameOf(IsBeingSynchronized))
            End Set
        End Property

        ''' <summary>
        ''' A node is being synchronized while any of its descendants is.
        ''' </summary>
        Public Overridable Sub RefreshIsBeingSynchronized() Implements ITreeNode.RefreshIsBeingSynchronized
            For Each child In Children
                child.RefreshIsBeingSynchronized()
            Next
            If Children.Any Then IsBeingSynchronized = Children.Any(Function(child) child.IsBeingSynchronized)
        End Sub

        Public MustOverride ReadOnly Property VisibleWorkbookCount As Integer Implements ITreeNode.VisibleWorkbookCount
        Public MustOverride ReadOnly Property VisibleSheetCount As Integer Implements ITreeNode.VisibleSheetCount
        Public MustOverride ReadOnly Property VisibleSlideCount As Integer Implements ITreeNode.VisibleSlideCount
        Public MustOverride ReadOnly Property VisibleShapeCount As Integer Implements ITreeNode.VisibleShapeCount
        Public MustOverride ReadOnly Property VisibleDocumentCount As Integer Implements ITreeNode.VisibleDocumentCount
        Public MustOverride ReadOnly Property VisibleTextCount As Integer Implements ITreeNode.VisibleTextCount
        Public MustOverride ReadOnly Property ItemsCount As Integer Implements ITreeNode.ItemsCount
        Public MustOverride ReadOnly Property ItemsIds As IEnumerable(Of String) Implements ITreeNode.ItemsIds
        Public MustOverride Function IsParentOf(path As StructuredPath) As Boolean Implements ITreeNode.IsParentOf
        Public MustOverride Function DeleteNodeAndReturnIfAnyUndeletedFolderAsync() As Task(Of Boolean) Implements ITreeNode.DeleteNodeAndReturnIfAnyUndeletedFolderAsync
        Protected MustOverride Sub ThrowIfUnreachable()
        Protected MustOverride Function GetRenameLorviLinAction() As LorviLinActions
        Protected MustOverride Function GetDeleteLorviLinAction() As LorviLinActions
        Protected MustOverride Function CreateFileOrFolderEditing() As FileOrFolderPathEditing

        ''' <summary>
        ''' Asks for the new name, starting from the current one; cancelling renames nothing.
        ''' </summary>
        Public ReadOnly Property StartRenaming As ICommand Implements ITreeNode.StartRenaming
            Get
                Return New AdminCommand(AddressOf RequestNameAndRenameAsync, "Rename library node", UserIsAdmin AndAlso IsEditable, Nothing)
            End Get
        End Property

        Private Function RequestNameAndRenameAsync() As Task
            Dim nameRuleSet As New TextValidationRuleSet(New IValidationRule() {New FileNameIsLegal(DistantPath.GetNameValidator)})
            Dim input As InputBox = InputBox.CreateFrom(Messages.LibraryV2.UI.Rename, Messages.LibraryV2.UI.EnterNewItemName, nameRuleSet, Name, 0, Nothing)
            input.SaferShowDialogWithOwner(Nothing)
            If input.Canceled Then Return LorviLin.Common.Extensions.TaskExtensions2.CompletedTask
            Return RenameAsync(input.Input)
        End Function

        Public ReadOnly Property DeleteCommand As ICommand Implements ITreeNode.DeleteCommand
            Get
                Return New AdminCommand(AddressOf DeleteAsync, "Delete library node", UserIsAdmin AndAlso IsEditable, Nothing)
            End Get
        End Property

        Friend Function RenameAsync(newName As String) As Task
            ThrowIfUnreachable()
            CreateFileOrFolderEditing().Rename(newName)
            StatsTracker.TrackSingleAction(GetRenameLorviLinAction())
            Return LorviLin.Common.Extensions.TaskExtensions2.CompletedTask
        End Function

        Private Async Function DeleteAsync() As Task
            ThrowIfUnreachable()
            Await DeleteNodeAndReturnIfAnyUndeletedFolderAsync()
            StatsTracker.TrackSingleAction(GetDeleteLorviLinAction())
        End Function

        Public Sub NotifyAncestorsPropertiesChanged() Implements ITreeNode.NotifyAncestorsPropertiesChanged
            NotifyAllPropertiesChanged()
            Parent?.NotifyAncestorsPropertiesChanged()
        End Sub

        Public Sub NotifyDescendantsPropertiesChanged() Implements ITreeNode.NotifyDescendantsPropertiesChanged
            NotifyAllPropertiesChanged()
            For Each child In Children
                child.NotifyDescendantsPropertiesChanged()
            Next
        End Sub
    End Class
End Namespace
