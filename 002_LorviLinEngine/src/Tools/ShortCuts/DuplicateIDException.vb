' Exception raised when two distinct shortcut items share the same numeric ID.
Namespace Tools.ShortCuts
    Public Class DuplicateIDException : Inherits Exception
        Public Sub New(id As Integer)
            MyBase.New($"found two shortcuts with the same ID {id}")
        End Sub
    End Class

End Namespace
