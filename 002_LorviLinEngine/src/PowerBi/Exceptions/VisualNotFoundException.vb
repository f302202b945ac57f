' Bare Exception subclass whose type alone tells handlers the case.
Namespace PowerBi.Exceptions
Public Class VisualNotFoundException
    Inherits Exception
End Class
End Namespace
