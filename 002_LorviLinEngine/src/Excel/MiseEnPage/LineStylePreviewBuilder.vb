Imports LorviLin.Engine.Excel.MiseEnPage.GalleryBorder
Imports LorviLin.Engine.ExcelToolbox.Formatting

Namespace Excel.MiseEnPage
    ''' <summary>
    ''' The 19x19 icon a line style shows in the ribbon gallery: its fill, a letter in the colour of
    ''' its font, and its borders.
    ''' </summary>
    Friend NotInheritable Class LineStylePreviewBuilder
        Private Const IconSize As Integer = 19

        Private Sub New()
        End Sub

        Public Shared Function BuildPreview(lineStyle As LineStyle) As Image
            Dim preview As New Bitmap(IconSize, IconSize)
            Using gfx = Graphics.FromImage(preview)
                gfx.Clear(Color.White)
                Dim interior = TryCast(lineStyle.Interior, RngInterior)
                If interior IsNot Nothing AndAlso Not interior.NoFill Then
                    Using fill As New SolidBrush(interior.GetRgbColor())
                        gfx.FillRectangle(fill, 2, 2, IconSize - 4, IconSize - 4)
                    End Using
                End If
                If lineStyle.Font IsNot Nothing Then
                    Using text As New SolidBrush(ColorTranslator.FromOle(lineStyle.Font.GetRgbColor()))
                        Using letterFont As New Font(FontFamily.GenericSansSerif, 8)
                            gfx.DrawString("A", letterFont, text, 4, 3)
                        End Using
                    End Using
                End If
                For Each border In lineStyle.Borders.Where(Function(item) item IsNot Nothing AndAlso Not item.IsNoBorder())
                    Call New GallerySingleBorder(border).DrawBorder(gfx)
                Next
            End Using
            Return preview
        End Function
    End Class
End Namespace
