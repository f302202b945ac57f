' Turns PowerPoint shapes into extracted items that pair the live shape with a stored form from an
' injected factory, and decides which shapes are published. The full-presentation test adds
' title-placeholder and OLE-link exclusions to the full-text-search test, so anything left out of
' search is also left out of a full publish.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.LibraryV2.Publish.Extraction
Imports LorviLin.Engine.LibraryV2.Publish.Shape
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Shape
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.PowerpointToolbox.ShapeLibrary

Namespace LibraryV2.Publish.PowerPointPublisher.Shape
    Friend Class ShapesExtractor
        Private ReadOnly _storedShapeFactory As PowerpointStoredShapeFactory

        Public Sub New(storedShapeFactory As PowerpointStoredShapeFactory)
            _storedShapeFactory = storedShapeFactory
        End Sub

        ''' <summary>
        ''' Edition information is cleared on the live shape first, so the factory builds the stored
        ''' shape without it.
        ''' </summary>
        Public Function Extract(slide As MsPowerPoint.Slide, shape As MsPowerPoint.Shape) As IExtractedItem(Of IPowerpointStoredShape)
            ShapeEditionInfo.ClearEditionInformation(shape)

            Dim storedShape = _storedShapeFactory.Build(slide, shape)
            Return New ExtractedShape(shape, storedShape)
        End Function

        Public Shared Function IncludeInFullPresentationPublish(shape As MsPowerPoint.Shape) As Boolean
            Return IncludeInFullTextSearch(shape) AndAlso
                     Not ToolsPpt.IsTitlePlaceholder(shape) AndAlso
                     Not ToolsPpt.ShapeContainsOleLink(shape)
        End Function

        ''' <summary>
        ''' The visibility check only rejects msoFalse, so a shape passes when Visible is msoTrue or
        ''' any other tri-state value.
        ''' </summary>
        Public Shared Function IncludeInFullTextSearch(shape As MsPowerPoint.Shape) As Boolean
            Return Not shape.IsFooterOrHeader AndAlso
                   Not ToolsPpt.IsUnpublishablePlaceholder(shape) AndAlso
                   Not ShapeDAL.IsTocShape(shape) AndAlso
                   Not ToolsPpt.ShapeIsEmbeddedOleObject(shape) AndAlso
                   shape.Visible <> MsoTriState.msoFalse
        End Function
    End Class
End Namespace
