' Maintains the icons for a borders gallery. Update rebuilds the item list from the active style's
' border formats, making one composite per format out of that format's drawn edges. GetImage
' renders a 19-pixel square icon for an item on demand. Icons are cached per border item, so each
' item is drawn once and then reused, while the new items that Update creates get their icons
' drawn again. Each icon is a white square with dotted gray guides, over which the item paints its
' own borders.
Imports System.ComponentModel
Imports System.Drawing
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Common.Style.Colors
Imports stdole
Imports LorviLin.Engine.OfficeAddin

Namespace Excel.MiseEnPage.GalleryBorder
    Public Class GalleryBorders

        ''' <summary>
        ''' Cache of rendered pictures keyed by border item, filled only by GetImage.
        ''' </summary>
        Private ReadOnly _picturesFromIndex As Dictionary(Of IGalleryBorder, IPictureDisp) = New Dictionary(Of IGalleryBorder, IPictureDisp)()

        Private ReadOnly _borders As New List(Of IGalleryBorder)
        Public Const BitmapSize As Integer = 19
        Public Const MarginSize As Integer = 2

        Public ReadOnly Property ItemWidth As Integer = BitmapSize
        Public ReadOnly Property ItemHeight As Integer = BitmapSize


        Public Function Count() As Integer
            Return _borders.Count
        End Function

        Public Sub Update()

            ' The rebuild runs through the engine's invoke wrapper under a label. The list is
            ' cleared first, so Count and the indexes match the current style's format list one to
            ' one.
            CType(Global.LorviLin.Engine.Engine.Excel, IEngine).InvokeWithEngine(
                Sub()
                    _borders.Clear()

                    For Each flct As LineStyle In StyleLibrary.GetInstance(False).ActiveStyle.BorderFormatList

                        Dim singleBorders = New List(Of GallerySingleBorder)()

                        For Each borderItem As RngBorderItem In flct.Borders
                            ' Edges whose line style is None are dropped, so a format with no
                            ' drawn edges still adds a composite, but an empty one that paints
                            ' nothing over the base icon.
                            If borderItem.lineStyle <> Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone Then
                                singleBorders.Add(New GallerySingleBorder(borderItem))
                            End If
                        Next

                        _borders.Add(New GalleryBorderComposite(singleBorders))

                    Next

                End Sub, Nothing, Nothing, "Update borders gallery", Nothing)
        End Sub

        ''' <summary>
        ''' Returns a picture to display in the gallery taken at index
        ''' </summary>
        ''' <param name="index">the index of the image wanted</param>
        ''' <returns>an OLE Pictures object representing the bitmap to display</returns>
        Public Function GetImage(index As Integer) As IPictureDisp

            'Check if image is already created
            Dim border As IGalleryBorder = _borders(index)

            ' An item is rendered only the first time it is asked for, and later calls return the
            ' cached picture. An index outside the list throws at the lookup above, before
            ' anything is drawn.
            If Not _picturesFromIndex.ContainsKey(border) Then

                ' The base icon is painted before the border, so the item's strokes sit on top of
                ' the white fill and the guides.
                Dim iconBitmap As Bitmap = New Bitmap(BitmapSize, BitmapSize)

                Using Gfx As Graphics = Graphics.FromImage(iconBitmap)

                    DrawBaseIcon(Gfx)

                    border.DrawBorder(Gfx)

                End Using

                _picturesFromIndex(border) = PictureConverter.ImageToPictureDisp(iconBitmap)

            End If

            Return _picturesFromIndex.Item(border)

        End Function

        Private Shared Sub DrawBaseIcon(gfx As Graphics)

            ' CInt rounds halves to even, so CInt(9.5) is 10 and left and top are 9, the middle of
            ' the 2 to 16 frame.
            Dim left As Integer = CInt(9.5) - 1
            Dim top As Integer = CInt(9.5) - 1

            Dim pincolor As Color = System.Drawing.Color.LightGray
            Dim dotPen = New System.Drawing.Pen(pincolor, 1.0F)
            dotPen.DashStyle = Drawing2D.DashStyle.Dot

            Dim fillBrush As Brush = New SolidBrush(System.Drawing.Color.White)

            ' A 15 by 15 fill from (2,2) covers pixels 2 through 16, the same span the dotted
            ' frame outlines below.
            gfx.FillRectangle(fillBrush, 2, 2, 15, 15)
            gfx.DrawLine(dotPen, 2, 2, 16, 2) ' top
            gfx.DrawLine(dotPen, 16, 2, 16, 16) ' right
            gfx.DrawLine(dotPen, 16, 16, 2, 16) ' bottom
            gfx.DrawLine(dotPen, 2, 16, 2, 2) ' left
            ' Inner dotted guides run from 4 to 15 along row 9 and column 9, marking the middle
            ' horizontal and vertical lines.
            gfx.DrawLine(dotPen, 4, top, 15, top)
            gfx.DrawLine(dotPen, left, 4, left, 15)

        End Sub
    End Class


End Namespace
