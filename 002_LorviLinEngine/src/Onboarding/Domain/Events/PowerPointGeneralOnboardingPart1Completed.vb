Imports LorviLin.Common.Event

Namespace Onboarding.Domain.Events
    ''' <summary>
    ''' The user moved past step 1 of the Power Point General Onboarding tour; the next step, if any, is shown on it.
    ''' </summary>
    Public Class PowerPointGeneralOnboardingPart1Completed
        Implements IEvent
    End Class
End Namespace
