' Delegate type that maps a list of links to a nested list of candidate import sources.
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.ImportExcel.LorviLinLink

Namespace ExcelExport.ExcelLinkManager.Resolve.BulkResolvePage
Public Delegate Function PotentialSourceExtractor(links As List(Of LorviLinLinkBase)) As List(Of List(Of IImportSource))

End Namespace
