' Plain Exception subclass, recognised by type rather than by message.
Namespace PowerBi.Exceptions
Public Class ReadonlyPresentationException
    Inherits Exception
End Class
End Namespace
