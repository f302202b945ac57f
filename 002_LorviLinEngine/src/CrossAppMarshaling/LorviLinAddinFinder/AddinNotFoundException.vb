' Raised when a wrapper has no add-in object to call.
Namespace CrossAppMarshaling.LorviLinAddinFinder
    Public Class AddinNotFoundException
        Inherits Exception


    End Class
End Namespace
