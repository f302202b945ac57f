Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Stats.Tracking

Namespace ImportExcel.Helpers
Public Class LinkCleaner


    ''' <summary>
    ''' Destroys every link, then records one tracking event with the count. An empty list still
    ''' records a count of 0.
    ''' </summary>
    Public Shared Sub CleanActiveDocument(importList As List(Of LorviLinLink.LorviLinLinkBase))
        For Each link As LorviLinLinkBase In importList
            link.DestroyLink()
        Next

        StatsTracker.TrackSingleAction(LorviLinActions.PPTBreakXLLinks, New PPTBreakXLLinksMetadata(importList.Count))
    End Sub
End Class
End Namespace
