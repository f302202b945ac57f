' Declares chart creation from the selection, reporting success and tagged with a tracking action.
Imports LorviLin.Stats.Tracking

Namespace ExcelToolbox.Charts
Public Interface IChartBuilder

    ReadOnly Property LorviLinAction As LorviLinActions

    Function TryCreateChartFromSelection() As Boolean

End Interface
End Namespace
