' Exception raised when two shortcuts with set keys share the same modifier and key string, naming
' both IDs.
Namespace Tools.ShortCuts
    Public Class DuplicateKeyCombinationException : Inherits Exception
        Public Sub New(id1 As Integer, id2 As Integer, modifier As Modifier, key As String)
            MyBase.New($"found two shortcuts with ID {id1} and {id2} with the same key combination ({modifier}, {key})")
        End Sub
    End Class
End Namespace
