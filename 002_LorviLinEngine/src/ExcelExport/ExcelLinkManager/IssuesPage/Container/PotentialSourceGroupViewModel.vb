' Groups a set of links into one tree node and builds a LinkViewModel for each link through the
' injected factory, with this group as their parent. The child view models sit in an observable
' collection that the node exposes as Children through a live-sorting collection view. Selection
' and filtering are pushed down to every child, and the group's own visibility follows from its
' children. RefreshContent and RemoveLinkViewModelsIfNeeded keep the children in step with later
' link lists and dispose whatever they drop. The Resolve command hands every current link to the
' navigation service's bulk resolve page.
Imports System.Collections.ObjectModel
Imports LorviLin.Common.Wpf.Collections
Imports LorviLin.Engine.ImportExcel.UpdateAll
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.LinkItem
Imports LorviLin.Common.Collections
Imports System.Windows.Input
Imports System.ComponentModel
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.Common.Language
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Filters

Namespace ExcelExport.ExcelLinkManager.IssuesPage.Container
    Public Class PotentialSourceGroupViewModel
        Inherits NotifyPropertyChangedBase
        Implements ITreeViewItemViewModel

#Region "Fields"
        ''' <summary>
        ''' Creates one LinkViewModel per link; the group passes itself so each child knows its
        ''' parent.
        ''' </summary>
        Private ReadOnly _linkFactory As ILinkFactory
        Private ReadOnly _excelLinkManagerNavigationService As IExcelLinkManagerNavigationService
#End Region

#Region "Properties"
        Public ReadOnly Property LinkViewModels As ObservableCollection(Of LinkViewModel) = New ObservableCollection(Of LinkViewModel)
        Public Property ResolveCommand As ICommand = New ActionCommand(AddressOf Resolve, True, "Excel Link Manager - Bulk Resolve Issues")
        ''' <summary>
        ''' Taken only from the first link passed to the constructor; it also supplies the count
        ''' shown by GetName.
        ''' </summary>
        Public ReadOnly Property SourcesInfo As ReadOnlyCollection(Of SourceInfo)
        Public Property Name As String

        Public Property IssueType As LinkWithAssociatedSlide.UpdateStatus

#End Region

#Region "Public Constructors"

        ''' <summary>
        ''' The links list must hold at least one item, because First throws
        ''' InvalidOperationException on an empty list.
        ''' </summary>
        Public Sub New(links As List(Of LinkWithAssociatedSlide), issueType As LinkWithAssociatedSlide.UpdateStatus, linkFactory As ILinkFactory, parentNode As ITreeNode(Of ICollectionView), excelLinkManagerNavigationService As IExcelLinkManagerNavigationService, nameDisplay As NameDisplay)
            Me.IssueType = issueType
            _linkFactory = linkFactory
            _excelLinkManagerNavigationService = excelLinkManagerNavigationService
            _ParentNode = parentNode
            _SourcesInfo = links.First.PotentialSourcesInfo
            Name = GetName(links, SourcesInfo, nameDisplay)

            links.ForEach(Sub(link As LinkWithAssociatedSlide)
                              AddNewLinkViewModel(link)
                          End Sub)
            ' The view wraps the same ObservableCollection, so children added or removed later by
            ' RefreshContent or RemoveLinkViewModelsIfNeeded also show up in Children.
            _Children = CollectionViewHelper.GetDefaultLiveSortingCollectionViewFrom(LinkViewModels)
        End Sub

#End Region

#Region "Private Methods"

        Private Sub Resolve()
            ' Select is lazy, so the link sequence is built from LinkViewModels only when the
            ' navigation service enumerates it.
            _excelLinkManagerNavigationService.NavigateToBulkResolvePage(LinkViewModels.Select(Function(linkViewModel)
                                                                                                   Return linkViewModel.Link
                                                                                               End Function))
        End Sub

        ''' <summary>
        ''' SourceName reduces the first link's stored workbook friendly name to its file or folder
        ''' name. PotentialSourceNumber puts the source count into the localized message, so three
        ''' sources format it with 3. Any other value throws.
        ''' </summary>
        Private Shared Function GetName(links As List(Of LinkWithAssociatedSlide), sourceInfos As ReadOnlyCollection(Of SourceInfo), nameDisplay As NameDisplay) As String
            Select Case nameDisplay
                Case nameDisplay.SourceName
                    Return PathHelper.GetFileOrFolderName(links.First.LorviLinLink.StoredSourceInformation.SourceWbFriendlyName)
                Case nameDisplay.PotentialSourceNumber
                    Return String.Format(ExcelCommonMessages.ExcelLinkManager.PotentialSources, sourceInfos.Count)
                Case Else
                    Throw New InvalidEnumArgumentException()
            End Select
        End Function

        Private Sub AddNewLinkViewModel(link As LinkWithAssociatedSlide)
            Dim linkViewModel As LinkViewModel = _linkFactory.Create(link, Me)
            LinkViewModels.Add(linkViewModel)
        End Sub

        Private _isSelected As Boolean
        ''' <summary>
        ''' Setting this cascades the value to every child. It raises the change notification even
        ''' when the value is unchanged, unlike IsExpanded and IsVisible.
        ''' </summary>
        Public Property IsSelected As Boolean Implements ITreeViewItemViewModel.IsSelected
            Set(value As Boolean)
                _isSelected = value
                LinkViewModels.ForEach(Sub(linkViewModel)
                                           linkViewModel.IsSelected = value
                                       End Sub)
                NotifyPropertyChanged("IsSelected")
            End Set
            Get
                Return _isSelected
            End Get
        End Property

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Removes and disposes only the given links that currently have a view model here; ids not
        ''' present are ignored. With children A, B, C and links B, D, only B goes. ToDictionary
        ''' throws ArgumentException if two children share an Id.
        ''' </summary>
        Public Sub RemoveLinkViewModelsIfNeeded(links As List(Of LinkWithAssociatedSlide))

            Dim linkIdToLinksViewModels As Dictionary(Of String, LinkViewModel) = LinkViewModels.ToDictionary(Function(link)
                                                                                                                  Return link.Id
                                                                                                              End Function)

            ' The loop runs over the links argument and the dictionary snapshot, not over
            ' LinkViewModels, so removing children during it does not disturb the enumeration.
            links.Where(Function(link) linkIdToLinksViewModels.ContainsKey(link.Id)).
                Select(Function(link)
                           Return linkIdToLinksViewModels(link.Id)
                       End Function).
                ForEach(Sub(linkViewModelToRemove As LinkViewModel)
                            RemoveLinkViewModel(linkViewModelToRemove)
                        End Sub)
        End Sub

        Private Sub RemoveLinkViewModel(linkViewModelToRemove As LinkViewModel)
            LinkViewModels.Remove(linkViewModelToRemove)
            linkViewModelToRemove.Dispose()
        End Sub


        ''' <summary>
        ''' Callers can use this after removals to tell whether the group has lost all its links.
        ''' </summary>
        Public Function IsEmpty() As Boolean
            Return Not LinkViewModels.Any()
        End Function

        ''' <summary>
        ''' Syncs the children to newLinks in three steps: existing ids are updated in place,
        ''' unknown ids are added, and children missing from newLinks are removed and disposed. With
        ''' current A, B and new B, C, B is updated, C is added and A is removed. Duplicate ids in
        ''' either list make ToDictionary throw before anything changes.
        ''' </summary>
        Public Sub RefreshContent(newLinks As List(Of LinkWithAssociatedSlide))
            Dim currentIdToLinkViewModelDictionary = LinkViewModels.ToDictionary(Function(link) link.Id)

            Dim newIdToLinkDictionary = newLinks.ToDictionary(Function(link) link.Id)
            newLinks.ForEach(Sub(newLink As LinkWithAssociatedSlide)
                                 If currentIdToLinkViewModelDictionary.ContainsKey(newLink.Id) Then
                                     currentIdToLinkViewModelDictionary(newLink.Id).Update(newLink)
                                 Else
                                     AddNewLinkViewModel(newLink)
                                 End If
                             End Sub)
            ' ToList takes a snapshot so the collection is not changed while the query enumerates
            ' it. Children just added are kept because their ids are in newIdToLinkDictionary.
            Dim linkViewModelsToRemove = LinkViewModels.Where(Function(linkVM) newIdToLinkDictionary.ContainsKey(linkVM.Id) = False).ToList
            linkViewModelsToRemove.ForEach(Sub(linkVM)
                                               LinkViewModels.Remove(linkVM)
                                               linkVM.Dispose()
                                           End Sub)
        End Sub

        ''' <summary>
        ''' Disposes each child but leaves them in LinkViewModels.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            LinkViewModels.ForEach(Sub(linkViewModel)
                                       linkViewModel.Dispose()
                                   End Sub)
        End Sub

#End Region


#Region "ITreeViewItemViewModel"
        Private ReadOnly _ParentNode As ITreeNode(Of ICollectionView)
        Private ReadOnly _Children As ICollectionView

        Public Property IsLastItem As Boolean Implements ITreeViewItemViewModel.IsLastItem

        Public ReadOnly Property ParentNode As ITreeNode(Of ICollectionView) Implements ITreeViewItemViewModel.ParentNode
            Get
                Return _ParentNode
            End Get
        End Property

        Public ReadOnly Property Children As ICollectionView Implements ITreeViewItemViewModel.Children
            Get
                Return _Children
            End Get
        End Property

        Private _isExpanded As Boolean
        Public Property IsExpanded As Boolean Implements ITreeViewItemViewModel.IsExpanded
            Get
                Return _isExpanded
            End Get
            Set
                ' Returning early avoids a change notification when the value has not changed.
                If _isExpanded = Value Then Return
                _isExpanded = Value
                NotifyPropertyChanged("IsExpanded")
            End Set
        End Property

        Private _isVisible As Boolean = True
        Public Property IsVisible As Boolean Implements ITreeViewItemViewModel.IsVisible
            Get
                Return _isVisible
            End Get
            Set
                If _isVisible = Value Then Return
                _isVisible = Value
                NotifyPropertyChanged("IsVisible")
            End Set
        End Property

        ''' <summary>A group is shown while the filter leaves one of its links.</summary>
        Public Sub ApplyFilter(filter As IFilter) Implements ITreeViewItemViewModel.ApplyFilter
            ' Children must be filtered first, because the next line reads their updated
            ' IsVisible.
            LinkViewModels.ForEach(Sub(linkViewModel) linkViewModel.ApplyFilter(filter))
            IsVisible = LinkViewModels.Any(Function(linkViewModel) linkViewModel.IsVisible)
        End Sub

        Public ReadOnly Property Depth As Integer Implements ITreeViewItemViewModel.Depth
            Get
                Return TreeNodeHelper.GetDepth(Me)
            End Get
        End Property
#End Region

#Region "IComparable"
        ''' <summary>
        ''' Orders groups by how many links they hold, so 2 links against 5 gives a negative result.
        ''' Any object that is not a group makes this group sort before it.
        ''' </summary>
        Public Function CompareTo(otherObj As Object) As Integer Implements IComparable.CompareTo
            Dim otherPotentialSourceGroupViewModel As PotentialSourceGroupViewModel = TryCast(otherObj, PotentialSourceGroupViewModel)
            If otherPotentialSourceGroupViewModel Is Nothing Then
                Return -1
            End If

            Return LinkViewModels.Count.CompareTo(otherPotentialSourceGroupViewModel.LinkViewModels.Count)
        End Function
#End Region

#Region "Types "
        ''' <summary>
        ''' Chooses which branch GetName uses to build the group's display name.
        ''' </summary>
        Public Enum NameDisplay
            SourceName
            PotentialSourceNumber
        End Enum
#End Region
    End Class
End Namespace
