Imports LorviLin.Common.Event

Namespace Onboarding.Infra.Events
    ''' <summary>
    ''' A single table was selected in PowerPoint; starts the table style tour.
    ''' </summary>
    Public Class TableSelected
        Implements IEvent
    End Class
End Namespace
