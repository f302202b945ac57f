' Hands each slide in the list, with the same replacement action, to a single-slide replacer, and
' updates the status display before each slide with progress as slide index over list count.
Imports System.Collections.Generic
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow
Imports LorviLin.Engine.PowerPoint.ColorReplacement.ColorReplacers

Namespace PowerPoint.ZalderenSpecifics
    Class ZalderenAutoSlideConverterColorReplacer : Implements ISlidesColorReplacer

        Private ReadOnly _slideColorReplacer As ISlideColorReplacer
        Private ReadOnly _status As IStatusDisplay

        Public Sub New(slideColorReplacer As ISlideColorReplacer, status As IStatusDisplay)
            _slideColorReplacer = slideColorReplacer
            _status = status
        End Sub

        Public Sub Replace(slides As IList(Of Slide), colorReplacementAction As ColorReplacement.IColorReplacementAction) Implements ISlidesColorReplacer.Replace
            ' Loops over a copy made by ToList, not the passed list itself; the number shown is
            ' the slide's index in its presentation, not its position in this list.
            For Each slide In slides.ToList()
                _status.Details = $"Converting theme colors: slide {slide.SlideIndex}/{slides.Count}"
                _slideColorReplacer.Replace(slide, colorReplacementAction)
            Next
        End Sub
    End Class
End Namespace
