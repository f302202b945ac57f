Imports LorviLin.Common.Event

Namespace Onboarding.Infra.Events
    ''' <summary>
    ''' Word has started with one document open; starts the Word tour.
    ''' </summary>
    Public Class WordStarted
        Implements IEvent
    End Class
End Namespace
