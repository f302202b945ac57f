' Declares the one test-detection query that the Excel, PowerPoint and Word method interfaces
' inherit.
Namespace CrossAppMarshaling
Public Interface IExposedMethods
    Function ExposedIsRunningFromTests() As Boolean
End Interface
End Namespace
