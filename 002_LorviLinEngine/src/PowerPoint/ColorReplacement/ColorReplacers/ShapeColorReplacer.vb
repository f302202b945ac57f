' Applies a color action to each colorable part of one ordinary shape: its fill, its line when
' TryGetShapeLine returns one, and its text through both the TextFrame and the TextFrame2 models.
' The action decides which parts actually change, so a fill action leaves the line and the text
' alone.
Imports LorviLin.Engine.Tools.Extensions
Imports PPT = Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ColorReplacement.ColorReplacers

    Public Class ShapeColorReplacer
        Implements IShapeColorReplacer

        Private ReadOnly _textFrameColorReplacer As ITextFrameColorReplacer
        Private ReadOnly _textFrame2ColorReplacer As ITextFrame2ColorReplacer

        Public Sub New(ByVal textFrameColorReplacer As ITextFrameColorReplacer, ByVal textFrame2ColorReplacer As ITextFrame2ColorReplacer)
            _textFrameColorReplacer = textFrameColorReplacer
            _textFrame2ColorReplacer = textFrame2ColorReplacer
        End Sub

        Public Sub Replace(ByVal shape As PPT.Shape, ByVal colorReplacementAction As IColorReplacementAction) Implements IShapeColorReplacer.Replace
            colorReplacementAction.ReplaceInFill(shape.Fill)

            Dim line As PPT.LineFormat = shape.TryGetShapeLine()
            If line IsNot Nothing Then
                colorReplacementAction.ReplaceInOutline(line)
            End If

            ' The text frame is opened only when TryHasTextFrame succeeds, and each model's
            ' HasText check keeps empty frames from being walked.
            If shape.TryHasTextFrame() Then
                Dim textFrame As PPT.TextFrame = shape.TextFrame
                If textFrame.HasText.ToBoolean() Then
                    _textFrameColorReplacer.Replace(textFrame.TextRange, colorReplacementAction)
                End If

                ' TextFrame2 is visited as well because TextFrame2ColorReplacer works on Font2
                ' underline colors, which this model exposes.
                Dim textFrame2 As PPT.TextFrame2 = shape.TextFrame2
                If textFrame2.HasText.ToBoolean() Then
                    _textFrame2ColorReplacer.Replace(textFrame2.TextRange, colorReplacementAction)
                End If
            End If
        End Sub
    End Class
End Namespace
