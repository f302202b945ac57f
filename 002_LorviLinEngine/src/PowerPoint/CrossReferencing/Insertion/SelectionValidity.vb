' Outcomes of checking a selection for cross-reference insertion.
Namespace PowerPoint.CrossReferencing.Insertion
    Public Enum SelectionValidity
        Valid
        NoText
        WithinHyperlink
        InvalidView
    End Enum
End Namespace
