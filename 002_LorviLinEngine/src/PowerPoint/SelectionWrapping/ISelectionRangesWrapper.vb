' Wraps a PowerPoint Selection and exposes its shape, text, slide and child shape ranges along
' with hyperlink wrappers. Type classifies the selection, and the Has and Is functions are Boolean
' tests a caller can make before reading a range.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.SelectionWrapping
Public Interface ISelectionRangesWrapper
    ReadOnly Property Selection As Selection
    ReadOnly Property Type As SelectionRangesType
    ReadOnly Property ShapeRange As ShapeRange
    ReadOnly Property TextRange As TextRange
    ReadOnly Property SlideRange As SlideRange

    ReadOnly Property HyperLinks As List(Of ImportExcel.OfficeObjectsWrappers.PptHyperlinkWrapper)

    ReadOnly Property ChildShapeRange() As ShapeRange
    Function HasShapeRange() As Boolean
    Function HasGroupShape() As Boolean
    Function IsSelectionShapeRange() As Boolean
    Function IsSelectionNonEmptyText() As Boolean
End Interface

''' <summary>
''' Unknown comes first, so it has the value 0 and is the default of an unset SelectionRangesType.
''' </summary>
Public Enum SelectionRangesType
    Unknown
    ShapeRange
    Text
    Table
    SlideRange
End Enum
End Namespace
