' Holds serializable chart style snapshots: gridline format, label and axis-title style, and
' series style fields. It also holds NumberFormatsMetadata, which packs a tracking record into a
' two-string array. The snapshot constructors either copy from a live Excel object or take stored
' values, and the apply methods write the stored values back.
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Excel.Charts.SmartFormat.ChartElements
Imports LorviLin.Engine.Excel.MiseEnPage
Imports LorviLin.Stats
Imports LorviLin.Stats.Tracking
Imports Microsoft.Office
Imports Microsoft.Office.Interop

Namespace ExcelToolbox.Formatting
    ''' <summary>
    ''' Serialize charts format data
    ''' </summary>
    <Serializable()>
    <SerializedIn("StyleLibraryPersistence")>
    Public Class GridLineStyle

#Region "Attributes"

        ''' <summary>
        ''' These public fields are the serialized state and are written back unchanged by ApplyTo.
        ''' </summary>
        Public ColorRGB As Integer
        Public Weight As Single
        Public DashLineType As Microsoft.Office.Core.MsoLineDashStyle
        Public Visibility As Microsoft.Office.Core.MsoTriState

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Copies the line's current colour, weight, dash style and visibility.
        ''' </summary>
        Friend Sub New(ByVal lineFormat As Microsoft.Office.Interop.Excel.LineFormat)
            ColorRGB = lineFormat.ForeColor.RGB
            Weight = lineFormat.Weight
            DashLineType = lineFormat.DashStyle
            Visibility = lineFormat.Visible
        End Sub

        Public Sub New(ByVal colorRGB As Integer, ByVal weight As Single, ByVal dashLineType As Microsoft.Office.Core.MsoLineDashStyle, ByVal visibility As Microsoft.Office.Core.MsoTriState)
            Me.ColorRGB = colorRGB
            Me.Weight = weight
            Me.DashLineType = dashLineType
            Me.Visibility = visibility
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Apply the style to the axis
        ''' </summary>
        Public Sub ApplyTo(ByVal lineFormat As Microsoft.Office.Interop.Excel.LineFormat)

            ' Visibility is written first and then read back. When the line is not visible,
            ' colour, dash and weight are skipped and keep their current values. Any COM error is
            ' swallowed, so a failure partway through can leave the line partly styled.
            Try

                lineFormat.Visible = Visibility

                If lineFormat.Visible <> Microsoft.Office.Core.MsoTriState.msoTrue Then Return

                lineFormat.ForeColor.RGB = ColorRGB
                lineFormat.DashStyle = DashLineType
                lineFormat.Weight = Weight

            Catch
            End Try

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Serialize charts axis labels format data
    ''' </summary>
    <Serializable()>
    <SerializedIn("StyleLibraryPersistence")>
    Public Class ChartLabelStyle

#Region "Attributes"

        Public Font As RngFont
        Public Border As RngBorderItem
        Public Background As Integer
        ''' <summary>
        ''' Holds the colour index as an Integer, and the ColorIndex property converts it to and
        ''' from the Excel enumeration.
        ''' </summary>
        Private _colorIndex As Integer
        Public Property ColorIndex As Microsoft.Office.Interop.Excel.XlColorIndex
            Get
                Return CType(_colorIndex, Microsoft.Office.Interop.Excel.XlColorIndex)
            End Get
            Set(value As Microsoft.Office.Interop.Excel.XlColorIndex)
                _colorIndex = value
            End Set
        End Property
        Public FillVisibility As ShapeVisibility
        Public LineVisibility As ShapeVisibility
#End Region

#Region "Constructors"

        ''' <summary>
        ''' Create a style from existing tick labels
        ''' </summary>
        ''' <param name="tickLabels">Tick labels used to create the style</param>
        Friend Sub New(ByVal tickLabels As Microsoft.Office.Interop.Excel.TickLabels)
            ' This constructor fills only Font, Background and FillVisibility. Border, ColorIndex
            ' and LineVisibility keep their defaults.
            Font = New RngFont(tickLabels.Font)
            Background = tickLabels.Format.Fill.ForeColor.RGB
            Dim visibility As Microsoft.Office.Core.MsoTriState = tickLabels.Format.Fill.Visible

            ' An RGB value of 0, which is black, is recorded as an invisible fill, whatever Excel
            ' reports.
            If Background = 0 Then visibility = Microsoft.Office.Core.MsoTriState.msoFalse

            FillVisibility = New ShapeVisibility(visibility, Microsoft.Office.Interop.Excel.XlPattern.xlPatternNone)
        End Sub

        ''' <summary>
        ''' Construct an empty style, for serialization
        ''' </summary>
        Friend Sub New()
        End Sub

        ''' <summary>
        ''' Sets the colour index through the backing field. FillVisibility and LineVisibility are
        ''' left unset.
        ''' </summary>
        Public Sub New(ByVal font As RngFont, ByVal border As RngBorderItem, ByVal background As Integer, ByVal colorIndex As Integer)
            Me.Font = font
            Me.Border = border
            Me.Background = background
            _colorIndex = colorIndex
        End Sub

        ''' <summary>
        ''' Create a style from an existing axis title
        ''' </summary>
        ''' <param name="axisTitle">Axis title used to create the style</param>
        Friend Sub New(ByVal axisTitle As Microsoft.Office.Interop.Excel.AxisTitle)
            Font = New RngFont(axisTitle.Font)
            Border = New RngBorderItem(axisTitle.Border)
            Background = axisTitle.Fill.ForeColor.RGB
            ' The interior colour index and pattern, and the border line style, are read as
            ' Integers and stored as raw codes.
            _colorIndex = CInt(axisTitle.Interior.ColorIndex)
            FillVisibility = New ShapeVisibility(axisTitle.Fill.Visible, CInt(axisTitle.Interior.Pattern))
            LineVisibility = New ShapeVisibility(axisTitle.Format.Line.Visible, CInt(axisTitle.Border.LineStyle))
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Applies a style to an axis label
        ''' </summary>
        Public Sub ApplyToLabel(ByVal labelFont As Microsoft.Office.Interop.Excel.Font, ByVal labelFormat As Microsoft.Office.Interop.Excel.ChartFormat)

            ' Writes the font and the fill visibility. Visibility is read back, and the background
            ' RGB is set only when the fill is shown. Border and ColorIndex are not applied here.
            Font.ApplyFormatToChartFont(labelFont)
            labelFormat.Fill.Visible = FillVisibility.Visible
            If labelFormat.Fill.Visible = Microsoft.Office.Core.MsoTriState.msoTrue Then labelFormat.Fill.ForeColor.RGB = Background

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Serialize series format data
    ''' </summary>
    <Serializable()>
    <SerializedIn("StyleLibraryPersistence")>
    Public Class SeriesStyle

#Region "Attributes"

        ''' <summary>
        ''' HasDataLabels and Border are marked NonSerialized, so after a serialization round-trip
        ''' they come back as Nothing.
        ''' </summary>
        <NonSerialized()>
        Public HasDataLabels As ChartElementVisibility
        <NonSerialized>
        Public Border As BorderStyleDTO
        Public DataLabelFont As RngFont
        Public DataLabelBackgroundRGB As Integer
        Public DataLabelBorder As RngBorderItem
        Private _colorIndex As Integer
        Public Property ColorIndex As Microsoft.Office.Interop.Excel.XlColorIndex
            Get
                Return CType(_colorIndex, Microsoft.Office.Interop.Excel.XlColorIndex)
            End Get
            Set(value As Microsoft.Office.Interop.Excel.XlColorIndex)
                _colorIndex = value
            End Set
        End Property
        Public FillVisibility As Microsoft.Office.Core.MsoTriState
        Public InteriorPattern As Integer
        Public ErrorBarBorder As RngBorderItem

#End Region

    End Class

    ''' <summary>
    ''' Object representing an number format tracking 
    ''' </summary>
    Public Class NumberFormatsMetadata
        Implements IMetadata

#Region "Constructors"

        ''' <summary>
        ''' Object constructor
        ''' </summary>
        ''' <param name="colorIndexInStyleLibrary">Color index in the style library</param>
        ''' <param name="format">Applied format</param>
        Friend Sub New(ByVal colorIndexInStyleLibrary As Integer, ByVal format As String)
            ' Writes the backing field of the read-only auto-property directly. Element 0 is the
            ' style-library colour index as text, and element 1 is the applied format.
            _Metadata = New String() {String.Format("{0}", colorIndexInStyleLibrary),
                                      format}
        End Sub

        ''' <summary>
        ''' New constructor for specific formatting apply
        ''' </summary>
        ''' <param name="specificAction">Specific action name</param>
        Friend Sub New(ByVal specificAction As String)
            ' Uses "-1" in the index slot to mark a specific action instead of a style-library
            ' colour, with the action name in the second slot.
            _Metadata = New String() {
                    "-1",
                    specificAction
            }
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Object metadata array
        ''' </summary>
        ''' <remarks>
        ''' The object metadata list can be stored in a custom XML part</remarks>
        Public ReadOnly Property Metadata As String() Implements IMetadata.Metadata


#End Region

    End Class

End Namespace
