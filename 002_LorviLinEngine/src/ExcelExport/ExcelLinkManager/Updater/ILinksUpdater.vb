' Declares updating and resolving links. Update runs synchronously and returns a list of result
' details. Resolve takes link and source pairs, runs as a Task and yields one ResolveResult.
Imports System.Threading.Tasks
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.ImportExcel.UpdateAll
Imports LorviLin.Engine.ImportExcel.LorviLinLink

Namespace ExcelExport.ExcelLinkManager.Updater
Public Interface ILinksUpdater

    Function Update(links As IList(Of LorviLinLinkBase), ignoreOutdatedDataWarnings As Boolean) As List(Of UpdateResultDetail)
    Function Resolve(linksToResolve As IList(Of (link As LinkWithAssociatedSlide, source As IImportSource)), permanentlyAssignSource As Boolean) As Task(Of ResolveResult)

End Interface

''' <summary>
''' Overall outcome of a resolve: missing Excel, deleted sources, or whether all links were updated.
''' </summary>
Public Enum ResolveResult

    ExcelMissing
    OneOrMoreSourcesDeleted
    AllLinksUpdated
    OneOrMoreLinksNotUpdated

End Enum
End Namespace
