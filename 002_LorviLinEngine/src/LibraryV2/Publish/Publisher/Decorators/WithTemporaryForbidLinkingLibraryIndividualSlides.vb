' Decorator that marks the selected slides as forbidden for linking while the wrapped publisher
' runs, then allows linking again. The Try/Finally pairs ForbidLinking with AllowLinking on the
' same slides, so they are released whether the publish returns or throws. The other members
' forward directly to the wrapped publisher.
Namespace LibraryV2.Publish.Publisher.Decorators
    Friend Class WithTemporaryForbidLinkingLibraryIndividualSlides
        Implements IPublisherWithParameters

        Private ReadOnly _decoratedPublisher As IPublisherWithParameters
        ''' <summary>
        ''' Enumerated by Select once for ForbidLinking and once for AllowLinking, so a lazy
        ''' sequence is evaluated twice and must yield the same slides both times.
        ''' </summary>
        Private ReadOnly _slidesThatShouldReceiveTag As IEnumerable(Of PowerPointPublisher.SlideDeck.ViewModels.SelectableSlideViewModel)
        Private ReadOnly _libraryIndividualSlideEnabling As ILibraryIndividualSlideEnabling

        Public Property NotifyWhenOutdated As Boolean Implements IPublisherWithParameters.NotifyWhenOutdated
            Get
                Return _decoratedPublisher.NotifyWhenOutdated
            End Get
            Set(value As Boolean)
                _decoratedPublisher.NotifyWhenOutdated = value
            End Set
        End Property

        Public Sub New(decoratedPublisher As IPublisherWithParameters, slidesThatShouldReceiveTag As IEnumerable(Of PowerPointPublisher.SlideDeck.ViewModels.SelectableSlideViewModel), libraryIndividualSlideEnabling As ILibraryIndividualSlideEnabling)
            Me._decoratedPublisher = decoratedPublisher
            Me._slidesThatShouldReceiveTag = slidesThatShouldReceiveTag
            Me._libraryIndividualSlideEnabling = libraryIndividualSlideEnabling
        End Sub

        Public Function IsOverrideUnNecessaryOrAuthorizedByUser() As Boolean Implements IPublisherWithParameters.IsOverrideUnNecessaryOrAuthorizedByUser
            Return _decoratedPublisher.IsOverrideUnNecessaryOrAuthorizedByUser()
        End Function

        Public Sub SetStorageUnitName(name As String) Implements IPublisherWithParameters.SetStorageUnitName
            _decoratedPublisher.SetStorageUnitName(name)
        End Sub

        Public Async Function PublishAsync() As Task(Of Storage.DistantUnits.IDistantStorageUnit) Implements IPublisherWithParameters.PublishAsync
            Try
                _libraryIndividualSlideEnabling.ForbidLinking(_slidesThatShouldReceiveTag.Select(Function(s) s.Slide))
                ' A successful publish returns from here, and the Finally block still runs before
                ' the result reaches the caller.
                Return Await _decoratedPublisher.PublishAsync()
            Catch ex As Exception
                ' Exceptions from forbidding or publishing are logged here and not rethrown;
                ' control then passes to the statement after the Try block.
                Common.Logging.Log.Error("Error while publishing in the library", ex)
            Finally
                _libraryIndividualSlideEnabling.AllowLinking(_slidesThatShouldReceiveTag.Select(Function(s) s.Slide))
            End Try

            Throw New NotSupportedException()
        End Function
    End Class
End Namespace
