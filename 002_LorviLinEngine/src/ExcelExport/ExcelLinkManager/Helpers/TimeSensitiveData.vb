' Pairs a value with how long it stays valid, so callers know when to recompute it.
Namespace ExcelExport.ExcelLinkManager.Helpers
Public Class TimeSensitiveData(Of T)
    Public ReadOnly Data As T
    Public ReadOnly RemainingLifespan As TimeSpan

    Public Sub New(data As T, remainingLifespan As TimeSpan)
        Me.Data = data
        Me.RemainingLifespan = remainingLifespan
    End Sub
End Class
End Namespace
