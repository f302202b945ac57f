' Moves an item, by id, one step up or down in an ordered list.
Namespace PowerPoint.Templates.Repositories
    Public Enum ShiftDirection
        Up
        Down
    End Enum

    Public Interface IWithShiftableItems
        Sub ShiftItemInList(itemId As String, shiftDirection As ShiftDirection)
    End Interface
End Namespace
