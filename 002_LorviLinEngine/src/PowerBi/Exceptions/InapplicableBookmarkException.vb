' Adds nothing to Exception; handlers tell it apart by type alone.
Namespace PowerBi.Exceptions
Public Class InapplicableBookmarkException
    Inherits Exception
End Class
End Namespace
