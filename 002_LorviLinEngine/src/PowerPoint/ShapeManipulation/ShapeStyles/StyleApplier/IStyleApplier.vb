' Applies a style to a PowerPoint selection, with ApplyPreviewTo as a separate entry point for
' previews.
Namespace PowerPoint.ShapeManipulation.ShapeStyles.StyleApplier
Friend Interface IStyleApplier
    Sub ApplyTo(selection As Microsoft.Office.Interop.PowerPoint.Selection)
    Sub ApplyPreviewTo(selection As Microsoft.Office.Interop.PowerPoint.Selection)
End Interface
End Namespace
