' Builds the list of candidate areas (containers) that the selected shapes can be arranged into,
' with one view model per container holding its thumbnail. RefreshContainerListAndSelect rebuilds
' the list from the current selection and slide. It then reselects an area similar to the previous
' one, or else the first area. Changing the selected area runs the refresh-solutions callback.
' Only the first six areas stay visible until the list is expanded. Each area's hover commands
' draw or close one shared rectangle preview on the slide.
Imports Microsoft.Office.Interop
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.Powerpoint
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.UI.WPF


Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.UI
    Public Class AreasViewModel
        Inherits NotifyPropertyChangedBase

        ''' <summary>
        ''' Areas past this count are hidden while the list is collapsed; with 8 areas, the last 2
        ''' are hidden and HasExtraAreas is True.
        ''' </summary>
        Const AreasLimitBeforeExtra As Integer = 6
        ''' <summary>
        ''' Shared across instances so the static HideHighlight can close whichever preview is open.
        ''' </summary>
        Private Shared _rectangleHighlight As MultiRectanglePreview
        Public Property Areas As ObservableCollection(Of AreaViewModel)
        Private ReadOnly _advancedSettingsViewModel As AdvancedSettingsViewModel
        Private ReadOnly _refreshSolutionsAction As Action
        Private ReadOnly _selectionChangeListener As SelectionChangeListener

        Private _selectedArea As AreaViewModel
        Public Property SelectedArea As AreaViewModel
            Get
                Return _selectedArea
            End Get
            Set (value As AreaViewModel)
                If _selectedArea Is value Then Return
                _selectedArea = value

                Me._refreshSolutionsAction.Invoke()
                NotifyPropertyChanged("SelectedArea")
            End Set
        End Property

        Public ReadOnly Property HasExtraAreas As Boolean
            Get
                Return Areas.Count > AreasLimitBeforeExtra
            End Get
        End Property

        Private _showExtraAreas As Boolean
        Public Property ShowExtraAreas As Boolean
            Get
                Return _showExtraAreas
            End Get
            Private Set (value As Boolean)
                If _showExtraAreas = value Then Return
                _showExtraAreas = value

                ' DisplayAreaButton is derived from ShowExtraAreas, so both changes are raised
                ' together.
                NotifyPropertiesChanged({ "ShowExtraAreas", "DisplayAreaButton" })
                ShowAreas()
            End Set
        End Property

        Public ReadOnly Property DisplayAreaButton As String
            Get
                Return If(ShowExtraAreas, Messages.PowerPoint.ShapeManipulation.Organizer.DisplayLess, Messages.PowerPoint.ShapeManipulation.Organizer.DisplayMore)
            End Get
        End Property

        Public Property ChangeExtraAreasVisibilityCommand As ICommand = New ActionCommand(AddressOf ChangeExtraAreasVisibility, True, "Arrange Area change extra areas visibility")

        Public Sub New(advancedSettingsViewModel As AdvancedSettingsViewModel, refreshSolutionsAction As Action, selectionChangeListener As SelectionChangeListener)
            Me._advancedSettingsViewModel = advancedSettingsViewModel
            Me._refreshSolutionsAction = refreshSolutionsAction
            Me._selectionChangeListener = selectionChangeListener

            Areas = New ObservableCollection(Of AreaViewModel)
        End Sub

        ''' <summary>
        ''' Called after the list changes: new AreaViewModel instances start visible, so the list is
        ''' collapsed and hiding is re-applied.
        ''' </summary>
        Private Sub RefreshAreasVisibility()
            NotifyPropertyChanged("HasExtraAreas")
            ' If the list is already collapsed the setter returns early without calling ShowAreas,
            ' hence the explicit call below.
            ShowExtraAreas = False
            ShowAreas()
        End Sub

        ''' <summary>
        ''' Collapsing only sets IsHidden on areas past the limit; expanding clears it on every
        ''' area.
        ''' </summary>
        Private Sub ShowAreas()
            If ShowExtraAreas Then
                Areas.ForEach(Sub(a) a.IsHidden = False)
            Else
                Areas.Skip(AreasLimitBeforeExtra).ForEach(Sub(a) a.IsHidden = True)
            End If
        End Sub

        Private Sub ChangeExtraAreasVisibility()
            ShowExtraAreas = Not ShowExtraAreas
            ShowAreas()
        End Sub

        Public Sub RefreshContainerListAndSelect(selectedShapes As List(Of MsPowerPoint.Shape), slide As MsPowerPoint.Slide, presentation As MsPowerPoint.Presentation, ignoreBoundingBox As Boolean)
            ' The current area is captured before the list is cleared so that a similar container
            ' can be reselected; on the first call there is none, and Nothing is passed to the
            ' match.
            Dim selectedContainer As AreaViewModel = SelectedArea
            RefreshContainerList(selectedShapes, slide, presentation, ignoreBoundingBox)
            ' The list now holds new instances, so this assignment always differs from the old
            ' value and the refresh callback runs.
            SelectedArea = GetMatchingContainerOrFirstContainer(selectedContainer?.Container)
        End Sub

        Private Sub RefreshContainerList(selectedShapes As List(Of MsPowerPoint.Shape), slide As MsPowerPoint.Slide, presentation As MsPowerPoint.Presentation, ignoreBoundingBox As Boolean)
            ' The third argument is True only when the margin mode is MarginsText.
            Dim containers As List(Of Container) = Container.GetPotentialContainers(selectedShapes, slide, _advancedSettingsViewModel.MarginMode = ArrangeMarginModes.MarginsText, ignoreBoundingBox)
            Areas.Clear()
            ' One thumbnail creator is built for the whole container list and reused for each
            ' area.
            Dim thumbnailCreator As New AreaThumbnailCreator(presentation, containers)
            ' Each area gets a callback bound to this presentation, so its hover command can draw
            ' the preview without holding the presentation itself.
            containers.ForEach(Sub(c) Areas.Add(New AreaViewModel(c, thumbnailCreator.GetThumbnail(c), Sub(r) ShowHighlight(r, presentation))))

            RefreshAreasVisibility()
        End Sub

        Public Function GetMatchingContainerOrFirstContainer(containerToMatch As Container) As AreaViewModel
            Dim matchingContainer As AreaViewModel = Areas.FirstOrDefault(Function(a) a.Container.IsSimilar(containerToMatch))
            ' Areas must be non-empty here, since First throws on an empty list.
            If matchingContainer Is Nothing Then matchingContainer = Areas.First()

            Return matchingContainer
        End Function

        Private Sub ShowHighlight(rectangle As RectangleWithRotation, presentation As MsPowerPoint.Presentation)
            ' Any open preview is closed first, so at most one highlight exists at a time.
            HideHighlight()
            Dim selectionChangeWasIgnored As Boolean = False
            _rectangleHighlight = New MultiRectanglePreview()

            _rectangleHighlight.Show(New List(Of RectangleWithRotation) From { rectangle }, presentation, selectionChangeWasIgnored)

            ' Show sets this flag through its argument; when it is True, the listener is told to
            ' ignore the next selection change.
            If selectionChangeWasIgnored Then
                _selectionChangeListener.IgnoreNextSelectionChange()
            End If
        End Sub

        Public Shared Sub HideHighlight()
            ' Does nothing before any preview has been shown.
            _rectangleHighlight?.Close()
        End Sub

        Public Sub KeepOnlySelectedArea()
            ' ToList takes a snapshot so the collection is not modified while it is being
            ' enumerated.
            For Each area In Areas.Where(Function(a) a IsNot SelectedArea).ToList()
                Areas.Remove(area)
            Next

            RefreshAreasVisibility()
        End Sub
    End Class

    ''' <summary>
    ''' Wraps one container with its thumbnail, and its hover commands show or hide the highlight
    ''' for it; IsHidden controls whether the area appears in the collapsed list.
    ''' </summary>
    Public Class AreaViewModel
        Inherits NotifyPropertyChangedBase

        Private ReadOnly _showHighlightCallback As Action(Of RectangleWithRotation)
        Private _isHidden As Boolean

        Public ReadOnly Property Container As Container
        Public ReadOnly Property Thumbnail As Windows.Media.Imaging.BitmapImage

        Public Property IsHidden As Boolean
            Get
                Return _isHidden
            End Get
            Set (value As Boolean)
                If _isHidden = value Then Return
                _isHidden = value

                NotifyPropertyChanged("IsHidden")
            End Set
        End Property

        Public Property ShowHighlightCommand As ICommand = New ActionCommand(AddressOf ShowHighlight, True, "Arrange Area show preview")
        Public Property HideHighlightCommand As ICommand = New ActionCommand(AddressOf HideHighlight, True, "Arrange Area hide preview")

        Public Sub New(container As Container, thumbnail As Windows.Media.Imaging.BitmapImage, showHighlightCallback As Action(Of RectangleWithRotation))
            Me.Container = container
            Me._showHighlightCallback = showHighlightCallback
            Me.Thumbnail = thumbnail
        End Sub

        Private Sub ShowHighlight()
            ' The rectangle is read from the container on each hover, and drawing is left to the
            ' callback supplied by AreasViewModel.
            Dim r As RectangleWithRotation = Container.GetRectangleWithRotation()
            _showHighlightCallback.Invoke(r)
        End Sub

        Private Shared Sub HideHighlight()
            ' Closes the shared preview, whichever area drew it.
            AreasViewModel.HideHighlight()
        End Sub
    End Class
End Namespace
