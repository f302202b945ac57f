' Captures the displayed text of an Excel range and rebuilds it as a native PowerPoint table.
' CopyValues sets the range's row and column visibility for the read. It then stores the text of
' the visible cells only in RangeValues and restores visibility. PasteAsPowerPointTable opens an
' undo entry and inserts a table on the first selected slide. It then resizes and fills the table
' from RangeValues and records the link source on the shape. Table size and cell text both come
' from RangeValues, so CopyValues must run before any of the table methods.
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Excel
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Extensions.PowerPoint
Imports LorviLin.Stats

Namespace ExcelExport.Source
<Serializable>
<SerializedIn("Marshalling between Office apps")>
Public Class RangeContentSource
    Inherits RangeSource

    ''' <summary>
    ''' Visible rows and visible columns are each checked separately against this limit.
    ''' </summary>
    Private Const MaximumNumberOfRowsOrColumnsOfAPowerPointTable As Integer = 75

    Public Overrides ReadOnly Property SourceType As ImportExcel.ExportTypes = ImportExcel.ExportTypes.RangeContent

    Public Property SourceRange As Microsoft.Office.Interop.Excel.Range
    Public Property RangeValues As String(,)

    ''' <summary>
    ''' Both counts are read from RangeValues, so they throw until CopyValues has filled it. Hidden
    ''' rows and columns are not counted, because extraction skips them.
    ''' </summary>
    Private ReadOnly Property NumberOfVisibleRows As Integer
        Get
            Return RangeValues.GetLength(0)
        End Get
    End Property

    Private ReadOnly Property NumberOfVisibleColumns As Integer
        Get
            Return RangeValues.GetLength(1)
        End Get
    End Property

    Sub New(id As ImportExcel.ExportID, sourceRange As Microsoft.Office.Interop.Excel.Range, rangeState As InitialRangeState)
        MyBase.New(id, sourceRange, rangeState)
        Me.SourceRange = sourceRange
    End Sub

    Public Function IsSourceRangeSmallEnoughToBeExportedAsPowerPointTable() As Boolean
        ' Counts visible rows and columns directly on the sheet, not from RangeValues, so this
        ' works before CopyValues. For example, 80 visible rows by 10 columns returns False.
        Dim numberOfRows = SourceRange.Rows.ToList().AsEnumerable().Count(Function(row) Not row.IsHidden())
        Dim numberOfColumns = SourceRange.Columns.ToList().AsEnumerable().Count(Function(column) Not column.IsHidden())
        Return numberOfRows <= MaximumNumberOfRowsOrColumnsOfAPowerPointTable AndAlso numberOfColumns <=
               MaximumNumberOfRowsOrColumnsOfAPowerPointTable
    End Function

    ''' <summary>
    ''' The picture appearance argument is not used; only cell text is copied.
    ''' </summary>
    Public Overrides Sub CopyData(pictureAppearance As Microsoft.Office.Interop.Excel.XlPictureAppearance)
        CopyValues()
    End Sub

    Public Sub CopyValues()
        Dim rangeVisibilitySwitcher As RangeVisibilitySwitcher
        ' With no recorded initial state, the range goes through EnsureVisibility. Otherwise, the
        ' recorded hidden state is forced back onto the range before the values are read.
        If InitialRangeState Is Nothing Then
            rangeVisibilitySwitcher = RangeVisibilitySwitcher.EnsureVisibility(SourceRange, True)
        Else
            rangeVisibilitySwitcher = RangeVisibilitySwitcher.ForceRangeHiddenState(SourceRange, InitialRangeState)
        End If
        RangeValues = ExtractValuesFromSource(SourceRange)
        ' Undoes the visibility change made above, once the values have been read.
        rangeVisibilitySwitcher.RestoreVisibility()
    End Sub

    Private Shared Function ExtractValuesFromSource(range As Microsoft.Office.Interop.Excel.Range) As String(,)
        Dim rowsIndexes = IndexesOfVisibleRowsOrColumnsOneBased(range.Rows)
        Dim columnsIndexes = IndexesOfVisibleRowsOrColumnsOneBased(range.Columns)

        ' VB array bounds are upper indexes, so Length - 1 gives one slot per visible row and
        ' column. With no visible rows the bound is -1, and the array is empty.
        Dim values(rowsIndexes.Length - 1, columnsIndexes.Length - 1) As String

        For i = 1 To rowsIndexes.Length
            For j = 1 To columnsIndexes.Length
                ' Maps the compact 0-based array position to the 1-based position in the whole
                ' range. For example, with range row 2 hidden, array row 1 reads range row 3.
                Dim rowIndex = rowsIndexes(i - 1)
                Dim columnIndex = columnsIndexes(j - 1)
                Dim cell As Microsoft.Office.Interop.Excel.Range = range.Cells(rowIndex, columnIndex)
                values(i - 1, j - 1) = cell.TextWithAutofit()
            Next
        Next

        Return values
    End Function

    Private Shared Function IndexesOfVisibleRowsOrColumnsOneBased(range As Microsoft.Office.Interop.Excel.Range) As Integer()
        Dim list As List(Of Microsoft.Office.Interop.Excel.Range) = range.ToList()
        ' Each element is paired with its 1-based position before filtering, so the kept indexes
        ' refer to the whole range. For example, columns visible, hidden, visible yield {1, 3}.
        Return list.Select(Function(element, indexInWholeRange) (
            element.IsHidden(), indexInWholeRange + 1)). _
            Where(Function(element) Not element.Item1). _
            Select(Function(pair) pair.Item2). _
            ToArray()
    End Function

    Function CreateTableShape(selection As Microsoft.Office.Interop.PowerPoint.Selection) As Microsoft.Office.Interop.PowerPoint.Shape
        Dim selectedShapes = selection.SaferShapes()
        ' First throws when no slide is selected, so the selection must include at least one
        ' slide.
        Dim firstSelectedSlide = selection.SaferSlides().First()
        ' With exactly one shape selected, the table takes that shape's top and left. With no
        ' shapes or several, it is centred on the first selected slide.
        If selectedShapes.Count = 1 Then
            Dim selectedShape = selectedShapes.Single()
            Return InsertTableInSlide(firstSelectedSlide, selectedShape.Top, selectedShape.Left)
        Else
            Dim result = InsertTableInSlide(firstSelectedSlide)
            result.CenterInSlide()
            Return result
        End If
    End Function

    Private Function InsertTableInSlide(firstSelectedSlide As Microsoft.Office.Interop.PowerPoint.Slide, top As Single, left As Single) As Microsoft.Office.Interop.PowerPoint.Shape
        Dim result = InsertTableInSlide(firstSelectedSlide)
        result.Top = top
        result.Left = left
        Return result
    End Function

    Private Function InsertTableInSlide(slide As Microsoft.Office.Interop.PowerPoint.Slide) As Microsoft.Office.Interop.PowerPoint.Shape
        ' The table is created with the visible row and column counts of RangeValues.
        Return slide.Shapes.AddTable(NumberOfVisibleRows,
                                               NumberOfVisibleColumns,
                                               -1,
                                               -1,
                                               -1,
                                               -1)
    End Function

    Public Sub PasteAsPowerPointTable(destinationSelection As Microsoft.Office.Interop.PowerPoint.Selection)
        Dim powerPointApplication = destinationSelection.Application
        ' Starts a new undo entry, so the inserted table can be undone separately from earlier
        ' actions.
        powerPointApplication.StartNewUndoEntry()
        Dim tableShape As Microsoft.Office.Interop.PowerPoint.Shape = CreateTableShape(destinationSelection)
        ResizeAndFillTableInPowerPoint(tableShape)
        RecordTableExportInPowerPoint(tableShape)
    End Sub

    Public Sub RecordTableExportInPowerPoint(tableShape As Microsoft.Office.Interop.PowerPoint.Shape)
        Dim linkStoredInformation = New LinkStoredInformation(Me)
        linkStoredInformation.RecordImportSource(tableShape)
    End Sub

    Public Sub ResizeAndFillTableInPowerPoint(shape As Microsoft.Office.Interop.PowerPoint.Shape)
        Dim powerPointTable As Microsoft.Office.Interop.PowerPoint.Table = shape.Table
        AdjustNumberOfRowsAndColumns(powerPointTable)
        FillPowerPointTable(powerPointTable)
        UnselectShapes(shape)
    End Sub

    Private Sub AdjustNumberOfRowsAndColumns(powerPointTable As Microsoft.Office.Interop.PowerPoint.Table)
        ' Adds or removes one row or column at a time, always deleting the last one, until the
        ' table matches RangeValues. For example, a 3x3 table filled with 5x2 values gains two
        ' rows and loses its third column.
        While NumberOfVisibleRows > powerPointTable.Rows.Count
            powerPointTable.Rows.Add()
        End While
        While NumberOfVisibleRows < powerPointTable.Rows.Count
            powerPointTable.Rows(powerPointTable.Rows.Count).Delete()
        End While
        While NumberOfVisibleColumns > powerPointTable.Columns.Count
            powerPointTable.Columns.Add()
        End While
        While NumberOfVisibleColumns < powerPointTable.Columns.Count
            powerPointTable.Columns(powerPointTable.Columns.Count).Delete()
        End While
    End Sub

    Private Sub FillPowerPointTable(powerPointTable As Microsoft.Office.Interop.PowerPoint.Table)
        For rowIndex = 0 To NumberOfVisibleRows - 1
            For columnIndex = 0 To NumberOfVisibleColumns - 1
                Dim range = RangeValues(rowIndex, columnIndex)
                Dim cell = powerPointTable.Cell(rowIndex + 1, columnIndex + 1)
                ' A cell is written only when its text differs, so refilling an existing table
                ' touches only the changed cells.
                If cell.Text() <> range Then
                    cell.SetText(range)
                End If
            Next
        Next
    End Sub

    Private Shared Sub UnselectShapes(shape As Microsoft.Office.Interop.PowerPoint.Shape)
        ' Returns without change when there is no selection, or when the selection is not a shape
        ' selection, so text and slide selections stay as they are.
        Dim selection = shape.Application.TryGetSelection()
        If selection Is Nothing Then
            Exit Sub
        End If

        Dim selectionType = selection.TryGetTypeOrNothing()
        If Not selectionType.Is(Microsoft.Office.Interop.PowerPoint.PpSelectionType.ppSelectionShapes) Then
            Exit Sub
        End If

        selection.Unselect()
    End Sub
End Class
End Namespace
