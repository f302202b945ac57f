' Distinct Exception type with only the default parameterless constructor.
Namespace PowerBi.Exceptions
Public Class PageNotFoundException
    Inherits Exception
End Class
End Namespace
