' Carries a stacked waterfall's two consolidation flags; the options view model shows each one
' inverted as a stacking toggle.
Imports LorviLin.Engine.Excel.Charts.Waterfall
Imports LorviLin.Engine.Tools.Extensions.ExcelCellExtensions
Imports LorviLin.Engine.Tools.Extensions.ExcelNamesExtensions
Imports LorviLin.Engine.Tools.Helpers

Namespace Excel.Charts
Public Class StackedWaterfallOptions
	Public Property ConsolidatePillars As Boolean
	Public Property ConsolidateVariations As Boolean
End Class
End Namespace
