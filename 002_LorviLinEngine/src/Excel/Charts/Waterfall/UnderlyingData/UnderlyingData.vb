Imports ExcelInterop = Microsoft.Office.Interop.Excel

Namespace Excel.Charts.Waterfall.UnderlyingData
''' <summary>
''' Contains all data of the chart
''' </summary>
Public Class ChartData

    ''' <summary>
    ''' Gets or sets the connector.
    ''' </summary>
    ''' <value>
    ''' The connector.
    ''' </value>
    Public Property Connector As Connector

    ''' <summary>
    ''' Gets or sets the data.
    ''' </summary>
    ''' <value>
    ''' The data.
    ''' </value>
    Public Property Data As List(Of DataSeries)

    ''' <summary>
    ''' Gets or sets the combined data.
    ''' </summary>
    ''' <value>
    ''' The combined data.
    ''' </value>
    Public Property CombinedData As CombinedData

    ''' <summary>
    ''' Gets or sets the current total.
    ''' </summary>
    ''' <value>
    ''' The current total.
    ''' </value>
    Public Property CurrentTotal As CurrentTotal

    ''' <summary>
    ''' Gets or sets the variations.
    ''' </summary>
    ''' <value>
    ''' The variations.
    ''' </value>
    Public Property Variations As Variations

    ''' <summary>
    ''' Gets or sets the pillar.
    ''' </summary>
    ''' <value>
    ''' The pillar.
    ''' </value>
    Public Property Pillar As Pillar

    ''' <summary>
    ''' Gets or sets the total label.
    ''' </summary>
    ''' <value>
    ''' The total label.
    ''' </value>
    Public Property TotalLabel As TotalLabel

    ''' <summary>
    ''' Gets or sets the gap.
    ''' </summary>
    ''' <value>
    ''' The gap.
    ''' </value>
    Public Property Gap As Gap

    ''' <summary>
    ''' Gets or sets the number.
    ''' </summary>
    ''' <value>
    ''' The number.
    ''' </value>
    Public Property Number As String

    ''' <summary>
    ''' Gets or sets the computed range for waterfall.
    ''' </summary>
    ''' <value>
    ''' The computed range.
    ''' </value>
    Public Property ComputedRange As ExcelInterop.Range

    ''' <summary>
    ''' No argument is checked for Nothing, and every property stays settable, so any part may be
    ''' missing or replaced after construction. The parameters are not in property order:
    ''' combinedData and currentTotal come last.
    ''' </summary>
    Public Sub New(connector As Connector,
                   data As List(Of DataSeries),
                   variations As Variations,
                   pillar As Pillar,
                   totalLabel As TotalLabel,
                   gap As Gap,
                   number As String,
                   currentChartComputedRange As ExcelInterop.Range,
                   combinedData As CombinedData,
                   currentTotal As CurrentTotal)

        Me.Connector = connector
        ' The list reference is kept, not copied, so adding or removing series through the
        ' caller's list also changes Data here.
        Me.Data = data
        Me.Variations = variations
        Me.Pillar = pillar
        Me.TotalLabel = totalLabel
        Me.Gap = gap
        Me.Number = number
        ' The argument currentChartComputedRange is stored in ComputedRange, so named-argument
        ' calls must use the longer name.
        Me.ComputedRange = currentChartComputedRange
        Me.CombinedData = combinedData
        Me.CurrentTotal = currentTotal
    End Sub
End Class

''' <summary>
''' Contains combined data
''' </summary>
Public Class CombinedData

    ''' <summary>
    ''' Gets or sets the data.
    ''' </summary>
    ''' <value>
    ''' The data.
    ''' </value>
    Public Property Data As ExcelInterop.Range

    ''' <summary>
    ''' The range is stored as given, Nothing included, and can be reassigned later through Data.
    ''' </summary>
    Public Sub New(data As ExcelInterop.Range)
        Me.Data = data
    End Sub
End Class

''' <summary>
''' Contains the connector data
''' </summary>
Public Class Connector

    ''' <summary>
    ''' Gets or sets the y values.
    ''' </summary>
    ''' <value>
    ''' The y values.
    ''' </value>
    Public Property YValues As ExcelInterop.Range

    ''' <summary>
    ''' The argument name yValuesRange differs from the property YValues, so named-argument calls
    ''' must use yValuesRange.
    ''' </summary>
    Public Sub New(yValuesRange As ExcelInterop.Range)
        Me.YValues = yValuesRange
    End Sub
End Class

''' <summary>
''' Contains the current total data
''' </summary>
Public Class CurrentTotal

    ''' <summary>
    ''' Gets or sets the data.
    ''' </summary>
    ''' <value>
    ''' The data.
    ''' </value>
    Public Property Data As ExcelInterop.Range

    Public Sub New(data As ExcelInterop.Range)
        Me.Data = data
    End Sub
End Class

''' <summary>
''' Model of a data series, from the underlying data expressed as a waterfall chart
''' </summary>
Public Class DataSeries

    ''' <summary>
    ''' Gets or sets the ID.
    ''' </summary>
    ''' <value>
    ''' The ID.
    ''' </value>
    Public Property ID As Integer

    ''' <summary>
    ''' Gets or sets the name cell or nothing.
    ''' </summary>
    ''' <value>
    ''' The name cell or nothing.
    ''' </value>
    Public Property NameCellOrNothing As ExcelInterop.Range

    ''' <summary>
    ''' Gets or sets the above negative.
    ''' </summary>
    ''' <value>
    ''' The above negative.
    ''' </value>
    Public Property AboveNegative As ExcelInterop.Range

    ''' <summary>
    ''' Gets or sets the above positive.
    ''' </summary>
    ''' <value>
    ''' The above positive.
    ''' </value>
    Public Property AbovePositive As ExcelInterop.Range

    ''' <summary>
    ''' Gets or sets the below negative.
    ''' </summary>
    ''' <value>
    ''' The below negative.
    ''' </value>
    Public Property BelowNegative As ExcelInterop.Range

    ''' <summary>
    ''' Gets or sets the below positive.
    ''' </summary>
    ''' <value>
    ''' The below positive.
    ''' </value>
    Public Property BelowPositive As ExcelInterop.Range

    ''' <summary>
    ''' Gets or sets the labels.
    ''' </summary>
    ''' <value>
    ''' The labels.
    ''' </value>
    Public Property Labels As LabelSeries

    ''' <summary>
    ''' All ranges are kept as given, Nothing included. Nothing checks that the four above and below
    ''' ranges have matching sizes, or that ID is unique within ChartData.Data.
    ''' </summary>
    Public Sub New(id As Integer,
                   nameCellOrNothing As ExcelInterop.Range,
                   aboveNegative As ExcelInterop.Range,
                   abovePositive As ExcelInterop.Range,
                   belowNegative As ExcelInterop.Range,
                   belowPositive As ExcelInterop.Range,
                   labels As LabelSeries)

        Me.ID = id
        Me.NameCellOrNothing = nameCellOrNothing
        Me.AboveNegative = aboveNegative
        Me.AbovePositive = abovePositive
        Me.BelowNegative = belowNegative
        Me.BelowPositive = belowPositive
        Me.Labels = labels
    End Sub
End Class

''' <summary>
''' Contains the Gap datas
''' </summary>
Public Class Gap

    ''' <summary>
    ''' Gets or sets the data.
    ''' </summary>
    ''' <value>
    ''' The data.
    ''' </value>
    Public Property Data As ExcelInterop.Range

    Public Sub New(data As ExcelInterop.Range)
        Me.Data = data
    End Sub
End Class

''' <summary>
''' Model of labels for one series
''' </summary>
Public Class LabelSeries

    ''' <summary>
    ''' Gets or sets the positions.
    ''' </summary>
    ''' <value>
    ''' The positions.
    ''' </value>
    Public Property Positions As ExcelInterop.Range

    ''' <summary>
    ''' Positions is stored unchecked; nothing ties its size to the series ranges it labels.
    ''' </summary>
    Public Sub New(positions As ExcelInterop.Range)
        Me.Positions = positions
    End Sub
End Class

''' <summary>
''' Holds the pillar of the chart
''' </summary>
Public Class Pillar

    ''' <summary>
    ''' Gets or sets the pillar label data.
    ''' </summary>
    ''' <value>
    ''' The pillar label data.
    ''' </value>
    Public Property PillarLabelData As ExcelInterop.Range

    ''' <summary>
    ''' The argument is named data but is stored in PillarLabelData, so a call with named arguments
    ''' must write data:=, not pillarLabelData:=.
    ''' </summary>
    Public Sub New(data As ExcelInterop.Range)
        Me.PillarLabelData = data
    End Sub
End Class

End Namespace
