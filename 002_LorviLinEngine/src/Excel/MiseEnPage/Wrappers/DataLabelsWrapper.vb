' Adapts a chart's DataLabels collection to IDataLabelsWrapper, mirroring DataLabelWrapper, so
' styling code can handle a whole labels collection and a single label through one interface.
Namespace Excel.MiseEnPage.Wrappers
    Public Class DataLabelsWrapper
        Implements IDataLabelsWrapper

        ''' <summary>
        ''' Fixed at construction; every property below forwards to this object on each read rather
        ''' than caching the Format, Font or Interior.
        ''' </summary>
        Private ReadOnly _dataLabels As Microsoft.Office.Interop.Excel.DataLabels

        Public ReadOnly Property Format As Microsoft.Office.Interop.Excel.ChartFormat Implements IDataLabelsWrapper.Format
            Get
                Return _dataLabels.Format
            End Get
        End Property

        Public ReadOnly Property Font As Microsoft.Office.Interop.Excel.Font Implements IDataLabelsWrapper.Font
            Get
                Return _dataLabels.Font
            End Get
        End Property

        Public ReadOnly Property Interior As Microsoft.Office.Interop.Excel.Interior Implements IDataLabelsWrapper.Interior
            Get
                Return _dataLabels.Interior
            End Get
        End Property

        Public Sub New(dataLabels As Microsoft.Office.Interop.Excel.DataLabels)
            _dataLabels = dataLabels
        End Sub
    End Class

End Namespace
