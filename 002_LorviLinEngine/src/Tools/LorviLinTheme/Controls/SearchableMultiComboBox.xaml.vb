' Items control whose items must implement ISelectableViewModel, and also ISearchableViewModel for
' filtering. It publishes derived views of those items as dependency properties for its template.
' SearchedItems filters by SearchText, while SelectedItems, MultipleElementsSelected and
' FirstSelectedElement follow each item's Selected flag. Items that arrive through ItemsSource or
' collection changes get a PropertyChanged handler and lose it when they leave, so any item change
' recomputes selection state. Every IsOpen change clears SearchText, and both opening and editing
' the text rebuild the filtered list.
Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.ContentSources.Filters
Imports LorviLin.Common.Extensions

Namespace Tools.LorviLinTheme.Controls
    Public Class SearchableMultiComboBox
        Inherits ItemsControl

        #Region "IsOpen"

        Public Shared ReadOnly IsOpenProperty As DependencyProperty = _
            DependencyProperty.Register("IsOpen", _
            GetType(Boolean), _
            GetType(SearchableMultiComboBox), _
            New PropertyMetadata(False, AddressOf IsOpenChanged))

        ''' <summary>
        ''' Runs only when the value actually changes. Clearing SearchText fires SearchTextChanged,
        ''' which refilters if the old text was non-empty, so each open starts from the full list.
        ''' </summary>
        Private Shared Sub IsOpenChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
            Dim comboBox = DirectCast(d, SearchableMultiComboBox)
            comboBox.SearchText = String.Empty
            ' This re-enters through the CLR setter. SetValue with the unchanged value raises no
            ' second callback, but the setter still runs UpdateSearchedItems when opening, which
            ' also covers bindings that bypass the wrapper.
            comboBox.IsOpen = DirectCast(e.NewValue, Boolean)
        End Sub

        Public Property IsOpen() As Boolean
            Get
                Return DirectCast(GetValue(IsOpenProperty), Boolean)
            End Get
            Set(ByVal value As Boolean)
                SetValue(IsOpenProperty, value)
                ' Only opening refilters. While closed the list can go stale, because
                ' OnItemsChanged skips refiltering until the control is open.
                If value Then
                    UpdateSearchedItems()
                End If
            End Set
        End Property

        #End Region

        Protected Overrides Sub OnItemsChanged(e As NotifyCollectionChangedEventArgs)
            ' Each added or removed item is cast, so an item that is not ISelectableViewModel
            ' throws InvalidCastException. Reset notifications carry no item lists, so they change
            ' no subscriptions here.
            If (e.OldItems IsNot Nothing) Then _
                Unsubscribe(e.OldItems.Cast(Of ISelectableViewModel)().ToList())
            If (e.NewItems IsNot Nothing) Then _
                Subscribe(e.NewItems.Cast(Of ISelectableViewModel)().ToList())

            If IsOpen Then
                UpdateSearchedItems()
            End If
            UpdateSelectedItems()
        End Sub

        Private Sub Subscribe(list As List(Of ISelectableViewModel))
            For Each selectableViewModel In list
                ' An item subscribed twice gets two handlers, and each of its changes then
                ' triggers two recomputations; Unsubscribe removes one handler per call.
                AddHandler selectableViewModel.PropertyChanged, AddressOf UpdateSelectedItems
            Next
        End Sub

        Private Sub Unsubscribe(list As List(Of ISelectableViewModel))
            For Each selectableViewModel In list
                RemoveHandler selectableViewModel.PropertyChanged, AddressOf UpdateSelectedItems
            Next
        End Sub


        ''' <summary>
        ''' Adapter with the PropertyChangedEventHandler signature. Any property change on any item,
        ''' not only Selected, rebuilds every selection property.
        ''' </summary>
        Private Sub UpdateSelectedItems(sender As Object, e As PropertyChangedEventArgs)
            UpdateSelectedItems()
        End Sub

        Protected Overrides Sub OnItemsSourceChanged(oldValue As IEnumerable, newValue As IEnumerable)
            ' Old items are unsubscribed before new ones are subscribed, so an item present in
            ' both sources ends up with exactly one handler.
            If (oldValue IsNot Nothing) Then _
                Unsubscribe(oldValue.Cast(Of ISelectableViewModel)().ToList())
            If (newValue IsNot Nothing) Then _
                Subscribe(newValue.Cast(Of ISelectableViewModel)().ToList())

            ' Both views are rebuilt unconditionally here, unlike OnItemsChanged, which refilters
            ' only while open.
            UpdateSearchedItems()
            UpdateSelectedItems()
        End Sub

        #Region "SearchedItems"

        'public property used to store the different ISelectedViewModel according to the SearchText
        Private Sub UpdateSearchedItems()
            ' A missing source gives an empty sequence rather than Nothing, so bindings always see
            ' an enumerable.
            If (ItemsSource Is Nothing) Then
                SearchedItems = Enumerable.Empty(Of Object)()
            Else
                #Disable Warning SCS0028 ' Type information used to serialize and deserialize objects
                ' Case-insensitive substring match with ToUpper on both sides, and an empty
                ' SearchText keeps every item. For example, FriendlyName "Brick Wall" and text
                ' "wall" give "BRICK WALL".Contains("WALL"), so the item is kept. A Nothing
                ' FriendlyName throws.
                SearchedItems = CType(ItemsSource, IEnumerable).Cast(Of ISearchableViewModel)().Where(Function(searchable) searchable.FriendlyName.ToUpper().Contains(SearchText.ToUpper())).ToObservableCollection()
                #Enable Warning SCS0028 ' Type information used to serialize and deserialize objects
            End If
        End Sub


        ''' <summary>
        ''' Stays Nothing until UpdateSearchedItems first runs.
        ''' </summary>
        Public Shared ReadOnly SearchedItemsProperty As DependencyProperty = _
            DependencyProperty.Register("SearchedItems", _
                DirectCast(GetType(IEnumerable), Type), _
                GetType(SearchableMultiComboBox), _
                New PropertyMetadata())

        Public Property SearchedItems() As IEnumerable
            Get
                Return DirectCast(GetValue(SearchedItemsProperty), IEnumerable)
            End Get
            Set(ByVal value As IEnumerable)
                SetValue(SearchedItemsProperty, value)
            End Set
        End Property

        #End Region


        #Region "SearchText"

        Public Shared ReadOnly SearchTextProperty As DependencyProperty = _
            DependencyProperty.Register("SearchText", _
            GetType(String), _
            GetType(SearchableMultiComboBox), _
            New PropertyMetadata(String.Empty, AddressOf SearchTextChanged))

        Public Property SearchText() As String
            Get
                Return DirectCast(GetValue(SearchTextProperty), String)
            End Get
            Set(ByVal value As String)
                SetValue(SearchTextProperty, value)
            End Set
        End Property

        Private Shared Sub SearchTextChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
            Dim comboBox = DirectCast(d, SearchableMultiComboBox)
            ' Writing back the new value is a no-op for the property system, so no recursion
            ' follows, and the refilter uses the updated text.
            comboBox.SearchText = DirectCast(e.NewValue, String)
            comboBox.UpdateSearchedItems()
        End Sub

        #End Region

        #Region "CrossButtonDependencyProperty"

        ''' <summary>
        ''' Defaults to Nothing with no change callback; the control only stores the command for
        ''' binding.
        ''' </summary>
        Public Shared ReadOnly CrossButtonCommandProperty As DependencyProperty = _
            DependencyProperty.Register("CrossButtonCommand", _
                DirectCast(GetType(ICommand), Type), _
                GetType(SearchableMultiComboBox), _
                New PropertyMetadata(Nothing, CType(Nothing, PropertyChangedCallback)))

        Public Shared ReadOnly ShowCrossButtonProperty As DependencyProperty = _
            DependencyProperty.Register("ShowCrossButton", _
                DirectCast(GetType(Boolean), Type), _
                GetType(SearchableMultiComboBox), _
                New PropertyMetadata(False, CType(Nothing, PropertyChangedCallback)))

        Public Property CrossButtonCommand() As ICommand
            Get
                Return DirectCast(GetValue(CrossButtonCommandProperty), ICommand)
            End Get
            Set(ByVal value As ICommand)
                SetValue(CrossButtonCommandProperty, value)
            End Set
        End Property

        Public Property ShowCrossButton() As Boolean
            Get
                Return CBool(GetValue(ShowCrossButtonProperty))
            End Get
            Set(ByVal value As Boolean)
                SetValue(ShowCrossButtonProperty, value)
            End Set
        End Property

        #End Region


        #Region "SelectedItems"
        Private Sub UpdateSelectedItems()
            ' With no source, only SelectedItems is reset. The two helper updates run only in the
            ' other branch because they enumerate ItemsSource directly.
            If ( ItemsSource Is Nothing ) Then
                SelectedItems = Enumerable.Empty(Of Object)()
            Else
                #Disable Warning SCS0028 ' Type information used to serialize and deserialize objects
                ' Keeps source order, and a non-ISelectableViewModel item throws
                ' InvalidCastException during the cast.
                SelectedItems = ItemsSource.Cast(Of ISelectableViewModel)() _
                            .Where(Function(selectable) selectable.Selected) _
                            .ToObservableCollection()
                #Enable Warning SCS0028 ' Type information used to serialize and deserialize objects
                UpdateMultipleElementsSelected()
                UpdateFirstSelectedElement()
            End If
        End Sub

        Public Shared ReadOnly SelectedItemsProperty As DependencyProperty = _
            DependencyProperty.Register("SelectedItems", _
                DirectCast(GetType(IEnumerable), Type), _
                GetType(SearchableMultiComboBox), _
                New PropertyMetadata())

        Public Property SelectedItems() As IEnumerable
            Get
                Return DirectCast(GetValue(SelectedItemsProperty), IEnumerable)
            End Get
            Set(ByVal value As IEnumerable)
                SetValue(SelectedItemsProperty, value)
            End Set
        End Property
        #End Region

        #Region "MultipleElementsSelected"

        Public Shared ReadOnly MultipleElementsSelectedProperty As DependencyProperty =
            DependencyProperty.Register(NameOf(MultipleElementsSelected),
                GetType(Boolean),
                GetType(SearchableMultiComboBox),
                New PropertyMetadata(False))

        Public Property MultipleElementsSelected() As Boolean
            Get
                Return DirectCast(GetValue(MultipleElementsSelectedProperty), Boolean)
            End Get
            Set(ByVal value As Boolean)
                SetValue(MultipleElementsSelectedProperty, value)
            End Set
        End Property

        Private Sub UpdateMultipleElementsSelected()
            ' For example, items with Selected True, False, True count 2, so the result is True; a
            ' single selection gives False.
            MultipleElementsSelected = ItemsSource.Cast(Of ISelectableViewModel)().Count(Function(vm) vm.Selected) > 1
        End Sub

        #End Region

        #Region "FirstSelectedElement"

        Public Shared ReadOnly FirstSelectedElementproperty As DependencyProperty =
            DependencyProperty.Register(NameOf(FirstSelectedElement),
                GetType(ISelectableViewModel),
                GetType(SearchableMultiComboBox),
                New PropertyMetadata())

        Public Property FirstSelectedElement() As ISelectableViewModel
            Get
                Return GetValue(FirstSelectedElementproperty)
            End Get
            Set(ByVal value As ISelectableViewModel)
                SetValue(FirstSelectedElementproperty, value)
            End Set
        End Property

        Private Sub UpdateFirstSelectedElement()
            ' The first selected item in source order, or Nothing when none is selected.
            FirstSelectedElement = ItemsSource.Cast(Of ISelectableViewModel)().FirstOrDefault(Function(vm) vm.Selected)
        End Sub

        #End Region

    End Class
End Namespace
