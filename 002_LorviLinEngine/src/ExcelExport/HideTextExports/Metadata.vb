' Holds a single tracking metadata entry: "Hide" when the flag is True, otherwise "Show".
Imports LorviLin.Stats.Tracking

Namespace ExcelExport.HideTextExports
Public Class Metadata
    Implements IMetadata

    Sub New(hide As Boolean)
        Metadata = {If(hide, "Hide", "Show")}
    End Sub

    Public ReadOnly Property Metadata() As String() Implements IMetadata.Metadata
End Class
End Namespace
