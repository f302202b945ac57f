Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Paragraph.ParagraphStyles
    ''' <summary>
    ''' The look of one paragraph level, read from a reference paragraph (a paragraph of a layout's
    ''' or master's body placeholder, or of the user's text): indent level, bullet, alignment,
    ''' spacing and font. Appliers copy it onto other paragraphs.
    ''' </summary>
    Public Class ParagraphStyle
        Public ReadOnly Property IndentLevel As Integer
        Public ReadOnly Property BulletType As PpBulletType
        Public ReadOnly Property BulletVisible As MsoTriState
        Public ReadOnly Property BulletCharacter As Integer
        Public ReadOnly Property BulletRelativeSize As Single
        Public ReadOnly Property Alignment As PpParagraphAlignment
        Public ReadOnly Property SpaceBefore As Single
        Public ReadOnly Property SpaceWithin As Single
        Public ReadOnly Property SpaceAfter As Single
        Public ReadOnly Property LineRuleBefore As MsoTriState
        Public ReadOnly Property LineRuleWithin As MsoTriState
        Public ReadOnly Property LineRuleAfter As MsoTriState
        Public ReadOnly Property FontName As String
        Public ReadOnly Property FontSize As Single
        Public ReadOnly Property FontColor As Integer
        Public ReadOnly Property FontBold As MsoTriState
        Public ReadOnly Property FontItalic As MsoTriState

        Public Sub New(reference As TextRange)
            IndentLevel = reference.IndentLevel
            With reference.ParagraphFormat
                BulletType = .Bullet.Type
                BulletVisible = .Bullet.Visible
                BulletCharacter = .Bullet.Character
                BulletRelativeSize = .Bullet.RelativeSize
                Alignment = .Alignment
                SpaceBefore = .SpaceBefore
                SpaceWithin = .SpaceWithin
                SpaceAfter = .SpaceAfter
                LineRuleBefore = .LineRuleBefore
                LineRuleWithin = .LineRuleWithin
                LineRuleAfter = .LineRuleAfter
            End With
            With reference.Font
                FontName = .Name
                FontSize = .Size
                FontColor = .Color.RGB
                FontBold = .Bold
                FontItalic = .Italic
            End With
        End Sub

        ''' <summary>
        ''' One style per paragraph of the layout's body placeholders, in their order.
        ''' </summary>
        Public Shared Function FromCustomLayout(layout As CustomLayout) As List(Of ParagraphStyle)
            Dim styles As New List(Of ParagraphStyle)
            For Each shape As Shape In layout.Shapes.Placeholders
                If IsBodyPlaceholder(shape) Then styles.AddRange(FromShape(shape))
            Next
            Return styles
        End Function

        ''' <summary>
        ''' One style per paragraph of the master's main placeholder, as getMainPlaceholder finds
        ''' it; none when it finds nothing.
        ''' </summary>
        Public Shared Function FromSlideMaster(getMainPlaceholder As Func(Of Master, Shape), master As Master) As List(Of ParagraphStyle)
            Return FromShape(getMainPlaceholder(master))
        End Function

        Private Shared Function IsBodyPlaceholder(shape As Shape) As Boolean
            Select Case shape.PlaceholderFormat.Type
                Case PpPlaceholderType.ppPlaceholderBody, PpPlaceholderType.ppPlaceholderObject, PpPlaceholderType.ppPlaceholderVerticalBody
                    Return True
            End Select
            Return False
        End Function

        Private Shared Function FromShape(shape As Shape) As List(Of ParagraphStyle)
            Dim styles As New List(Of ParagraphStyle)
            If shape Is Nothing OrElse shape.HasTextFrame <> MsoTriState.msoTrue Then Return styles
            Dim text = shape.TextFrame.TextRange
            If text.Length = 0 Then Return styles
            Dim index = 1
            Dim paragraph = text.Paragraphs(index, 1)
            While paragraph.Length > 0
                styles.Add(New ParagraphStyle(paragraph))
                index += 1
                paragraph = text.Paragraphs(index, 1)
            End While
            Return styles
        End Function
    End Class
End Namespace
