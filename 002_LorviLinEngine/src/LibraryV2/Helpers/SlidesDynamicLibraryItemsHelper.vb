Imports System.Runtime.CompilerServices
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.Helpers
    ''' <summary>
    ''' Counts the shapes that a dynamic library (content source) generated on slides, found by the
    ''' item id tag those shapes carry, and reports that count as a stat.
    ''' </summary>
    Public Module SlidesDynamicLibraryItemsHelper
        Private Const GeneratedContentItemIdTag As String = "LorviLin_Generated_Content_Item_ID"

        ''' <summary>
        ''' Nothing is reported when no slide holds such a shape.
        ''' </summary>
        <Extension>
        Public Sub SendStatsCountingDynamicLibraryItems(slides As List(Of MsPowerPoint.Slide), action As LorviLinActions)
            Dim count = slides.Sum(Function(slide) CountDynamicLibraryItems(slide.Shapes))
            If count > 0 Then StatsTracker.TrackRepeatedActions(action, count)
        End Sub

        Private Function CountDynamicLibraryItems(shapes As MsPowerPoint.Shapes) As Integer
            Dim count = 0
            For Each shape As MsPowerPoint.Shape In shapes
                If Not String.IsNullOrEmpty(shape.Tags(GeneratedContentItemIdTag)) Then count += 1
            Next
            Return count
        End Function
    End Module
End Namespace
