' The nine cell properties a painter can copy, from size through font, borders and background to
' number format.
Namespace ExcelToolbox.IntegratorTools.SmartPainter
Public Enum PaintedProperty

    Width
    Height
    Font
    FontSize
    FontColor
    Borders
    BackgroundColor
    Indent
    NumberFormat

End Enum
End Namespace
