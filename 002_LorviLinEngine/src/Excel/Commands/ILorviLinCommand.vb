' Declares a named command that carries its check list and runs against an Excel Application,
' receiving the check results.
Imports LorviLin.Engine.ExcelToolbox

Namespace Excel.Commands
Public Interface ILorviLinCommand

    ReadOnly Property Name As String
    ReadOnly Property Checks As IExcelEngineCheckList

    Sub Execute(application As Microsoft.Office.Interop.Excel.Application, checkResults As ExcelEngineCheckResult)

End Interface
End Namespace
