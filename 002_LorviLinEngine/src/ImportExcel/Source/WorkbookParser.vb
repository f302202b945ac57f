Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.CrossAppMarshaling.LorviLinAddinFinder
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.Tools

Namespace ImportExcel.Source
    ''' <summary>
    ''' Finds, in the workbooks open in Excel, the sources an export was made from: a range keeps its
    ''' export ID in a workbook name, a chart in its storage shape. Several sources can carry the
    ''' same ID (a sheet copied with its names, a workbook saved under another name); they are all
    ''' potential sources, and the link's update chooses among them.
    ''' </summary>
    Public NotInheritable Class WorkbookParser
        Private Sub New()
        End Sub

#Region "In Excel: the sources of a workbook"

        ''' <summary>
        ''' The names of the workbook that record an export of <paramref name="uid"/>. When several
        ''' do, those whose second ID is <paramref name="uid2"/> are kept, if any is.
        ''' </summary>
        Public Shared Function GetSourceTableInWb(wb As Workbook, uid As String, uid2 As String) As Name()
            Dim candidates = GetExportNames(wb).Where(Function(entry) entry.Id.Uid = uid).ToList()
            Return NarrowByUid2(candidates, Function(entry) entry.Id.Uid2, uid2).Select(Function(entry) entry.Name).ToArray()
        End Function

        ''' <summary>The names recording any of the exports, the i-th uid going with the i-th uid2.</summary>
        Public Shared Function GetSourceTableInWb(wb As Workbook, uids As String(), uid2s As String()) As Name()
            Return uids.SelectMany(Function(uid, index) GetSourceTableInWb(wb, uid, SecondIdAt(uid2s, index))).ToArray()
        End Function

        ''' <summary>
        ''' The charts of the workbook, on chart sheets or on worksheets, that record an export of
        ''' <paramref name="uid"/>, narrowed by <paramref name="uid2"/> as the names are.
        ''' </summary>
        Public Shared Function GetSourceChartInWb(wb As Workbook, uid As String, uid2 As String) As Chart()
            Dim candidates = GetCharts(wb).
                Select(Function(chart) (Chart:=chart, Id:=TryGetChartId(chart))).
                Where(Function(entry) entry.Id IsNot Nothing AndAlso entry.Id.Uid = uid).ToList()
            Return NarrowByUid2(candidates, Function(entry) entry.Id.Uid2, uid2).Select(Function(entry) entry.Chart).ToArray()
        End Function

        Public Shared Function GetSourceChartInWb(wb As Workbook, uids As String(), uid2s As String()) As Chart()
            Return uids.SelectMany(Function(uid, index) GetSourceChartInWb(wb, uid, SecondIdAt(uid2s, index))).ToArray()
        End Function

#End Region

#Region "In the destination: the potential sources of links"

        Public Shared Function GetListOfOpennedWbs(excelInstances As List(Of Application)) As List(Of Workbook)
            Return excelInstances.SelectMany(Function(application) application.Workbooks.Cast(Of Workbook)()).ToList()
        End Function

        ''' <summary>The potential sources of one link, in every Excel instance running.</summary>
        Public Shared Function GetPotentialSources(storedSourceInformation As LinkStoredInformation) As List(Of IImportSource)
            Return GetPotentialSources(ExcelAppFinder.GetExcelObjects(), storedSourceInformation)
        End Function

        ''' <summary>The potential sources of each link, in the order of the links.</summary>
        Public Shared Function GetPotentialSourcesMultiple(excelInstances As List(Of Application), links As List(Of LorviLinLinkBase)) As List(Of List(Of IImportSource))
            Return links.Select(Function(link) GetPotentialSources(excelInstances, link.StoredSourceInformation)).ToList()
        End Function

        ''' <summary>
        ''' Each workbook is searched by the add-in of its own Excel instance, for names when the
        ''' export was a range and for charts when it was a chart.
        ''' </summary>
        Private Shared Function GetPotentialSources(excelInstances As List(Of Application), storedSourceInformation As LinkStoredInformation) As List(Of IImportSource)
            Dim id = storedSourceInformation.Id
            Dim sources As New List(Of IImportSource)
            Dim addinFinder As New AddinFinder()
            For Each application In excelInstances
                Dim excelAddin = addinFinder.GetExcelAddinWrapper(application)
                For Each workbook As Workbook In application.Workbooks
                    Try
                        If IsChartExport(id.ExportType) Then
                            For Each chart In excelAddin.ExposedGetSourceChartInWb(workbook, id.Uid, id.Uid2)
                                sources.Add(ImportSource.GetChartSource(chart, ExportID.GetChartID(chart)))
                            Next
                        Else
                            For Each name In excelAddin.ExposedGetSourceTableInWb(workbook, id.Uid, id.Uid2)
                                sources.Add(CreateRangeSource(name))
                            Next
                        End If
                    Catch ex As Exception
                        ' A workbook that can't be read (protected, being edited) holds no source.
                        Log.Error($"{NameOf(WorkbookParser)}: sources of {id.Uid} not read in a workbook", ex)
                    End Try
                Next
            Next
            Return sources
        End Function

        Private Shared Function IsChartExport(exportType As ExportTypes) As Boolean
            Return exportType = ExportTypes.Chart OrElse exportType = ExportTypes.ChartObject
        End Function

        ''' <summary>The source a name records, of the kind its export ID says.</summary>
        Private Shared Function CreateRangeSource(name As Name) As IImportSource
            Dim id As New ExportID(name.Name)
            Dim range As Range = name.RefersToRange
            Select Case id.ExportType
                Case ExportTypes.CellContent
                    Return New CellSource(id, range)
                Case ExportTypes.RangeContent
                    Return New ExcelExport.Source.RangeContentSource(id, range, Nothing)
                Case Else
                    Return New RangeSource(id, range, Nothing)
            End Select
        End Function

#End Region

        ''' <summary>The workbook's names that hold an export ID and still refer to a range.</summary>
        Private Shared Iterator Function GetExportNames(wb As Workbook) As IEnumerable(Of (Name As Name, Id As ExportID))
            For Each name As Name In wb.Names
                Dim id As ExportID = Nothing
                Try
                    If Not ExportID.StringIsId(name.Name) Then Continue For
                    Dim range = name.RefersToRange
                    id = New ExportID(name.Name)
                Catch
                    ' A name whose range was deleted (#REF!) records no source any more.
                    Continue For
                End Try
                Yield (name, id)
            Next
        End Function

        Private Shared Iterator Function GetCharts(wb As Workbook) As IEnumerable(Of Chart)
            For Each chart As Chart In wb.Charts
                Yield chart
            Next
            For Each sheet As Worksheet In wb.Worksheets
                For Each chartObject As ChartObject In DirectCast(sheet.ChartObjects(), ChartObjects)
                    Yield chartObject.Chart
                Next
            Next
        End Function

        Private Shared Function TryGetChartId(chart As Chart) As ExportID
            Try
                Return ExportID.GetChartID(chart)
            Catch
                Return Nothing
            End Try
        End Function

        Private Shared Function NarrowByUid2(Of T)(candidates As List(Of T), getUid2 As Func(Of T, String), uid2 As String) As List(Of T)
            If candidates.Count < 2 OrElse String.IsNullOrEmpty(uid2) Then Return candidates
            Dim matching = candidates.Where(Function(candidate) getUid2(candidate) = uid2).ToList()
            Return If(matching.Count > 0, matching, candidates)
        End Function

        Private Shared Function SecondIdAt(uid2s As String(), index As Integer) As String
            Return If(uid2s IsNot Nothing AndAlso index < uid2s.Length, uid2s(index), String.Empty)
        End Function
    End Class
End Namespace
