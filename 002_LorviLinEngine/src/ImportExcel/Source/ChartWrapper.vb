' Exposes an Excel interop Chart through the IChartOrSheetWrapper interface. Every property reads
' from or writes to the wrapped chart, except SheetId, which is computed by
' ImportSource.GetWorksheetId. Release must be the last call, because it frees the COM reference
' and clears the field that every other member reads.
Imports LorviLin.Common

Namespace ImportExcel.Source

Friend Class ChartWrapper
    Implements IChartOrSheetWrapper

    Private _chart As Microsoft.Office.Interop.Excel.Chart

    Public ReadOnly Property ProtectContents As Boolean Implements IChartOrSheetWrapper.ProtectContents
        Get
            Return _chart.ProtectContents
        End Get
    End Property

    Public ReadOnly Property ProtectionMode As Boolean Implements IChartOrSheetWrapper.ProtectionMode
        Get
            Return _chart.ProtectionMode
        End Get
    End Property

    Public ReadOnly Property ProtectDrawingObjects As Boolean Implements IChartOrSheetWrapper.ProtectDrawingObjects
        Get
            Return _chart.ProtectDrawingObjects
        End Get
    End Property

    Public ReadOnly Property Parent As Object Implements IChartOrSheetWrapper.Parent
        Get
            Return _chart.Parent
        End Get
    End Property

    Public Property Visible As Microsoft.Office.Interop.Excel.XlSheetVisibility Implements IChartOrSheetWrapper.Visible
        Get
            Return _chart.Visible
        End Get
        Set(value As Microsoft.Office.Interop.Excel.XlSheetVisibility)
            _chart.Visible = value
        End Set
    End Property

    Public ReadOnly Property Name As String Implements IChartOrSheetWrapper.Name
        Get
            Return _chart.Name
        End Get
    End Property

    Public ReadOnly Property SheetId As String Implements IChartOrSheetWrapper.SheetId
        Get
            ' The id comes from ImportSource.GetWorksheetId rather than from a chart property, and
            ' is computed again on each read.
            Return ImportSource.GetWorksheetId(_chart)
        End Get
    End Property

    Public Sub Activate(chart As Microsoft.Office.Interop.Excel.Chart) Implements IChartOrSheetWrapper.Activate
        ' Any exception from activation is swallowed, so a chart that cannot be activated does not
        ' interrupt the caller.
        Try
            _chart.Activate()
        Catch
        End Try
    End Sub

    Public Sub Release() Implements IChartOrSheetWrapper.Release
        ' ReleaseComObject decrements the runtime wrapper's reference count. Clearing the field
        ' afterwards makes later use fail with a NullReferenceException instead of reaching a
        ' released COM object.
        System.Runtime.InteropServices.Marshal.ReleaseComObject(_chart)
        _chart = Nothing
    End Sub

    Public Sub New(chart As Microsoft.Office.Interop.Excel.Chart)
        _chart = chart
    End Sub

End Class

End Namespace
