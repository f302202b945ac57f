' Looks up, by shape part id, an ICache wrapping an IStoredShape from library storage.
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.Shape

Namespace PowerPoint.TemplateWizard.PresentationGeneration.ShapeEdition
    Public Interface IShapePartToShape
        Function GetLibraryShape(shapePartId As String) As ICache(Of IStoredShape)
    End Interface
End Namespace
