' A bare Exception subtype, used to signal one case by type.
Namespace PowerBi.Exceptions
Public Class InvalidSelectionException
    Inherits Exception
End Class
End Namespace
