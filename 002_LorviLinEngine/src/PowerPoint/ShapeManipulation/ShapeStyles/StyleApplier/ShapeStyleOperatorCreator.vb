' Chooses how a style or the master format is applied to the current selection. A selection of
' non-empty text gets the text-range applier, and anything else gets the shape applier. An
' unsupported selection type is logged and yields Nothing. Style application rejects only Unknown
' selections, while master format also rejects tables.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.SelectionWrapping
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.Formatting

Namespace PowerPoint.ShapeManipulation.ShapeStyles.StyleApplier
Class ShapeStyleOperatorCreator
    Private Shared ReadOnly UnhandledTargetTypesToApplyMasterFormat As New List(Of SelectionRangesType) From {
        SelectionRangesType.Unknown,
        SelectionRangesType.Table
    }

    Public Shared Function CreateFrom(style As IShapeStyle, selectionRanges As ISelectionRangesWrapper) As IStyleApplier
        If selectionRanges.Type = SelectionRangesType.Unknown Then
            Log.[Info](($"Tried to apply shape styles on a selection of type {selectionRanges.Type}"), Nothing)
            Return Nothing
        End If
        ' The text check runs before the shape fallback, so a non-empty text selection gets
        ' text-only formatting.
        If selectionRanges.IsSelectionNonEmptyText() Then
            Return New TextRangeStyleApplier(style)
        End If
        Return New ShapeStyleApplier(style)
    End Function

    Public Shared Function CreateMasterFormatApplierFrom(selectionRanges As ISelectionRangesWrapper) As IMasterFormatApplier
        If UnhandledTargetTypesToApplyMasterFormat.Contains(selectionRanges.Type) Then
            Log.[Info](($"Tried to apply master format on a selection of type {selectionRanges.Type}"), Nothing)
            Return Nothing
        End If
        If selectionRanges.IsSelectionNonEmptyText() Then
            ' These parameterless constructors carry no style and are meant only for the
            ' master-format path.
            Return New TextRangeStyleApplier()
        End If
        Return New ShapeStyleApplier()
    End Function
End Class
End Namespace
