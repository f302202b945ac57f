Imports LorviLin.Common.Event

Namespace Onboarding.Infra.Events
    ''' <summary>
    ''' Word created or opened a document.
    ''' </summary>
    Public Class DocumentCreated
        Implements IEvent
    End Class
End Namespace
