' Inserts a cross reference into the selection.
Namespace PowerPoint.CrossReferencing.Common.Interfaces
    Public Interface ISelection
        Sub AddCrossReference(insertableCrossReference As IInsertableCrossReference)
    End Interface
End Namespace
