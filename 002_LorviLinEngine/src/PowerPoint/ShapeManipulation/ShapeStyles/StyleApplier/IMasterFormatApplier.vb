' Applies master formatting to the ranges held by an ISelectionRangesWrapper rather than to a raw
' Selection.
Imports LorviLin.Engine.PowerPoint.SelectionWrapping

Namespace PowerPoint.ShapeManipulation.ShapeStyles.StyleApplier
Friend Interface IMasterFormatApplier
    Sub ApplyMasterFormatTo(selectionRanges As ISelectionRangesWrapper)
End Interface
End Namespace
