' Captures pieces of cell formatting (interior fill, number format and row height) as serializable
' snapshots built on RngFormatItem. Each class can be built from the first cell or row of a live
' range, or from stored values. Each can compare itself with another snapshot through IsEqualTo,
' write itself to a range through ApplyFormat, and test whether a range already carries it through
' IsAlreadyAppliedToRange. RngInterior also serves the generic background interface. It sends
' ranges to the cell path, series and points to their marker colours, and every other chart part
' to its fill format. For the chart paths, ColorFinder turns theme settings into a concrete RGB
' colour.
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.ExcelToolbox.Charts
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Common.Style.Colors
Imports LorviLin.Common
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Extensions
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Excel.MiseEnPage.RangeFormatItems

Namespace ExcelToolbox.Formatting

    ''' <summary>Serializable clsRngInterior object</summary>
    <Serializable()>
    <SerializedIn("StyleLibraryPersistence")>
    Public Class RngInterior
        Inherits RngFormatItem
        Implements IGenericBackgroundFormatting

        Private ReadOnly _linkedToTheme As Boolean
        Private ReadOnly _noFill As Boolean
        ''' <summary>
        ''' Holds the theme colour and tint used when _linkedToTheme is set. The range constructor
        ''' never sets them, so they stay at their defaults there.
        ''' </summary>
        Private ReadOnly _oThemeColor As Microsoft.Office.Interop.Excel.XlThemeColor
        Private ReadOnly _oTintAndShade As Double
        ''' <summary>
        ''' Stays False when the fill is solid, so a snapshot with no hatch is written as a plain
        ''' colour.
        ''' </summary>
        Private ReadOnly _hasPattern As Boolean = False
        ''' <summary>
        ''' Defaults to solid, so a snapshot without a hatch still compares against the solid
        ''' pattern in IsAlreadyAppliedToRange.
        ''' </summary>
        Private ReadOnly _pattern As Microsoft.Office.Interop.Excel.XlPattern = Microsoft.Office.Interop.Excel.XlPattern.xlPatternSolid
        ''' <summary>
        ''' Holds an OLE colour number as a Double. It is narrowed with CInt wherever a chart RGB is
        ''' set or compared.
        ''' </summary>
        Private ReadOnly _oColor As Double

        ''' <summary>If the cell is linked to a theme</summary>
        Friend ReadOnly Property LinkedToTheme As Boolean
            Get
                Return Me._linkedToTheme
            End Get
        End Property

        ''' <summary>If the cell has no fill</summary>
        Friend ReadOnly Property NoFill As Boolean
            Get
                Return Me._noFill
            End Get
        End Property

        ''' <summary>The theme color of the cell</summary>
        Friend ReadOnly Property OThemeColor As Microsoft.Office.Interop.Excel.XlThemeColor
            Get
                Return Me._oThemeColor
            End Get
        End Property

        ''' <summary>The tint and shade of the cell</summary>
        Friend ReadOnly Property OTintAndShade As Double
            Get
                Return Me._oTintAndShade
            End Get
        End Property

        ''' <summary>If the cell has a pattern (hatch)</summary>
        Friend ReadOnly Property HasPattern As Boolean
            Get
                Return Me._hasPattern
            End Get
        End Property

        ''' <summary>The pattern (hatch) of the cell</summary>
        Friend ReadOnly Property Pattern As Microsoft.Office.Interop.Excel.XlPattern
            Get
                Return Me._pattern
            End Get
        End Property

        ''' <summary>The color of the cell</summary>
        Friend ReadOnly Property OColor As Double
            Get
                Return Me._oColor
            End Get
        End Property

        ''' <summary>Personalized object constructor</summary>
        Friend Sub New(ByVal rng As Microsoft.Office.Interop.Excel.Range)
            ' Only the top-left cell is read, so a multi-cell range is represented by its first
            ' cell's interior.
            Dim myInterior As Microsoft.Office.Interop.Excel.Interior = CType(rng.Cells(1, 1), Microsoft.Office.Interop.Excel.Range).Interior

            ' A no-fill cell keeps every other field at its default, so colour 0 and solid pattern
            ' carry no meaning for such a snapshot.
            If myInterior.Pattern = Microsoft.Office.Interop.Excel.XlPattern.xlPatternNone Then
                Me._noFill = True
            Else
                Me._noFill = False

                ' A snapshot taken from a range always stores a direct colour and never a theme
                ' link, even if the cell was themed.
                Me._linkedToTheme = False
                Me._oColor = CDbl(myInterior.Color)
                ' A hatched cell, for example one with a gray pattern, gets HasPattern True and
                ' keeps its pattern. A solid cell keeps the default solid pattern with HasPattern
                ' False.
                If myInterior.Pattern <> Microsoft.Office.Interop.Excel.XlPattern.xlPatternSolid Then
                    Me._hasPattern = True
                    Me._pattern = CType(myInterior.Pattern, Microsoft.Office.Interop.Excel.XlPattern)
                End If
            End If

            ' Free resource
            myInterior = Nothing
        End Sub

        ''' <summary>Personalized object constructor</summary>
        Public Sub New(ByVal linkedToTheme As Boolean, ByVal noFill As Boolean, ByVal themeColor As Microsoft.Office.Interop.Excel.XlThemeColor, ByVal oTintAndShade As Double, ByVal hasPattern As Boolean, ByVal pattern As Microsoft.Office.Interop.Excel.XlPattern, ByVal oColor As Double)
            Me._noFill = noFill
            Me._linkedToTheme = linkedToTheme
            Me._oThemeColor = themeColor
            Me._oTintAndShade = oTintAndShade
            Me._hasPattern = hasPattern
            Me._pattern = pattern
            Me._oColor = oColor
        End Sub

        ''' <summary>
        ''' Compares all seven fields exactly, including the Double colour and tint. The result is
        ''' False for Nothing or for any other RngFormatItem subtype, and the AndAlso chain stops at
        ''' the first field that differs.
        ''' </summary>
        Friend Overrides Function IsEqualTo(ByVal [int] As RngFormatItem) As Boolean
            If [int] Is Nothing Then Return False
            If Not TypeOf [int] Is RngInterior Then Return False

            Dim oAnswer As Boolean = True
            With DirectCast([int], RngInterior)
                oAnswer = oAnswer AndAlso ._hasPattern = Me._hasPattern
                oAnswer = oAnswer AndAlso ._linkedToTheme = Me._linkedToTheme
                oAnswer = oAnswer AndAlso ._noFill = Me._noFill
                oAnswer = oAnswer AndAlso ._oColor = Me._oColor
                oAnswer = oAnswer AndAlso ._oThemeColor = Me._oThemeColor
                oAnswer = oAnswer AndAlso ._oTintAndShade = Me._oTintAndShade
                oAnswer = oAnswer AndAlso ._pattern = Me._pattern
            End With
            Return oAnswer
        End Function

        ''' <summary>
        ''' Uses three exclusive branches: no fill clears the pattern, a theme-linked snapshot sets
        ''' theme colour and tint, and otherwise the direct colour is set. The theme branch leaves
        ''' the pattern alone. The direct branch writes the colour before the pattern and changes
        ''' the pattern only when a hatch was recorded.
        ''' </summary>
        Public Overrides Sub ApplyFormat(ByVal rng As Microsoft.Office.Interop.Excel.Range)
            Dim myRngInterior As Microsoft.Office.Interop.Excel.Interior = rng.Interior
            If Me.NoFill Then
                myRngInterior.Pattern = Microsoft.Office.Interop.Excel.XlPattern.xlPatternNone
            Else
                If Me.LinkedToTheme Then
                    rng.Interior.ThemeColor = Me.OThemeColor
                    rng.Interior.TintAndShade = Me.OTintAndShade
                Else
                    myRngInterior.Color = Me.OColor
                    If Me.HasPattern Then
                        myRngInterior.Pattern = Me.Pattern
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Decides by the kind of object. A range goes to the cell check. Otherwise SelectionHelper
        ''' classifies the object: series and points are checked through their marker colours, and
        ''' any other chart part is checked through the ChartFormat that ChartFormatter returns for
        ''' it.
        ''' </summary>
        Public Function IsAlreadyAppliedTo(ByVal obj As Object) As Boolean Implements IGenericBackgroundFormatting.IsAlreadyAppliedTo

            ' 1. direct call for range
            Dim rng As Microsoft.Office.Interop.Excel.Range = TryCast(obj, Microsoft.Office.Interop.Excel.Range)
            If rng IsNot Nothing Then
                Return Me.IsAlreadyAppliedToRange(rng)
            End If

            ' 2. call using selection

            Select Case SelectionHelper.GetSelectionType(obj)

                Case ChartPartType.Series, ChartPartType.Point

                    Return FormatAlreadyAppliedOnSeriesOrPoint(obj)

                Case Else ' use standard formatting approach
                    Return IsAlreadyAppliedToChartFormat(ChartFormatter.GetChartPartFormat(obj))

            End Select

        End Function

        ''' <summary>
        ''' Uses the same dispatch as IsAlreadyAppliedTo, so each kind of object is written the way
        ''' the matching check later reads it. A change to one dispatch needs the same change in the
        ''' other.
        ''' </summary>
        Public Sub Apply(ByVal obj As Object) Implements IGenericBackgroundFormatting.Apply

            ' 1. direct call for range
            Dim rng As Microsoft.Office.Interop.Excel.Range = TryCast(obj, Microsoft.Office.Interop.Excel.Range)
            If rng IsNot Nothing Then
                Me.ApplyFormat(rng)
                Exit Sub
            End If

            ' 2. call using selection

            Select Case SelectionHelper.GetSelectionType(obj)

                Case ChartPartType.Series, ChartPartType.Point

                    ApplyBackgroundColorToSeriesOrPoint(obj)

                Case Else ' use standard formatting approach
                    ApplyBackgroundColorToChartFormat(ChartFormatter.GetChartPartFormat(obj))

            End Select

        End Sub

        ''' <summary>
        ''' Excel reports DBNull for an interior property when the cells of the range disagree. Each
        ''' branch treats that as not applied.
        ''' </summary>
        Public Overrides Function IsAlreadyAppliedToRange(ByVal rng As Microsoft.Office.Interop.Excel.Range) As Boolean
            Dim isOK As Boolean = True
            If Me.NoFill Then
                If TypeOf rng.Interior.Pattern Is DBNull Then
                    Return False
                Else
                    ' A no-fill snapshot matches only when the raw pattern code equals -4142.
                    Return CInt(rng.Interior.Pattern) = -4142
                End If
            ElseIf Me.LinkedToTheme Then
                Try
                    If TypeOf rng.Interior.ThemeColor Is DBNull OrElse TypeOf rng.Interior.TintAndShade Is DBNull Then
                        Return False
                    Else
                        ' The range tint is rounded to 4 decimals before the exact comparison. For
                        ' example, -0.249977111117893 becomes -0.25 and matches a stored -0.25, so
                        ' a stored tint only matches if it has at most 4 decimals.
                        Return isOK _
                            AndAlso (rng.Interior.ThemeColor = Me.OThemeColor) _
                            AndAlso (Math.Round(rng.Interior.TintAndShade, 4) = Me.OTintAndShade)
                    End If
                Catch
                    ' Any COM error while reading the theme colour or tint counts as not applied,
                    ' rather than being passed on.
                    Return False
                End Try
            ElseIf TypeOf rng.Interior.Color Is DBNull Then
                Return False
            Else
                ' A direct colour must match exactly. The pattern must then equal the stored
                ' hatch, or be solid when no hatch was stored, so a hatched range in the same
                ' colour does not match a plain snapshot.
                isOK = isOK AndAlso rng.Interior.Color = Me.OColor

                If Me.HasPattern = True Then
                    If TypeOf rng.Interior.Pattern Is DBNull Then
                        Return False
                    Else
                        isOK = isOK AndAlso rng.Interior.Pattern = Me.Pattern
                    End If
                Else
                    If TypeOf rng.Interior.Pattern Is DBNull Then
                        Return False
                    Else
                        isOK = isOK AndAlso rng.Interior.Pattern = Microsoft.Office.Interop.Excel.XlPattern.xlPatternSolid
                    End If
                End If

                Return isOK
            End If
        End Function

        ''' <summary>
        ''' First requires a solid, background or mixed fill type and a visible fill. A theme-linked
        ''' snapshot is resolved to RGB and compared approximately with AlmostEquals. A direct
        ''' snapshot compares the fore colour's RGB exactly with OColor.
        ''' </summary>
        Private Function IsAlreadyAppliedToChartFormat(ByVal chartFormat As Microsoft.Office.Interop.Excel.ChartFormat) As Boolean

            Dim element As Microsoft.Office.Interop.Excel.FillFormat = GetFill(chartFormat)

            If element.Type <> MsoFillType.msoFillSolid AndAlso
                element.Type <> MsoFillType.msoFillBackground AndAlso
                element.Type <> MsoFillType.msoFillMixed Then
                Return False
            End If

            If Not element.Visible = MsoTriState.msoTrue Then Return False

            Dim oColorFormat As Microsoft.Office.Interop.Excel.ColorFormat = element.ForeColor

            If Me.LinkedToTheme Then
                Dim actualRgbColor As Drawing.Color = Me.GetRgbColor()
                Dim checkedRgbColor As Drawing.Color = System.Drawing.ColorTranslator.FromOle(oColorFormat.RGB)

                Return actualRgbColor.AlmostEquals(checkedRgbColor)
            End If

            Return oColorFormat.RGB = CInt(Me.OColor)
        End Function

        ''' <summary>
        ''' Both the chart-part check and the chart-part apply call this first. A part whose fill
        ''' cannot be obtained raises an ErrorMessageException with the localized message, instead
        ''' of being treated as not applied.
        ''' </summary>
        Private Shared Function GetFill(ByVal element As Microsoft.Office.Interop.Excel.ChartFormat) As Microsoft.Office.Interop.Excel.FillFormat
            Dim fill = element.TryGetFill()

            If fill Is Nothing Then
                Throw New ErrorMessageException(Messages.Instance.Excel.StyleLib.BackgroundNotSupportedOnChartElement)
            End If

            Return fill
        End Function

        ''' <summary>
        ''' Passes the theme link, direct colour, theme colour and tint to ColorFinder. This gives
        ''' the chart paths one concrete colour whether or not the snapshot is theme-linked.
        ''' </summary>
        Public Function GetRgbColor() As Drawing.Color
            Dim colorFinder = New ColorFinder(Me.LinkedToTheme, Me.OColor, Me.OThemeColor, Me.OTintAndShade)
            Return colorFinder.GetRgbColor()
        End Function

        ''' <summary>
        ''' The fill is made visible and solid before its colour is set. A theme snapshot maps the
        ''' Excel theme colour through ColorConverter and uses the tint, narrowed to Single, as the
        ''' brightness. A direct snapshot writes its RGB value.
        ''' </summary>
        Private Sub ApplyBackgroundColorToChartFormat(ByVal chartFormat As Microsoft.Office.Interop.Excel.ChartFormat)
            Dim element As Microsoft.Office.Interop.Excel.FillFormat = GetFill(chartFormat)

            element.Visible = MsoTriState.msoTrue
            element.Solid()
            If Me.LinkedToTheme = True Then
                element.ForeColor.ObjectThemeColor = ColorConverter.GetBackgroundThemeColor(Me.OThemeColor)
                element.ForeColor.Brightness = CType(Me.OTintAndShade, Single)
            Else
                element.ForeColor.RGB = CInt(Me.OColor)
            End If
        End Sub

        ''' <summary>
        ''' The element is late-bound as Object because it can be a series or a point. The check
        ''' fails early if the fill is visible while the marker background has a colour index other
        ''' than none, or if the marker foreground index is none. Otherwise both marker colours must
        ''' be close to the resolved RGB.
        ''' </summary>
        Private Function FormatAlreadyAppliedOnSeriesOrPoint(ByVal element As Object) As Boolean
            If (element.Fill.Visible AndAlso Not element.MarkerBackgroundColorIndex = Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexNone) OrElse element.MarkerForegroundColorIndex = Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexNone Then
                Return False
            End If

            Dim actualRgbColor As Drawing.Color = Me.GetRgbColor()

            Dim backgroundColor As Drawing.Color = System.Drawing.ColorTranslator.FromOle(element.MarkerBackgroundColor)
            Dim foregroundColor As Drawing.Color = System.Drawing.ColorTranslator.FromOle(element.MarkerForegroundColor)

            Return actualRgbColor.AlmostEquals(backgroundColor) AndAlso
                   actualRgbColor.AlmostEquals(foregroundColor)
        End Function

        ''' <summary>
        ''' The fill is made visible and solid through Format. Both marker colours then receive the
        ''' same OLE colour, which is what FormatAlreadyAppliedOnSeriesOrPoint compares. GetRgbColor
        ''' builds a new ColorFinder on each of its two calls.
        ''' </summary>
        Private Sub ApplyBackgroundColorToSeriesOrPoint(ByVal element As Object)
            element.Format.Fill.Visible = MsoTriState.msoTrue
            element.Format.Fill.Solid()
            ' set plot
            element.MarkerBackgroundColor = System.Drawing.ColorTranslator.ToOle(Me.GetRgbColor())
            element.MarkerForegroundColor = System.Drawing.ColorTranslator.ToOle(Me.GetRgbColor())
        End Sub
    End Class

    ''' <summary>Serializable clsRngNumFormat object</summary>
    <Serializable()>
    <SerializedIn("StyleLibraryPersistence")>
    Public Class RngNumFormat
        Inherits RngFormatItem
        ''' <summary>The custom format of the cell</summary>
        Private ReadOnly _oCustomFormat As String
        ''' <summary>The custom value of the cell</summary>
        Private ReadOnly _oCustomValue As String

        ''' <summary>The custom format of the cell</summary>
        Public ReadOnly Property CustomFormat As String
            Get
                Return Me._oCustomFormat
            End Get
        End Property

        ''' <summary>The custom value of the cell</summary>
        Public ReadOnly Property CustomValue As String
            Get
                Return Me._oCustomValue
            End Get
        End Property

        ''' <summary>Personalized object constructor</summary>
        ''' <param name="oFormat">Custom format</param>
        ''' <param name="oValue">Custom value</param>
        Public Sub New(ByVal oFormat As String, ByVal oValue As String)
            ' The value is stored and exposed, but equality and the applied check compare only the
            ' format string.
            Me._oCustomFormat = oFormat
            Me._oCustomValue = oValue
        End Sub

        ''' <summary>Personalized object constructor</summary>
        Friend Sub New(ByVal rng As Microsoft.Office.Interop.Excel.Range)
            Dim myRng As Microsoft.Office.Interop.Excel.Range = rng.Cells(1, 1)
            ' Format and value are read from rng as passed, not from its first cell.
            Me._oCustomFormat = rng.NumberFormat
            Me._oCustomValue = rng.Value
            ' Free resource
            myRng = Nothing
        End Sub

        Public Overrides Sub ApplyFormat(ByVal rng As Microsoft.Office.Interop.Excel.Range)
            ' Writes the stored format through the SetNumberFormat range extension.
            rng.SetNumberFormat(Me._oCustomFormat)
        End Sub

        Friend Overrides Function IsEqualTo(ByVal f As RngFormatItem) As Boolean
            If f Is Nothing Then Return False
            If Not TypeOf f Is RngNumFormat Then Return False

            ' Two snapshots with the same format string but different stored values count as
            ' equal.
            Return (Me._oCustomFormat = DirectCast(f, RngNumFormat)._oCustomFormat)
        End Function

        Public Overrides Function IsAlreadyAppliedToRange(ByVal rng As Microsoft.Office.Interop.Excel.Range) As Boolean
            ' Excel returns DBNull when the cells have different number formats, so such a range
            ' never matches.
            If TypeOf rng.NumberFormat Is System.DBNull Then
                Return False
            Else
                Return CStr(rng.NumberFormat) = Me._oCustomFormat
            End If
        End Function

    End Class

    ''' <summary>Serializable clsRngRowHeight object</summary>
    <Serializable()>
    <SerializedIn("StyleLibraryPersistence")>
    Public Class RngRowHeight
        Inherits RngFormatItem

        ''' <summary>
        ''' Not ReadOnly, because ApplyFormat replaces it with the height Excel reports after
        ''' applying.
        ''' </summary>
        Private _myRowHeight As Double

        ''' <summary>
        ''' Row height of the range used by clsRngRowHeight
        ''' </summary>
        Friend ReadOnly Property MyRowHeight As Double
            Get
                Return Me._myRowHeight
            End Get
        End Property

        ''' <summary>Personalized object constructor</summary>
        Public Sub New(ByVal rowHeight As Double)
            Me._myRowHeight = rowHeight
        End Sub

        ''' <summary>Personalized object constructor</summary>
        Friend Sub New(ByVal rng As Microsoft.Office.Interop.Excel.Range)
            ' Takes the height of the first row only.
            Me.New(rng.Rows(1).RowHeight)
        End Sub

        Friend Overrides Function IsEqualTo(ByVal height As RngFormatItem) As Boolean
            If height Is Nothing Then Return False
            If Not TypeOf height Is RngRowHeight Then Return False

            ' Compares through the shared AreEqualWithinTolerance, so small differences in height
            ' still count as equal.
            Return RngRowHeight.AreEqualWithinTolerance(Me._myRowHeight, DirectCast(height, RngRowHeight)._myRowHeight)
        End Function

        ''' <summary>
        ''' The height is set first and then read back. When the read gives DBNull because the rows
        ''' differ, the range is narrowed to its visible cells before reading again. The snapshot
        ''' then keeps the height Excel reports, so later comparisons use that value.
        ''' </summary>
        Public Overrides Sub ApplyFormat(ByVal rng As Microsoft.Office.Interop.Excel.Range)
            rng.RowHeight = Me._myRowHeight
            If IsDBNull(rng.RowHeight) Then
                rng = rng.SpecialCells(Microsoft.Office.Interop.Excel.XlCellType.xlCellTypeVisible)
            End If

            Me._myRowHeight = rng.RowHeight
        End Sub

        Public Overrides Function IsAlreadyAppliedToRange(ByVal rng As Microsoft.Office.Interop.Excel.Range) As Boolean
            If TypeOf rng.RowHeight Is System.DBNull Then
                Return False
            Else
                ' A range whose rows have different heights returns DBNull and never matches.
                Return RngRowHeight.AreEqualWithinTolerance(CDbl(rng.RowHeight), Me._myRowHeight)
            End If
        End Function

    End Class

End Namespace
