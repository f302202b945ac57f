' Refreshes a linked PowerPoint table from its Excel source. The Excel add-in copies current
' values into the source, the table is refilled, and its on-slide size is restored or scaled. Then
' the export is recorded and the elapsed time and cell count are sent to stats tracking.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.CrossAppMarshaling
Imports LorviLin.Engine.CrossAppMarshaling.LorviLinAddinFinder
Imports LorviLin.Engine.ExcelExport.Source
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Stats.Tracking

Namespace ExcelExport.LorviLinLink
    ''' <summary> Class that corresponds to an LorviLin Table link </summary>
    Public Class LorviLinLinkPowerPointTable
        Inherits LorviLinLinkPowerPointShape

        Public Sub New(shape As Shape)
            MyBase.New(shape)
        End Sub

        ''' <summary>
        ''' Updates the PowerPoint object from the Excel range data.
        ''' </summary>
        ''' <param name="source">The source.</param>
        Public Overrides Sub UpdateDataFromObject(ByVal source As IImportSource)
            Using timeTracker = New TimeTracker()
                Dim finder = New AddinFinder()
                Dim excelProxy As IExcelMethods = finder.GetExcelAddinWrapper(source.Application)
                excelProxy.ExposedCopyValuesToRangeContentSource(source)

                Dim rangeSource As RangeContentSource = source

                ' Size and column count are captured before the refill because
                ' ResizeAndFillTableInPowerPoint can change them.
                Dim shapeWidth As Single = Shape.Width
                Dim shapeHeight As Single = Shape.Height
                Dim prevColumnSize = Shape.Table.Columns.Count

                rangeSource.ResizeAndFillTableInPowerPoint(Shape)

                ' With this flag set, width only grows with added columns and height is left as
                ' the refill made it. Otherwise the old width and height are restored exactly.
                If rangeSource.SourceInfo.NoResizeOnUpdate Then
                    Dim newColumnSize = Shape.Table.Columns.Count
                    If prevColumnSize < newColumnSize Then
                        ' Width grows in proportion to the added columns. For example, 300 wide
                        ' with 4 columns becoming 6 gives 300 × 6 / 4 = 450. Fewer columns never
                        ' shrink it.
                        Shape.Width = shapeWidth * (Convert.ToSingle(newColumnSize) / Convert.ToSingle(prevColumnSize))
                    End If
                Else
                    Shape.Width = shapeWidth
                    Shape.Height = shapeHeight
                End If

                rangeSource.RecordExport()
                rangeSource.RecordTableExportInPowerPoint(Shape)

                ' The cell count is taken after the refill, so a 5 × 10 table reports 50.
                Dim metadata As New TableUpdateMetadata(timeTracker.ElapsedTime, "Table", (Shape.Table.Columns.Count * Shape.Table.Rows.Count))
                StatsTracker.TrackSingleAction(LorviLinActions.PPTItemUpdated, metadata)
            End Using
        End Sub
    End Class
End Namespace
