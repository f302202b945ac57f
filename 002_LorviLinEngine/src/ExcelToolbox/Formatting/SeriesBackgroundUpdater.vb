' Provides the Series-specific parts of the shared background updater: the selection is cast
' directly to a Series, and removing the background clears both marker colour indexes.
Imports Microsoft.Office.Interop

Imports LorviLin.Common

Namespace ExcelToolbox.Formatting
  ''' <summary>
  ''' Use this update provider when applying <see cref="RngInterior"/> in StyleLibrary
  ''' </summary>
  Friend Class SeriesBackgroundUpdater
    Inherits BackgroundUpdaterBase(Of Microsoft.Office.Interop.Excel.Series)

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ByVal selection As Object)
      MyBase.New(selection)
    End Sub

    Protected Overrides Function GetPartToFormat(ByVal selection As Object) As Microsoft.Office.Interop.Excel.Series
      ' Any selection that is not a Series makes DirectCast throw an InvalidCastException.
      Return DirectCast(selection, Microsoft.Office.Interop.Excel.Series)
    End Function

    Protected Overrides Sub RemoveBackground(ByVal element As Microsoft.Office.Interop.Excel.Series)
      ' With the marker foreground index at none, FormatAlreadyAppliedOnSeriesOrPoint reports a
      ' series cleared here as not formatted.
      element.MarkerForegroundColorIndex = Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexNone
      element.MarkerBackgroundColorIndex = Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexNone
    End Sub

  End Class


End Namespace
