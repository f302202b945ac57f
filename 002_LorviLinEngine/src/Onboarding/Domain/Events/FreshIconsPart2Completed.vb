Imports LorviLin.Common.Event

Namespace Onboarding.Domain.Events
    ''' <summary>
    ''' The user moved past step 2 of the Fresh Icons tour; the next step, if any, is shown on it.
    ''' </summary>
    Public Class FreshIconsPart2Completed
        Implements IEvent
    End Class
End Namespace
