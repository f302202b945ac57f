Imports LorviLin.Engine.Tools

''' <summary>
''' Which Excel state checks run before an action; PerformChecks runs them and reports whether
''' the action may go on.
''' </summary>
Public Interface IExcelEngineCheckList
    Inherits IEngineCheckList

    Property CheckForPrintPreviewOff As Boolean
    Property CheckForActiveWb As Boolean
    Property CheckForNotEditMode As Boolean
    Property CheckForNotWkGroup As Boolean
    Property CheckForProtectedSheet As Boolean
    Property CheckForRangeSelected As Boolean
    Property CheckForChart As Boolean
    Property CheckForRangeOrChart As Boolean
    Property CheckForActiveWbShared As Boolean
End Interface
