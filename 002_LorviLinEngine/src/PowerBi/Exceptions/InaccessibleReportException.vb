' Exception with no members of its own, caught by its type.
Namespace PowerBi.Exceptions
Public Class InaccessibleReportException
    Inherits Exception
End Class
End Namespace
