' Shared base for the filter options shown as tree items, covering selection, visibility, search
' matching and validity. Subclasses supply the display name, the filter, a stable id and the sort
' order. The tree view binds to the selection and visibility state defined here.
Imports System.Collections
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.LorviLinTheme.Styles.TreeViewItem

Namespace ExcelExport.ExcelLinkManager.Filters.FilterViewModels
    Public MustInherit Class BaseFilterViewModel
        Inherits NotifyPropertyChangedBase
        Implements IFilterViewModel
        Implements IBasicTreeViewItemViewModel

        ''' <summary>
        ''' Backing field so the setter can skip no-op assignments.
        ''' </summary>
        Private _isSelected As Boolean

        Public Property IsSelected As Boolean Implements IFilterViewModel.IsSelected
            Get
                Return _isSelected
            End Get
            Set
                ' Raises PropertyChanged only on a real change, so setting the same value twice
                ' notifies the view once.
                If _isSelected = Value Then Return
                _isSelected = Value
                NotifyPropertyChanged(NameOf(IsSelected))
            End Set
        End Property
        ''' <summary>
        ''' Unlike IsSelected, these auto-properties raise no change notification when they are set.
        ''' </summary>
        Public Property IsVisible As Boolean Implements IFilterViewModel.IsVisible, IBasicTreeViewItemViewModel.IsVisible
        Public Property IsExpanded As Boolean Implements IBasicTreeViewItemViewModel.IsExpanded
        Public Property Children As IEnumerable Implements IBasicTreeViewItemViewModel.Children

        Public MustOverride ReadOnly Property Name As String Implements IFilterViewModel.Name
        Public MustOverride Function GetFilter() As IFilter Implements IFilterViewModel.GetFilter
        Public MustOverride Function GetId() As String Implements IFilterViewModel.GetId
        Public MustOverride Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo

        ''' <summary>
        ''' Starts every option with an empty child list, so the tree always has a collection to
        ''' bind to and shows options as leaves.
        ''' </summary>
        Protected Sub New()
            Children = New List(Of IFilterViewModel)
        End Sub

        ''' <summary>
        ''' Options have no outside object that can vanish, so by default they stay valid;
        ''' slide-based options override this.
        ''' </summary>
        Public Overridable Function IsStillValid() As Boolean Implements IFilterViewModel.IsStillValid
            Return True
        End Function

        ''' <summary>
        ''' An empty or null search shows every option. Otherwise the option stays visible when its
        ''' name contains the text, ignoring case under the current culture; "sales" matches "Q3
        ''' Sales".
        ''' </summary>
        Public Overridable Sub UpdateVisibility(searchText As String) Implements IFilterViewModel.UpdateVisibility
            IsVisible = String.IsNullOrEmpty(searchText) OrElse Name.ContainsWithStringComparison(searchText, StringComparison.CurrentCultureIgnoreCase)
        End Sub

    End Class
End Namespace
