' Captures the formatting of one PowerPoint paragraph as a snapshot and later writes it onto other
' paragraphs. BuildFromTextRanges reads the bullet, font, indent level, spacing and alignment from
' the classic TextRange. It reads the two indents from the Office TextRange2 view of the same
' paragraph, so both views must be passed together. ApplyTo and ApplyNumberingTo both go through
' ApplyParagraph. They differ only in whether the stored bullet or a numbered bullet type ends up
' on the target.
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Creators
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
Imports LorviLin.Engine.Tools.Extensions
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.DynamicParts.TextParts

   Public Class Paragraph

      Private ReadOnly Property FontStyle As FontStyle

      Private ReadOnly Property Bullet As Bullet

      Private ReadOnly Property IndentLevel As Integer

      Private ReadOnly Property SpaceAfter As Single

      Private ReadOnly Property SpaceBefore As Single

      Private ReadOnly Property SpaceWithin As Single

      Private ReadOnly Property FirstLineIndent As Single
      Private ReadOnly Property LeftIndent As Single

      Private ReadOnly Property Alignment As PpParagraphAlignment

      ''' <summary>
      ''' Private, so instances come only from BuildFromTextRanges. Spacing and alignment come from
      ''' the classic ParagraphFormat, while the indents come from the TextRange2 ParagraphFormat.
      ''' </summary>
      Private Sub New(bullet As Bullet, textRangeIndentLevel As Integer, textRangeFont As Font, textRangeParagraphFormat As ParagraphFormat, textRangeParagraphFormat2 As Microsoft.Office.Core.ParagraphFormat2)

         _Bullet = bullet
         Dim colorStyleCreator As New ColorStyleCreator()
         Dim fontStyleCreator As New FontStyleCreator(colorStyleCreator)
         _FontStyle = fontStyleCreator.CreateFrom(textRangeFont)

         _IndentLevel = textRangeIndentLevel

         _SpaceAfter = textRangeParagraphFormat.SpaceAfter
         _SpaceBefore = textRangeParagraphFormat.SpaceBefore
         _SpaceWithin = textRangeParagraphFormat.SpaceWithin
         _Alignment = textRangeParagraphFormat.Alignment

         ' The classic ParagraphFormat argument is not read for these two values; only the
         ' TextRange2 side supplies them.
         _FirstLineIndent = textRangeParagraphFormat2.FirstLineIndent
         _LeftIndent = textRangeParagraphFormat2.LeftIndent

      End Sub

      Public Shared Function BuildFromTextRanges(textRange As TextRange, textRange2 As Microsoft.Office.Core.TextRange2) As Paragraph
         Dim bullet As New Bullet(textRange.ParagraphFormat.Bullet)
         Dim font = textRange.Font
         Dim indentLevel = textRange.IndentLevel
         Dim paragraphFormat = textRange.ParagraphFormat
         Dim paragraphFormat2 = textRange2.ParagraphFormat
         Dim result As New Paragraph(bullet, indentLevel, font, paragraphFormat, paragraphFormat2)

         Return result
      End Function

      Public Sub ApplyTo(paragraphTextRange As TextRange, paragraphTextRange2 As Microsoft.Office.Core.TextRange2)
         Bullet.ApplyTo(paragraphTextRange.ParagraphFormat.Bullet)
         ApplyParagraph(paragraphTextRange, paragraphTextRange2)
      End Sub

      ''' <summary>
      ''' Unlike ApplyTo, the stored Bullet is never applied here. The bullet type is forced to
      ''' numbered after the shared settings, so a template paragraph with a plain bullet still
      ''' produces a numbered item.
      ''' </summary>
      Public Sub ApplyNumberingTo(paragraphTextRange As TextRange, paragraphTextRange2 As Microsoft.Office.Core.TextRange2)
         ApplyParagraph(paragraphTextRange, paragraphTextRange2)
         paragraphTextRange.ParagraphFormat.Bullet.Type = PpBulletType.ppBulletNumbered
      End Sub

      ''' <summary>
      ''' Shared by both apply paths. The indent level is written before the explicit indents, so
      ''' FirstLineIndent and LeftIndent are the last indent values set on the range.
      ''' </summary>
      Private Sub ApplyParagraph(paragraphTextRange As TextRange, paragraphTextRange2 As Microsoft.Office.Core.TextRange2)
         paragraphTextRange.IndentLevel = IndentLevel

         paragraphTextRange.Font.Bold = FontStyle.Bold.ToMsoTriState()
         paragraphTextRange.Font.Italic = FontStyle.Italic.ToMsoTriState()
         paragraphTextRange.Font.Underline = FontStyle.Underline.ToMsoTriState()
         paragraphTextRange.Font.Size = FontStyle.Size

         ' The colour is handed to the stored colour style, which writes itself onto the target
         ' Font.Color.
         FontStyle.Color.ApplyTo(paragraphTextRange.Font.Color)

         paragraphTextRange.ParagraphFormat.SpaceAfter = SpaceAfter
         paragraphTextRange.ParagraphFormat.SpaceBefore = SpaceBefore
         paragraphTextRange.ParagraphFormat.SpaceWithin = SpaceWithin
         paragraphTextRange.ParagraphFormat.Alignment = Alignment

         ' The indents go through the TextRange2 view, matching where they were read from in the
         ' constructor.
         paragraphTextRange2.ParagraphFormat.FirstLineIndent = FirstLineIndent
         paragraphTextRange2.ParagraphFormat.LeftIndent = LeftIndent

      End Sub

   End Class

End Namespace
