Imports LorviLin.Engine.Tools.Extensions.PowerPoint
Imports LorviLin.Engine.PowerPoint.Paragraph.ParagraphStyles

Namespace Tools.Extensions
    Public Module ParagraphStyleExtension

        ''' <summary>
        ''' Indicates whether a style has a bullet or not. 
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Function IsBulleted(style As ParagraphStyle) As Boolean
            ' Delegates to the bullet type's own IsBulleted check, so styles and bullet types
            ' follow one rule.
            Return style.BulletType.IsBulleted
        End Function

    End Module
End Namespace
