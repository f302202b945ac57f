' Picks, from a set of PowerPoint custom layouts, the one most similar to a source layout by
' comparing names with Levenshtein edit distance. The master name is matched first across all
' candidates. Then only layouts under that exact master are compared by layout name, and the
' winner is mapped back to its CustomLayout by full name.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.SlideConverter.Models
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.SlideConverter.Tools
    Public Class ClosestLayoutFinder
        Implements ILayoutMatchingStrategy

#Region "ILayoutMatchingStrategy"

        Public Function MatchLayoutAsync(sourceLayout As CustomLayout, availableLayouts As IEnumerable(Of CustomLayout)) As Task(Of CustomLayout) Implements ILayoutMatchingStrategy.MatchLayoutAsync
            ' Materialized because the candidates are enumerated twice: once to build the models
            ' and once to find the winner by full name.
            Dim layouts As List(Of CustomLayout) = availableLayouts.ToList

            Dim closestLayout As LayoutModel = FindClosest(New LayoutModel(sourceLayout), layouts.Select(Function(l) New LayoutModel(l)))

            ' Gives Nothing when no candidate carries the winning full name.
            Return Task.FromResult(layouts.SingleOrDefault(Function(l) l.FullName = closestLayout.FullName))
        End Function

#End Region

        Public Shared Function FindClosest(layout As LayoutModel, layouts As IEnumerable(Of LayoutModel)) As LayoutModel
            Dim layoutsWithClosestMaster As List(Of LayoutModel) = GetLayoutsWithClosestMaster(layout, layouts).ToList
            Dim closestLayoutName As String = FindClosest(layout.LayoutName, layoutsWithClosestMaster.Select(Function(l) l.LayoutName))

            ' First finds a match here because the closest-match search returns one of the names
            ' it was given. On a distance tie the earliest candidate wins, since only a strictly
            ' smaller distance replaces the current best.
            Return layoutsWithClosestMaster.First(Function(l) l.LayoutName = closestLayoutName)
        End Function

#Region "Find closest"

        Private Shared Function FindClosest(input As String, values As IEnumerable(Of String)) As String
            Return LevenshteinDistanceAlgorithm.ClosestMatch(input, values)
        End Function

#End Region

#Region "Get layouts"

        ''' <summary>
        ''' Get layouts from same master
        ''' </summary>
        Private Shared Function GetLayoutsWithClosestMaster(layout As LayoutModel, layouts As IEnumerable(Of LayoutModel)) As IEnumerable(Of LayoutModel)
            Dim masterName As String = GetClosestMasterName(layout, layouts)

            Return layouts.Where(Function(l) l.MasterName = masterName)
        End Function

        ''' <summary>
        ''' Get closest master name in all layouts
        ''' </summary>
        ''' <returns></returns>
        Private Shared Function GetClosestMasterName(layout As LayoutModel, layouts As IEnumerable(Of LayoutModel)) As String
            Return FindClosest(layout.MasterName, layouts.Select(Function(l) l.MasterName))
        End Function

#End Region

    End Class
End Namespace
