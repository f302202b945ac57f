' Holds one axis of a guide grid, a zone count, a gutter and the two outer margins, with every
' length converted to points, and converts user-entered sizes between points, millimetres and
' pixels.
Namespace PowerPoint.Studio.InsertGuides

    Public Class GridDimensions

        Public ReadOnly ZonesNumber As Integer
        Public ReadOnly GutterSize As Double
        Public ReadOnly FirstMargin As Double
        Public ReadOnly LastMargin As Double

        Public Sub New(zonesNumber As Integer, gutterSize As Double, firstMargin As Double, lastMargin As Double, sizeUnit As SizeUnits)
            Me.ZonesNumber = zonesNumber
            Me.GutterSize = ConvertToPoint(gutterSize, sizeUnit)
            Me.FirstMargin = ConvertToPoint(firstMargin, sizeUnit)
            Me.LastMargin = ConvertToPoint(lastMargin, sizeUnit)
        End Sub

        Private Const MillimeterToPoint As Double = 2.83465

        Private Const PixelToPoint As Double = 3 / 4

        ''' <summary>
        ''' Millimetres are multiplied by 2.83465 and pixels by 0.75, and any other unit is taken as
        ''' points already, so 10 mm gives 28.3465 pt.
        ''' </summary>
        Private Shared Function ConvertToPoint(size As Double, fromSizeUnit As SizeUnits) As Double
            If fromSizeUnit = SizeUnits.mm Then
                Return MillimeterToPoint * size
            ElseIf fromSizeUnit = SizeUnits.px Then
                Return PixelToPoint * size
            Else
                Return size
            End If
        End Function

        ''' <summary>
        ''' Round-trips through points: 10 mm becomes 28.3465 pt and then 28.3465 / 0.75, about
        ''' 37.795 px; a non-numeric string makes Double.Parse throw.
        ''' </summary>
        Public Shared Function ConvertSizeUnit(size As String, fromUnit As SizeUnits, toUnit As SizeUnits) As String
            Return ConvertFromPoint(
                ConvertToPoint(Double.Parse(size), fromUnit),
                toUnit
            ).ToString()
        End Function

        Private Shared Function ConvertFromPoint(size As Double, toSizeUnit As SizeUnits) As Double
            If toSizeUnit = SizeUnits.mm Then
                Return size / MillimeterToPoint
            ElseIf toSizeUnit = SizeUnits.px Then
                Return size / PixelToPoint
            Else
                Return size
            End If
        End Function

    End Class

End Namespace
