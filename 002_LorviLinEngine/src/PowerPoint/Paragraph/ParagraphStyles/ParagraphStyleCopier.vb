Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Paragraph.ParagraphStyles
    ''' <summary>
    ''' Copies a paragraph style onto the target paragraph: indent level, bullet, alignment,
    ''' spacing and font.
    ''' </summary>
    Public Class ParagraphStyleCopier
        Implements IParagraphStyleApplier

        Public Sub ApplyTo(target As TextRange, style As ParagraphStyle) Implements IParagraphStyleApplier.ApplyTo
            If style Is Nothing Then Return
            target.IndentLevel = style.IndentLevel
            With target.ParagraphFormat
                .Bullet.Type = style.BulletType
                .Bullet.Visible = style.BulletVisible
                If style.BulletType = PpBulletType.ppBulletUnnumbered Then .Bullet.Character = style.BulletCharacter
                .Bullet.RelativeSize = style.BulletRelativeSize
                .Alignment = style.Alignment
                .LineRuleBefore = style.LineRuleBefore
                .LineRuleWithin = style.LineRuleWithin
                .LineRuleAfter = style.LineRuleAfter
                .SpaceBefore = style.SpaceBefore
                .SpaceWithin = style.SpaceWithin
                .SpaceAfter = style.SpaceAfter
            End With
            With target.Font
                .Name = style.FontName
                .Size = style.FontSize
                .Color.RGB = style.FontColor
                .Bold = style.FontBold
                .Italic = style.FontItalic
            End With
        End Sub
    End Class
End Namespace
