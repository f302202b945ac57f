' Carries back to the caller whether a prepare run succeeded.
Namespace ExcelToolbox.Modeling.Prepare
Public Class PrepareResult
    Public Sub New(isSucceeded As Boolean)
        Me.IsSucceeded = isSucceeded
    End Sub

    Public ReadOnly Property IsSucceeded As Boolean
End Class
End Namespace
