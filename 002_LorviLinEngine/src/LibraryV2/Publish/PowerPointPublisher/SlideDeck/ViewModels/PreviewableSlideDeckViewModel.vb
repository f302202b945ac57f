' Holds the per-slide thumbnails and lock and link flags shown in the publish preview, and lets
' the view page through them one slide at a time. The list of slide view models is the shared
' state: every derived property reads the entry at the current index, so that index must stay
' within the list. Navigation goes through ScrollPreview. Parameter changes go through
' AdaptToUpdatedParameters, which replaces the list with rebuilt entries. Both then raise change
' notifications for every property that depends on the index or the entries.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows.Input
Imports LorviLin.Common.Language.Messages.LibraryV2.Publish.PublishWindow
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.UI.Preview
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace LibraryV2.Publish.PowerPointPublisher.SlideDeck.ViewModels

    Public Class PreviewableSlideDeckViewModel
        Inherits NotifyPropertyChangedBase
        Implements IPreviewableSlideDeck

        ''' <summary>
        ''' AdaptToUpdatedParameters replaces this list as a whole. Its order must match the order
        ''' of the parameters' Slides, because the rebuild pairs them by position.
        ''' </summary>
        Private _previewableSlideInformations As List(Of PreviewableSlideInformationViewModel)

        Private Const SlideDeckPreviewWidth As Integer = 328
        Private Const SlideDeckPreviewHeight As Integer = 254

        Public Sub New(previewableSlideInformations As List(Of PreviewableSlideInformationViewModel))
            _previewableSlideInformations = previewableSlideInformations
        End Sub

        Public ReadOnly Property SlidesCount As Integer _
            Implements IPreviewableSlideDeck.SlidesCount
            Get
                Return _previewableSlideInformations.Count
            End Get
        End Property

        ''' <summary>
        ''' Starts at zero and is never clamped here, so the index-based getters below need at least
        ''' one entry in the list.
        ''' </summary>
        Private _currentPreviewIndex As Integer

        Public Property CurrentPreviewIndex As Integer _
            Implements IPreviewableSlideDeck.CurrentPreviewIndex
            Get
                Return _currentPreviewIndex
            End Get
            Set
                ' Notifies only the index itself; ScrollPreview adds the notifications for the
                ' properties computed from it.
                _currentPreviewIndex = Value
                NotifyPropertyChanged(NameOf(CurrentPreviewIndex))
            End Set
        End Property

        Public ReadOnly Property CurrentPreview As Byte() _
            Implements IPreviewableSlideDeck.CurrentPreview
            Get
                ' Get source file (opened file or linked file) thumbnail if it exists
                Dim sourceFileThumbailBytes As Byte() = _previewableSlideInformations(_currentPreviewIndex).SourceThumbnail
                ' The source thumbnail is used only for a linked slide that has one. A linked
                ' slide whose source thumbnail is Nothing, or any unlinked slide, falls back to
                ' the published thumbnail.
                If Not IsCurrentLinked() OrElse sourceFileThumbailBytes Is Nothing Then
                    Return _previewableSlideInformations(_currentPreviewIndex).Thumbnail
                End If

                Return sourceFileThumbailBytes
            End Get
        End Property

        Public ReadOnly Property HasPreviousPreview As Boolean _
            Implements IPreviewableSlideDeck.HasPreviousPreview
            Get
                Return _currentPreviewIndex > 0
            End Get
        End Property

        Public ReadOnly Property HasNextPreview As Boolean _
            Implements IPreviewableSlideDeck.HasNextPreview
            Get
                ' With three slides the last index is 2, so index 2 gives 2 < 2, which is False,
                ' and index 1 gives True.
                Return _currentPreviewIndex < (_previewableSlideInformations.Count - 1)
            End Get
        End Property

        Public ReadOnly Property IsHoverable As Boolean = False _
            Implements IPreviewableSlideDeck.IsHoverable

        Public ReadOnly Property PreviewWidth As Double = SlideDeckPreviewWidth _
            Implements IPreviewableSlideDeck.PreviewWidth

        Public ReadOnly Property PreviewHeight As Double = SlideDeckPreviewHeight _
            Implements IPreviewableSlideDeck.PreviewHeight

        Public ReadOnly Property PreviousPreviewCommand As ICommand _
            Implements IPreviewableSlideDeck.PreviousPreviewCommand
            Get
                ' A new command object is built on each read; it moves back one slide by way of
                ' ScrollPreview.
                Return New ActionCommand(Sub() ScrollPreview(-1), True, "ActionCommand")
            End Get
        End Property

        Public ReadOnly Property NextPreviewCommand As ICommand _
            Implements IPreviewableSlideDeck.NextPreviewCommand
            Get
                Return New ActionCommand(Sub() ScrollPreview(1), True, "ActionCommand")
            End Get
        End Property

        Public ReadOnly Property RefreshPreviewCommand As ICommand = Nothing _
            Implements IPreviewableSlideDeck.RefreshPreviewCommand

        ''' <summary>
        ''' Adds the offset with no bounds check, so the index stays valid only if callers scroll
        ''' back while HasPreviousPreview holds and forward while HasNextPreview holds.
        ''' </summary>
        Private Sub ScrollPreview(offset As Integer)
            CurrentPreviewIndex += offset
            NotifyMutablePropertiesChanged()
        End Sub

        Public Sub AdaptToUpdatedParameters(parametersForPublishViewModelbase As ParametersForPublishViewModelBase)
            ' Each entry is rebuilt from its own previous values plus the parameters, and its
            ' position is passed so the matching parameter slide can be looked up. The current
            ' index is kept unchanged.
            _previewableSlideInformations =
                _previewableSlideInformations.Select(
                    Function(s, index) BuildPreviewableSlideInformationViewModel(s, parametersForPublishViewModelbase,
                                                                                 index)).
                ToList()

            NotifyMutablePropertiesChanged()
        End Sub

        Private Shared Function BuildPreviewableSlideInformationViewModel(
             previewableSlideInformationViewModel As PreviewableSlideInformationViewModel,
             parametersForPublishViewModel As ParametersForPublishViewModelBase,
             index As Integer) As PreviewableSlideInformationViewModel

            ' LockSlidesPushUpdates is a nullable flag. No value means the slide keeps its
            ' previous locked state, True forces lockable slides to locked, and False clears the
            ' lock for unlinked slides.
            Dim lockedIsChecked As Boolean = Not parametersForPublishViewModel.LockSlidesPushUpdates.HasValue
            Dim overriddenToLockedByUser As Boolean =
                parametersForPublishViewModel.LockSlidesPushUpdates.HasValue AndAlso
                parametersForPublishViewModel.LockSlidesPushUpdates.Value AndAlso
                previewableSlideInformationViewModel.IsLockable

            Dim isSelectedSnappingToSourceLocked As Boolean =
                previewableSlideInformationViewModel.LockedStatus AndAlso lockedIsChecked

            Dim isLockIndicatorChecked As Boolean =
                parametersForPublishViewModel.LinkDeckToSources AndAlso
                parametersForPublishViewModel.Slides(index).IsSelected

            ' Linked slides always take the source's lock. Example: an unlinked slide with the
            ' flag Nothing and previous LockedStatus True gives True. The same slide with the flag
            ' False gives False, and because the rebuilt entry stores that False, a later return
            ' to Nothing keeps it False.
            Dim lockedStatus As Boolean =
                If(
                    isLockIndicatorChecked,
                    previewableSlideInformationViewModel.IsSourceLocked,
                    If(overriddenToLockedByUser, True, isSelectedSnappingToSourceLocked))

            ' Thumbnails, IsLockable and IsSourceLocked are copied through unchanged, while the
            ' computed link state becomes the new LinkedStatus that IsCurrentLinked reads.
            Return New PreviewableSlideInformationViewModel(
                    previewableSlideInformationViewModel.Thumbnail,
                    previewableSlideInformationViewModel.SourceThumbnail,
                    lockedStatus,
                    isLockIndicatorChecked,
                    previewableSlideInformationViewModel.IsLockable,
                    previewableSlideInformationViewModel.IsSourceLocked)
        End Function

        ''' <summary>
        ''' CurrentPreviewIndex is left out because its own setter already raises its notification.
        ''' </summary>
        Private Sub NotifyMutablePropertiesChanged()
            NotifyPropertiesChanged(
                NameOf(CurrentPreview),
                NameOf(HasPreviousPreview),
                NameOf(HasNextPreview),
                NameOf(IsCurrentLocked),
                NameOf(IsCurrentLinked))
        End Sub

        Public ReadOnly Property IsCurrentLocked As Boolean _
            Implements IPreviewableSlideDeck.IsCurrentLocked
            Get
                Return _previewableSlideInformations(_currentPreviewIndex).LockedStatus
            End Get
        End Property


        Public ReadOnly Property IsCurrentLinked As Boolean _
            Implements IPreviewableSlideDeck.IsCurrentLinked
            Get
                Return _previewableSlideInformations(_currentPreviewIndex).LinkedStatus
            End Get
        End Property
    End Class

End Namespace
