' Backs the publish dialog for slides, turning the user's deck, link and lock choices into one
' concrete publisher. Four factories are injected, one for each combination of deck or individual
' slides with linked or unlinked publishing. GetPublisher picks among them and wraps the result
' with a stats action chosen by GetCorrespondingStat. Changing PublishAsDeck refreshes the
' locked-slides value in the base class and re-raises CanLock, because locking is offered only
' when publishing individual slides.
Imports LorviLin.Common.Language.Messages.LibraryV2.Publish
Imports LorviLin.Engine.LibraryV2.Helpers.Conventions
Imports LorviLin.Engine.LibraryV2.Publish.Publisher
Imports LorviLin.Engine.PowerPoint.TOCV3.Objects.TitleSlide
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.Publish.PowerPointPublisher.SlideDeck.ViewModels

    Public Class ParametersForPublishViewModel
        Inherits ParametersForPublishViewModelBase

        Private ReadOnly _linkedDeckSlidePublisherFactory As SlidePublisherFactory
        Private ReadOnly _slideDeckSlidePublisherFactory As SlidePublisherFactory
        Private ReadOnly _individualSlidesSlidePublisherFactory As SlidePublisherFactory
        Private ReadOnly _individualLinkedSlidesSlidePublisherFactory As SlidePublisherFactory
        Private _publishAsDeck As Boolean

        Public Sub New(linkedDeckSlidePublisherFactory As SlidePublisherFactory,
                       slideDeckSlidePublisherFactory As SlidePublisherFactory,
                       individualSlidesSlidePublisherFactory As SlidePublisherFactory,
                       individualLinkedSlidesSlidePublisherFactory As SlidePublisherFactory,
                       slideRange As Microsoft.Office.Interop.PowerPoint.SlideRange,
                       libraryIndividualSlideEnabling As ILibraryIndividualSlideEnabling,
                       titleSlideService As ITitleSlideService,
                       officeVersionAllowsLocking As Boolean)
            MyBase.New(slideRange, libraryIndividualSlideEnabling, titleSlideService, officeVersionAllowsLocking)
            _linkedDeckSlidePublisherFactory = linkedDeckSlidePublisherFactory
            _slideDeckSlidePublisherFactory = slideDeckSlidePublisherFactory
            _individualSlidesSlidePublisherFactory = individualSlidesSlidePublisherFactory
            _individualLinkedSlidesSlidePublisherFactory = individualLinkedSlidesSlidePublisherFactory
            ' A multi-slide selection starts in deck mode; going through the setter also refreshes
            ' the lock state and raises CanLock, since the field starts as False.
            If HaveMoreThanOneSlideSelected Then
                PublishAsDeck = True
            End If
        End Sub

        Public Overrides ReadOnly Property LockCheckBoxLabel As String = PublishWindow.LockSlides

        Public Overrides ReadOnly Property CanLock As Boolean
            Get
                If Not OfficeVersionAllowsLocking Then
                    Return False
                ElseIf PublishAsDeck Then
                    Return False
                Else
                    ' Individual publishing can lock when some slide is lockable and linking is
                    ' not in effect. For example, lockable and linkeable slides with
                    ' LinkDeckToSources True give False, while the same slides with it False give
                    ' True.
                    Return AreAnyLockableSlides AndAlso (Not AreAnyLinkeableSlides OrElse Not LinkDeckToSources)
                End If
            End Get
        End Property

        Public Overrides Property PublishAsDeck As Boolean
            Get
                Return _publishAsDeck
            End Get
            Set(value As Boolean)
                ' The guard skips the lock update and the change notifications when the same value
                ' is assigned again.
                If _publishAsDeck <> value Then
                    _publishAsDeck = value
                    UpdateLockedSlidesValue()
                    ' CanLock is raised together with PublishAsDeck because its getter reads
                    ' PublishAsDeck.
                    NotifyPropertiesChanged(NameOf(PublishAsDeck), NameOf(CanLock))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Should be private, but has to be internal to access from unit
        ''' </summary>
        Friend Function GetPublisher() As IPublisherWithParameters
            ' The stat is chosen once, up front, so every branch wraps its publisher with the same
            ' action.
            Dim stat As LorviLinActions = GetCorrespondingStat()
            Dim pres As Microsoft.Office.Interop.PowerPoint.Presentation = Engine.PowerPoint.Application.TryGetActivePresentation()
            ' The two flags select exactly one of the four factories; only deck plus link goes
            ' through the base helper that temporarily forbids linking library individual slides.
            If Not PublishAsDeck AndAlso LinkDeckToSources Then
                Return GetPublisherFromFactory(_individualLinkedSlidesSlidePublisherFactory, pres).WithStatsTracking(stat)
            ElseIf Not PublishAsDeck AndAlso Not LinkDeckToSources Then
                Return GetPublisherFromFactory(_individualSlidesSlidePublisherFactory, pres).WithStatsTracking(stat)
            ElseIf PublishAsDeck AndAlso Not LinkDeckToSources Then
                Return GetPublisherFromFactory(_slideDeckSlidePublisherFactory, pres).WithStatsTracking(stat)
            Else
                Return WithTemporaryForbidLinkingLibraryIndividualSlides(_linkedDeckSlidePublisherFactory, pres).WithStatsTracking(stat)
            End If
        End Function

        Private Function GetCorrespondingStat() As LorviLinActions
            ' Checks run in priority order, and locking wins over linking. A locked individual
            ' publish reports PPT_PublishLockSlide, and any linked publish, deck or not, reports
            ' the linked-deck action.
            If LockSlidesPushUpdates Then
                Return LorviLinActions.PPT_PublishLockSlide
            ElseIf LinkDeckToSources Then
                Return LorviLinActions.LibPublishSelectedSlidesAsLinkedDeck
            ElseIf Not PublishAsDeck AndAlso Not LinkDeckToSources AndAlso LockSlidesPushUpdates = False Then
                Return LorviLinActions.PPT_PublishAdvancedSlideInd
            ElseIf PublishAsDeck AndAlso Not LinkDeckToSources AndAlso LockSlidesPushUpdates = False Then
                Return LorviLinActions.PPT_PublishAdvancedDeck
            Else
                LorviLin.Common.Logging.Log.Error("No corresponding stat found. Back to normal publish stats.")
                Return If(PublishAsDeck, LorviLinActions.LibPublishSelectedSlidesAsLinkedDeck, LorviLinActions.LibPublishSelectedSlides)
            End If
        End Function

    End Class

End Namespace
