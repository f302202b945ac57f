' No members added; its type is what callers catch on.
Namespace PowerBi.Exceptions
Public Class ShapeNotFoundException
    Inherits Exception
End Class
End Namespace
