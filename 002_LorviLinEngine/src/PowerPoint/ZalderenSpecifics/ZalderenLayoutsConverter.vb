' Pairs each distinct source slide layout with a layout of the target presentation. Slides are
' reduced to layout models, skipping agenda and section or subsection divider slides, and are
' deduplicated by full name. Each source then gets a target from a saved default conversion in
' MigrationOptions. If there is none, a fixed rename table over the ZALDEREN PPT THEME master is
' tried, and after that ClosestLayoutFinder. The result holds one conversion per distinct source
' full name, in first-seen order.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerPoint.SlideConverter.Models
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.PowerPoint.SlideConverter.Tools
Namespace PowerPoint.ZalderenSpecifics
Friend Class ZalderenLayoutsConverter
    Implements IZalderenLayoutsConversionService

    Public Function ComputeConversionsForEachLayout(slides As List(Of Slide), targetPres As Presentation) As List(Of LayoutConversionModel) Implements IZalderenLayoutsConversionService.ComputeConversionsForEachLayout
        Dim sourceLayouts As List(Of LayoutModel) = GetLayoutsModels(slides)
        Return ComputeConversionsForEachLayoutType(sourceLayouts, targetPres)
    End Function

    Public Function ComputeConversionsForEachLayoutType(sourceLayouts As List(Of LayoutModel), targetPres As Presentation) As List(Of LayoutConversionModel) Implements IZalderenLayoutsConversionService.ComputeConversionsForEachLayoutType
        ' DistinctBy keeps the first layout for each full name, so ten slides sharing one layout
        ' give a single conversion; an empty input gives an empty list.
        sourceLayouts = sourceLayouts.DistinctBy(Function(layout) layout.FullName).ToList

        ' Target layouts are read once per call and shared by every match below.
        Dim targetLayouts As List(Of LayoutModel) = GetTargetLayouts(targetPres)
        Return sourceLayouts _
            .Select(Function(source)
                        Dim target = GetMatchingLayout(source, targetLayouts)
                        Return New LayoutConversionModel(source, target)
                    End Function) _
            .ToList
    End Function

    Private Function GetLayoutsModels(slides As List(Of Slide)) As List(Of LayoutModel)
        Return slides _
            .Where(Function(slide) Not slide.IsAgendaSlideOrSectionOrSubsectionDivider) _
            .Select(Function(slide) New LayoutModel(slide.CustomLayout)) _
            .ToList
    End Function

    Private Function GetTargetLayouts(pres As Presentation) As List(Of LayoutModel)
        Dim layouts = pres.LayoutsList(True)
        Return layouts.Select(Function(layout) New LayoutModel(layout)).ToList()
    End Function

    Private Function GetMatchingLayout(layoutSource As LayoutModel, targetLayouts As List(Of LayoutModel)) As LayoutModel
        ' A saved conversion wins over any name-based or closest match, but only if its target
        ' still exists in this presentation.
        Dim savedLayout = GetSavedLayoutIfPresentInTargetsOrNothing(layoutSource, targetLayouts)
        If savedLayout Is Nothing Then
            Return FindClosest(layoutSource, targetLayouts)
        Else
            Return savedLayout
        End If
    End Function

    Private Function GetSavedLayoutIfPresentInTargetsOrNothing(layoutSource As LayoutModel, targetLayouts As List(Of LayoutModel)) As LayoutModel
        Dim savedFullName As String = MigrationOptions _
            .GetInstance _
            .DefaultLayoutConversions _
            .Find(layoutSource.FullName)

        If savedFullName IsNot Nothing Then
            ' SingleOrDefault throws if two target layouts share the saved full name; if none
            ' matches, Nothing sends the source on to FindClosest.
            Return targetLayouts.SingleOrDefault(Function(layout) layout.FullName = savedFullName)
        Else
            Return Nothing
        End If
    End Function

    Private Function FindClosest(layoutSource As LayoutModel, targetLayouts As IEnumerable(Of LayoutModel)) As LayoutModel
        Dim exactMatchResult As LayoutModel = GetMatchingLayoutOrNothing(targetLayouts.ToList, layoutSource)
        ' ClosestLayoutFinder runs only when the name table finds no layout.
        Return If(exactMatchResult, ClosestLayoutFinder.FindClosest(layoutSource, targetLayouts))
    End Function

    Private Shared Function GetMatchingLayoutOrNothing(targetLayouts As IList(Of LayoutModel), sourceLayout As LayoutModel) As LayoutModel
        ' A listed source name returns its mapped name even when that name is missing from the
        ' targets. In that case the result is Nothing, and the same-name lookup below is not
        ' tried. For example, "Two Content" looks only for "Two column content".
        Select Case sourceLayout.LayoutName
            Case "Alternative Title Slide"
                Return GetLayoutByName(targetLayouts, "Title Slide Image")
            Case "Title Only"
                ' Source "Title Only" on a master whose name ends in "-Blue" maps to "Title Only
                ' Pale"; on any other master it keeps its name.
                If sourceLayout.MasterName.EndsWith("-Blue") Then
                    Return GetLayoutByName(targetLayouts, "Title Only Pale")
                Else
                    Return GetLayoutByName(targetLayouts, "Title Only")
                End If
            Case "Alternative Title and Content"
                Return GetLayoutByName(targetLayouts, "Chart and Text")
            Case "Two Content"
                Return GetLayoutByName(targetLayouts, "Two column content")
            Case "One monopoly card"
                Return GetLayoutByName(targetLayouts, "One Monopoly Card")
            Case "Two monopoly card"
                Return GetLayoutByName(targetLayouts, "Two Monopoly Card")
            Case "Contact details"
                Return GetLayoutByName(targetLayouts, "About and Contact Details")
        End Select
        ' Names not in the table are looked up unchanged.
        Return GetLayoutByName(targetLayouts, sourceLayout.LayoutName)
    End Function

    Private Shared Function GetLayoutByName(layouts As IList(Of LayoutModel), name As String) As LayoutModel
        ' Only layouts of the ZALDEREN PPT THEME master are candidates. On duplicate names the
        ' first one wins.
        Return layouts.FirstOrDefault(Function(l) l.MasterName = "ZALDEREN PPT THEME" AndAlso l.LayoutName = name)
    End Function
End Class
End Namespace
