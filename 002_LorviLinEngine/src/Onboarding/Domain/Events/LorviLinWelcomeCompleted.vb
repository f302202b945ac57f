Imports LorviLin.Common.Event

Namespace Onboarding.Domain.Events
    ''' <summary>
    ''' The user moved past the last step of the LorviLin welcome tour; the next step, if any, is shown on it.
    ''' </summary>
    Public Class LorviLinWelcomeCompleted
        Implements IEvent
    End Class
End Namespace
