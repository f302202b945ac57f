' Keeps a list of interior colors read from the style library and hands out solid-color pictures
' for a gallery by position. Update refills the list inside an engine invocation. GetImage looks
' the color up by index and, on first request, paints a 1x1 bitmap with it, then caches the
' converted picture per color so that repeated colors share one picture. Update must run before
' Count or GetImage return anything useful.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Linq
Imports LorviLin.Engine.OfficeAddin

Namespace ExcelToolbox.Formatting
    Public Class GalleryBackgroundColor
        Public ReadOnly Property ItemWidth As Integer = 20
        Public ReadOnly Property ItemHeight As Integer = 20

        ''' <summary>
        ''' The cache is not cleared by Update, so pictures for colors that later drop out of the
        ''' list stay in it.
        ''' </summary>
        Private ReadOnly _picturesFromColor As New Dictionary(Of Color, stdole.IPictureDisp)
        Private ReadOnly _colors As New List(Of Color)

        Public Sub Update()
            CType(Engine.Excel, IEngine).InvokeWithEngine(
                Sub()
                    _colors.Clear()

                    For Each rngInterior In StyleLibrary.GetInstance(False).GetInteriorColorList()
                        Dim color = rngInterior.GetRgbColor
                        _colors.Add(color)
                    Next
                End Sub,
                Nothing,
                Nothing,
                "Update background colors gallery",
                Nothing)
        End Sub

        Public Function GetImage(index As Integer) As stdole.IPictureDisp
            ' An index outside 0 to Count-1 throws from the list indexer.
            Return GetImage(_colors(index))
        End Function

        Private Function GetImage(color As Color) As stdole.IPictureDisp
            If Not _picturesFromColor.ContainsKey(color) Then
                Using bitmap As New Bitmap(1, 1)
                    Using graphics = System.Drawing.Graphics.FromImage(bitmap)
                        graphics.Clear(color)
                    End Using

                    _picturesFromColor(color) = PictureConverter.ImageToPictureDisp(bitmap)
                End Using
            End If

            Return _picturesFromColor(color)
        End Function

        Public Function Count() As Integer
            Return _colors.Count
        End Function

    End Class
End Namespace
