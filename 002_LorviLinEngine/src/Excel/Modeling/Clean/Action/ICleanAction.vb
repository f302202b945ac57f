' Declares one clean step that runs on a wrapped spreadsheet document and returns a CleanReport.
Imports LorviLin.Engine.Excel.Modeling.Clean.Data

Namespace Excel.Modeling.Clean.Action
Public Interface ICleanAction

    Property Report As CleanReport

    Function Clean(spreadsheetDocument As SpreadsheetDocumentCleanWrapper) As CleanReport

End Interface
End Namespace
