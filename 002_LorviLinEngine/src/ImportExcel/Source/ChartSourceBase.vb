' Shared base for chart import sources, holding the Excel chart and a wrapper over its containing
' worksheet or chart sheet. Sheet name, id, visibility, activation and drawing-object protection
' are delegated to that wrapper, while subclasses supply the chart's name, width and copy
' behaviour. The display name is fixed at construction from the chart title and name, and
' SpecificDispose releases both COM references.
Imports Excel = Microsoft.Office.Interop.Excel
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools

Namespace ImportExcel.Source
Public MustInherit Class ChartSourceBase
    Inherits ImportSource

    Protected Sub New(workBook As MsExcel.Workbook, chart As MsExcel.Chart, chartOrSheet As IChartOrSheetWrapper, id As ExportID)
        MyBase.New(workBook, id)
        ' Chart must be assigned before Name is computed, because GetSourceFullName and the
        ' subclass's GetChartName read it while the subclass constructor body has not yet run.
        Me.Chart = chart
        _chartOrSheetChartWrapper = chartOrSheet
        Name = GetSourceFullName()
    End Sub

    Public Overrides Property SheetVisibility As MsExcel.XlSheetVisibility
        Get
            Return _chartOrSheetChartWrapper.Visible
        End Get
        Set(ByVal value As MsExcel.XlSheetVisibility)
            _chartOrSheetChartWrapper.Visible = value
        End Set
    End Property

    Protected MustOverride Function GetChartName() As String

    Public Overrides ReadOnly Property SourceDetails As String
        Get
            Return GetSourceFullName()
        End Get
    End Property

    Public Overrides ReadOnly Property SheetName As String
        Get
            Return _chartOrSheetChartWrapper.Name
        End Get
    End Property

    Public Overrides ReadOnly Property SheetId As String
        Get
            Return _chartOrSheetChartWrapper.SheetId
        End Get
    End Property

    Public Overrides ReadOnly Property DeletedByUser As Boolean
        Get
            ' Reading Name serves as a probe: a deleted or released chart throws, and any
            ' exception means the chart is gone.
            If Chart Is Nothing Then Return True

            Try
                Dim unused = Chart.Name
            Catch
                Return True
            End Try

            Return False
        End Get
    End Property

    Public Overrides Sub Activate()
        Try
            Dim w As MsExcel.Workbook = _chartOrSheetChartWrapper.Parent
            Dim xlapp As MsExcel.Application = w.Parent
            ' The owning workbook is activated only when not already active, then the wrapper
            ' activates the chart itself; any failure is ignored.
            If Not w Is xlapp.ActiveWorkbook Then
                w.Activate()
            End If
            _chartOrSheetChartWrapper.Activate(Chart)
        Catch
        End Try
    End Sub

#Region "IDisposable"
    Protected Overrides Sub SpecificDispose()
        _chartOrSheetChartWrapper.Release()

        ' Chart is set to Nothing after release, so DeletedByUser then reports True.
        System.Runtime.InteropServices.Marshal.ReleaseComObject(Chart)
        Chart = Nothing
    End Sub
#End Region

#Region "Export"

    Public Overrides Sub RecordExport(Optional newUid2 As String = "")
        _exportId = ExportID.SaveExport(Chart, newUid2, SourceInfo.AdditionalData, SourceInfo.NoResizeOnUpdate)
    End Sub

    Public Overrides Sub UnrecordExport()
        ExportID.UnsaveExport(Chart)
    End Sub

    Public Overrides Function ProtectionAllowsUpdate() As Boolean
        ' With no wrapper there is no protection to check, so updating is allowed.
        If _chartOrSheetChartWrapper Is Nothing Then Return True
        Return Not _chartOrSheetChartWrapper.ProtectDrawingObjects
    End Function

    Public Overrides Function ProtectionAllowsExport() As Boolean
        Return ProtectionAllowsUpdate()
    End Function

    Public Overrides Sub EnableDrawingObjectsDisplayIfNeeded()
        ' Shapes, including charts, are made visible workbook-wide; the property is written only
        ' when it differs.
        If Wb.DisplayDrawingObjects = MsExcel.XlDisplayDrawingObjects.xlDisplayShapes Then Return
        Wb.DisplayDrawingObjects = MsExcel.XlDisplayDrawingObjects.xlDisplayShapes
    End Sub

#End Region

    Friend Overrides Function GetAvailability(ByRef makeSheetsVisible As Boolean?) As SourceAvailability
        ' Drawing objects are shown before the base availability check runs.
        EnableDrawingObjectsDisplayIfNeeded()
        Return MyBase.GetAvailability(makeSheetsVisible)
    End Function

#Region "Name"
    Private Function GetChartTitle() As String
        If Chart.HasTitle Then
            Dim oChTitle As MsExcel.ChartTitle
            oChTitle = Chart.ChartTitle
            Return oChTitle.Text
        End If

        Return Nothing
    End Function

    Private Function GetSourceFullName() As String
        Dim chartTitle = GetChartTitle
        Dim chartName = GetChartName()
        ' Title Sales and chart name Chart 1 give "Sales (Chart 1)"; a chart without a title gives
        ' just "Chart 1".
        Return If(chartTitle Is Nothing, chartName, $"{chartTitle} ({chartName})")
    End Function

#End Region

    Public Chart As MsExcel.Chart
    Private ReadOnly _chartOrSheetChartWrapper As IChartOrSheetWrapper


End Class
End Namespace
