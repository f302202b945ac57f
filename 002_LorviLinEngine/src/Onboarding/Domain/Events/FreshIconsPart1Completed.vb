Imports LorviLin.Common.Event

Namespace Onboarding.Domain.Events
    ''' <summary>
    ''' The user moved past step 1 of the Fresh Icons tour; the next step, if any, is shown on it.
    ''' </summary>
    Public Class FreshIconsPart1Completed
        Implements IEvent
    End Class
End Namespace
