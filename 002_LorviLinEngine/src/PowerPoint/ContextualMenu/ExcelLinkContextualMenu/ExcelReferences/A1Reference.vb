' Holds an Excel address in A1 style, as produced by R1C1Reference.ToA1.
Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu.ExcelReferences
Public Structure A1Reference
    Public ReadOnly Value As String

    Public Sub New(value As String)
        Me.Value = value
    End Sub
End Structure
End Namespace
