' Serializable set of colour integers for a chart style. It has fixed slots for the chart area,
' plot area, stack labels and bridge parts, plus ten series colours. Series colours are read
' zero-based with wrap-around through the indexer, and written one-based through SetSeriesColor.
Imports LorviLin.Common.Attributes

Namespace ExcelToolbox.Formatting
    <Serializable, SerializedIn("StyleLibraryPersistence")>
    Public Structure ColorList
        Public ChartArea As Integer
        Public StackLabel As Integer
        ''' <summary>
        ''' Nullable, unlike the other slots, so a style can leave the plot area colour unset.
        ''' </summary>
        Public PlotArea As Integer?
        Public BridgeUp As Integer
        Public BridgeDown As Integer
        Public BridgeLabel As Integer
        Public BridgeTotal As Integer
        Public Series1 As Integer
        Public Series2 As Integer
        Public Series3 As Integer
        Public Series4 As Integer
        Public Series5 As Integer
        Public Series6 As Integer
        Public Series7 As Integer
        Public Series8 As Integer
        Public Series9 As Integer
        Public Series10 As Integer

        Default Public ReadOnly Property Item(index As Integer) As Integer
            Get
                ' Mod 10 makes series colours repeat, so index 12 gives Series3. A negative index
                ' keeps a negative remainder in VB (-1 Mod 10 = -1) and lands in Case Else.
                Select Case index Mod 10
                    Case 0
                        Return Series1
                    Case 1
                        Return Series2
                    Case 2
                        Return Series3
                    Case 3
                        Return Series4
                    Case 4
                        Return Series5
                    Case 5
                        Return Series6
                    Case 6
                        Return Series7
                    Case 7
                        Return Series8
                    Case 8
                        Return Series9
                    Case 9
                        Return Series10
                    Case Else
                        Throw New ArgumentOutOfRangeException($"{NameOf(ColorList)} {NameOf(Item)} index out of range")
                End Select
            End Get
        End Property

        Public Function GetAllSeries() As List(Of Integer)
            ' The order matches the indexer, so element i equals Item(i) for i from 0 to 9.
            Return New List(Of Integer) From {Series1, Series2, Series3, Series4, Series5, Series6, Series7, Series8, Series9, Series10}
        End Function

        Public Sub SetSeriesColor(seriesIndex As Integer, color As Integer)
            ' One-based, unlike the zero-based indexer, so SetSeriesColor(1, c) changes Item(0).
            ' Indices outside 1 to 10 are ignored without error.
            Select Case seriesIndex
                Case 1 : Series1 = color
                Case 2 : Series2 = color
                Case 3 : Series3 = color
                Case 4 : Series4 = color
                Case 5 : Series5 = color
                Case 6 : Series6 = color
                Case 7 : Series7 = color
                Case 8 : Series8 = color
                Case 9 : Series9 = color
                Case 10 : Series10 = color
            End Select
        End Sub
    End Structure
End Namespace
