' Declares no constructors, so only the parameterless one exists and the base default message
' applies.
Namespace Jsto.Exceptions
Public Class UserCancelledOperationException
    Inherits Exception
End Class
End Namespace
