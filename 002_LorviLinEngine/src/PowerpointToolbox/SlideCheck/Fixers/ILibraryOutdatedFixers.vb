' Fixers that bring library content in a presentation up to date with its cached library copy, one
' for a whole slide and one for a single shape. Each fixer keeps the cache entry it was built
' with: Fix writes that cached version into the presentation and records a usage statistic,
' ImageSource points at the cached thumbnail on disk, Context states when the library item was
' last modified, and Focuser builds the highlighting that shows the user where the problem is.
Imports LorviLin.Common.Language.Messages.PowerPoint.SlideCheck
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.LibraryV2.Storage
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Focusers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup
Imports LorviLin.Stats.Tracking

Namespace PowerpointToolbox.SlideCheck.Fixers
    Friend Class LibrarySlideV2OutdatedFixer
        Implements ILibraryOutdatedFixer

        Private ReadOnly _cachedSlideDeck As ICache(Of IStoredSlideDeck)
        Private ReadOnly _isLinkedSlide As Boolean
        Private ReadOnly _attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer
        Private ReadOnly _slideLocation As ILocation
        Private ReadOnly _slideToReplace As ISlideAdapter

        Private _libraryItemTooltipFocuser As LibraryItemTooltipFocuser

        Public Sub New(slideLocation As ILocation, cachedSlideDeck As ICache(Of IStoredSlideDeck), isLinkedSlide As Boolean, attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer)
            _slideLocation = slideLocation
            _cachedSlideDeck = cachedSlideDeck
            _isLinkedSlide = isLinkedSlide
            _attachedPopupWindowDisplayer = attachedPopupWindowDisplayer
            ' The slide is read once here, so Fix acts on the slide the location pointed at when
            ' the fixer was built.
            _slideToReplace = slideLocation.Slide
        End Sub

        Public Sub Fix() Implements IFixer.Fix
            ' With no slide captured there is nothing to update, and no statistic is recorded.
            If _slideToReplace Is Nothing Then
                Return
            End If

            ' Linked slides record two actions, this slide action and the deck action below; other
            ' slides record only the deck action.
            If _isLinkedSlide Then
                StatsTracker.TrackSingleAction(LorviLinActions.PPTFixOutdatedSlideWarning)
            End If

            StatsTracker.TrackSingleAction(LorviLinActions.PPTFixOutdatedSlideDeckWarning)

            ' Replaces the slide at its current index in its presentation with the cached slide
            ' deck content.
            _slideToReplace.Presentation.UpdateLibrarySlide(_slideToReplace.Index, _cachedSlideDeck)
        End Sub

        Public ReadOnly Property ImageSource As String Implements ILibraryOutdatedFixer.ImageSource
            Get
                ' The deck thumbnail is the thumbnail of its first sub-item, resolved inside the
                ' cache's local folder.
                Return IO.Path.Combine(_cachedSlideDeck.CachedStorageUnit.LocalFolder.FullName, _cachedSlideDeck.StoredItem.SubItems.First.ThumbnailFileName)
            End Get
        End Property

        Public ReadOnly Property Context As String Implements IFixer.Context
            Get
                Return String.Format(SolutionContext.LibraryItemOutdated, _cachedSlideDeck.StoredItem.LastModificationDate.ToLocalDisplayableTime())
            End Get
        End Property

        Public ReadOnly Property Focuser As IFocuser Implements IFixer.Focuser
            Get
                If _libraryItemTooltipFocuser Is Nothing Then
                    ' Created on first access and then reused, so repeated Focuser calls share one
                    ' tooltip focuser, while the outer Focuser is new each time.
                    _libraryItemTooltipFocuser = New LibraryItemTooltipFocuser(_cachedSlideDeck, _attachedPopupWindowDisplayer)
                End If

                Return New Focuser(_slideLocation, _libraryItemTooltipFocuser)
            End Get
        End Property
    End Class

    Friend Class LibraryShapeV2OutdatedFixer
        Implements ILibraryOutdatedFixer

        Private ReadOnly _shapeLocation As IShapeLocation
        Private ReadOnly _cachedShape As ICache(Of IStoredItem)
        Private ReadOnly _attachedWindowPopupDisplayer As AttachedPopupWindowDisplayer

        Private _libraryItemTooltipFocuser As LibraryItemTooltipFocuser

        Public Sub New(shapeLocation As IShapeLocation, cachedShape As ICache(Of IStoredItem), attachedWindowPopupDisplayer As AttachedPopupWindowDisplayer)
            _shapeLocation = shapeLocation
            _cachedShape = cachedShape
            _attachedWindowPopupDisplayer = attachedWindowPopupDisplayer
        End Sub

        Public Sub Fix() Implements IFixer.Fix
            ' The shape is replaced before the action is tracked, so if the replacement throws, no
            ' statistic is recorded.
            _shapeLocation.Shape.ReplaceBy(_cachedShape)
            StatsTracker.TrackSingleAction(LorviLinActions.PPTFixOutdatedShapeWarning)
        End Sub

        Public ReadOnly Property ImageSource As String Implements ILibraryOutdatedFixer.ImageSource
            Get
                Return IO.Path.Combine(_cachedShape.CachedStorageUnit.LocalFolder.FullName, _cachedShape.StoredItem.ThumbnailFileName)
            End Get
        End Property

        Public ReadOnly Property Context As String Implements IFixer.Context
            Get
                Return String.Format(SolutionContext.LibraryItemOutdated, _cachedShape.StoredItem.LastModificationDate.ToLocalDisplayableTime)
            End Get
        End Property

        Public ReadOnly Property Focuser As IFocuser Implements IFixer.Focuser
            Get
                ' Rebuilt on every access, unlike the tooltip focuser kept in the field; it
                ' outlines this single shape location.
                Dim overlayRectangleFocuser = New OverlayRectanglesFocuser({_shapeLocation})

                If _libraryItemTooltipFocuser Is Nothing Then
                    _libraryItemTooltipFocuser = New LibraryItemTooltipFocuser(_cachedShape, _attachedWindowPopupDisplayer)
                End If

                Return New Focuser(_shapeLocation, overlayRectangleFocuser, _libraryItemTooltipFocuser)
            End Get
        End Property
    End Class
End Namespace
