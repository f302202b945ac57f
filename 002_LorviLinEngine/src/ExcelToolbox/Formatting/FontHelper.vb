' Turns a range font into the shared FontStyle value, and that value into System.Drawing style
' flags, so a font read from a sheet can be used to draw text.
Option Strict On
Option Explicit On
Option Infer Off

Namespace ExcelToolbox.Formatting
Friend Class FontHelper
    ' The default preview should be the same as the article text style
    Public Const FontSizeForPreview As Single = 11

    Public Shared Function FontStyleFrom(Font As RngFont) As Common.Style.FontStyle
        Return New Common.Style.FontStyle(Font._name, Font._size, Font.GetRgbColor, Font._bold, Font._italic, Font._underlined)
    End Function

    ''' <summary>
    ''' Starts from Regular (no flags) and ORs in one flag for each set attribute, so bold and
    ''' italic with no underline gives Bold Or Italic. Every Excel underline style other than none
    ''' maps to the single Drawing Underline flag.
    ''' </summary>
    Public Shared Function DrawingFontStyleFrom(font As Common.Style.FontStyle) As Drawing.FontStyle
        Dim drawingStyle As Drawing.FontStyle = Drawing.FontStyle.Regular
        If font.IsBold Then
            drawingStyle = drawingStyle Or Drawing.FontStyle.Bold
        End If
        If font.IsItalic Then
            drawingStyle = drawingStyle Or Drawing.FontStyle.Italic
        End If
        If font.Underline <> Microsoft.Office.Interop.Excel.XlUnderlineStyle.xlUnderlineStyleNone Then
            drawingStyle = drawingStyle Or Drawing.FontStyle.Underline
        End If

        Return drawingStyle
    End Function
End Class
End Namespace
