Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.Paragraph.ParagraphStyles

Namespace PowerPoint.Paragraph
    ''' <summary>
    ''' Gives every selected paragraph the one style the user picked.
    ''' </summary>
    Friend Class SpecificParagraphInserter
        Inherits ParagraphInserterBase

        Private ReadOnly _style As ParagraphStyle

        Public Sub New(paragraphStyleApplier As IParagraphStyleApplier, paragraphCompatibility As IParagraphCompatibility, style As ParagraphStyle)
            MyBase.New(paragraphStyleApplier, paragraphCompatibility)
            _style = style
        End Sub

        Protected Overrides ReadOnly Property IsApplicable As Boolean
            Get
                Return _style IsNot Nothing
            End Get
        End Property

        Protected Overrides Function GetStyleToApply(target As TextRange) As ParagraphStyle
            Return _style
        End Function
    End Class
End Namespace
