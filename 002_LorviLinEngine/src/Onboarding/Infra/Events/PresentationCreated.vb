Imports LorviLin.Common.Event

Namespace Onboarding.Infra.Events
    ''' <summary>
    ''' PowerPoint created a presentation.
    ''' </summary>
    Public Class PresentationCreated
        Implements IEvent
    End Class
End Namespace
