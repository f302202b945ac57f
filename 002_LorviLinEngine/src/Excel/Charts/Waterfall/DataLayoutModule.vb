' Describes how waterfall data is laid out; both single-series layouts, horizontal and vertical,
' count as having only one data series.
Namespace Excel.Charts.Waterfall
Friend Module DataLayoutModule

	Friend Enum DataLayout
		OneHorizontalSeries = 0
		OneVerticalSeries = 1
		MoreThanOneSeries = 2
	End Enum

	Friend Function HasOnlyOneDataSeries(dataLayout As DataLayout) As Boolean
		Return dataLayout = DataLayout.OneHorizontalSeries OrElse dataLayout = DataLayout.OneVerticalSeries
	End Function

End Module
End Namespace
