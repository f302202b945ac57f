' Collects the Power BI visuals from every slide of a presentation. Each shape tagged
' LORVILIN_POWERBI_LINK is passed to a VisualSelectorService built for its slide, which yields a
' MaybeVisual. GetVisuals keeps those with a value as screenshots, sorted by GroupIndex, and
' counts the next-version results and the results with parsing errors.
Imports LorviLin.Engine.PowerBi.Model
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports Microsoft.Office.Interop

Namespace PowerBi.Service

    Friend Class VisualService

        Private ReadOnly _presentation As MsPowerPoint.Presentation

        Public Sub New(presentation As MsPowerPoint.Presentation)
            _presentation = presentation
        End Sub

        Public Function GetVisuals() As InsertedVisualsInformation
            ' The ToList call makes the slides and shapes be read once, while the three filters
            ' below run over the same list.
            Dim allVisuals As List(Of MaybeVisual(Of InsertedVisualWithThumbnail)) = GetAllVisuals().ToList()

            ' Each element is cast through Object to the WithVisual case before its screenshot is
            ' taken.
            Dim compatibleVisuals = allVisuals.Where(Function(visual) visual.IsWithValue()).[Select](Function(v) DirectCast(DirectCast(v, Object), MaybeVisual(Of InsertedVisualWithThumbnail).WithVisual).GetVisualScreenshot()).ToList()
            ' This sorts by ascending GroupIndex; List.Sort is not stable, so visuals that share
            ' an index may change their relative order.
            compatibleVisuals.Sort(Function(a, b) a.GroupIndex - b.GroupIndex)

            Dim existingNext As Integer = allVisuals.Where(Function(visual) visual.IsNextVersion()).Count()

            Dim incompatibleVisuals As Integer = allVisuals.Where(Function(visual) visual.HasParsingErrors()).Count()

            ' IncompatibleVisuals receives the next-version count, and ErrorVisuals receives the
            ' count of visuals with parsing errors.
            Return New InsertedVisualsInformation() With {
                .Visuals = compatibleVisuals,
                .IncompatibleVisuals = existingNext,
                .ErrorVisuals = incompatibleVisuals
            }
        End Function

        Private Function GetSlideVisualList(slide As MsPowerPoint.Slide) As IEnumerable(Of MaybeVisual(Of InsertedVisualWithThumbnail))
            ' Only shapes carrying the LORVILIN_POWERBI_LINK tag are read.
            Return ToolsPpt.GetShapeListFromTag(slide.Shapes.ToList(), "LORVILIN_POWERBI_LINK", Nothing).[Select](GetShapeVisualExtractionMethod(slide))
        End Function

        Private Function GetAllVisuals() As IEnumerable(Of MaybeVisual(Of InsertedVisualWithThumbnail))
            Return _presentation.Slides.ToList().[Select](AddressOf GetSlideVisualList).SelectMany(Function(visual) visual)
        End Function

        ''' <summary>
        ''' One selector is created per slide and shared by all tagged shapes of that slide.
        ''' </summary>
        Private Function GetShapeVisualExtractionMethod(slide As MsPowerPoint.Slide) As Func(Of MsPowerPoint.Shape, MaybeVisual(Of InsertedVisualWithThumbnail))
            Dim selectorService = New VisualSelectorService(slide)
            Return AddressOf selectorService.GetVisualFromShape
        End Function

    End Class
End Namespace
