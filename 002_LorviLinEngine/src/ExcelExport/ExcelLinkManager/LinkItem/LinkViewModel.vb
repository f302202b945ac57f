' Presents one exported Excel link as an item in a tree of links, exposing display values read
' from the wrapped LinkWithAssociatedSlide and state flags that raise change notifications for
' bindings. The item subscribes to the shared link selection's Changed event. It highlights itself
' only when the PowerPoint selection is exactly this link on its slide, and it asks the root node
' to show it. A one-shot timer keeps the relative "time since last update" text current by
' rescheduling itself whenever the text is recomputed. Update swaps in a new link and refreshes
' dependent values, and Dispose detaches the handler and stops the timer.
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows.Data
Imports System.Windows.Input
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common
Imports LorviLin.Common.Collections
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Filters
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Helpers
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.LinkSelection
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace ExcelExport.ExcelLinkManager.LinkItem
    Public Class LinkViewModel
        Inherits NotifyPropertyChangedBase
        Implements IDisposable
        Implements IComparable
        Implements ITreeViewItemViewModel

        ' https://docs.microsoft.com/en-us/dotnet/api/system.threading.timer?view=netframework-4.8#Remarks
        Private Const MaximumTimeout As Long = 2 ^ 32 - 2

        Public Event LinkSelectionChanged(isLinkSelected As Boolean)

        Private ReadOnly _lorvilinLinkSelection As ILorvilinLinkSelection
        Private ReadOnly _application As Application
        Private ReadOnly _excelLinkManagerNavigationService As IExcelLinkManagerNavigationService

        ''' <summary>
        ''' Created with no due time, so it stays idle until
        ''' UpdateUserFriendlyTimeIntervalSinceLastUpdate arms it; the period is always infinite, so
        ''' each arming fires once and the callback re-arms it.
        ''' </summary>
        Private ReadOnly _timeIntervalBetweenThenAndNowUpdateTimer As Timer = New Timer(AddressOf UpdateUserFriendlyTimeIntervalSinceLastUpdate)

#Region "Constructors"

        ''' <summary>
        ''' Link must be assigned before the time text is computed, because that computation reads
        ''' Link.LastUpdateDate; the selection handler added here is removed again in Dispose.
        ''' </summary>
        Public Sub New(link As LinkWithAssociatedSlide, lorvilinLinkSelection As ILorvilinLinkSelection, parentNode As ITreeNode(Of ICollectionView), application As Application, excelLinkManagerNavigationService As IExcelLinkManagerNavigationService)
            Me.Link = link
            _lorvilinLinkSelection = lorvilinLinkSelection
            _ParentNode = parentNode
            _application = application
            _excelLinkManagerNavigationService = excelLinkManagerNavigationService
            _NativeSlide = link.NativeSlide
            UpdateUserFriendlyTimeIntervalSinceLastUpdate()
            AddHandler _lorvilinLinkSelection.Changed, AddressOf UpdateHighlight
        End Sub

#End Region

#Region "Public Visual properties"

        Private _isInvalid As Boolean

        Public Property IsInvalid As Boolean
            Get
                Return _isInvalid
            End Get
            Set(value As Boolean)
                If _isInvalid = value Then Return

                _isInvalid = value
                NotifyPropertyChanged(NameOf(IsInvalid))
            End Set
        End Property

        Private _isSelected As Boolean
        ''' <summary>
        ''' Changes the flag and notifies bindings but does not raise LinkSelectionChanged, so
        ''' listeners of that event are not told about this change.
        ''' </summary>
        Public Sub SetIsSelectedWithoutRaisingSelectionChanged(isSeleted As Boolean)
            If _isSelected = isSeleted Then Return

            _isSelected = isSeleted
            NotifyPropertyChanged(NameOf(IsSelected))
        End Sub

        Public Property IsSelected As Boolean Implements ITreeViewItemViewModel.IsSelected
            Get
                Return _isSelected
            End Get
            Set(value As Boolean)
                If _isSelected = value Then Return

                _isSelected = value
                ' LinkSelectionChanged is raised before the property notification, so event
                ' listeners see the new value first.
                RaiseEvent LinkSelectionChanged(_isSelected)
                NotifyPropertyChanged(NameOf(IsSelected))
            End Set
        End Property

        Private _isHighlighted As Boolean
        Public Property IsHighlighted As Boolean
            Get
                Return _isHighlighted
            End Get
            Set(value As Boolean)
                If _isHighlighted = value Then Return

                _isHighlighted = value
                NotifyPropertyChanged(NameOf(IsHighlighted))
            End Set
        End Property

        Dim _isVisible As Boolean = True
        Public Property IsVisible() As Boolean Implements ITreeViewItemViewModel.IsVisible
            Get
                Return _isVisible
            End Get
            Set(value As Boolean)
                If _isVisible = value Then Return

                _isVisible = value
                NotifyPropertyChanged(NameOf(IsVisible))
            End Set
        End Property

        Private _userFriendlyTimeIntervalSinceLastUpdate As String

        Public Property UserFriendlyTimeIntervalSinceLastUpdate As String
            Get
                Return _userFriendlyTimeIntervalSinceLastUpdate
            End Get
            Private Set(value As String)
                If value = _userFriendlyTimeIntervalSinceLastUpdate Then
                    Return
                End If

                _userFriendlyTimeIntervalSinceLastUpdate = value
                NotifyPropertyChanged(NameOf(UserFriendlyTimeIntervalSinceLastUpdate))
            End Set
        End Property

#End Region

#Region "ITreeViewViewModel implementation"

        Public Property IsExpanded As Boolean Implements ITreeViewItemViewModel.IsExpanded

        Public ReadOnly Property ParentNode As ITreeNode(Of ICollectionView) Implements ITreeNode(Of ICollectionView).ParentNode

        ''' <summary>
        ''' A fixed empty collection: a link item is a leaf and never has child nodes.
        ''' </summary>
        Public ReadOnly Property Children As ICollectionView = New ListCollectionView(New List(Of ITreeNode(Of ICollectionView))()) Implements ITreeNode(Of ICollectionView).Children

        Public Property IsLastItem As Boolean Implements ITreeViewItemViewModel.IsLastItem

#End Region

        Public Property Link As LinkWithAssociatedSlide

#Region "Visual properties"

        Public ReadOnly Property Type As ExportTypes
            Get
                Return Link.LorviLinLink.StoredSourceInformation.Id.ExportType
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return Link.LorviLinLink.Name
            End Get
        End Property

        Public ReadOnly Property Depth As Integer Implements ITreeViewItemViewModel.Depth
            Get
                Return TreeNodeHelper.GetDepth(Me)
            End Get
        End Property

        Public ReadOnly Property WorkbookName As String
            Get
                Return PathHelper.GetFileOrFolderName(Link.LorviLinLink.StoredSourceInformation.SourceWbPath)
            End Get
        End Property

        Public ReadOnly Property WorksheetName As String
            Get
                Return Link.LorviLinLink.StoredSourceInformation.SheetId
            End Get
        End Property

        Public ReadOnly Property LastModifiedDateTooltip As String
            Get
                ' The stored export date is kept as a string; it is parsed back to a time and
                ' shown in local time after the localized prefix.
                Dim LastModifiedDate = ExportID.GetTimeFromString(Link.LorviLinLink.StoredSourceInformation.Id.StrLastExportDate)
                Return Messages.UpdateAllWindow.LastUpdatedOn & LastModifiedDate.ToLocalDisplayableTime()
            End Get
        End Property


        Public ReadOnly Property SheetId As String
            Get
                Return Link.LorviLinLink.StoredSourceInformation.SheetId
            End Get
        End Property

        Public ReadOnly Property Id As String
            Get
                Return Link.LorviLinLink.ExportedData.ID
            End Get
        End Property

        Public ReadOnly Property HasBeenUpdatedSuccessfully As Boolean
            Get
                Return Link.Status = LinkWithAssociatedSlide.UpdateStatus.SuccessfullyUpdated
            End Get
        End Property

        Public ReadOnly Property HadIssuesWhenUpdating As Boolean
            Get
                Return Link.Status.IsIssue()
            End Get
        End Property

        Public ReadOnly Property HadFixableIssues As Boolean
            Get
                ' True only when the status is an issue and that issue status also reports it can
                ' be fixed.
                Return HadIssuesWhenUpdating AndAlso _Link.Status.CanBeFixed()
            End Get
        End Property

        Public ReadOnly Property Status As LinkWithAssociatedSlide.UpdateStatus
            Get
                Return Link.Status
            End Get
        End Property

        Public ReadOnly Property NativeSlide As Slide

        Public Property OnLeftClickCommand As ICommand = New ActionCommand(AddressOf OnLeftClick, True, "Excel Link Manager - Go to destination")
        Public Property ResolveCommand As ICommand = New ActionCommand(AddressOf Resolve, True, "Excel Link Manager - Resolve Issue")

        Private ReadOnly Property SlideNumber As Integer
            Get
                Try
                    ' PageNumber is stored as text; a value that cannot be parsed is logged and
                    ' yields -1, which sorts before every real page number in CompareTo.
                    Return Integer.Parse(Link.LorviLinLink.PageNumber)
                Catch ex As Exception
                    Log.Error("[ELM] Could not get PageNumber", ex)
                    Return -1
                End Try
            End Get
        End Property

#End Region

#Region "Change states"

        Public Sub ApplyFilter(filter As IFilter) Implements ITreeViewItemViewModel.ApplyFilter
            ' Visibility is driven entirely by the filter's verdict on the current link.
            IsVisible = filter.IsValid(Link)
        End Sub

        Public Sub Update(newLink As LinkWithAssociatedSlide)
            Link = newLink

            ' Raises notifications for the derived properties listed here so bound views re-read
            ' them from the new link.
            NotifyPropertiesChanged(NameOf(LastModifiedDateTooltip), NameOf(HasBeenUpdatedSuccessfully), NameOf(HadFixableIssues), NameOf(Name))

            ' Recomputes the relative time for the new link, which also re-arms the timer for the
            ' new date.
            UpdateUserFriendlyTimeIntervalSinceLastUpdate()
        End Sub

#End Region

#Region "IDisposable + IComparable implementation"

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Detaches from selection changes and disposes the timer, so no later selection event
            ' or timer callback updates this item.
            RemoveHandler _lorvilinLinkSelection.Changed, AddressOf UpdateHighlight
            _timeIntervalBetweenThenAndNowUpdateTimer.Dispose()
        End Sub

        Public Function CompareTo(otherObj As Object) As Integer Implements IComparable.CompareTo
            Dim otherLink As LinkViewModel = TryCast(otherObj, LinkViewModel)
            ' Anything that is not a LinkViewModel, including Nothing, returns 1, which places
            ' this item after it.
            If otherLink Is Nothing Then Return 1

            ' Orders items by slide number, e.g. slide 2 against slide 5 gives -1.
            Return SlideNumber.CompareTo(otherLink.SlideNumber)
        End Function

        Public Function GetLorviLinLink() As ILorviLinLink
            Return Link.LorviLinLink
        End Function

#End Region

#Region "Get highlight, clicked and navigation behaviors"

        Private Sub UpdateHighlight(linkSelectionInformation As LinkSelectionInformation)
            ' All three must hold: exactly one link selected, the active slide is the same object
            ' as this link's slide, and the selected link ID equals this item's ID.
            IsHighlighted = linkSelectionInformation.OnlyOneLinkIsSelected AndAlso (linkSelectionInformation.SelectedLinkSlide Is Link.NativeSlide) AndAlso linkSelectionInformation.FirstSelectedLinkId = Id
            If IsHighlighted Then GetRootNode.Show(Me)
        End Sub

        Private Sub OnLeftClick()
            ' Clicking an already highlighted item clears PowerPoint's selection; otherwise it
            ' selects this link in the presentation.
            If IsHighlighted Then
                _application.TryGetSelection.Unselect()
            Else
                SelectLinkInPresentation()
            End If
        End Sub

        Private Sub SelectLinkInPresentation()
            ' Cleared first so an earlier failed selection does not keep the item marked; it is
            ' set again only if this attempt fails.
            IsInvalid = False

            Dim linkWasSuccessfullySelected = Link.LorviLinLink.SelectLinkInPresentation(Nothing)

            If Not linkWasSuccessfullySelected Then IsInvalid = True
        End Sub

#End Region

        Private Sub UpdateUserFriendlyTimeIntervalSinceLastUpdate()
            ' The helper returns both the display text and how long that text stays accurate
            ' before it needs recomputing.
            Dim timeSensitiveStringDescriber = TimeHelper.GetUserFriendlyTimeSensitiveTimeText(DateTime.Now, Link.LastUpdateDate)
            UserFriendlyTimeIntervalSinceLastUpdate = timeSensitiveStringDescriber.Data

            ' For example, a lifespan of 30 seconds arms the timer for 30000 ms, and the callback
            ' runs this method again. A lifespan of 60 days (5184000000 ms) exceeds the limit, so
            ' no timer is set and the text stays until Update is called.
            If timeSensitiveStringDescriber.RemainingLifespan.TotalMilliseconds > MaximumTimeout Then Return
            _timeIntervalBetweenThenAndNowUpdateTimer.Change(timeSensitiveStringDescriber.RemainingLifespan, Timeout.InfiniteTimeSpan)
        End Sub

        Private Sub Resolve()
            ' The resolve page receives the current link, including its status, to work on the
            ' issue.
            _excelLinkManagerNavigationService.NavigateToResolvePage(Link)
        End Sub
    End Class
End Namespace
