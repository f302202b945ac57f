' Carries no data beyond Exception; its type alone names the case.
Namespace PowerBi.Exceptions
Public Class MissingPresentationException
    Inherits Exception
End Class
End Namespace
