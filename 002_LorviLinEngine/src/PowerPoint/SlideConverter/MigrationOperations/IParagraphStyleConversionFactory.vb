' Creates a ParagraphStylesConversion between a source and a target presentation, with fonts
' controlled by the convertFont flag.
Namespace PowerPoint.SlideConverter.MigrationOperations
Public Interface IParagraphStyleConversionFactory
    Function GetParagraphStylesConversion(convertFont As Boolean, sourcePresentation As Microsoft.Office.Interop.PowerPoint.Presentation, targetPresentation As Microsoft.Office.Interop.PowerPoint.Presentation) As ParagraphStylesConversion
End Interface
End Namespace
