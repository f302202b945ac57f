Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository
Imports LorviLin.Engine.ImportExcel.UpdateAll

Namespace ExcelExport.ExcelLinkManager.Updater
    ''' <summary>
    ''' Hands on what an update of links gave (from update-all or any other update) to the link
    ''' managers that listen, so their link lists show the new state of each link.
    ''' </summary>
    Public Class LinkUpdatesNotifier
        Public Event LinksUpdated(linkInformation As List(Of LinkInformation))

        Public Sub ProcessUpdateResultDetails(results As List(Of UpdateResultDetail))
            Dim linkInformation = results.Where(Function(result) result IsNot Nothing) _
                .Select(Function(result) New LinkInformation(result.OldLinkId, result.UpdatedLink, result.PotentialSourcesInfo, result.Result, result.SourceAvailability.Type)) _
                .ToList()
            RaiseEvent LinksUpdated(linkInformation)
        End Sub
    End Class
End Namespace
