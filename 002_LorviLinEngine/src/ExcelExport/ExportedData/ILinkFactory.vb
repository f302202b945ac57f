' Declares building a shape-based link object from a PowerPoint shape.
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.ImportExcel.LorviLinLink

Namespace ExcelExport.ExportedData
Public Interface ILinkFactory

    Function CreateFrom(shape As MsPowerPoint.Shape) As LorviLinLinkBaseShape

End Interface
End Namespace
