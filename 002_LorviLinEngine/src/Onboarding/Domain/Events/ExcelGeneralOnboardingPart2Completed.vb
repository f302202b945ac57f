Imports LorviLin.Common.Event

Namespace Onboarding.Domain.Events
    ''' <summary>
    ''' The user moved past step 2 of the Excel General Onboarding tour; the next step, if any, is shown on it.
    ''' </summary>
    Public Class ExcelGeneralOnboardingPart2Completed
        Implements IEvent
    End Class
End Namespace
