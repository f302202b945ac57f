' Captures an Excel range's displayed text as an import source: CopyData briefly unhides the
' range, reads its text with autofit, trims spaces into Text, then restores visibility.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Excel

Namespace ImportExcel.Source
Public Class CellSource
    Inherits RangeSourceBase

    Public Overrides ReadOnly Property SourceType As ExportTypes

    Friend Sub New(id As ExportID, sourceRng As Range)
        MyBase.New(sourceRng, id)
        _SourceType = ExportTypes.CellContent
    End Sub

    Public Overrides Sub CopyData(pictureAppearance As XlPictureAppearance)
        Log.Info("Copy cell into clipboard")

        Dim vs = RangeVisibilitySwitcher.EnsureVisibility(Rng, True)

        Try
            Text = LorviLin.Engine.Tools.Extensions.ExcelRangeExtensions.TextWithAutofit(Rng).Trim(" "c)
        Finally
            ' Finally ensures rows or columns are hidden again even if reading fails.
            vs.RestoreVisibility()
        End Try

        Log.Info("Copy done")
    End Sub

    Public Property Text As String
End Class
End Namespace
