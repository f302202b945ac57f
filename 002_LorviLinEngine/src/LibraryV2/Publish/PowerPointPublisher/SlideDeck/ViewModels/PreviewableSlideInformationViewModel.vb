' Immutable record of one slide's preview, holding its published and source thumbnails plus lock,
' link and lockability flags, all fixed at construction.
Namespace LibraryV2.Publish.PowerPointPublisher.SlideDeck.ViewModels

    Public Class PreviewableSlideInformationViewModel

        Public Sub New(thumbnail As Byte(), sourceThumbnail As Byte(),
                       lockedStatus As Boolean, linkedStatus As Boolean,
                       isLockable As Boolean, isSourceLocked As Boolean)
            Me.Thumbnail = thumbnail
            Me.SourceThumbnail = sourceThumbnail
            Me.LockedStatus = lockedStatus
            Me.LinkedStatus = linkedStatus
            Me.IsLockable = isLockable
            Me.IsSourceLocked = isSourceLocked
        End Sub

        ''' <summary>
        ''' The deck view model never edits an entry; a change in parameters builds a new instance
        ''' instead.
        ''' </summary>
        Public ReadOnly Thumbnail As Byte()
        Public ReadOnly SourceThumbnail As Byte()
        Public ReadOnly LockedStatus As Boolean
        Public ReadOnly LinkedStatus As Boolean
        Public ReadOnly IsLockable As Boolean
        Public ReadOnly IsSourceLocked As Boolean

    End Class

End Namespace
