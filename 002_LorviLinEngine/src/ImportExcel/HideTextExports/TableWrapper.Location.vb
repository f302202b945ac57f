Namespace ImportExcel.HideTextExports
    Partial Public Class TableWrapper

        ''' <summary>The cell whose hyperlinks are being taken off, recorded with their backup.</summary>
        Private _currentLocation As ExportPrintMode.CellLocation
    End Class
End Namespace
