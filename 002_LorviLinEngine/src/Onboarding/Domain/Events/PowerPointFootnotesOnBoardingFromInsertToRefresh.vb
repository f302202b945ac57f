Imports LorviLin.Common.Event

Namespace Onboarding.Domain.Events
    ''' <summary>
    ''' The user moved on from the footnote insertion message; the refresh message is shown on it.
    ''' </summary>
    Public Class PowerPointFootnotesOnBoardingFromInsertToRefresh
        Implements IEvent
    End Class
End Namespace
