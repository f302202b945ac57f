' Helpers that label chart series from worksheet cells and find a chart's title cell. LabelSeries
' links each point's data label to a visible cell of a one-row or one-column range. The two Load
' functions build lookup tables a caller can check first: which Excel chart types accept this
' labelling, and which label positions each type allows. Both tables use the integer value of
' XlChartType as key, and every type flagged True in the first table has an entry in the second.
' FindChartTitleRange works on its own and looks at the top rows of a source range.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.Tools.Extensions
Namespace ExcelToolbox.Charts
   ''' <summary>
   ''' The private constructor and NotInheritable together leave the class usable only through its
   ''' shared members.
   ''' </summary>
   Public NotInheritable Class Charting
      Private Sub New()
      End Sub

      ''' <summary>
      ''' These values overlap XlChartType codes (xlArea is 1, xlLine is 4, xlPie is 5), so a bare
      ''' integer does not say which enum it came from.
      ''' </summary>
      Public Enum ChartType
         Bridge = 1
         Marimekko = 2
         Scurve = 3
         OldStackedWaterfall = 4
         StackedWaterfall = 5
      End Enum

#Region "Label"


#Region "Label using points"
      ''' <summary>
      ''' Returns 1 after labelling and 0 when it refuses, with no label touched on refusal. pos
      ''' applies to every label, and cbKeepFormating goes to NumberFormatLinked so labels can show
      ''' the source cell's number format.
      ''' </summary>
      Friend Shared Function LabelSeries(ByVal s As Series, ByVal rng As Range, ByVal pos As XlDataLabelPosition, Optional ByVal cbKeepFormating As Boolean = True) As Integer
         Dim i As Integer = 0 'iterator
         Dim r As Integer = 0
         Dim pt As Microsoft.Office.Interop.Excel.Point
         Dim label As DataLabel
         Dim totalCount = s.Points.count
         ' Only visible cells are counted against the points. For example, B2:B6 with row 4 hidden
         ' gives 4, so the series must have exactly 4 points.
         If Tools.ToolsExcel.GetNonHiddenCellsCount(rng) <> CInt(totalCount) Then Return 0

         For Each area As Range In rng.Areas
            ' Cells are paired with points by their running index, so any area that spans several
            ' rows and several columns, such as a 2x2 block, rejects the whole call.
            If area.Rows.Count > 1 AndAlso area.Columns.Count > 1 Then Return 0
         Next

         ' Data labels are switched on and positioned for the whole series before the loop
         ' replaces each label's text.
         s.HasDataLabels = True
         s.DataLabels.position = pos

         ' i counts points labelled and r walks the range's cells by index, so a hidden cell moves
         ' only r. Trace for B2:B6 with row 4 hidden: point 1 gets B2, point 2 gets B3, point 3
         ' gets B5 and point 4 gets B6.
         While i <= CType(s.Points, Points).Count
            r += 1
            Dim crt As Object = rng.Cells(r)
            ' A cell is skipped when its entire column or its entire row is hidden.
            Dim isCol = CBool(CType(crt.EntireColumn, Range).Hidden)
            Dim isRow = CBool(CType(crt.EntireRow, Range).Hidden)
            Dim visibleCell = Not isCol AndAlso Not isRow
            If visibleCell Then
               i += 1
               ' A failure on one point is swallowed, so the remaining points still get their
               ' labels.
               Try
                  pt = s.Points(i)
                  label = pt.DataLabel
                  ' The label becomes a formula such as ='Data'!B3, so it follows the cell's
                  ' value. The address is relative (no $ signs), and the quotes around the sheet
                  ' name let names with spaces work.
                  label.Text = "='" & rng.Worksheet.NameFormulaCompatible & "'!" &
                               CStr(crt.Address(False, False))
                  label.NumberFormatLinked = cbKeepFormating
               Catch
               End Try
            End If
         End While

         Return 1
      End Function

      ''' <summary>
      ''' Builds a new dictionary on each call that tells whether a chart type code is offered for
      ''' cell labelling. The 3D, cone, cylinder, pyramid, area, doughnut and radar types are False.
      ''' The 2D bar and column, pie, bubble, line and scatter types are True, as are the 3D pie
      ''' types. The trailing comments give each numeric code.
      ''' </summary>
      Friend Shared Function LoadChartTypeListForLabeling() As Dictionary(Of Integer, Boolean)
         'Dictionary(Of ChartType, bool) in order to add non charttype values too (ex: -4102)
         Dim l As New Dictionary(Of Integer, Boolean)() From
             {
               {XlChartType.xl3DArea, False},                                '-4098
               {XlChartType.xl3DAreaStacked, False},                         '78
               {XlChartType.xl3DAreaStacked100, False},                      '79
               {XlChartType.xl3DBarClustered, False},                        '60
               {XlChartType.xl3DBarStacked, False},                          '61
               {XlChartType.xl3DBarStacked100, False},                       '62
               {XlChartType.xl3DColumn, False},                              '-4100
               {XlChartType.xl3DColumnClustered, False},                     '54
               {XlChartType.xl3DColumnStacked, False},                       '55
               {XlChartType.xl3DColumnStacked100, False},                    '56
               {XlChartType.xl3DLine, False},                                '-4101
               {XlChartType.xl3DPie, True},                                  '-4102
               {XlChartType.xl3DPieExploded, True},                          '70
               {XlChartType.xlArea, False},                                  '1
               {XlChartType.xlAreaStacked, False},                           '76
               {XlChartType.xlAreaStacked100, False},                        '77
               {XlChartType.xlBarClustered, True},                           '57
               {XlChartType.xlBarOfPie, True},                               '71
               {XlChartType.xlBarStacked, True},                             '58
               {XlChartType.xlBarStacked100, True},                          '59
               {XlChartType.xlBubble, True},                                 '15
               {XlChartType.xlBubble3DEffect, True},                         '87
               {XlChartType.xlColumnClustered, True},                        '51
               {XlChartType.xlColumnStacked, True},                          '52
               {XlChartType.xlColumnStacked100, True},                       '53
               {XlChartType.xlConeBarClustered, False},                      '102
               {XlChartType.xlConeBarStacked, False},                        '103
               {XlChartType.xlConeBarStacked100, False},                     '104
               {XlChartType.xlConeCol, False},                               '105
               {XlChartType.xlConeColClustered, False},                      '99
               {XlChartType.xlConeColStacked, False},                        '100
               {XlChartType.xlConeColStacked100, False},                     '101
               {XlChartType.xlCylinderCol, False},                           '98
               {XlChartType.xlCylinderColClustered, False},                  '92
               {XlChartType.xlCylinderBarClustered, False},                  '95
               {XlChartType.xlCylinderBarStacked, False},                    '96
               {XlChartType.xlCylinderBarStacked100, False},                 '97
               {XlChartType.xlCylinderColStacked, False},                    '93
               {XlChartType.xlCylinderColStacked100, False},                 '94
               {XlChartType.xlDoughnutExploded, False},                      '80
               {XlChartType.xlDoughnut, False},                              '-4120
               {XlChartType.xlLine, True},                                   '4
               {XlChartType.xlLineMarkers, True},                            '65
               {XlChartType.xlLineMarkersStacked, True},                     '66
               {XlChartType.xlLineMarkersStacked100, True},                  '67
               {XlChartType.xlLineStacked, True},                            '63
               {XlChartType.xlLineStacked100, True},                         '64
               {XlChartType.xlPie, True},                                    '5
               {XlChartType.xlPieExploded, True},                            '69
               {XlChartType.xlPieOfPie, True},                               '68
               {XlChartType.xlPyramidBarClustered, False},                   '109
               {XlChartType.xlPyramidBarStacked, False},                     '110
               {XlChartType.xlPyramidBarStacked100, False},                  '111
               {XlChartType.xlPyramidCol, False},                            '112
               {XlChartType.xlPyramidColClustered, False},                   '106
               {XlChartType.xlPyramidColStacked, False},                     '107
               {XlChartType.xlPyramidColStacked100, False},                  '108
               {XlChartType.xlRadar, False},                                 '-4151
               {XlChartType.xlRadarFilled, False},                           '82
               {XlChartType.xlRadarMarkers, False},                          '81
               {XlChartType.xlXYScatter, True},                              '-4169
               {XlChartType.xlXYScatterLines, True},                         '74
               {XlChartType.xlXYScatterLinesNoMarkers, True},                '75
               {XlChartType.xlXYScatterSmooth, True},                        '72
               {XlChartType.xlXYScatterSmoothNoMarkers, True}                '73
             }
         Return l
      End Function

      ''' <summary>
      ''' Maps a chart type code to the XlDataLabelPosition values allowed for it and is rebuilt on
      ''' each call. For example, any pie type allows Center, InsideEnd, OutsideEnd and BestFit.
      ''' </summary>
      Friend Shared Function LoadLabelPositionOptions() As Dictionary(Of Integer, List(Of Integer))
         Dim lPos As Dictionary(Of Integer, List(Of Integer)) = New Dictionary(Of Integer, List(Of Integer))()

         'pie
         Dim l As List(Of Integer) = New List(Of Integer)
         l.Clear()
         l.Add(XlDataLabelPosition.xlLabelPositionCenter)
         l.Add(XlDataLabelPosition.xlLabelPositionInsideEnd)
         l.Add(XlDataLabelPosition.xlLabelPositionOutsideEnd)
         l.Add(XlDataLabelPosition.xlLabelPositionBestFit)
         ' One list instance is stored under all six pie keys, so changing it through one key
         ' changes it for all of them, and the other groups share their lists the same way.
         ' Dictionary.Add throws on a duplicate key, so each type may be added only once.
         lPos.Add(XlChartType.xl3DPie, l)
         lPos.Add(XlChartType.xl3DPieExploded, l)
         lPos.Add(XlChartType.xlBarOfPie, l)
         lPos.Add(XlChartType.xlPie, l)
         lPos.Add(XlChartType.xlPieExploded, l)
         lPos.Add(XlChartType.xlPieOfPie, l)

         'barchart
         Dim lBars As List(Of Integer) = New List(Of Integer) From {
               XlDataLabelPosition.xlLabelPositionCenter,
               XlDataLabelPosition.xlLabelPositionInsideEnd,
               XlDataLabelPosition.xlLabelPositionOutsideEnd,
               XlDataLabelPosition.xlLabelPositionInsideBase
         }
         lPos.Add(XlChartType.xlBarClustered, lBars)
         lPos.Add(XlChartType.xlBarStacked, lBars)
         lPos.Add(XlChartType.xlBarStacked100, lBars)
         lPos.Add(XlChartType.xlColumnClustered, lBars)

         'bubble, line, linemarkers, scatter
         Dim lLinesScatter As List(Of Integer) = New List(Of Integer) From {
               XlDataLabelPosition.xlLabelPositionAbove,
               XlDataLabelPosition.xlLabelPositionBelow,
               XlDataLabelPosition.xlLabelPositionLeft,
               XlDataLabelPosition.xlLabelPositionRight,
               XlDataLabelPosition.xlLabelPositionCenter
         }

         lPos.Add(XlChartType.xlBubble, lLinesScatter)
         lPos.Add(XlChartType.xlBubble3DEffect, lLinesScatter)

         lPos.Add(XlChartType.xlLine, lLinesScatter)
         lPos.Add(XlChartType.xlLineMarkers, lLinesScatter)
         lPos.Add(XlChartType.xlLineMarkersStacked, lLinesScatter)
         lPos.Add(XlChartType.xlLineMarkersStacked100, lLinesScatter)
         lPos.Add(XlChartType.xlLineStacked, lLinesScatter)
         lPos.Add(XlChartType.xlLineStacked100, lLinesScatter)

         lPos.Add(XlChartType.xlXYScatter, lLinesScatter)
         lPos.Add(XlChartType.xlXYScatterLines, lLinesScatter)
         lPos.Add(XlChartType.xlXYScatterLinesNoMarkers, lLinesScatter)
         lPos.Add(XlChartType.xlXYScatterSmooth, lLinesScatter)
         lPos.Add(XlChartType.xlXYScatterSmoothNoMarkers, lLinesScatter)

         'stacked columns
         Dim lColumns As List(Of Integer) = New List(Of Integer) From {
               XlDataLabelPosition.xlLabelPositionCenter,
               XlDataLabelPosition.xlLabelPositionInsideEnd,
               XlDataLabelPosition.xlLabelPositionInsideBase
         }
         lPos.Add(XlChartType.xlColumnStacked, lColumns)
         lPos.Add(XlChartType.xlColumnStacked100, lColumns)

         Return lPos
      End Function

#End Region

      ''' <summary>
      ''' Returns the first non-empty cell of the range's top row as the title, or Nothing when the
      ''' checked header rows contain a number. secondRowIsLabels checks two rows instead of one.
      ''' </summary>
      Public Shared Function FindChartTitleRange(chartRange As Range, Optional secondRowIsLabels As Boolean = True) As Range
         Dim app = Engine.Excel.Application
         Dim nbRows = If(secondRowIsLabels, 2, 1)
         ' Resize keeps the column count, so A1:D10 becomes A1:D2 when two rows are checked.
         Dim rng = chartRange.Resize(nbRows)
         For Each cell As Range In rng.Cells
            ' A numeric value means the top rows hold data and not a title. Empty cells are not
            ' numbers, so they pass.
            If app.WorksheetFunction.IsNumber(cell.Value) Then Return Nothing
         Next

         For Each cell As Range In chartRange.Rows(1).Cells
            ' Text is the cell's displayed string. With A1 empty and B1 showing "Sales", B1 is
            ' returned.
            If String.IsNullOrEmpty(cell.Text) Then Continue For
            Return cell
         Next
         ' Every cell of the top row is blank, so no title cell is found.
         Return Nothing
      End Function

#End Region

   End Class
End Namespace
