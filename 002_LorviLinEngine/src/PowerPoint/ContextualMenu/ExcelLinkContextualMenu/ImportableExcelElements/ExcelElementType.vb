' Lists the kinds of Excel element that can be imported: cell, range or chart.
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers

Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu.ImportableExcelElements
    Public Enum ExcelElementType
        Cell
        Range
        Chart
    End Enum
End Namespace
