Imports LorviLin.Common.Event

Namespace Onboarding.Domain.Events
    ''' <summary>
    ''' The user moved past step 2 of the Excel Link Evolution tour; the next step, if any, is shown on it.
    ''' </summary>
    Public Class ExcelLinkEvolutionPart2Completed
        Implements IEvent
    End Class
End Namespace
