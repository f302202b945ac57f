Namespace ImportExcel.Source
    ''' <summary>
    ''' The worksheet that holds an embedded chart, seen through the interface a chart sheet also
    ''' offers, each member passed through to the wrapped worksheet.
    ''' </summary>
    Friend Class SheetWrapper
        Implements IChartOrSheetWrapper

        Private _worksheet As Microsoft.Office.Interop.Excel.Worksheet

        Public Sub New(worksheet As Microsoft.Office.Interop.Excel.Worksheet)
            _worksheet = worksheet
        End Sub

        Public ReadOnly Property ProtectContents As Boolean Implements IChartOrSheetWrapper.ProtectContents
            Get
                Return _worksheet.ProtectContents
            End Get
        End Property

        Public ReadOnly Property ProtectionMode As Boolean Implements IChartOrSheetWrapper.ProtectionMode
            Get
                Return _worksheet.ProtectionMode
            End Get
        End Property

        Public ReadOnly Property ProtectDrawingObjects As Boolean Implements IChartOrSheetWrapper.ProtectDrawingObjects
            Get
                Return _worksheet.ProtectDrawingObjects
            End Get
        End Property

        Public ReadOnly Property Parent As Object Implements IChartOrSheetWrapper.Parent
            Get
                Return _worksheet.Parent
            End Get
        End Property

        Public Property Visible As Microsoft.Office.Interop.Excel.XlSheetVisibility Implements IChartOrSheetWrapper.Visible
            Get
                Return _worksheet.Visible
            End Get
            Set(value As Microsoft.Office.Interop.Excel.XlSheetVisibility)
                _worksheet.Visible = value
            End Set
        End Property

        Public ReadOnly Property Name As String Implements IChartOrSheetWrapper.Name
            Get
                Return _worksheet.Name
            End Get
        End Property

        Public ReadOnly Property SheetId As String Implements IChartOrSheetWrapper.SheetId
            Get
                Return ImportSource.GetWorksheetId(_worksheet)
            End Get
        End Property

        ''' <summary>Shows the worksheet, then the chart on it; a failure is swallowed, as for a chart sheet.</summary>
        Public Sub Activate(chart As Microsoft.Office.Interop.Excel.Chart) Implements IChartOrSheetWrapper.Activate
            Try
                _worksheet.Activate()
                DirectCast(chart.Parent, Microsoft.Office.Interop.Excel.ChartObject).Activate()
            Catch
            End Try
        End Sub

        ''' <summary>Every member reads the wrapped worksheet, so none may be used after this call.</summary>
        Public Sub Release() Implements IChartOrSheetWrapper.Release
            If System.Runtime.InteropServices.Marshal.IsComObject(_worksheet) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(_worksheet)
            _worksheet = Nothing
        End Sub
    End Class
End Namespace
