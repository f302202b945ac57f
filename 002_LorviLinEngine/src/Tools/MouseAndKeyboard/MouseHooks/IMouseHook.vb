' Installs a mouse hook that calls a handler for each mouse event. The handler's return value
' decides whether the event keeps propagating or stops.
Namespace Tools.MouseAndKeyboard.MouseHooks
Friend Interface IMouseHook

    Sub Hook(handler As OnMouseEvent)
    Sub UnHook()

    Delegate Function OnMouseEvent(mouseEvent As MouseEvent) As EventActions

    Enum EventActions
        ContinuePropagation
        StopPropagation
    End Enum

End Interface
End Namespace
