' Export source kinds numbered 1 to 5, so no member has the value 0.
Namespace ImportExcel
Public Enum ExportTypes

        Range = 1
        ChartObject = 2
        Chart = 3
        CellContent = 4
        RangeContent = 5

End Enum
End Namespace
