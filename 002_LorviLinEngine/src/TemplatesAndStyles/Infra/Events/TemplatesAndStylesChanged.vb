Imports LorviLin.Common.Event

Namespace TemplatesAndStyles.Infra.Events
    ''' <summary>
    ''' Dispatched by TemplatesAndStylesChangeHandler.DispatchEventIfNeeded when templates or styles
    ''' were signalled out of date since the last dispatch.
    ''' </summary>
    Public Class TemplatesAndStylesChanged
        Implements IEvent
    End Class
End Namespace
