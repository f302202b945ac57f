Imports LorviLin.Common.Event

Namespace Onboarding.Infra.Events
    ''' <summary>
    ''' Excel has started with a workbook open; starts the Excel tours.
    ''' </summary>
    Public Class ExcelStarted
        Implements IEvent
    End Class
End Namespace
