Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Tools
Imports LorviLin.Engine.ExcelToolbox.Charts.Charting
Imports LorviLin.Engine.Helpers
Imports LorviLin.Engine.Interfaces
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.UI
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Application = Microsoft.Office.Interop.Excel.Application

Namespace CrossAppMarshaling.LorviLinAddinFinder

	''' <summary>
	''' Offers methods called to communicate with LorviLin Excel Addin
	''' </summary>
	''' <remarks>Needed for cross PresentationInfo tasks such as linked tables and charts</remarks>
	Public Class ExcelAddinWrapper
		Inherits AddinWrapper(Of ExcelMethods)
		Implements IExcelMethods

		''' <summary>
		''' Wraps an Excel Addin
		''' </summary>
		''' <param name="addin">the Addin object, of which the exposed methods will be called from other applications</param>
		Public Sub New(addin As Object)
			' The addin object may be Nothing, because AddinFinder passes it on even when the
			' connection failed. It is handed to the base class unchanged.
			MyBase.New(addin)
		End Sub

		#Region "ExcelMethods implementation - cannot be included in the base generic class because of constraint of IExcelMethods on ExcelMethods"

		''' <summary>
		''' Returns the range of the Excel source table. If the table is a DynamicTable, returns everything 
		''' including headers (even hidden), totals (even hidden), filtered lines and hidden columns and lines.
		''' </summary>
		''' <param name="wb">Workbook in which the source table is searched for.</param>
		''' <param name="uid">UID of the source table.</param>
		''' <param name="uid2">SUID of the source table.</param>
		Public Function ExposedGetSourceTableInWb(wb As Workbook, uid As String, uid2 As String) As Name() Implements IExcelMethods.ExposedGetSourceTableInWb
			' The late-bound call returns an untyped Object. CType to Object() throws if the
			' result is not an array. A Nothing result becomes Nothing here, and Cast on it then
			' throws ArgumentNullException. Any element that is not a Name throws
			' InvalidCastException while ToArray runs.
			Return CType(ExposedMethods.ExposedGetSourceTableInWb(wb, uid, uid2), Object()).Cast(Of Name)().ToArray()
		End Function

		''' <summary>
		''' Returns the range of Excel source tables. If tables are DynamicTable, returns everything 
		''' including headers (even hidden), totals (even hidden), filtered lines and hidden columns and lines.
		''' </summary>
		''' <param name="wb">Workbook in which the source tables are searched for.</param>
		''' <param name="uid">UID of the source tables.</param>
		''' <param name="uid2">SUID of the source tables.</param>
		Public Function ExposedGetSourceTablesInWb(wb As Workbook, uid() As String, uid2() As String) As Name() Implements IExcelMethods.ExposedGetSourceTablesInWb
			' The same conversion as the single-table call. The result is one flat Name array for
			' all the requested uids.
			Return CType(ExposedMethods.ExposedGetSourceTablesInWb(wb, uid, uid2), Object()).Cast(Of Name)().ToArray()
		End Function

		''' <summary>
		''' Returns the source chart in the given workbook, based on its UID in LorviLin and LorviLin's PptShapeLayoutsSuids
		''' </summary>
		''' <param name="wb">Workbook in which the source chart is searched for.</param>
		''' <param name="uid">UID of the source chart</param>
		''' <param name="uid2">SUID of the source chart</param>
		Public Function ExposedGetSourceChartInWb(wb As Workbook, uid As String, uid2 As String) As Chart() Implements IExcelMethods.ExposedGetSourceChartInWb
			' Every returned element must be a Chart. A Nothing result makes Cast throw rather
			' than return an empty array.
			Return CType(ExposedMethods.ExposedGetSourceChartInWb(wb, uid, uid2), Object()).Cast(Of Chart)().ToArray()
		End Function

		''' <summary>
		''' Returns the source charts in the given workbook, based on their UID in LorviLin and LorviLin's PptShapeLayoutsSuids
		''' </summary>
		''' <param name="wb">Workbook in which the source chart is searched for.</param>
		''' <param name="uid">UID of the source chart</param>
		''' <param name="uid2">SUID of the source chart</param>
		Public Function ExposedGetSourceChartsInWb(wb As Workbook, uid() As String, uid2() As String) As Chart() Implements IExcelMethods.ExposedGetSourceChartsInWb

			' The same conversion as the single-chart call. One flat Chart array is returned for
			' all the requested uids.
			Return CType(ExposedMethods.ExposedGetSourceChartsInWb(wb, uid, uid2), Object()).Cast(Of Chart)().ToArray()
		End Function


		''' <summary>
		''' Used in order to determine zoom in export resizing
		''' Pictures/charts height is multiplied with the ratio
		''' This is necessary as powerpoint displays differently with diffent zooms (and charts are pictured 100% zoom in PPT)
		''' </summary>
		''' <param name="xlsApp">The active Excel Application</param>
		''' <returns>A double, the zoom percentage from Excel converted to a coefficient.</returns>
		Public Function ExposedGetExportResizeRatio(xlsApp As Application) As Double Implements IExcelMethods.ExposedGetExportResizeRatio
			' DirectCast only unboxes an exact Double. A boxed Single or Integer from the add-in
			' throws InvalidCastException rather than being converted.
			Return DirectCast(ExposedMethods.ExposedGetExportResizeRatio(xlsApp), Double)

		End Function

		''' <summary>
		''' Copy the source and record the export so it can be updated
		''' </summary>
		''' <param name="source">The Excel object to copy, or an array of objects to copy</param>
		''' <param name="singleCellExportedAsText">Indicates whether a single cell is copied as text or as a picture</param>
		''' <param name="pictureAppearance">The appearance of the copied source</param>
		Public Sub ExposedCopySourceToClipBoardAndRecordExport(source As Object, singleCellExportedAsText As Boolean, pictureAppearance As XlPictureAppearance) Implements IExcelMethods.ExposedCopySourceToClipBoardAndRecordExport
			' The source may be one object or an array, and it is forwarded untouched. The add-in
			' decides between a text copy and a picture copy.
			ExposedMethods.ExposedCopySourceToClipBoardAndRecordExport(source, singleCellExportedAsText, pictureAppearance)
		End Sub

		''' <summary>
		''' Copy the values of a ContentRange or array of ContentRanges in the range destinations
		''' </summary>
		''' <param name="source">The ContentRange object to copy, or an array of objects to copy</param>
		Public Sub ExposedCopyValuesToRangeContentSource(source As Object) Implements IExcelMethods.ExposedCopyValuesToRangeContentSource
			' The source may be one ContentRange or an array of them, and it is forwarded as
			' given.
			ExposedMethods.ExposedCopyValuesToRangeContentSource(source)
		End Sub

		''' <summary>
		''' Remove the record of an export and detach the event handlers
		''' </summary>
		''' <param name="source">The Excel object to copy, or an array of objects to copy</param>
		Public Sub ExposedUnrecordExport(source As Object) Implements IExcelMethods.ExposedUnrecordExport
			' This undoes what ExposedCopySourceToClipBoardAndRecordExport recorded for the same
			' source.
			ExposedMethods.ExposedUnrecordExport(source)
		End Sub

		''' <summary>
		''' Indicates if any interception of Workbook.SheetChange or Workbook.SheetReferenceImpact should be ignored
		''' </summary>
		''' <param name="value">Boolean value: ignore if true, do not if false</param>
		Public Sub SetExportUpdateOngoing(value As Boolean) Implements IExcelMethods.SetExportUpdateOngoing
			' While this flag is True, the add-in ignores sheet change interceptions, so writes
			' made during an export update do not set off another update.
			ExposedMethods.SetExportUpdateOngoing(value)
		End Sub

		''' <summary>
		''' Rollbacks this workbook
		''' </summary>
		Public Sub Undo(workbook As Workbook) Implements IExcelMethods.Undo
			' This operation is not offered across applications, so calling it through this
			' wrapper always throws.
			Throw New NotSupportedException()
		End Sub

		''' <summary>
		''' This always throws. The operation is not offered through this wrapper.
		''' </summary>
		Public Sub UpdateLorvilinCharts() Implements IExcelMethods.UpdateLorvilinCharts
			Throw New NotSupportedException()
		End Sub


		''' <summary>
		''' Creates a chart of the given type from the workbook's selection ranges
		''' </summary>
		Public Sub CreateChart(type As ChartType) Implements IExcelMethods.CreateChart
			' This always throws, whatever the chart type.
			Throw New NotSupportedException()
		End Sub

		''' <summary>
		''' Smart formats the selected content in the workbook.
		''' </summary>
		Public Sub SmartFormatSelection() Implements IExcelMethods.SmartFormatSelection
			Throw New NotSupportedException()
		End Sub

		''' <summary>
		''' Copy selected charts and tables to the clipboard and add it on the last active slide
		''' </summary>
		Public Sub ExportSelectionToPowerPoint() Implements IExcelMethods.ExportSelectionToPowerPoint
			Throw New NotSupportedException()
		End Sub

		''' <summary>
		''' Copy selected charts and tables to the clipboard and paste it in the Selection
		''' </summary>
		Public Sub ExportSelectionToWord() Implements IExcelMethods.ExportSelectionToWord
			Throw New NotSupportedException()
		End Sub

		#End Region
	End Class

End Namespace
