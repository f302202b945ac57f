' Adapts a single chart DataLabel to IDataLabelsWrapper, so formatting code can style one label
' the same way as a whole DataLabels collection. Each property reads straight through to the
' wrapped COM object on every access, with nothing cached.
Namespace Excel.MiseEnPage.Wrappers
    Public Class DataLabelWrapper
        Implements IDataLabelsWrapper

        Private ReadOnly _dataLabel As Microsoft.Office.Interop.Excel.DataLabel

        Public ReadOnly Property Format As Microsoft.Office.Interop.Excel.ChartFormat Implements IDataLabelsWrapper.Format
            Get
                Return _dataLabel.Format
            End Get
        End Property

        Public ReadOnly Property Font As Microsoft.Office.Interop.Excel.Font Implements IDataLabelsWrapper.Font
            Get
                Return _dataLabel.Font
            End Get
        End Property

        Public ReadOnly Property Interior As Microsoft.Office.Interop.Excel.Interior Implements IDataLabelsWrapper.Interior
            Get
                Return _dataLabel.Interior
            End Get
        End Property

        ''' <summary>
        ''' The wrapped label is fixed for the wrapper's lifetime.
        ''' </summary>
        Public Sub New(dataLabel As Microsoft.Office.Interop.Excel.DataLabel)
            _dataLabel = dataLabel
        End Sub
    End Class

End Namespace
