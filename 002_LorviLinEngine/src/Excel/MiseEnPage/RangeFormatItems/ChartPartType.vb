' Names the chart part kinds: a single point, a whole series, or any other part.
Namespace Excel.MiseEnPage.RangeFormatItems
Public Enum ChartPartType

    OtherChartPart
    Point
    Series

End Enum
End Namespace
