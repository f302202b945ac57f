' Draws a compound annual growth rate marker on an Excel chart. The marker is a rounded text box
' showing the rate, joined to two connector arrows, all added as named shapes inside the chart.
' Subclasses supply the initial and final values, the interval count and the CreateOrUpdateCagr
' entry point. They choose between a flat layout along the plot-area edge and a layout that
' follows the first and last category tops. Positions are in chart points, where Top grows
' downward, and almost every placement flips on InvertCagr, which moves the marker below the data
' instead of above.
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Charts
    ''' <summary>
    ''' Utilities to add a CAGR to a <see cref="Microsoft.Office.Interop.Excel.Chart"/>
    ''' </summary>
    Partial Friend MustInherit Class CagrChartWrapper

        ''' <summary>
        ''' The chart to compute a CAGR for.
        ''' </summary>
        Private ReadOnly _chart As Microsoft.Office.Interop.Excel.Chart

        ''' <summary>
        ''' Name of <see cref="Microsoft.Office.Interop.Excel.Shape"/> for the CAGR textbox
        ''' </summary> 
        Private Const TextBoxMarkerName As String = "CagrTextBox"
        ''' <summary>
        ''' Every shape the marker adds gets one of these names, so later calls can find and remove
        ''' it without keeping references.
        ''' </summary>
        Private Const ArrowFirstMarkerName As String = "CagrFirstArrow"
        Private Const ArrowSecondMarkerName As String = "CagrSecondArrow"
        Friend Const ArrowMarkerName As String = "CagrArrow"
        ''' <summary>
        ''' Lookup set for IsCagr: a top-level chart shape whose name is in this set is treated as
        ''' part of the marker and deleted by DeleteCagr.
        ''' </summary>
        Private Shared ReadOnly PossibleShapeNames As New HashSet(Of String) From {TextBoxMarkerName, ArrowFirstMarkerName, ArrowSecondMarkerName, ArrowMarkerName}

        ''' <summary>
        ''' Rounding digits applied to the raw ratio before it is scaled by 100, so the displayed
        ''' percentage keeps two decimals at most.
        ''' </summary>
        Private Const NumberOfDecimalPlacesCagrTxtBox = 4
        ''' <summary>
        ''' Column and line chart types on which IsChartValidForCagr accepts a marker; waterfall
        ''' charts are accepted separately through ChartTypeMarker.
        ''' </summary>
        Private Shared ReadOnly AllowedXlChartTypes As Microsoft.Office.Interop.Excel.XlChartType() =
        {
            Microsoft.Office.Interop.Excel.XlChartType.xl3DColumn, Microsoft.Office.Interop.Excel.XlChartType.xl3DColumnStacked, Microsoft.Office.Interop.Excel.XlChartType.xl3DColumnClustered, Microsoft.Office.Interop.Excel.XlChartType.xl3DColumnStacked100, Microsoft.Office.Interop.Excel.XlChartType.xlColumnClustered, Microsoft.Office.Interop.Excel.XlChartType.xlColumnStacked, Microsoft.Office.Interop.Excel.XlChartType.xlColumnStacked100, Microsoft.Office.Interop.Excel.XlChartType.xlCylinderCol, Microsoft.Office.Interop.Excel.XlChartType.xlCylinderColClustered, Microsoft.Office.Interop.Excel.XlChartType.xlCylinderColStacked, Microsoft.Office.Interop.Excel.XlChartType.xlCylinderColStacked100, Microsoft.Office.Interop.Excel.XlChartType.xlConeCol, Microsoft.Office.Interop.Excel.XlChartType.xlConeColClustered,
            Microsoft.Office.Interop.Excel.XlChartType.xlConeColStacked, Microsoft.Office.Interop.Excel.XlChartType.xlConeColStacked100, Microsoft.Office.Interop.Excel.XlChartType.xlPyramidCol, Microsoft.Office.Interop.Excel.XlChartType.xlPyramidColClustered, Microsoft.Office.Interop.Excel.XlChartType.xlPyramidColStacked, Microsoft.Office.Interop.Excel.XlChartType.xlPyramidColStacked100, Microsoft.Office.Interop.Excel.XlChartType.xlLine, Microsoft.Office.Interop.Excel.XlChartType.xlLineMarkers, Microsoft.Office.Interop.Excel.XlChartType.xlLineMarkersStacked, Microsoft.Office.Interop.Excel.XlChartType.xlLineMarkersStacked100, Microsoft.Office.Interop.Excel.XlChartType.xlLineStacked, Microsoft.Office.Interop.Excel.XlChartType.xlLineStacked100,
            Microsoft.Office.Interop.Excel.XlChartType.xl3DLine
        }

        ''' <summary>
        ''' Weight applied to both connector parts; ArrowColor below is applied to both as well.
        ''' </summary>
        Private Const ArrowLineWeight As Double = 1.5
        Private ReadOnly Property ArrowColor As Integer = LorviLinTheme.GreyColorsProvider.Black45.ToDrawingColor.ToArgb
        Private ReadOnly Property TextBoxFillColor As Integer = LorviLinTheme.GreyColorsProvider.Black30.ToDrawingColor.ToArgb

        Protected Sub New(ByRef chart As Microsoft.Office.Interop.Excel.Chart)
            _chart = chart
        End Sub

        Protected ReadOnly Property Chart As Microsoft.Office.Interop.Excel.Chart
            Get
                Return _chart
            End Get
        End Property

        ''' <summary>
        ''' True when the primary value axis plots in reverse order, so larger values are drawn
        ''' lower on the chart; InvertCagr combines this with the point positions.
        ''' </summary>
        Friend ReadOnly Property IsYAxisReversed As Boolean
            Get
                Dim yAxis As Microsoft.Office.Interop.Excel.Axis =
                DirectCast(Chart.Axes(Microsoft.Office.Interop.Excel.XlAxisType.xlValue, Microsoft.Office.Interop.Excel.XlAxisGroup.xlPrimary), Microsoft.Office.Interop.Excel.Axis)
                Return yAxis.ReversePlotOrder
            End Get
        End Property

        ''' <summary>
        ''' Category count taken from the length of the first series' XValues. It divides the plot
        ''' width in GetArrowWidth and GetArrowLeftEnd, so it must not be zero.
        ''' </summary>
        Private ReadOnly Property NumberOfXValues As Integer
            Get
                Dim series As Microsoft.Office.Interop.Excel.SeriesCollection =
                    DirectCast(Chart.SeriesCollection(), Microsoft.Office.Interop.Excel.SeriesCollection)
                Dim firstSerie As Microsoft.Office.Interop.Excel.Series = series.Item(1)
                Return firstSerie.XValues.length
            End Get
        End Property

        ''' <summary>
        ''' Inside dimensions of the plot area, excluding tick labels. They bound the arrow
        ''' horizontally and clamp it vertically in AdjustLineIfOverlap.
        ''' </summary>
        Private ReadOnly Property PlotAreaWidth As Double
            Get
                Return _chart.PlotArea.InsideWidth
            End Get
        End Property

        Private ReadOnly Property PlotAreaLeft As Double
            Get
                Return _chart.PlotArea.InsideLeft
            End Get
        End Property

        Private ReadOnly Property PlotAreaTop As Double
            Get
                Return _chart.PlotArea.InsideTop
            End Get
        End Property

        Private ReadOnly Property PlotAreaHeight As Double
            Get
                Return _chart.PlotArea.InsideHeight
            End Get
        End Property

        ''' <summary>
        ''' Cache for InvertCagr. It is filled on the first call and reused for the lifetime of this
        ''' instance, even if the chart data changes afterwards.
        ''' </summary>
        Private _invertCagr As Boolean?

        ''' <summary>
        ''' Decides whether the marker goes under the data. It is true when every point sits below
        ''' the category axis. It is also true when the value axis is reversed and not every point
        ''' sits above the axis. Subclasses may override the rule.
        ''' </summary>
        Protected Overridable Function InvertCagr() As Boolean
            If Not _invertCagr.HasValue Then
                _invertCagr = HasOnlyPointsBelowXAxis() OrElse (IsYAxisReversed AndAlso Not HasOnlyPointsAboveAxis())
            End If

            Return _invertCagr.Value
        End Function

        ''' <summary>
        ''' Requires at least one series, category values and a supported chart type. Because of the
        ''' first check, the Min and Max calls in GetHighestTop never run on an empty sequence for a
        ''' chart accepted here.
        ''' </summary>
        Friend Shared Function IsChartValidForCagr(chart As Microsoft.Office.Interop.Excel.Chart) As Boolean
            Return CType(chart.SeriesCollection(), Microsoft.Office.Interop.Excel.SeriesCollection).Count <> 0 AndAlso
                   chart.ChartHasXValues() AndAlso
                   (AllowedXlChartTypes.Contains(chart.ChartType) OrElse
                    Charts.Markers.ChartTypeMarker.IsWaterfall(chart))
        End Function

        Protected MustOverride ReadOnly Property FinalValue As Double
        Protected MustOverride ReadOnly Property InitialValue As Double
        Protected MustOverride ReadOnly Property NumberOfTimeIntervals As Integer

        ''' <summary>
        ''' Follow layout: the arrow runs from the top of the first category to the top of the last
        ''' one. The arrow is then lifted (or lowered) clear of the bars. The shapes are built on
        ''' the flattened line and rotated by the sloped line's angle, so the text stays aligned
        ''' with the arrow.
        ''' </summary>
        Protected Sub AddFollowDataCagr()
            Dim arrowLine As Geometry.Line = GetFollowArrowLine()
            AdjustLineIfOverlap(arrowLine)
            Dim flatLine As Geometry.Line = arrowLine.GetFlattenedLine()

            Dim cagr As Microsoft.Office.Interop.Excel.Shape = AddCagr(flatLine)
            cagr.Rotation = arrowLine.GetAngleInDegrees()
        End Sub

        ''' <summary>
        ''' Flat layout: a horizontal arrow across the top edge of the plot area, or the bottom edge
        ''' when inverted, with no overlap adjustment.
        ''' </summary>
        Protected Sub AddFlatCagr()
            Dim arrowLine As Geometry.Line = GetFlatArrowLine()

            AddCagr(arrowLine)

        End Sub

        ''' <summary>
        ''' Works on the line passed in, which the caller then flattens and uses for the angle. A
        ''' throwaway text box is added only to learn the size its text needs, and it is deleted at
        ''' once. Bars under the text box's footprint are treated as taller by half the box height.
        ''' The whole line is then shifted by the largest crossing and clamped inside the plot area.
        ''' </summary>
        Private Sub AdjustLineIfOverlap(arrowLine As Geometry.Line)
            Dim textBox As Microsoft.Office.Interop.Excel.Shape = AddCagrTextBox(0)
            Dim textBoxHeight As Single = textBox.Height
            Dim textBoxLeft As Single = textBox.Left
            Dim textBoxWidth As Single = textBox.Width
            textBox.Delete()

            Dim rad As Double = arrowLine.GetAngleInDegrees() * Math.PI / 180
            Dim barEdgesListPossiblyCrossedByArrow As List(Of Geometry.BarEdges) = GetBarEdgesPossiblyCrossedByArrow()
            AdjustBarEdgesTopForTextBox(textBoxHeight, textBoxLeft, textBoxWidth, barEdgesListPossiblyCrossedByArrow, rad)

            Dim barPointsPossiblyCrossedByArrow As IEnumerable(Of Geometry.Point) = barEdgesListPossiblyCrossedByArrow.SelectMany(Function(barEdges) {barEdges.LeftPoint, barEdges.RightPoint})

            Dim biggestOverlap As Double = GetBiggestOverlapBetweenArrowAndBars(arrowLine, barPointsPossiblyCrossedByArrow)
            arrowLine.StartPoint.Top += biggestOverlap
            arrowLine.EndPoint.Top += biggestOverlap
            arrowLine.AdjustLineToFitBetweenTwoAxes(PlotAreaTop, PlotAreaHeight + PlotAreaTop)
        End Sub

        ''' <summary>
        ''' Finds the horizontal span the text box covers once rotated to the arrow's angle, then
        ''' passes it to the per-bar overload. The half height is divided by cos(angle) to measure
        ''' it vertically at that slope. A 20-point-high box gives 10 at 0 degrees and 20 at 60
        ''' degrees.
        ''' </summary>
        Private Sub AdjustBarEdgesTopForTextBox(
                textBoxHeight As Single,
                textBoxLeft As Single,
                textBoxWidth As Single,
                barEdgesListToAdjust As List(Of Geometry.BarEdges),
                rad As Double
            )

            Dim textBoxHeightHalf As Double = textBoxHeight / 2 / Math.Cos(rad)
            ' The text box is centred horizontally on the plot area, so the rotation pivot is its
            ' horizontal middle; the vertical coordinate is irrelevant and set to 0.
            Dim textBoxCenter As New Geometry.Point(textBoxLeft + textBoxWidth / 2, 0)
            Dim textBoxLeftRotated As Double = New Geometry.Point(textBoxLeft, 0).GetRotatedPointAround(textBoxCenter, rad).Left
            Dim textBoxRightRotated As Double = New Geometry.Point(textBoxLeft + textBoxWidth, 0).GetRotatedPointAround(textBoxCenter, rad).Left

            barEdgesListToAdjust.ForEach(
                Sub(barEdges)
                    AdjustBarEdgesTopForTextBox(textBoxHeightHalf, textBoxLeftRotated, textBoxRightRotated, barEdges)
                End Sub
            )
        End Sub

        ''' <summary>
        ''' Widens the bar's span by xBuffer points on each side, and leaves the bar unchanged when
        ''' that span does not overlap the text box's span. Otherwise it moves both top corners of
        ''' the bar toward the arrow by the half height. The arrow then stays far enough from the
        ''' bar to fit the box.
        ''' </summary>
        Private Sub AdjustBarEdgesTopForTextBox(
            textBoxHeight As Double,
            textBoxLeft As Double,
            textBoxRight As Double,
            pointToAdjust As Geometry.BarEdges
        )

            Const xBuffer As Double = 2

            Dim leftPointLeftBuffered As Double = pointToAdjust.LeftPoint.Left - xBuffer
            Dim rightPointRightBuffered As Double = pointToAdjust.RightPoint.Left + xBuffer
            Dim textBoxHorizStartEnd As Geometry.Line = New Geometry.Line(New Geometry.Point(textBoxLeft, 0), New Geometry.Point(textBoxRight, 0))
            Dim pointHorizStartEnd As Geometry.Line = New Geometry.Line(New Geometry.Point(leftPointLeftBuffered, 0), New Geometry.Point(rightPointRightBuffered, 0))

            If Not textBoxHorizStartEnd.Overlaps(pointHorizStartEnd) Then
                Return
            End If

            pointToAdjust.LeftPoint.Top += GetCagrArrowOffsetBasedOnInvertCagr(textBoxHeight)
            pointToAdjust.RightPoint.Top += GetCagrArrowOffsetBasedOnInvertCagr(textBoxHeight)
        End Sub

        ''' <summary>
        ''' Starts 10 points beyond the outermost point of the first and last categories: above them
        ''' normally, below them when inverted. Horizontally it spans from the centre of the first
        ''' category to the centre of the last.
        ''' </summary>
        Private Function GetFollowArrowLine() As Geometry.Line
            Dim offset As Double = GetCagrArrowOffsetBasedOnInvertCagr(10)
            Dim arrowFirstClusterLeft As Double = GetArrowLeftEnd()
            Dim arrowFirstClusterHighestTop As Double = GetFirstClusterHighestTop()
            Dim arrowFirstClusterY As Double = arrowFirstClusterHighestTop + offset
            Dim arrowLastClusterLeft As Double = GetArrowRightEnd()
            Dim arrowLastClusterHighestTop As Double = GetLastClusterHighestTop()
            Dim arrowLastClusterY As Double = arrowLastClusterHighestTop + offset

            Dim arrowStartPoint As Geometry.Point = New Geometry.Point(arrowFirstClusterLeft, arrowFirstClusterY)
            Dim arrowEndPoint As Geometry.Point = New Geometry.Point(arrowLastClusterLeft, arrowLastClusterY)

            Return New Geometry.Line(arrowStartPoint, arrowEndPoint)
        End Function

        Private Function GetFlatArrowLine() As Geometry.Line
            Dim arrowTop As Double = GetArrowTop()

            Dim arrowLeftEnd As Double = GetArrowLeftEnd()
            Dim arrowRightEnd As Double = GetArrowRightEnd()

            Dim arrowStartPoint As Geometry.Point = New Geometry.Point(arrowLeftEnd, arrowTop)
            Dim arrowEndPoint As Geometry.Point = New Geometry.Point(arrowRightEnd, arrowTop)

            Dim arrowLine As Geometry.Line = New Geometry.Line(arrowStartPoint, arrowEndPoint)
            Return arrowLine
        End Function

        ''' <summary>
        ''' Gives a signed vertical shift in chart points, where Top grows downward. It is positive
        ''' (down) when the marker sits under the data, and negative (up) otherwise.
        ''' </summary>
        Private Function GetCagrArrowOffsetBasedOnInvertCagr(offset As Double) As Double
            Return If(InvertCagr(), offset, -offset)
        End Function

        ''' <summary>
        ''' For each bar corner, measures the corner padded by 5 points minus the arrow's height at
        ''' that x. Example, not inverted: a bar top at 90 gives 85; with the arrow at 100 the
        ''' result is -15, so the arrow moves up 15 points to 85. Only crossings in the marker's
        ''' direction count, and the extreme one is taken; with none the shift is 0.
        ''' </summary>
        Private Function GetBiggestOverlapBetweenArrowAndBars(arrowLine As Geometry.Line,
                                                              barPointsPossiblyCrossedByArrow As IEnumerable(Of Geometry.Point)) As Double

            Dim barTopOffset As Double = GetCagrArrowOffsetBasedOnInvertCagr(5)
            Dim distancesToClosestCrossingPoint As IEnumerable(Of Double) =
                barPointsPossiblyCrossedByArrow.Select(Function(p) ((p.Top + barTopOffset) - arrowLine.GetYvalueForXvalue(p.Left)))

            If InvertCagr() Then
                Return distancesToClosestCrossingPoint.Where(Function(s) s > 0).DefaultIfEmpty(0).Max()
            Else
                Return distancesToClosestCrossingPoint.Where(Function(s) s < 0).DefaultIfEmpty(0).Min()
            End If
        End Function

        ''' <summary>
        ''' Turns every point of every series into a left and right corner at the point's top, or
        ''' its bottom when inverted, so the overlap checks can test both corners of each bar.
        ''' </summary>
        Private Function GetBarEdgesPossiblyCrossedByArrow() As List(Of Geometry.BarEdges)
            Dim allBarEdges As List(Of Geometry.BarEdges) =
                        CType(Chart.SeriesCollection(), Microsoft.Office.Interop.Excel.SeriesCollection).
                        OfType(Of Microsoft.Office.Interop.Excel.Series).
                        SelectMany(Function(s) CType(s.Points(), Microsoft.Office.Interop.Excel.Points).OfType(Of Microsoft.Office.Interop.Excel.Point).
                                        Select(Function(p) New Geometry.BarEdges(New Geometry.Point(p.Left, GetPointTop(p)), New Geometry.Point(p.Left + p.Width, GetPointTop(p))))
                              ).ToList()

            Dim barEdgesPossiblyCrossedByArrow As List(Of Geometry.BarEdges) = allBarEdges.
                Where(Function(p) p.LeftPoint.Left < (GetArrowRightEnd()) OrElse p.RightPoint.Left > GetArrowLeftEnd()).
                ToList()

            Return barEdgesPossiblyCrossedByArrow
        End Function

        ''' <summary>
        ''' Excel point indexes are 1-based, so 1 selects the first category and the series' point
        ''' count selects the last.
        ''' </summary>
        Private Function GetFirstClusterHighestTop() As Double
            Return GetClusterHighestTop(Function(s) 1)
        End Function

        Private Function GetLastClusterHighestTop() As Double
            Return GetClusterHighestTop(Function(s) CType(s.Points(), Microsoft.Office.Interop.Excel.Points).Count)
        End Function

        ''' <summary>
        ''' Reads the chosen point from every series and keeps the outermost edge among them, so the
        ''' arrow clears the whole cluster at that category.
        ''' </summary>
        Private Function GetClusterHighestTop(getClusterIndex As Func(Of Microsoft.Office.Interop.Excel.Series, Integer)) As Double
            Dim clusterTops As IEnumerable(Of Double) = CType(Chart.SeriesCollection(), Microsoft.Office.Interop.Excel.SeriesCollection).
                OfType(Of Microsoft.Office.Interop.Excel.Series).
                Select(Function(s) DirectCast(s.Points(getClusterIndex(s)), Microsoft.Office.Interop.Excel.Point)).
                Select(Function(p) GetPointTop(p))

            Return GetHighestTop(clusterTops)
        End Function

        ''' <summary>
        ''' Min of Top is the highest point on screen; when inverted, Max picks the lowest one
        ''' instead.
        ''' </summary>
        Private Function GetHighestTop(tops As IEnumerable(Of Double)) As Double
            Return If(InvertCagr(), tops.Max(), tops.Min())
        End Function

        ''' <summary>
        ''' Uses the bottom edge when inverted, because the marker then sits under the bars and must
        ''' clear their lower ends.
        ''' </summary>
        Private Function GetPointTop(point As Microsoft.Office.Interop.Excel.Point) As Double
            Return If(InvertCagr(), point.Top + point.Height, point.Top)
        End Function

        ''' <summary>
        ''' Connector from the given point into connection site 2 of the text box. The 1,1 end is
        ''' only a placeholder until EndConnect attaches that end to the box.
        ''' </summary>
        Private Function CreateArrowFirstPart(textBox As Microsoft.Office.Interop.Excel.Shape, beginX As Double, beginY As Double) As Microsoft.Office.Interop.Excel.Shape
            Dim shape As Microsoft.Office.Interop.Excel.Shape = AddConnector(Chart.Shapes, beginX, beginY, 1, 1)
            shape.ConnectorFormat.EndConnect(textBox, 2)
            shape.Name = ArrowFirstMarkerName
            With shape.Line
                .ForeColor.RGB = ArrowColor
                .Weight = ArrowLineWeight
            End With
            Return shape
        End Function

        ''' <summary>
        ''' Connector from connection site 4 of the text box to the given end point, with a triangle
        ''' arrowhead at the end. The 1,1 start is replaced by BeginConnect.
        ''' </summary>
        Private Function CreateArrowSecondPart(textBox As Microsoft.Office.Interop.Excel.Shape, enX As Double, endY As Double) As Microsoft.Office.Interop.Excel.Shape
            Dim shape As Microsoft.Office.Interop.Excel.Shape = AddConnector(Chart.Shapes, 1, 1, enX, endY)
            shape.ConnectorFormat.BeginConnect(textBox, 4)
            shape.Name = ArrowSecondMarkerName
            With shape.Line
                .ForeColor.RGB = ArrowColor
                .Weight = ArrowLineWeight
                .EndArrowheadStyle = Microsoft.Office.Core.MsoArrowheadStyle.msoArrowheadTriangle
            End With
            Return shape
        End Function

        ''' <summary>
        ''' Searches group members recursively, so a marker text box is still found after the user
        ''' groups it with other shapes.
        ''' </summary>
        Private Shared Function CagrTextBoxExists(ByVal shape As Microsoft.Office.Interop.Excel.Shape) As Boolean
            If shape.IsGroupedShape() Then
                For Each s As Microsoft.Office.Interop.Excel.Shape In shape.GroupItems
                    If CagrTextBoxExists(s) Then
                        Return True
                    End If
                Next
            End If
            Return shape.Name = TextBoxMarkerName
        End Function

        ''' <summary>
        ''' Returns False when IsChartShapesAvailable reports the chart's shapes cannot be read, and
        ''' otherwise looks for the marker's text box only.
        ''' </summary>
        Friend Function HasCagr() As Boolean
            If Not Chart.IsChartShapesAvailable() Then Return False
            Return Chart.Shapes.Cast(Of Microsoft.Office.Interop.Excel.Shape).Any(Function(shape) CagrTextBoxExists(shape))
        End Function
        ''' <summary>
        ''' Removes top-level shapes whose names match a marker name. Unlike HasCagr, it does not
        ''' search inside groups.
        ''' </summary>
        Protected Sub DeleteCagr()

            For Each shape As Microsoft.Office.Interop.Excel.Shape In Chart.Shapes
                If IsCagr(shape) Then
                    shape.Delete()
                End If
            Next
        End Sub

        Private Shared Function IsCagr(shape As Microsoft.Office.Interop.Excel.Shape) As Boolean
            Return PossibleShapeNames.Contains(shape.Name)
        End Function

        ''' <summary>
        ''' Example: a 400-point plot width with 4 categories gives clusters 100 points wide. The
        ''' arrow starts at left + 50 and is 300 points wide, so it ends at left + 350, the centre
        ''' of the last category.
        ''' </summary>
        Private Function GetArrowRightEnd() As Double
            Return GetArrowLeftEnd() + GetArrowWidth()
        End Function

        ''' <summary>
        ''' With a single category the width is 0, and both ends fall on the plot area's horizontal
        ''' middle.
        ''' </summary>
        Private Function GetArrowWidth() As Double
            Return PlotAreaWidth - (PlotAreaWidth / NumberOfXValues) ' Arrow width is the plot area width minus one cluster width (cluster width = PlotArea.InsideWidth / NumberOfXValues)
        End Function

        Private Function GetArrowLeftEnd() As Double
            Dim outsideClusterWidth As Double = PlotAreaWidth / (2 * NumberOfXValues)
            Return PlotAreaLeft + outsideClusterWidth
        End Function

        ''' <summary>
        ''' The flat arrow lies on the top edge of the plot area, or on its bottom edge when the
        ''' marker goes under the data.
        ''' </summary>
        Private Function GetArrowTop() As Double
            Dim arrowTop = PlotAreaTop
            If InvertCagr() Then
                arrowTop += PlotAreaHeight
            End If
            Return arrowTop
        End Function

        ''' <summary>
        ''' Builds the marker's text box centred on the plot area's middle and vertically centred on
        ''' textboxTop. It starts at 1 by 1 and AutoSize grows it to fit the text, so it is
        ''' recentred only after text and font are set. Top is reset to 0 before IncrementTop, which
        ''' makes the final top exactly textboxTop minus half the fitted height.
        ''' </summary>
        Private Function AddCagrTextBox(ByVal textboxTop As Double) As Microsoft.Office.Interop.Excel.Shape
            Dim cagrTextBox As Microsoft.Office.Interop.Excel.Shape = Chart.Shapes.AddTextbox(Microsoft.Office.Core.MsoTextOrientation.msoTextOrientationHorizontal, GetTextBoxLeft(), textboxTop, 1, 1)
            cagrTextBox.Name = TextBoxMarkerName

            cagrTextBox.Placement = Microsoft.Office.Interop.Excel.XlPlacement.xlFreeFloating
            cagrTextBox.AutoShapeType = Microsoft.Office.Core.MsoAutoShapeType.msoShapeRoundedRectangle

            With cagrTextBox.Fill
                .Transparency = 0
                .ForeColor.RGB = TextBoxFillColor
            End With

            With cagrTextBox.TextFrame
                .AutoSize = True
                .Characters().Font.Name = StyleLibrary.GetInstance(True).ActiveStyle.ChartFormat.FontDefaut
                .Characters().Text = StringToDisplayInTextBox()
                .HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
                .VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignCenter
            End With

            With cagrTextBox.Line
                .Visible = Microsoft.Office.Core.MsoTriState.msoFalse
            End With

            cagrTextBox.IncrementLeft(-cagrTextBox.Width / 2)
            cagrTextBox.Top = 0
            cagrTextBox.IncrementTop(textboxTop - cagrTextBox.Height / 2)

            Return cagrTextBox
        End Function

        Private Function GetTextBoxLeft() As Double
            Return PlotAreaLeft + (PlotAreaWidth / 2)
        End Function

        ''' <summary>
        ''' True when every point's top lies above the top of the category axis; with no points at
        ''' all, All returns True.
        ''' </summary>
        Private Function HasOnlyPointsAboveAxis() As Boolean
            Dim xAxis As Microsoft.Office.Interop.Excel.Axis =
                DirectCast(_chart.Axes(Microsoft.Office.Interop.Excel.XlAxisType.xlCategory, Microsoft.Office.Interop.Excel.XlAxisGroup.xlPrimary), Microsoft.Office.Interop.Excel.Axis)

            Dim pointsTop As IEnumerable(Of Microsoft.Office.Interop.Excel.Point) =
                CType(Chart.SeriesCollection(), Microsoft.Office.Interop.Excel.SeriesCollection).
                OfType(Of Microsoft.Office.Interop.Excel.Series).
                SelectMany(Function(s) CType(s.Points(), Microsoft.Office.Interop.Excel.Points).OfType(Of Microsoft.Office.Interop.Excel.Point).Select(Function(p) p))

            Return pointsTop.All(Function(p) p.Top - xAxis.Top < 0)
        End Function

        ''' <summary>
        ''' Counts a point as below the axis when its top is less than half a point above the axis
        ''' top. Example: axis top 200 and point top 199.6 give 0.1, which is greater than 0. With
        ''' no points, All returns True.
        ''' </summary>
        Private Function HasOnlyPointsBelowXAxis() As Boolean
            Dim xAxis As Microsoft.Office.Interop.Excel.Axis =
            DirectCast(_chart.Axes(Microsoft.Office.Interop.Excel.XlAxisType.xlCategory, Microsoft.Office.Interop.Excel.XlAxisGroup.xlPrimary), Microsoft.Office.Interop.Excel.Axis)

            Dim pointsTop As List(Of Microsoft.Office.Interop.Excel.Point) =
                CType(Chart.SeriesCollection(), Microsoft.Office.Interop.Excel.SeriesCollection).
                OfType(Of Microsoft.Office.Interop.Excel.Series).
                SelectMany(Function(s) CType(s.Points(), Microsoft.Office.Interop.Excel.Points).
                OfType(Of Microsoft.Office.Interop.Excel.Point).
                Select(Function(p) p)).ToList()

            Return pointsTop.All(Function(pointTop) pointTop.Top + 0.5 - xAxis.Top > 0)
        End Function

        ''' <summary>
        ''' Example: a rate of 0.5 becomes 50 and is shown as "+50%". A rate of -0.25 is shown as
        ''' "-25%". NaN fails the "&gt; 0" test and is shown as "n/a". The number uses the current
        ''' culture's formatting.
        ''' </summary>
        Private Function StringToDisplayInTextBox() As String
            Dim cagr As Double = ComputeCagr()
            Dim roundedCagr As Double = Math.Round(cagr, NumberOfDecimalPlacesCagrTxtBox) * 100
            Dim fullCagr As String = roundedCagr.ToString() + "%"
            If cagr > 0 Then
                Return fullCagr.Insert(0, "+")
            ElseIf Double.IsNaN(roundedCagr) Then
                Return "n/a"
            Else
                Return fullCagr
            End If
        End Function

        ''' <summary>
        ''' Example: initial 100, final 225 and 2 intervals give 2.25^0.5 - 1 = 0.5. A negative
        ''' ratio raised to a fractional power yields NaN, which StringToDisplayInTextBox shows as
        ''' "n/a".
        ''' </summary>
        Protected Overridable Function ComputeCagr() As Double
            Return ((FinalValue / InitialValue) ^ (1 / NumberOfTimeIntervals)) - 1
        End Function

        ''' <summary>
        ''' True only when one bounding value is positive and the other negative; a zero on either
        ''' side gives False.
        ''' </summary>
        Protected Function HaveBoundingValuesDifferentSigns() As Boolean
            Return (Me.InitialValue * Me.FinalValue) < 0
        End Function

        ''' <summary>
        ''' Adds a straight connector, narrowing the Double coordinates to the Single values the
        ''' Shapes API takes.
        ''' </summary>
        Private Function AddConnector(shapes As Microsoft.Office.Interop.Excel.Shapes, ByVal beginX As Double, ByVal beginY As Double, ByVal endX As Double, ByVal endY As Double) As Microsoft.Office.Interop.Excel.Shape
            Return shapes.AddConnector(Microsoft.Office.Core.MsoConnectorType.msoConnectorStraight, CType(beginX, Single), CType(beginY, Single), CType(endX, Single), CType(endY, Single))
        End Function
        ''' <summary>
        ''' Entry point for subclasses: builds the marker or refreshes an existing one, typically
        ''' through DeleteCagr and one of the Add layouts.
        ''' </summary>
        Friend MustOverride Sub CreateOrUpdateCagr()
    End Class

End Namespace
