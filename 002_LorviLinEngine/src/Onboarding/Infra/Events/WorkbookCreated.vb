Imports LorviLin.Common.Event

Namespace Onboarding.Infra.Events
    ''' <summary>
    ''' Excel created a workbook.
    ''' </summary>
    Public Class WorkbookCreated
        Implements IEvent
    End Class
End Namespace
