' Exception subtype without members, distinguished from others only by type.
Namespace PowerBi.Exceptions
Public Class VisualNotDetectedException
    Inherits Exception
End Class
End Namespace
