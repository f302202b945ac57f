Imports LorviLin.Common.Event

Namespace Word.ContextualMenu.Event
    ''' <summary>
    ''' Raised just before a paste into the document, so that the inline shapes and the selection
    ''' can be noted and compared afterwards.
    ''' </summary>
    Public Class BeforePaste
        Implements IEvent
    End Class
End Namespace
