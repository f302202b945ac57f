Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.GifInserter

Namespace PowerPoint.GifInserter
    ''' <summary>
    ''' Puts on each selected slide a GIF found from the slide's title, in the middle of the slide,
    ''' then shows the slides in a slide show from the first of them.
    ''' </summary>
    Public NotInheritable Class GifInserter
        Private Sub New()
        End Sub

        Public Shared Sub InsertGifsInSlideAndShow()
            Dim application = Engine.PowerPoint.Application
            Dim slides = application.ActiveWindow.Selection.SlideRange.Cast(Of Slide)().OrderBy(Function(slide) slide.SlideIndex).ToList()
            If slides.Count = 0 Then Return
            Dim gifService As New GifService()
            For Each slide In slides
                InsertGif(slide, gifService.GetGif(GetTitle(slide)))
            Next
            Dim settings = DirectCast(slides(0).Parent, Presentation).SlideShowSettings
            settings.RangeType = PpSlideShowRangeType.ppShowSlideRange
            settings.StartingSlide = slides.First().SlideIndex
            settings.EndingSlide = slides.Last().SlideIndex
            settings.Run()
        End Sub

        ''' <summary>The text of the slide's title; empty when it has none.</summary>
        Public Shared Function GetTitle(slide As Slide) As String
            If slide.Shapes.HasTitle <> MsoTriState.msoTrue Then Return String.Empty
            Return slide.Shapes.Title.TextFrame.TextRange.Text.Trim()
        End Function

        Private Shared Sub InsertGif(slide As Slide, gifPath As String)
            Dim picture = slide.Shapes.AddPicture(gifPath, MsoTriState.msoFalse, MsoTriState.msoTrue, 0, 0)
            Dim pageSetup = DirectCast(slide.Parent, Presentation).PageSetup
            picture.Left = (pageSetup.SlideWidth - picture.Width) / 2
            picture.Top = (pageSetup.SlideHeight - picture.Height) / 2
        End Sub
    End Class
End Namespace
