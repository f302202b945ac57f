' Backs a search bar. It holds a fixed list of feature view models, and each time SearchResults is
' read it filters and sorts them against SearchText. Setting SearchText also raises a change for
' SearchResults, so bound views re-read the list. Running a feature executes its command and then
' sets ShouldBeClosed, which a view can watch to close itself.
Imports System.Windows.Forms
Imports System.Windows.Input
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.UI.Validation

Namespace SearchBar
    Public Class SearchBarViewModel
        Inherits NotifyPropertyChangedBase

        Private _shouldBeClosed As Boolean

        Public Property ShouldBeClosed As Boolean
            Get
                Return _shouldBeClosed
            End Get
            Set(value As Boolean)
                _shouldBeClosed = value
                NotifyPropertyChanged("ShouldBeClosed")
            End Set
        End Property

        Private ReadOnly _searchFeatureViewModels As List(Of SearchFeatureViewModel)

        Public Sub New(searchFeatureViewModels As List(Of SearchFeatureViewModel), greeting As String, feedbackUrl As String)
            _searchFeatureViewModels = searchFeatureViewModels
            _Greeting = greeting
            _FeedbackUrl = feedbackUrl
        End Sub

        Public ReadOnly Property Greeting As String
        Public ReadOnly Property FeedbackUrl As String

        Public ReadOnly Property SearchResults As List(Of SearchFeatureViewModel)
            Get
                ' Works on a new list made by ToList, so the stored list is never touched, and the
                ' result is rebuilt on every read rather than cached.
                Dim filteredWords As List(Of SearchFeatureViewModel) = FilterFeaturesBasedOnSearch(_searchFeatureViewModels.ToList())
                Return OrderFeatures(filteredWords)
            End Get
        End Property

        Private _searchText As String

        Public Property SearchText As String
            Get
                Return _searchText
            End Get
            Set(value As String)
                _searchText = value
                ' SearchResults has no backing field, so raising its change here is what makes
                ' bindings re-query the filtered list.
                NotifyPropertiesChanged("SearchResults", "SearchText")
            End Set
        End Property

        Private Sub Clear()
            SearchText = String.Empty
        End Sub

        Public Property ClearSearch As ICommand = New ActionCommand(AddressOf Clear, True, "Clear Search")

        Public Property ExecuteFeature As ICommand = New ActionCommand(Sub(searchFeatureViewModel As Object)
                                                                           ' DirectCast throws if the parameter is not a
                                                                           ' SearchFeatureViewModel, and ShouldBeClosed is only
                                                                           ' set once the command returns without throwing.
                                                                           DirectCast(searchFeatureViewModel, SearchFeatureViewModel).Command.Execute(Nothing)
                                                                           ShouldBeClosed = True
                                                                       End Sub, True, "Execute Feature")

        Public Property GiveFeedback As ICommand = New ActionCommand(Sub()
                                                                         Process.Start(FeedbackUrl)
                                                                     End Sub, True, "Give Feedback")

        Private ReadOnly _ExcludedKeysForTextboxFocus As New System.Collections.Generic.List(Of System.Windows.Forms.Keys) From {Keys.Escape, Keys.Up, Keys.Down, Keys.Enter}
        Public ReadOnly Property ExcludedKeysForTextboxFocus As List(Of Keys)
            Get
                ' Returns the same list instance on every call.
                Return _ExcludedKeysForTextboxFocus
            End Get
        End Property


        Private Function FilterFeaturesBasedOnSearch(searchFeatureViewModels As List(Of SearchFeatureViewModel)) As List(Of SearchFeatureViewModel)
            ' Keeps a feature when the search text is null or empty, when its name contains the
            ' text, or when its quick access key contains it, ignoring case each time. For
            ' example, "ex" keeps a feature named "Export" and one whose key is "EX".
            Return searchFeatureViewModels.Where(Function(vm) Not (Not String.IsNullOrEmpty(_searchText) AndAlso Not vm.Name.ContainsWithStringComparison(_searchText, StringComparison.CurrentCultureIgnoreCase)) OrElse vm.SearchFeature.SearchFeatureProperties.QuickAccessKey.ContainsWithStringComparison(_searchText, StringComparison.CurrentCultureIgnoreCase)).ToList()
        End Function


        Private Function OrderFeatures(searchFeatureViewModels As List(Of SearchFeatureViewModel)) As List(Of SearchFeatureViewModel)
            ' Sort keys in priority order: an exact case-insensitive quick access key match first,
            ' then features whose requirements exist and all pass, then features with no
            ' requirements, then names without the case-sensitive substring "Then", then name
            ' ascending. So a feature with a failing requirement sorts below one that has none.
            Return searchFeatureViewModels.OrderByDescending(Function(vm) String.Equals(vm.SearchFeature.SearchFeatureProperties.QuickAccessKey, _searchText, StringComparison.CurrentCultureIgnoreCase)). _
                ThenByDescending(AddressOf MeetsAllRequirements). _
                ThenByDescending(AddressOf HasNoRequirements). _
                ThenByDescending(Function(f) Not f.Name.Contains("Then")). _
                ThenBy(Function(f) f.Name).ToList()
        End Function

        Private Shared Function MeetsAllRequirements(vm As SearchFeatureViewModel) As Boolean

            Dim searchFeature As ISearchFeature = vm.SearchFeature
            ' A feature with no requirements yields False here, so the next sort key,
            ' HasNoRequirements, ranks it on its own.
            Return searchFeature.SearchFeatureProperties.RequirementsSequence.HasAnyRequirements() AndAlso searchFeature.SearchFeatureProperties.RequirementsSequence.GetFirstFailingRequirement() Is Nothing
        End Function

        Private Shared Function HasNoRequirements(vm As SearchFeatureViewModel) As Boolean
            Return Not vm.SearchFeature.SearchFeatureProperties.RequirementsSequence.HasAnyRequirements()
        End Function

    End Class

End Namespace
