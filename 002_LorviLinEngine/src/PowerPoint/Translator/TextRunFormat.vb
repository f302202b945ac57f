' Captures the font settings of one PowerPoint text range so the same look can later be copied
' onto another range.
Imports Microsoft.Office.Core
Imports MsPpt = Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Translator
    Public Class TextRunFormat
        Private ReadOnly _fontSize As Single
        Private ReadOnly _fontBold As MsoTriState
        Private ReadOnly _fontItalic As MsoTriState
        Private ReadOnly _fontUnderline As MsoTriState
        Private ReadOnly _fontColorRGB As Integer
        Private ReadOnly _fontName As String

        ''' <summary>
        ''' Values are read once here, so later changes to the source range do not affect what
        ''' ApplyTo writes.
        ''' </summary>
        Public Sub New(textRun As MsPpt.TextRange)
            _fontSize = textRun.Font.Size
            _fontBold = textRun.Font.Bold
            _fontColorRGB = textRun.Font.Color.RGB
            _fontName = textRun.Font.Name
            _fontItalic = textRun.Font.Italic
            _fontUnderline = textRun.Font.Underline
        End Sub

        ''' <summary>
        ''' Only size, color, bold, name, italic and underline are copied, and any other property of
        ''' the target range stays as it was.
        ''' </summary>
        Public Sub ApplyTo(otherTextRange As MsPpt.TextRange)
            otherTextRange.Font.Size = _fontSize
            otherTextRange.Font.Color.RGB = _fontColorRGB
            otherTextRange.Font.Bold = _fontBold
            otherTextRange.Font.Name = _fontName
            otherTextRange.Font.Italic = _fontItalic
            otherTextRange.Font.Underline = _fontUnderline
        End Sub
    End Class
End Namespace
