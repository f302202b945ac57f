Imports LorviLin.Common.Event

Namespace Onboarding.Infra.Events
    ''' <summary>
    ''' PowerPoint has opened or created its first presentation; starts the PowerPoint tours.
    ''' </summary>
    Public Class PowerPointStarted
        Implements IEvent
    End Class
End Namespace
