Imports System.Drawing
Imports System.IO
Imports System.Windows.Media.Imaging
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model

Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.UI
    ''' <summary>
    ''' The picture of an area in the arrange pane: the slide's outline, at the slide's proportions,
    ''' with the area filled where it lies.
    ''' </summary>
    Public Class AreaThumbnailCreator
        Private Const ThumbnailWidth As Integer = 96
        Private ReadOnly _slideWidth As Single
        Private ReadOnly _slideHeight As Single

        Public Sub New(presentation As MsPowerPoint.Presentation, containers As List(Of Container))
            _slideWidth = presentation.PageSetup.SlideWidth
            _slideHeight = presentation.PageSetup.SlideHeight
        End Sub

        Public Function GetThumbnail(container As Container) As BitmapImage
            Dim scale = ThumbnailWidth / _slideWidth
            Dim height = Math.Max(1, CInt(Math.Round(_slideHeight * scale)))
            Using picture As New Bitmap(ThumbnailWidth, height), graphics As Graphics = Graphics.FromImage(picture)
                graphics.Clear(Color.White)
                graphics.FillRectangle(Brushes.LightSteelBlue, container.Left * scale, container.Top * scale, container.Width * scale, container.Height * scale)
                graphics.DrawRectangle(Pens.Gray, 0, 0, ThumbnailWidth - 1, height - 1)
                Using stream As New MemoryStream()
                    picture.Save(stream, Imaging.ImageFormat.Png)
                    stream.Position = 0
                    Dim thumbnail As New BitmapImage()
                    thumbnail.BeginInit()
                    thumbnail.CacheOption = BitmapCacheOption.OnLoad
                    thumbnail.StreamSource = stream
                    thumbnail.EndInit()
                    thumbnail.Freeze()
                    Return thumbnail
                End Using
            End Using
        End Function
    End Class
End Namespace
