Namespace PowerPoint.Paragraph.ParagraphStyles.Preview
    ''' <summary>
    ''' A paragraph style as the style gallery offers it for preview.
    ''' </summary>
    Public Class PreviewableParagraphStyle
        Public ReadOnly Property Style As ParagraphStyle

        Public Sub New(style As ParagraphStyle)
            Me.Style = style
        End Sub
    End Class
End Namespace
