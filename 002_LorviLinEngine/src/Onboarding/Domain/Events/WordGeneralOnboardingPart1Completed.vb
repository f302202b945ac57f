Imports LorviLin.Common.Event

Namespace Onboarding.Domain.Events
    ''' <summary>
    ''' The user moved past step 1 of the Word General Onboarding tour; the next step, if any, is shown on it.
    ''' </summary>
    Public Class WordGeneralOnboardingPart1Completed
        Implements IEvent
    End Class
End Namespace
