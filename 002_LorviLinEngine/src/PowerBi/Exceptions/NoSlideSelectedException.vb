' Member-free Exception subtype that catch blocks can select by type.
Namespace PowerBi.Exceptions
Public Class NoSlideSelectedException
    Inherits Exception
End Class
End Namespace
