' Decorator around another publisher that records a stats action each time a publish starts.
' NotifyWhenOutdated and every other member forward unchanged to the wrapped publisher, so
' wrapping adds tracking and nothing else.
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.Publish.Publisher.Decorators
    Friend Class WithStatsTracking
        Implements IPublisherWithParameters

        ''' <summary>
        ''' The action recorded on every PublishAsync call, fixed at construction.
        ''' </summary>
        Private ReadOnly _track As LorviLinActions
        Private ReadOnly _decoratedPublisher As IPublisherWithParameters

        Public Property NotifyWhenOutdated As Boolean Implements IPublisherWithParameters.NotifyWhenOutdated
            Get
                Return _decoratedPublisher.NotifyWhenOutdated
            End Get
            Set(value As Boolean)
                _decoratedPublisher.NotifyWhenOutdated = value
            End Set
        End Property

        Public Sub New(decoratedPublisher As IPublisherWithParameters, track As LorviLinActions)
            Me._track = track
            Me._decoratedPublisher = decoratedPublisher
        End Sub

        Public Function IsOverrideUnNecessaryOrAuthorizedByUser() As Boolean Implements IPublisherWithParameters.IsOverrideUnNecessaryOrAuthorizedByUser
            Return _decoratedPublisher.IsOverrideUnNecessaryOrAuthorizedByUser()
        End Function

        Public Sub SetStorageUnitName(name As String) Implements IPublisherWithParameters.SetStorageUnitName
            _decoratedPublisher.SetStorageUnitName(name)
        End Sub

        Public Async Function PublishAsync() As Task(Of Storage.DistantUnits.IDistantStorageUnit) Implements IPublisherWithParameters.PublishAsync
            ' Tracked before the wrapped publish is awaited, so the action is counted even when
            ' that publish later fails or throws.
            StatsTracker.TrackSingleAction(_track)

            Return Await _decoratedPublisher.PublishAsync()
        End Function
    End Class
End Namespace
