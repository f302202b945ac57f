' Holds a state string next to a filters value of any type.
Namespace PowerBi.Model
Public Class VisualStateChanges

    Public Property State As String

    Public Property Filters As Object

End Class
End Namespace
