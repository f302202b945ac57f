' Narrows the pair list to the pairs whose text contains every searched word. A matching sub item
' also keeps its main item in the result. Call WithSearchText before FilterHierarchicalPairs.
' FilterHierarchicalPairs first collects the matching main ids and sub ids into two sets, then
' keeps each pair whose own id is in the right set.
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders

Namespace PowerPoint.TemplateWizard.UI.ViewModel
    Public Class HierarchicalPairFilter
        Private ReadOnly _hierarchicalPairs As List(Of WizardListItem)
        ''' <summary>
        ''' Builds a new cast list on each access. It throws if any stored item is not a
        ''' HierarchicalPair.
        ''' </summary>
        Private ReadOnly Property HierarchicalPairs As List(Of HierarchicalPair)
            Get
                Return _hierarchicalPairs.Cast(Of HierarchicalPair)().ToList()
            End Get
        End Property

        Private _searchText As String
        Private _searchedWords As String()

        ''' <summary>
        ''' These id sets hold results for one FilterHierarchicalPairs call only, and the call
        ''' clears them at its start.
        ''' </summary>
        Private ReadOnly _mainIds As HashSet(Of String)
        Private ReadOnly _subIds As HashSet(Of String)

        Public Sub New(hierarchicalPairs As List(Of WizardListItem))
            _hierarchicalPairs = hierarchicalPairs
            _mainIds = New HashSet(Of String)()
            _subIds = New HashSet(Of String)()
            _searchText = String.Empty
            _searchedWords = {}
        End Sub

        Public Function WithSearchText(searchText As String) As HierarchicalPairFilter
            _searchText = searchText.GetNormalizedString()
            ' If normalization leaves no words, All on the empty array returns True, so every pair
            ' matches a non-blank search.
            _searchedWords = searchText?.GetNormalizedWords()
            Return Me
        End Function

        Public Function FilterHierarchicalPairs() As List(Of HierarchicalPair)
            _mainIds.Clear()
            _subIds.Clear()
            If String.IsNullOrWhiteSpace(_searchText) Then
                Return HierarchicalPairs
            End If
            BuildSearchedMainAndSubIds()
            Return HierarchicalPairs.Where(AddressOf IsOneKeyInSearch).ToList()
        End Function

        Private Sub BuildSearchedMainAndSubIds()
            For Each pair In HierarchicalPairs
                Select Case pair.IsSubItem
                    Case False
                        AddMainWhenInSearch(pair)
                    Case True
                        AddSubAndMainWhenInSearch(pair)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' A sub item is kept only by its SubId, so a matching main item does not bring in its sub
        ''' items.
        ''' </summary>
        Private Function IsOneKeyInSearch(pair As HierarchicalPair) As Boolean
            If pair.IsSubItem Then
                Return _subIds.Contains(pair.Key.SubId)
            End If
            Return _mainIds.Contains(pair.Key.MainId)
        End Function

        Private Sub AddMainWhenInSearch(pair As HierarchicalPair)
            Dim label = pair.Label.GetNormalizedString()
            If _searchedWords?.All(Function(word) label.Contains(word)) Then
                _mainIds.Add(pair.Key.MainId)
            End If
        End Sub

        ''' <summary>
        ''' Searching "north" against main "Sales" (id S) and sub "Sales - North" (ids S, N) puts S
        ''' and N in the sets. Both rows stay, even though "Sales" alone lacks the word.
        ''' </summary>
        Private Sub AddSubAndMainWhenInSearch(pair As HierarchicalPair)
            Dim name = pair.SearchName
            If _searchedWords?.All(Function(word) name.Contains(word)) Then
                _mainIds.Add(pair.Key.MainId)
                _subIds.Add(pair.Key.SubId)
            End If
        End Sub
    End Class
End Namespace
