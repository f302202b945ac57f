' Records one border side of a cell range (side, line style, weight, and either an OLE color or a
' theme color with tint) and writes it back to ranges or chart parts. An item can be built from
' explicit values, read from a live range side, or read from a standalone Border. For ranges,
' ApplyFormat writes the stored values and IsAlreadyAppliedToRange compares the live border
' against them. Sides that cannot exist in the range count as already present. GetBorderItems
' snapshots a range side by side. The chart methods translate the cell line style and weight into
' chart equivalents and resolve the color to RGB through ColorFinder.
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Extensions

Namespace ExcelToolbox.Formatting

    ''' <summary>
    ''' Describes borders applied to a range or a chart 
    ''' </summary>
    <SerializedIn("StyleLibraryPersistence", Method.Compressed Or Method.XML, "")>
    <[Serializable]> _
    Public Class RngBorderItem
        Inherits RngFormatItem

#Region "members"

        ''' <summary>
        ''' xl border index array in range object
        ''' </summary>
        Private ReadOnly _index As Microsoft.Office.Interop.Excel.XlBordersIndex

        ''' <summary>
        ''' excel border weight
        ''' </summary>
        Private ReadOnly _weight As Microsoft.Office.Interop.Excel.XlBorderWeight

        ''' <summary>
        ''' excel line style
        ''' </summary>
        Private ReadOnly _style As Microsoft.Office.Interop.Excel.XlLineStyle

        ''' <summary>
        ''' if true then the border is linked to the workbook theme
        ''' </summary>
        Private _linkedToTheme As Boolean

        ''' <summary>
        ''' border color (OLE)
        ''' </summary>
        Private _color As Integer

        ''' <summary>
        ''' excel themecolor enum for the border color
        ''' </summary>
        Private _themeColor As Microsoft.Office.Interop.Excel.XlThemeColor

        ''' <summary>
        ''' tint and shade value
        ''' </summary>
        Private _tintAndShade As Double

#End Region

#Region "getters"

        Friend ReadOnly Property Index As Microsoft.Office.Interop.Excel.XlBordersIndex
            Get
                Return _index
            End Get
        End Property

        Friend ReadOnly Property Weight As Microsoft.Office.Interop.Excel.XlBorderWeight
            Get
                Return _weight
            End Get
        End Property

        Friend ReadOnly Property lineStyle As Microsoft.Office.Interop.Excel.XlLineStyle
            Get
                Return _style
            End Get
        End Property

        Friend ReadOnly Property LinkedToTheme As Boolean
            Get
                Return _linkedToTheme
            End Get
        End Property

        Friend ReadOnly Property Color As Integer
            Get
                Return _color
            End Get
        End Property

        Friend ReadOnly Property ThemeColor As Microsoft.Office.Interop.Excel.XlThemeColor
            Get
                Return _themeColor
            End Get
        End Property

        Friend ReadOnly Property TintAndShade As Double
            Get
                Return _tintAndShade
            End Get
        End Property

        ''' <summary>
        ''' User settings are consulted only by ApplyBorderToRange, to decide whether a "no border"
        ''' item erases a border that is already there.
        ''' </summary>
        Private Shared ReadOnly Property BordersSettings As IExcelBordersSettings
            Get
                Return LorviLin.Engine.Config.LocalSettings.UserSettings.Instance
            End Get
        End Property

#End Region


#Region "constructor"

        ''' <summary>
        ''' Plain-color item: the theme link is off, and the theme color and tint keep their default
        ''' values, which IsEqualTo still compares.
        ''' </summary>
        Friend Sub New(ByVal index As Microsoft.Office.Interop.Excel.XlBordersIndex, ByVal width As Microsoft.Office.Interop.Excel.XlBorderWeight, ByVal style As Microsoft.Office.Interop.Excel.XlLineStyle, ByVal color As Integer)
            _linkedToTheme = False
            _index = index
            _weight = width
            _style = style
            _color = color
        End Sub

        ''' <summary>
        ''' Full constructor. When linkedToTheme is True, ApplyBorderToRange writes themeColor and
        ''' tintAndShade and ignores color, yet color is still stored and still takes part in
        ''' IsEqualTo.
        ''' </summary>
        Public Sub New(ByVal index As Microsoft.Office.Interop.Excel.XlBordersIndex, ByVal width As Microsoft.Office.Interop.Excel.XlBorderWeight, ByVal style As Microsoft.Office.Interop.Excel.XlLineStyle, ByVal color As Integer, ByVal linkedToTheme As Boolean, ByVal themeColor As Microsoft.Office.Interop.Excel.XlThemeColor, ByVal tintAndShade As Double)
            _linkedToTheme = linkedToTheme
            _index = index
            _weight = width
            _style = style
            _color = color
            _themeColor = themeColor
            _tintAndShade = tintAndShade
        End Sub

        ''' <summary>
        ''' Snapshots one side of a live range. The color is read through InitColor as a plain OLE
        ''' value, so the snapshot is never theme-linked even if the cell border uses a theme color.
        ''' </summary>
        Friend Sub New(ByVal rng As Microsoft.Office.Interop.Excel.Range, ByVal index As Microsoft.Office.Interop.Excel.XlBordersIndex)
            Dim border As Microsoft.Office.Interop.Excel.Border = rng.Borders(index)
            _index = index
            _style = border.LineStyle
            _weight = border.Weight
            InitColor(border)
        End Sub

        ''' <summary>
        ''' Reads a standalone Border such as a chart part's. The side index is set to 0; the chart
        ''' methods never read _index.
        ''' </summary>
        Friend Sub New(ByVal border As Microsoft.Office.Interop.Excel.Border)
            _linkedToTheme = False
            _index = 0
            _style = border.LineStyle
            _weight = border.Weight
            _color = border.Color
        End Sub

        ''' <summary>
        ''' Only the OLE color is captured, so _themeColor and _tintAndShade stay at their defaults
        ''' for items read from a range.
        ''' </summary>
        Private Sub InitColor(ByVal border As Microsoft.Office.Interop.Excel.Border)
            _linkedToTheme = False
            _color = border.Color
        End Sub


#End Region

#Region "equality"

        ''' <summary>
        ''' Exact field-by-field comparison of all seven values, including color on theme-linked
        ''' items and tint with exact Double equality; Nothing or any other RngFormatItem subtype
        ''' gives False.
        ''' </summary>
        Friend Overrides Function IsEqualTo(ByVal b As RngFormatItem) As Boolean
            If b Is Nothing OrElse TypeOf b Is RngBorderItem = False Then Return False

            Dim are_Equal As Boolean = True

            With DirectCast(b, RngBorderItem)
                are_Equal = are_Equal AndAlso ._color = _color
                are_Equal = are_Equal AndAlso ._index = _index
                are_Equal = are_Equal AndAlso ._linkedToTheme = _linkedToTheme
                are_Equal = are_Equal AndAlso ._style = _style
                are_Equal = are_Equal AndAlso ._themeColor = _themeColor
                are_Equal = are_Equal AndAlso ._tintAndShade = _tintAndShade
                are_Equal = are_Equal AndAlso ._weight = _weight
            End With

            Return are_Equal
        End Function

#End Region

#Region "Application of format"

        Public Overrides Sub ApplyFormat(ByVal rng As Microsoft.Office.Interop.Excel.Range)
            ApplyBorderToRange(rng)
        End Sub

        Public Overrides Function IsAlreadyAppliedToRange(ByVal rng As Microsoft.Office.Interop.Excel.Range) As Boolean
            Return BorderDetected(rng)
        End Function

        ''' <summary>
        ''' Both color modes are handed to ColorFinder, which picks between the OLE value and theme
        ''' color plus tint based on the link flag; used by the chart methods, which need RGB.
        ''' </summary>
        Friend Function GetRgbColor() As System.Drawing.Color
            Dim colorFinder As ColorFinder = New ColorFinder(_linkedToTheme, _color, _themeColor, _tintAndShade)
            Return colorFinder.GetRgbColor()
        End Function

        ''' <summary>
        ''' For a visible style, LineStyle is written before Weight and color. A theme-linked item
        ''' writes ThemeColor and TintAndShade and leaves Color alone; any other item writes the OLE
        ''' Color. Weight and color are never written for xlLineStyleNone.
        ''' </summary>
        Private Sub ApplyBorderToRange(ByVal rng As Microsoft.Office.Interop.Excel.Range)
            With rng.Borders(_index)
                If Not _style = Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone Then
                    .LineStyle = _style
                    .Weight = _weight
                    If _linkedToTheme Then
                        .ThemeColor = _themeColor
                        .TintAndShade = _tintAndShade
                    Else
                        .Color = _color
                    End If
                ElseIf Not BordersSettings.PreserveExistingBorders Then
                    .LineStyle = _style
                End If
            End With
        End Sub

        ''' <summary>
        ''' Returns True if the border is detected for the given range
        ''' </summary>
        ''' <param name="rng">A range to apply the border on it</param>
        ''' <returns>True if the border is detected for the given range</returns>
        ''' <remarks>The border to check is specified by the private parameter _index. This function takes into consideration the
        ''' case of inner borders. For example, using this function, inside vertical border can't be detected if the range contains
        ''' only one column. The same thing for inner horizontal border.
        ''' </remarks>
        Private Function BorderDetected(ByVal rng As Microsoft.Office.Interop.Excel.Range) As Boolean
            ' The early returns come first, so impossible sides short-circuit before any property
            ' is compared.
            Dim are_Equal As Boolean = True
            With rng.Borders(_index)
                ' A single-row range has no inside horizontal border, so the check passes whatever
                ' is stored; the next line does the same for single-column ranges and inside
                ' vertical.
                If rng.Rows.Count = 1 AndAlso _index = Microsoft.Office.Interop.Excel.XlBordersIndex.xlInsideHorizontal Then Return True
                If rng.Columns.Count = 1 AndAlso _index = Microsoft.Office.Interop.Excel.XlBordersIndex.xlInsideVertical Then Return True
                ' The last row of the range is Row + Rows.Count - 1, checked against the worksheet
                ' row count. For example, rows 1048575 to 1048576 of a 1048576-row sheet give
                ' 1048575 + 2 - 1 = 1048576, so the bottom edge counts as present; the next test
                ' does the same for the right edge and the last column.
                If (rng.Row + rng.Rows.Count - 1 = rng.Parent.rows.count) _
                   AndAlso _index = Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom Then Return True
                If (rng.Column + rng.Columns.Count - 1 = rng.Parent.Columns.count) _
                   AndAlso _index = Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeRight Then Return True
                ' Excel returns DBNull when the cells of the range disagree, so a mixed border
                ' never counts as applied.
                If TypeOf .Weight Is DBNull OrElse TypeOf .LineStyle Is DBNull Then Return False
                ' When both the live and stored styles are none, weight and color are irrelevant
                ' and the border matches.
                If .LineStyle = _style AndAlso _style = Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone Then Return True
                are_Equal = are_Equal AndAlso ( .LineStyle = _style)
                are_Equal = are_Equal AndAlso ( .Weight = _weight)
                If _linkedToTheme Then
                    ' Any exception while reading the theme properties is reported as "not
                    ' applied" rather than propagated.
                    Try
                        If TypeOf .ThemeColor Is DBNull OrElse TypeOf .TintAndShade Is DBNull Then Return False
                        are_Equal = are_Equal AndAlso ( .ThemeColor = _themeColor)
                        ' The live tint is rounded to 4 decimals before exact comparison: a live
                        ' -0.249977 becomes -0.25 and matches a stored -0.25, but a stored value
                        ' with more decimals can never match.
                        are_Equal = are_Equal AndAlso (Math.Round(.TintAndShade, 4) = _tintAndShade)
                    Catch
                        Return False
                    End Try
                Else
                    ' Non-theme items compare the OLE color exactly, with no tolerance.
                    If TypeOf .Color Is DBNull Then Return False
                    are_Equal = are_Equal AndAlso ( .Color = _color)
                End If
            End With
            Return are_Equal
        End Function

#End Region

#Region "shared methods"

        ''' <summary>
        ''' Returns a collection of RngBorderItem related to the given range
        ''' </summary>
        ''' <param name="rng">A range to apply the border on it</param>
        ''' <returns>A collection of RngBorderItem related to the given range</returns>
        Friend Shared Function GetBorderItems(ByVal rng As Microsoft.Office.Interop.Excel.Range) As List(Of RngBorderItem)
            ' Tests eight sides in a fixed order: diagonal down, diagonal up, bottom, left, right,
            ' top, inside horizontal, inside vertical. It adds an item for each side whose Borders
            ' entry is not DBNull. Each item comes from the range constructor, so its color is
            ' OLE-only.
            Dim lst_bordersItems As New List(Of RngBorderItem)
            If Not TypeOf rng.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlDiagonalDown) Is DBNull _
             Then lst_bordersItems.Add(New RngBorderItem(rng, Microsoft.Office.Interop.Excel.XlBordersIndex.xlDiagonalDown))
            If Not TypeOf rng.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlDiagonalUp) Is DBNull _
             Then lst_bordersItems.Add(New RngBorderItem(rng, Microsoft.Office.Interop.Excel.XlBordersIndex.xlDiagonalUp))
            If Not TypeOf rng.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom) Is DBNull _
             Then lst_bordersItems.Add(New RngBorderItem(rng, Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom))
            If Not TypeOf rng.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeLeft) Is DBNull _
             Then lst_bordersItems.Add(New RngBorderItem(rng, Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeLeft))
            If Not TypeOf rng.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeRight) Is DBNull _
             Then lst_bordersItems.Add(New RngBorderItem(rng, Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeRight))
            If Not TypeOf rng.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeTop) Is DBNull _
             Then lst_bordersItems.Add(New RngBorderItem(rng, Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeTop))
            If Not TypeOf rng.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlInsideHorizontal) Is DBNull _
             Then lst_bordersItems.Add(New RngBorderItem(rng, Microsoft.Office.Interop.Excel.XlBordersIndex.xlInsideHorizontal))
            If Not TypeOf rng.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlInsideVertical) Is DBNull _
             Then lst_bordersItems.Add(New RngBorderItem(rng, Microsoft.Office.Interop.Excel.XlBordersIndex.xlInsideVertical))
            Return lst_bordersItems
        End Function

#End Region

#Region "chart methods"

        ''' <summary>
        ''' The mapped style is written first. Weight and the RGB color from GetRgbColor are written
        ''' only when the mapped style is visible.
        ''' </summary>
        Public Sub ApplyToChartPart(ByVal chartPartBorder As Microsoft.Office.Interop.Excel.Border)
            Dim chartStyle = GetChartLineStyle()
            chartPartBorder.LineStyle = chartStyle
            If Not chartStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone Then
                chartPartBorder.Weight = _weight
                chartPartBorder.Color = GetRgbColor()
            End If
        End Sub

        ''' <summary>
        ''' True if the format is already applied to the chart object
        ''' </summary>
        ''' <returns>boolean</returns>
        Public Function FormatAlreadyApplied(ByVal chartPartBorder As Microsoft.Office.Interop.Excel.Border) As Boolean
            ' Mirrors the Border overload of ApplyToChartPart. The line style is compared after
            ' the same mapping; for a visible style, the weight and the color are compared too.
            ' The color check uses the approximate AlmostEquals on RGB rather than exact OLE
            ' equality.
            Dim ChartLineStyle = GetChartLineStyle()
            Dim LineStyleEquals As Boolean = chartPartBorder.LineStyle = ChartLineStyle
            If Not ChartLineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone Then
                LineStyleEquals = LineStyleEquals AndAlso chartPartBorder.Weight = _weight
                LineStyleEquals = LineStyleEquals _
                    AndAlso GetRgbColor().AlmostEquals(System.Drawing.ColorTranslator.FromOle(chartPartBorder.Color))
            End If
            Return LineStyleEquals
        End Function

        ''' <summary>
        ''' Substitutes chart-side styles: xlDouble becomes xlContinuous and xlSlantDashDot becomes
        ''' xlDashDot. Every other style passes through unchanged.
        ''' </summary>
        Public Function GetChartLineStyle() As Microsoft.Office.Interop.Excel.XlLineStyle
            If Me._style = Microsoft.Office.Interop.Excel.XlLineStyle.xlDouble Then Return Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
            If Me._style = Microsoft.Office.Interop.Excel.XlLineStyle.xlSlantDashDot Then Return Microsoft.Office.Interop.Excel.XlLineStyle.xlDashDot
            Return Me._style
        End Function

        Friend Function IsNoBorder() As Boolean
            Return Me._style = Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone
        End Function

        ''' <summary>
        ''' Line-format overload. When GetMsoChartLineStyle returns Nothing the line is hidden.
        ''' Otherwise visibility, compound style, dash style and weight in points are set. The same
        ''' OLE color goes to both ForeColor and BackColor.
        ''' </summary>
        Public Sub ApplyToChartPart(ByVal selectionFormat As Microsoft.Office.Interop.Excel.ChartFormat)
            Dim msoStyles As (Style As Microsoft.Office.Core.MsoLineStyle, DashStyle As Microsoft.Office.Core.MsoLineDashStyle)? = GetMsoChartLineStyle()

            Dim l As Microsoft.Office.Interop.Excel.LineFormat = selectionFormat.Line
            If IsNothing(msoStyles) Then
                l.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
            Else
                l.Visible = Microsoft.Office.Core.MsoTriState.msoTrue
                l.Style = msoStyles.Value.Style
                l.DashStyle = msoStyles.Value.DashStyle
                l.Weight = WeightToThicknessInPoint(Me._weight)
                Dim oleColor = System.Drawing.ColorTranslator.ToOle(GetRgbColor())
                l.ForeColor.RGB = oleColor
                l.BackColor.RGB = oleColor
            End If
        End Sub

        ''' <summary>
        ''' Splits each cell line style into a compound style and a dash style. xlDouble becomes
        ''' thin-thin solid; xlSlantDashDot shares xlDashDot's mapping. xlLineStyleNone and any
        ''' unlisted style return Nothing, which hides the line.
        ''' </summary>
        Private Function GetMsoChartLineStyle() As (Style As Microsoft.Office.Core.MsoLineStyle, DashStyle As Microsoft.Office.Core.MsoLineDashStyle)?
            Select Case Me._style
                Case Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                    Return (Microsoft.Office.Core.MsoLineStyle.msoLineSingle, Microsoft.Office.Core.MsoLineDashStyle.msoLineSolid)
                Case Microsoft.Office.Interop.Excel.XlLineStyle.xlDash
                    Return (Microsoft.Office.Core.MsoLineStyle.msoLineSingle, Microsoft.Office.Core.MsoLineDashStyle.msoLineDash)
                Case Microsoft.Office.Interop.Excel.XlLineStyle.xlDot
                    Return (Microsoft.Office.Core.MsoLineStyle.msoLineSingle, Microsoft.Office.Core.MsoLineDashStyle.msoLineRoundDot)
                Case Microsoft.Office.Interop.Excel.XlLineStyle.xlDouble
                    Return (Microsoft.Office.Core.MsoLineStyle.msoLineThinThin, Microsoft.Office.Core.MsoLineDashStyle.msoLineSolid)
                Case Microsoft.Office.Interop.Excel.XlLineStyle.xlDashDot
                    Return (Microsoft.Office.Core.MsoLineStyle.msoLineSingle, Microsoft.Office.Core.MsoLineDashStyle.msoLineDashDot)
                Case Microsoft.Office.Interop.Excel.XlLineStyle.xlDashDotDot
                    Return (Microsoft.Office.Core.MsoLineStyle.msoLineSingle, Microsoft.Office.Core.MsoLineDashStyle.msoLineDashDotDot)
                Case Microsoft.Office.Interop.Excel.XlLineStyle.xlSlantDashDot
                    Return (Microsoft.Office.Core.MsoLineStyle.msoLineSingle, Microsoft.Office.Core.MsoLineDashStyle.msoLineDashDot)
                Case Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone
                    Return Nothing 'Line should not be displayed 
                Case Else
                    Return Nothing 'Line should not be displayed
            End Select
        End Function

        ''' <summary>
        ''' Converts a border weight to points: hairline 0.75, thin 1, medium 2, thick 3. Any other
        ''' value falls back to 2, the same as medium.
        ''' </summary>
        Private Function WeightToThicknessInPoint(ByVal borderWeight As Microsoft.Office.Interop.Excel.XlBorderWeight) As Single
            Select Case borderWeight
                Case Microsoft.Office.Interop.Excel.XlBorderWeight.xlMedium
                    Return 2
                Case Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin
                    Return 1
                Case Microsoft.Office.Interop.Excel.XlBorderWeight.xlThick
                    Return 3
                Case Microsoft.Office.Interop.Excel.XlBorderWeight.xlHairline
                    Return 0.75
                Case Else
                    Return 2
            End Select
        End Function

#End Region

    End Class

End Namespace
