' Decides which shapes and paragraphs take part in bullet conversion: shapes tagged
' THINKCELLSHAPEDONOTDELETE qualify only when some paragraph shows a visible bullet, other shapes
' whenever their text is non-empty, and a text range only when its bullet is visible and is
' neither none nor numbered.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.ZalderenSpecifics
    Class ZalderenAutoSlideConverterParagraphCompatibility : Implements Paragraph.IParagraphCompatibility
        Public Function CheckShapeCompatible(shape As Shape) As Boolean Implements Paragraph.IParagraphCompatibility.CheckShapeCompatible
            Dim hasTagThinkcell As Boolean = shape.Tags.HasTag("THINKCELLSHAPEDONOTDELETE")
            If hasTagThinkcell Then
                Return ThinkCellShapeHasBullets(shape)
            Else
                Return Not String.IsNullOrEmpty(shape.Text())
            End If
        End Function

        Private Shared Function ThinkCellShapeHasBullets(shape As Shape) As Boolean
            Dim range As TextRange = shape.GetNonEmptyTextRangeOrNothing()

            ' A tagged shape with no non-empty text has no paragraphs to check and is rejected.
            If range Is Nothing Then Return False

            Dim paragraphs As List(Of TextRange) = range.ParagraphList()

            Return paragraphs.Any(Function(p) p.HasVisibleBullets())
        End Function

        Public Function CheckTextRangeCompatible(textRange As TextRange) As Boolean Implements Paragraph.IParagraphCompatibility.CheckTextRangeCompatible
            ' Visibility is checked first, then the type, so a visible numbered bullet still
            ' returns False.
            If Not textRange.HasVisibleBullets() Then Return False
            Dim bullet As BulletFormat = textRange.ParagraphFormat.Bullet
            Return bullet.Type <> PpBulletType.ppBulletNone AndAlso bullet.Type <> PpBulletType.ppBulletNumbered
        End Function
    End Class
End Namespace
