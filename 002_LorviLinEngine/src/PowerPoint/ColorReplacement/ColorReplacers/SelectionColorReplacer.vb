' Routes a color action by what is selected in PowerPoint. With nothing selected or slides
' selected, the slides from SaferSlides go to the slides replacer; with shapes or text selected,
' each shape in the ShapeRange goes to the ambiguous shape replacer. Other selection types change
' nothing.
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Tools.Extensions
Imports PPT = Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ColorReplacement.ColorReplacers

    Public Class SelectionColorReplacer
        Implements ISelectionColorReplacer

        Private ReadOnly _ambiguousShapeColorReplacer As IAmbiguousShapeColorReplacer
        Private ReadOnly _slidesColorReplacer As ISlidesColorReplacer

        Public Sub New(ByVal slidesColorReplacer As ISlidesColorReplacer, ByVal ambiguousShapeColorReplacer As IAmbiguousShapeColorReplacer)
            _slidesColorReplacer = slidesColorReplacer
            _ambiguousShapeColorReplacer = ambiguousShapeColorReplacer
        End Sub

        Public Sub Replace(ByVal selection As PPT.Selection, ByVal colorReplacementAction As IColorReplacementAction) Implements ISelectionColorReplacer.Replace
            Select Case selection.Type
                Case PPT.PpSelectionType.ppSelectionNone, PPT.PpSelectionType.ppSelectionSlides
                    _slidesColorReplacer.Replace(selection.SaferSlides(), colorReplacementAction)
                ' A text selection also takes this branch, so the whole shape holding the text is
                ' recolored, not only the selected characters.
                Case PPT.PpSelectionType.ppSelectionShapes, PPT.PpSelectionType.ppSelectionText
                    selection.ShapeRange.ToEnumerable().ForEach(Sub(shape) _ambiguousShapeColorReplacer.TryReplace(shape, colorReplacementAction))
                Case Else
                    Return
            End Select
        End Sub
    End Class
End Namespace
