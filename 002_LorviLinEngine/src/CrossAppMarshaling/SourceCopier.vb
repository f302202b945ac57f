' Turns a late-bound source object into a matching IImportSource. GetSourceCopy reads SourceType,
' dispatches through a dictionary to one of five private builders, and then copies CopiedAsBitmap
' onto the result. Each builder casts SourceInfo to ExportID and takes the object's Rng or Chart.
' ExcelMethods uses the returned source to record, copy or unrecord an export.
Imports LorviLin.Engine.ExcelExport.Source
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.Tools.Extensions
Namespace CrossAppMarshaling
Friend Class SourceCopier

    Private Shared Function GetCellContentCopy(source As Object) As IImportSource
        Dim exportID = CType(source.SourceInfo, ExportID)
        Dim rng = CType(source.Rng, Microsoft.Office.Interop.Excel.Range)

        Return New CellSource(exportID, rng)
    End Function

    Private Shared Function GetRangeCopy(source As Object) As IImportSource
        Dim exportID = CType(source.SourceInfo, ExportID)
        Dim rng = CType(source.Rng, Microsoft.Office.Interop.Excel.Range)

        Return New RangeSource(exportID, rng, Nothing)
    End Function

    ''' <summary>
    ''' This is the only builder that carries data beyond the range. RangeValues must hold a
    ''' two-dimensional String array, or the cast fails, and it is assigned to the new source after
    ''' construction.
    ''' </summary>
    Private Shared Function GetRangeContentCopy(source As Object) As IImportSource
        Dim exportID = CType(source.SourceInfo, ExportID)
        Dim rng = CType(source.Rng, Microsoft.Office.Interop.Excel.Range)
        Dim stringRangeValues = CType(source.RangeValues, String(,))
        Dim rangeContentSource As New RangeContentSource(exportID, rng, Nothing)
        rangeContentSource.RangeValues = stringRangeValues
        Return rangeContentSource
    End Function

    Private Shared Function GetChartCopy(source As Object) As IImportSource
        Dim exportID = CType(source.SourceInfo, ExportID)
        Dim chart = CType(source.Chart, Microsoft.Office.Interop.Excel.Chart)
        ' The chart passes through ThrowIfChartHasNullSize before any ChartSource is built, so an
        ' exception there stops the whole copy.
        chart.ThrowIfChartHasNullSize()
        Return New ChartSource(exportID, chart)
    End Function

    Private Shared Function GetChartObjectCopy(source As Object) As IImportSource
        Dim exportID = CType(source.SourceInfo, ExportID)
        Dim chart = CType(source.Chart, Microsoft.Office.Interop.Excel.Chart)
        chart.ThrowIfChartHasNullSize()
        Return New ChartObjectSource(exportID, chart)
    End Function

    Private Delegate Function GetSourceCopyMethod(source As Object) As IImportSource

    ''' <summary>
    ''' A new dictionary is built per call, and a SourceType outside the five keys reaches
    ''' NotSupportedException.
    ''' </summary>
    Public Shared Function GetSourceCopy(source As Object) As IImportSource
        Dim sourceType As ExportTypes = source.SourceType
        Dim sourceCopyList As New Dictionary(Of ExportTypes, GetSourceCopyMethod)
        sourceCopyList.Add(ExportTypes.CellContent, AddressOf GetCellContentCopy)
        sourceCopyList.Add(ExportTypes.Range, AddressOf GetRangeCopy)
        sourceCopyList.Add(ExportTypes.RangeContent, AddressOf GetRangeContentCopy)
        sourceCopyList.Add(ExportTypes.Chart, AddressOf GetChartCopy)
        sourceCopyList.Add(ExportTypes.ChartObject, AddressOf GetChartObjectCopy)
        If sourceCopyList.ContainsKey(sourceType) Then
            Dim importSource As IImportSource = sourceCopyList(sourceType).Invoke(source)
            ' No builder passes CopiedAsBitmap, so it is set here.
            ' ExposedCopySourceToClipBoardAndRecordExport later writes the value from the import
            ' source back onto the source after CopyData.
            importSource.CopiedAsBitmap = source.CopiedAsBitmap
            Return importSource
        End If

        Throw New NotSupportedException()
    End Function

End Class
End Namespace
