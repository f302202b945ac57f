' Extension that wraps any IPublisherWithParameters in the stats-tracking decorator, so callers
' can chain tracking in one call.
Imports LorviLin.Engine.LibraryV2.Publish.Publisher.Decorators
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.Publish.Publisher
    Public Module SlidePublisherExtensions

        <System.Runtime.CompilerServices.Extension>
        Public Function WithStatsTracking(publisher As IPublisherWithParameters, stat As LorviLinActions) As IPublisherWithParameters
            Return New Decorators.WithStatsTracking(publisher, stat)
        End Function
    End Module
End Namespace
