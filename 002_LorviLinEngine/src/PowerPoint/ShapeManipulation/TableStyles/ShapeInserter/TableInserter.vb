' Inserts a 5-row, 4-column sample table on the active slide, fills its cells with labels that
' mark the header row, first column, body cells and last row, and centres it on the slide.
' TryInsertSampleElement gets the active slide and hands it to InsertSampleElementIn, which builds
' the table at the fixed size through InsertStandardTable and then centres it. Any failure on that
' path is logged as a warning and the caller gets Nothing. If filling the cells fails,
' InsertStandardTable deletes the new table before rethrowing, so no half-filled table stays on
' the slide.
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Extensions.PowerPoint

Namespace PowerPoint.ShapeManipulation.TableStyles.ShapeInserter
    Public Class TableInserter
        Implements IElementInserter

        ''' <summary>
        ''' Width and height handed to AddTable for the sample table, which PowerPoint measures in
        ''' points.
        ''' </summary>
        Private Const TableWidth As Integer = 380
        Private Const TableHeight As Integer = 130

        Public Function TryInsertSampleElement() As Microsoft.Office.Interop.PowerPoint.Shape Implements IElementInserter.TryInsertSampleElement
            ' Every exception is caught here, including ones from filling the cells, so callers
            ' must check the result for Nothing rather than expect an exception.
            Try
                Dim slide As Microsoft.Office.Interop.PowerPoint.Slide = Engine.PowerPoint.Application.TryGetActiveSlide()

                Return InsertSampleElementIn(slide)
            Catch e As Exception
                Log.Warning("View is not supported")
                Return Nothing
            End Try
        End Function

        Public Shared Function InsertSampleElementIn(slide As Microsoft.Office.Interop.PowerPoint.Slide) As Microsoft.Office.Interop.PowerPoint.Shape
            Dim shape As Microsoft.Office.Interop.PowerPoint.Shape = InsertStandardTable(slide.Shapes, TableWidth, TableHeight)
            shape.CenterInSlide()
            Return shape
        End Function

        Public Shared Function InsertStandardTable(shapes As Microsoft.Office.Interop.PowerPoint.Shapes, width As Integer, height As Integer) As Microsoft.Office.Interop.PowerPoint.Shape
            ' Creates 5 rows and 4 columns at the slide's top-left corner; InsertSampleElementIn
            ' moves the shape to the centre afterwards.
            Dim tableShape As Microsoft.Office.Interop.PowerPoint.Shape = shapes.AddTable(5, 4, 0, 0, width, height)
            Try
                Dim table As Microsoft.Office.Interop.PowerPoint.Table = tableShape.Table
                ' The labels show which style region each cell falls in: row 1 is the header,
                ' column 1 of rows 2 to 4 is the first column, row 5 is the last row, and the rest
                ' are normal cells.
                table.Cell(1, 1).SetText("Header")
                table.Cell(1, 2).SetText("Header")
                table.Cell(1, 3).SetText("Header")
                table.Cell(1, 4).SetText("Header")
                table.Cell(2, 1).SetText("Column")
                table.Cell(2, 2).SetText("Normal")
                table.Cell(2, 3).SetText("Normal")
                table.Cell(2, 4).SetText("Normal")
                table.Cell(3, 1).SetText("Column")
                table.Cell(3, 2).SetText("Normal")
                table.Cell(3, 3).SetText("Normal")
                table.Cell(3, 4).SetText("Normal")
                table.Cell(4, 1).SetText("Column")
                table.Cell(4, 2).SetText("Normal")
                table.Cell(4, 3).SetText("Normal")
                table.Cell(4, 4).SetText("Normal")
                table.Cell(5, 1).SetText("LastRow")
                table.Cell(5, 2).SetText("LastRow")
                table.Cell(5, 3).SetText("LastRow")
                table.Cell(5, 4).SetText("LastRow")
                Return tableShape
            Catch e As Exception
                ' The shape is removed before the exception is passed on, so a failure leaves the
                ' shapes collection as it was.
                tableShape.Delete()
                Throw e.Capture()
            End Try
        End Function

    End Class
End Namespace
