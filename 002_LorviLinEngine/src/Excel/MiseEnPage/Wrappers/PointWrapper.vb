' Adapts a chart Point to IChartDataWrapper so styling code can handle one point through the same
' interface as other chart data; Border and Format read straight from the point.
Imports LorviLin.Engine.Tools.Extensions

Namespace Excel.MiseEnPage.Wrappers
    Public Class PointWrapper
        Implements IChartDataWrapper

        Private ReadOnly _point As Microsoft.Office.Interop.Excel.Point

        Public ReadOnly Property Border As Microsoft.Office.Interop.Excel.Border Implements IChartDataWrapper.Border
            Get
                Return _point.Border
            End Get
        End Property


        Public ReadOnly Property Format As Microsoft.Office.Interop.Excel.ChartFormat Implements IChartDataWrapper.Format
            Get
                Return _point.Format
            End Get
        End Property


        Public ReadOnly Property HasDataLabels As Boolean Implements IChartDataWrapper.HasDataLabels
            Get
                ' Uses the TrySaferHasDataLabel extension imported above rather than reading the
                ' point's property directly.
                Return _point.TrySaferHasDataLabel()
            End Get
        End Property


        Public ReadOnly Property DataLabels As IDataLabelsWrapper Implements IChartDataWrapper.DataLabels
            Get
                ' Builds a fresh DataLabelWrapper on each read, so two reads return different
                ' wrapper objects around the point's DataLabel.
                Return New DataLabelWrapper(_point.DataLabel)
            End Get
        End Property

        Public Sub New(point As Microsoft.Office.Interop.Excel.Point)
            _point = point
        End Sub
    End Class

End Namespace
