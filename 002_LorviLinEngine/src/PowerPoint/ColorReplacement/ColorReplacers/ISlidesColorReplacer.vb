' Replaces colors in a list of slides through a color replacement action.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ColorReplacement.ColorReplacers
    Public Interface ISlidesColorReplacer
        Sub Replace(slides As IList(Of Slide), colorReplacementAction As IColorReplacementAction)
    End Interface
End Namespace
