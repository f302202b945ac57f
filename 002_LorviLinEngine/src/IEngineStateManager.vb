''' <summary>
''' Defines Start and stop methods for the engine, decoupled from the engine itself
''' </summary>
Public Interface IEngineStateManager

    ''' <summary>
    ''' Only StartEngine returns a result; StopEngine gives callers nothing to check.
    ''' </summary>
    Function StartEngine() As Boolean
    Sub StopEngine()

End Interface
