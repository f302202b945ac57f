' Immutable pair of export options and a flag telling whether the export is done as a table.
Imports LorviLin.Engine.ImportExcel

Namespace ExcelExport
Public Class ParametersForExport
    Public ReadOnly Property Options As ExportOptions
    Public ReadOnly Property ExportAsTable As Boolean

    Public Sub New(options As ExportOptions, exportAsTable As Boolean)
        Me.Options = options
        Me.ExportAsTable = exportAsTable
    End Sub
End Class
End Namespace
