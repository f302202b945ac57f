Imports LorviLin.Common.Event

Namespace Word.ContextualMenu.Event
    ''' <summary>
    ''' Raised when the user selects text (two characters or more), which closes the pop-up.
    ''' </summary>
    Public Class TextSelected
        Implements IEvent
    End Class
End Namespace
