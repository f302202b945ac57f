' Applies a font taken from a reference shape to the selected text, paragraph by paragraph.
' ApplyTo pastes the style's serialized shape onto the active slide as the reference, reads the
' font of its first paragraph, applies it to the selection and then deletes the pasted shape.
' ApplyMasterFormatTo uses the master's main placeholder as the reference and leaves it in place.
' Preview is not supported and only logs an error.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.SelectionWrapping
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.Formatting
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI.Serialization.PptSerialization
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.ShapeManipulation.ShapeStyles.StyleApplier
Class TextRangeStyleApplier
    Implements IStyleApplier,
               IMasterFormatApplier

    ''' <summary>
    ''' Stays Nothing when the parameterless constructor is used, and ApplyTo reads ShapeData from
    ''' it.
    ''' </summary>
    Private ReadOnly _shapeStyle As IShapeStyle

    Public Sub New()
    End Sub

    Public Sub New(shapeStyle As IShapeStyle)
        _shapeStyle = shapeStyle
    End Sub

    Public Sub ApplyPreviewTo(selection As Microsoft.Office.Interop.PowerPoint.Selection) Implements IStyleApplier.ApplyPreviewTo
        Log.[Error]("Cannot preview TextRange style application", Nothing)
    End Sub

    Public Sub ApplyTo(selection As Microsoft.Office.Interop.PowerPoint.Selection) Implements IStyleApplier.ApplyTo
        Dim selectedText = selection.TextRange
        ' The active window's slide receives the temporary reference shape pasted below.
        Dim slide = CType(selectedText.Application.ActiveWindow.View.Slide, Microsoft.Office.Interop.PowerPoint.Slide)

        Dim referenceShape = PptShapeSerializer.DeserializeAndPaste(slide, _shapeStyle.ShapeData)
        ApplyShapeFirstFontToText(selectedText, referenceShape)
        ' Removes the temporary reference shape once its font has been read and applied.
        referenceShape.Delete()
    End Sub

    Private Shared Sub ApplyShapeFirstFontToText(selectedText As Microsoft.Office.Interop.PowerPoint.TextRange, referenceShape As Microsoft.Office.Interop.PowerPoint.Shape)
        Dim referenceFont = GetShapeFirstFont(referenceShape)
        ' A reference without text, or a Nothing reference, leaves the selected text unchanged.
        If referenceFont Is Nothing Then
            Return
        End If

        ApplyFontToSelectedText(selectedText, referenceFont)
    End Sub

    Private Shared Function GetShapeFirstFont(shape As Microsoft.Office.Interop.PowerPoint.Shape) As Microsoft.Office.Interop.PowerPoint.Font
        Dim textRange = shape?.TextFrame?.TextRange
        If textRange Is Nothing Then
            Return Nothing
        End If

        ' Falls back to the font of the whole range when there are no paragraphs. Otherwise it
        ' uses paragraph 1 (1-based), so later paragraphs of the reference are ignored.
        If textRange.Paragraphs() Is Nothing OrElse textRange.Paragraphs().Count < 1 Then
            Return textRange.Font
        End If

        Return textRange.Paragraphs(1).Font
    End Function

    Public Shared Sub ApplyFontToSelectedText(selectedText As Microsoft.Office.Interop.PowerPoint.TextRange, referenceFont As Microsoft.Office.Interop.PowerPoint.Font)
        ' The reference font is converted once into a serializable FontStyle and then applied to
        ' each paragraph of the selection separately.
        Dim fontStyle = TableStyles.Styles.Serializable.FontStyle.From(referenceFont, New TableStyles.Creators.ColorStyleCreator)
        For Each paraTextRange As Microsoft.Office.Interop.PowerPoint.TextRange In selectedText.Paragraphs()
            fontStyle.ApplyAndForceFontEmphasis(paraTextRange.Font)
        Next paraTextRange
    End Sub

    Public Sub ApplyMasterFormatTo(selectionRanges As ISelectionRangesWrapper) Implements IMasterFormatApplier.ApplyMasterFormatTo
        ' May return Nothing, in which case GetShapeFirstFont's null-conditional chain yields
        ' Nothing and the text is left as it is.
        Dim referenceShape = MasterFormat.GetMasterMainPlaceHolderOrNothing(Nothing)
        Dim selectedText = selectionRanges.TextRange
        ApplyShapeFirstFontToText(selectedText, referenceShape)
    End Sub
End Class
End Namespace
