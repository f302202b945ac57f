' Applies a ParagraphStyle to a target text range, with the style passed in on each call.
Imports LorviLin.Engine.PowerPoint.Paragraph.ParagraphStyles

Namespace PowerPoint.Paragraph
Public Interface IParagraphStyleApplier
    Sub ApplyTo(target As Microsoft.Office.Interop.PowerPoint.TextRange, style As ParagraphStyle)
End Interface
End Namespace
