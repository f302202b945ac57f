' Friend, so this bare Exception subtype is visible only within its assembly.
Namespace PowerBi.Exceptions
Friend Class UnavailablePresentationException
    Inherits Exception

End Class
End Namespace
