' Extends the area wrapper with a data-labels flag and the wrapped data labels.
Namespace Excel.MiseEnPage.Wrappers
Public Interface IChartDataWrapper
    Inherits IAreaWrapper


    ReadOnly Property HasDataLabels As Boolean
    ReadOnly Property DataLabels As IDataLabelsWrapper

End Interface
End Namespace
