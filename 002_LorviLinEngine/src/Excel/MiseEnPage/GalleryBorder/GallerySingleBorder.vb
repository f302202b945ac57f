' Turns one Excel range border, read from a RngBorderItem, into a line drawn on a small gallery
' preview. The constructor maps Excel's weight to a pen width, and Excel's line style plus weight
' to a GDI+ dash style. DrawBorder then places the line on a fixed grid running from 2 to 16,
' according to which edge or inside line the border is. Equality compares the four mapped values,
' so two items that map alike count as the same border.
Imports System.Drawing.Drawing2D
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.ExcelToolbox.Formatting

Namespace Excel.MiseEnPage.GalleryBorder
    Public Class GallerySingleBorder
        Implements IGalleryBorder

        Private ReadOnly _borderIndex As XlBordersIndex
        Private ReadOnly _borderColor As Color
        Private ReadOnly _borderWidth As Integer
        Private ReadOnly _borderStyle As DashStyle

        Friend Sub New(rngBorderItem As RngBorderItem)
            _borderIndex = rngBorderItem.Index
            _borderColor = rngBorderItem.GetRgbColor()
            _borderWidth = GetWidth(rngBorderItem.Weight)
            _borderStyle = GetDashStyle(rngBorderItem.lineStyle, rngBorderItem.Weight)
        End Sub

        ''' <summary>
        ''' Hairline and thin give 1 pixel, and medium and thick give 3. Any other weight throws
        ''' ArgumentException, so construction fails for it.
        ''' </summary>
        Private Shared Function GetWidth(weight As XlBorderWeight) As Integer
            Select Case weight
                Case XlBorderWeight.xlHairline, XlBorderWeight.xlThin
                    Return 1
                Case XlBorderWeight.xlMedium, XlBorderWeight.xlThick
                    Return 3
                Case Else
                    Throw New ArgumentException(String.Format("{0} enum value {1} not handled", "XlBorderWeight", weight))
            End Select
        End Function

        Private Shared Function GetDashStyle(borderStyle As XlLineStyle, weight As XlBorderWeight) As DashStyle
            ' A hairline is always dotted, whatever its line style.
            If weight = XlBorderWeight.xlHairline Then
                Return DashStyle.Dot
            Else
                Select Case borderStyle
                    ' A double line is drawn as one solid line. Styles not listed below also fall
                    ' back to Solid after the Select.
                    Case XlLineStyle.xlDouble, XlLineStyle.xlContinuous
                        Return DashStyle.Solid
                    Case XlLineStyle.xlDash
                        Return DashStyle.Dash
                    Case XlLineStyle.xlDashDot, XlLineStyle.xlSlantDashDot
                        Return DashStyle.DashDot
                    Case XlLineStyle.xlDashDotDot
                        Return DashStyle.DashDotDot
                    Case XlLineStyle.xlDot
                        Return DashStyle.Dot
                End Select
                Return DashStyle.Solid
            End If
        End Function

        Public Sub DrawBorder(gfx As Graphics) Implements IGalleryBorder.DrawBorder
            ' Convert.ToInt32 rounds 9.5 to the even 10, so both middles are 9, the centre of the
            ' 2-to-16 grid.
            Dim middleY As Integer = Convert.ToInt32(9.5) - 1
            Dim middleX As Integer = Convert.ToInt32(9.5) - 1
            ' A 3-pixel pen is centred on its line, so wide borders move one pixel inward. For a
            ' thick border the top edge lands at y=3 and the bottom at y=15, which keeps the
            ' stroke inside the grid.
            Dim offset As Integer = If(_borderWidth = 1, 0, 1)
            Using pen As New Pen(_borderColor, CSng(_borderWidth)) With {.DashStyle = _borderStyle}
                ' Indexes not listed here, such as the diagonals, draw nothing.
                Select Case _borderIndex
                    Case XlBordersIndex.xlEdgeTop
                        DrawHorizontalLine(gfx, pen, 2 + offset, 2, 16)
                    Case XlBordersIndex.xlEdgeRight
                        DrawVerticalLine(gfx, pen, 16 - offset, 2, 16 + offset)
                    Case XlBordersIndex.xlEdgeBottom
                        DrawHorizontalLine(gfx, pen, 16 - offset, 2, 16 + offset)
                    Case XlBordersIndex.xlEdgeLeft
                        DrawVerticalLine(gfx, pen, 2 + offset, 2, 16)
                    Case XlBordersIndex.xlInsideHorizontal
                        DrawHorizontalLine(gfx, pen, middleY, 2, 16)
                    Case XlBordersIndex.xlInsideVertical
                        DrawVerticalLine(gfx, pen, middleX, 2, 16)
                End Select
            End Using
        End Sub

        Private Shared Sub DrawHorizontalLine(gfx As Graphics, pen As Pen, y As Integer, left As Integer, right As Integer)
            ' The segment is drawn once from each end, so a dash pattern starts from both
            ' endpoints.
            gfx.DrawLine(pen, left, y, right, y)
            gfx.DrawLine(pen, right, y, left, y)
        End Sub

        Private Shared Sub DrawVerticalLine(gfx As Graphics, pen As Pen, x As Integer, top As Integer, bottom As Integer)
            gfx.DrawLine(pen, x, bottom, x, top)
            gfx.DrawLine(pen, x, top, x, bottom)
        End Sub

        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then
                Return False
            ElseIf obj Is Me Then
                Return True
            Else
                Dim other As GallerySingleBorder = TryCast(obj, GallerySingleBorder)
                If other Is Nothing Then
                    Return False
                Else
                    Return _borderIndex = other._borderIndex AndAlso _borderColor = other._borderColor AndAlso _borderStyle = other._borderStyle AndAlso _borderWidth = other._borderWidth
                End If
            End If
        End Function

        ''' <summary>
        ''' Combines the same four fields that Equals compares, so equal borders hash alike.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return CInt(_borderIndex) Xor CInt(_borderStyle) Xor _borderColor.GetHashCode() Xor _borderWidth
        End Function
    End Class
End Namespace
