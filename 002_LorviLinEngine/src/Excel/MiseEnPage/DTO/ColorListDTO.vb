' Holds a chart color palette as a JSON-serializable value type: seven named slots for chart area,
' stack labels, plot area and bridge parts, plus ten series slots, all Integer except the nullable
' PlotArea. CreateFrom copies a ColorList into the structure slot by slot, and ToColorList copies
' it back the same way, so a palette can round-trip through storage. Json.NET builds instances
' through the marked constructor. Both conversions depend on the slots being listed in the same
' order everywhere.
Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.ExcelToolbox.Formatting

Namespace Excel.MiseEnPage.DTO
    <Serializable>
    <SerializedIn("StyleLibraryPersistence", Method.Json, "")>
    Public Structure ColorListDTO

        Public Property ChartArea As Integer
        Public Property StackLabel As Integer
        ''' <summary>
        ''' The only nullable slot. Nothing here stays Nothing through the constructor and
        ''' CreateFrom, and ToColorList hands it to ColorList.PlotArea as is, so an unset plot area
        ''' stays distinct from color 0.
        ''' </summary>
        Public Property PlotArea As Integer?
        Public Property BridgeUp As Integer
        Public Property BridgeDown As Integer
        Public Property BridgeLabel As Integer
        Public Property BridgeTotal As Integer
        Public Property Series1 As Integer
        Public Property Series2 As Integer
        Public Property Series3 As Integer
        Public Property Series4 As Integer
        Public Property Series5 As Integer
        Public Property Series6 As Integer
        Public Property Series7 As Integer
        Public Property Series8 As Integer
        Public Property Series9 As Integer
        Public Property Series10 As Integer

        ''' <summary>
        ''' Json.NET matches JSON property names to these parameter names, ignoring case. A slot
        ''' missing from the JSON gets the parameter's default, which is 0, or Nothing for PlotArea.
        ''' </summary>
        <JsonConstructor>
        Public Sub New(chartArea As Integer, stackLabel As Integer, plotArea As Integer?, bridgeUp As Integer, bridgeDown As Integer, bridgeLabel As Integer, bridgeTotal As Integer, series1 As Integer, series2 As Integer, series3 As Integer, series4 As Integer, series5 As Integer, series6 As Integer, series7 As Integer, series8 As Integer, series9 As Integer, series10 As Integer)
            Me.ChartArea = chartArea
            Me.StackLabel = stackLabel
            Me.PlotArea = plotArea
            Me.BridgeUp = bridgeUp
            Me.BridgeDown = bridgeDown
            Me.BridgeLabel = bridgeLabel
            Me.BridgeTotal = bridgeTotal
            Me.Series1 = series1
            Me.Series2 = series2
            Me.Series3 = series3
            Me.Series4 = series4
            Me.Series5 = series5
            Me.Series6 = series6
            Me.Series7 = series7
            Me.Series8 = series8
            Me.Series9 = series9
            Me.Series10 = series10
        End Sub

        Public Function ToColorList() As ColorList

            Return New ColorList With {
                .ChartArea = Me.ChartArea,
                .StackLabel = Me.StackLabel,
                .PlotArea = Me.PlotArea,
                .BridgeUp = Me.BridgeUp,
                .BridgeDown = Me.BridgeDown,
                .BridgeLabel = Me.BridgeLabel,
                .BridgeTotal = Me.BridgeTotal,
                .Series1 = Me.Series1,
                .Series2 = Me.Series2,
                .Series3 = Me.Series3,
                .Series4 = Me.Series4,
                .Series5 = Me.Series5,
                .Series6 = Me.Series6,
                .Series7 = Me.Series7,
                .Series8 = Me.Series8,
                .Series9 = Me.Series9,
                .Series10 = Me.Series10
            }
        End Function

        Public Shared Function CreateFrom(customColors As ColorList) As ColorListDTO
            ' The arguments are positional and nearly all Integer, so swapping two would still
            ' compile and silently swap colors. Keep this order identical to the constructor's
            ' parameter list.
            Dim dto = New ColorListDTO(customColors.ChartArea, customColors.StackLabel, customColors.PlotArea, customColors.BridgeUp, customColors.BridgeDown, customColors.BridgeLabel, customColors.BridgeTotal, customColors.Series1, customColors.Series2, customColors.Series3, customColors.Series4, customColors.Series5, customColors.Series6, customColors.Series7, customColors.Series8, customColors.Series9, customColors.Series10)
            Return dto
        End Function

    End Structure
End Namespace
