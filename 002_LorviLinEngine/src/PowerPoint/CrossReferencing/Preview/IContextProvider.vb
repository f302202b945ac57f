' Returns the context text range on a given side.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.CrossReferencing.Preview
    Public Interface IContextProvider
        Function GetContext(contextSide As ContextSide) As TextRange
    End Interface
End Namespace
