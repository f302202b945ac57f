' Read-only view of a shape to publish: name, text, copy action, a nullable slide-relative
' position, and ExcelImportInfo and PowerBiMetadata strings.
Namespace LibraryV2.Publish.ShapePublisher
    Public Interface IShapeWrapper
        ReadOnly Property Name As String
        ReadOnly Property Text As String
        ReadOnly Property CopyAction As Action
        ReadOnly Property PositionRelativeToSlide As (X As Single, Y As Single)?
        ReadOnly Property ExcelImportInfo As String
        ReadOnly Property PowerBiMetadata As String
    End Interface
End Namespace
