' Applies a color action to each slide in the list, in list order, by delegating to the injected
' single-slide replacer; an empty list changes nothing.
Imports System.Collections.Generic
Imports PPT = Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ColorReplacement.ColorReplacers

    Public Class SlidesColorReplacer
        Implements ISlidesColorReplacer

        Private ReadOnly _slideColorReplacer As ISlideColorReplacer

        Public Sub New(ByVal slideColorReplacer As ISlideColorReplacer)
            _slideColorReplacer = slideColorReplacer
        End Sub

        Public Sub Replace(ByVal slides As IList(Of PPT.Slide), ByVal colorReplacementAction As IColorReplacementAction) Implements ISlidesColorReplacer.Replace
            For Each slide As PPT.Slide In slides
                _slideColorReplacer.Replace(slide, colorReplacementAction)
            Next
        End Sub
    End Class
End Namespace
