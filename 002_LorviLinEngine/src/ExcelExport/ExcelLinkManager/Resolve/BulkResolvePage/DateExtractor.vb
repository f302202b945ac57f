' Delegate type that maps one link to a Date.
Imports LorviLin.Engine.ImportExcel.LorviLinLink

Namespace ExcelExport.ExcelLinkManager.Resolve.BulkResolvePage
Public Delegate Function DateExtractor(link As ILorviLinLink) As Date

End Namespace
