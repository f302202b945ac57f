' Accepts a string only when it is non-null and holds at least one non-whitespace character.
Option Explicit On
Option Strict On

Namespace PowerpointToolbox.Tombstone.InsertEdit.ValidationRules
Public Class TextNotEmptyRule

    Public Shared Function IsValid(value As String) As Boolean
        Return value IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(value)
    End Function

End Class
End Namespace
