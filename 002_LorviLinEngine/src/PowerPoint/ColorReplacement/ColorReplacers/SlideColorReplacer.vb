' Recolors a slide by sending each shape from ShapeList, each shape of its Background range, and
' its title when HasTitle is true through the ambiguous shape replacer.
Imports LorviLin.Engine.Tools.Extensions
Imports PPT = Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ColorReplacement.ColorReplacers

    Public Class SlideColorReplacer
        Implements ISlideColorReplacer

        Private ReadOnly _ambiguousShapeColorReplacer As IAmbiguousShapeColorReplacer

        Public Sub New(ByVal ambiguousShapeColorReplacer As IAmbiguousShapeColorReplacer)
            _ambiguousShapeColorReplacer = ambiguousShapeColorReplacer
        End Sub

        Public Sub Replace(ByVal slide As PPT.Slide, ByVal colorReplacementAction As IColorReplacementAction) Implements ISlideColorReplacer.Replace
            For Each shape As PPT.Shape In slide.ShapeList()
                _ambiguousShapeColorReplacer.TryReplace(shape, colorReplacementAction)
            Next

            ' Slide.Background is a ShapeRange, so it is enumerated like ordinary shapes and its
            ' fill goes through the same dispatch.
            Dim background As PPT.ShapeRange = slide.Background

            For Each backgroundShape As PPT.Shape In background
                _ambiguousShapeColorReplacer.TryReplace(backgroundShape, colorReplacementAction)
            Next

            Dim shapes As PPT.Shapes = slide.Shapes

            If shapes.HasTitle.ToBoolean() Then
                _ambiguousShapeColorReplacer.TryReplace(shapes.Title, colorReplacementAction)
            End If
        End Sub
    End Class
End Namespace
