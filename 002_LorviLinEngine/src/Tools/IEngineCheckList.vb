' Runs the engine's checks and reports with one Boolean whether they passed.
Namespace Tools
Public Interface IEngineCheckList
    Function PerformChecks() As Boolean
End Interface
End Namespace
