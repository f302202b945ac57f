Imports LorviLin.Common.Event

Namespace Onboarding.Infra.Events
    ''' <summary>
    ''' An agenda design was applied from the agenda wizard.
    ''' </summary>
    Public Class AgendaDesignApplied
        Implements IEvent
    End Class
End Namespace
