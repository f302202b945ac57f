Imports System.Collections.Generic
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.UI

Namespace Tools.UI

    ''' <summary>
    ''' Base class for scope section in a pane.
    ''' Contains a search bar
    ''' </summary>
    Public MustInherit Class SearchBarViewModelBase(Of T)
        Inherits NotifyPropertyChangedBase

        ''' <summary>
        ''' True when the list is visible, meaning that we are displaying the PaneContent
        ''' </summary>
        Public Property IsListVisible As Boolean = False

        ''' <summary>
        ''' Text associated to the search bar.
        ''' </summary>
        Dim _searchText As String = ""
        Public Property SearchText As String
            Get
                Return _searchText
            End Get
            Set(value As String)
                ' Filtering runs before the change notification and only when the text actually
                ' changes, so setting the same text again does not refilter.
                If _searchText <> value Then
                    _searchText = value
                    FilterItems()
                    NotifyPropertyChanged("SearchText")
                End If
            End Set
        End Property

        Public ReadOnly Property ClearSearchText As ICommand

        ''' <summary>
        ''' Triggers filtering of items
        ''' </summary>
        Public ReadOnly Property LaunchFilterItems As ICommand

        Protected MustOverride Sub FilterItems()
        ''' list containing all items
        Protected Property AllItems() As IEnumerable(Of T)

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New(items As IEnumerable(Of T))

            ' Items are required, but an empty sequence is allowed.
            If items Is Nothing Then Throw New ArgumentNullException("items")
            AllItems = items
            ' Clearing goes through the SearchText setter, so it refilters, unlike
            ' ClearSearchTextSilently.
            ClearSearchText = New LorviLinTheme.Commands.ActionCommand(Sub() SearchText = String.Empty, True, "Template Wizard search bar clear search text")
            ' The command parameter is ignored.
            LaunchFilterItems = New LorviLinTheme.Commands.ActionCommand(Sub(item) FilterItems(), True, "Template Wizard search bar launch filter items")

        End Sub

        ''' <summary>
        ''' Clear search text without triggering filtering
        ''' </summary>
        Public Sub ClearSearchTextSilently()
            ' Writes the field directly to skip FilterItems, so the items stay filtered by the old
            ' text.
            _searchText = String.Empty
            NotifyPropertyChanged("SearchText")
        End Sub

    End Class

End Namespace
