' Lets table code read, replace and strip emphasis from a cell's text by passing each call to the
' Shape the Cell exposes.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.Extensions.PowerPoint

Namespace Tools.Extensions.PowerPoint
    ''' <summary>
    ''' Extensions to access tables cells through the underlying shape.
    ''' </summary>
    Public Module PptCellExtensions

        <System.Runtime.CompilerServices.Extension>
        Public Function Text(cell As Cell) As String
            Return cell.Shape.Text
        End Function

        <System.Runtime.CompilerServices.Extension>
        Public Sub SetText(cell As Cell, value As String)
            cell.Shape.SetText(value)
        End Sub

        <System.Runtime.CompilerServices.Extension>
        Public Sub ClearFontEmphasis(cell As Cell)
            ' Each flag is cleared on the whole text range, so every run loses it, while size,
            ' color and font name stay unchanged.
            cell.Shape.TextFrame.TextRange.Font.Bold = MsoTriState.msoFalse
            cell.Shape.TextFrame.TextRange.Font.Italic = MsoTriState.msoFalse
            cell.Shape.TextFrame.TextRange.Font.Underline = MsoTriState.msoFalse
        End Sub

    End Module
End Namespace
