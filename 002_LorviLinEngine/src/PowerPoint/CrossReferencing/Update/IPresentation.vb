' Presentation view that lists its cross references.
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Interfaces

Namespace PowerPoint.CrossReferencing.Update
    Public Interface IPresentation
        ReadOnly Property CrossReferences As IEnumerable(Of ICrossReference)
    End Interface
End Namespace
