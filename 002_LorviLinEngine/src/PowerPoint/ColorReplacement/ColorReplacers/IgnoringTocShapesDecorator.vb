' Wraps another shape replacer and skips every shape for which ShapeDAL.IsTocShape returns True,
' passing all other shapes on unchanged. Because it implements the same interface, it can be
' placed in front of the ambiguous replacer wherever that is injected.
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports PPT = Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ColorReplacement.ColorReplacers

    Public Class IgnoringTocShapesDecorator
        Implements IAmbiguousShapeColorReplacer

        Private ReadOnly _decorated As IAmbiguousShapeColorReplacer

        Public Sub New(ByVal decorated As IAmbiguousShapeColorReplacer)
            _decorated = decorated
        End Sub

        Public Sub TryReplace(ByVal shape As PPT.Shape, ByVal colorReplacementAction As IColorReplacementAction) Implements IAmbiguousShapeColorReplacer.TryReplace
            If ShapeDAL.IsTocShape(shape) Then
                Return
            End If

            _decorated.TryReplace(shape, colorReplacementAction)
        End Sub
    End Class
End Namespace
