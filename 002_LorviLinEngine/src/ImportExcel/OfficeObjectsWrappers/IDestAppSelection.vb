' Joins export checks and selected-link lookup for one destination selection, adding its
' application wrapper and destination kind.
Imports LorviLin.Engine.ImportExcel.LorviLinLink

Namespace ImportExcel.OfficeObjectsWrappers
    Public Interface IDestAppSelection
        Inherits IDestAppForExport, IDestAppForUpdate

        ReadOnly Property ApplicationWrapper As IOfficeApplicationWrapper

        ReadOnly Property ExportDestination As ExportDestination

    End Interface
End Namespace
