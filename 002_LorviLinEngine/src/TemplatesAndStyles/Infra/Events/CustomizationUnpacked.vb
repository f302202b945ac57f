Imports LorviLin.Common.Event

Namespace TemplatesAndStyles.Infra.Events
    ''' <summary>
    ''' Dispatched once a downloaded customization has been unpacked into the local folders, so the
    ''' templates and styles it brought can be taken up.
    ''' </summary>
    Public Class CustomizationUnpacked
        Implements IEvent
    End Class
End Namespace
