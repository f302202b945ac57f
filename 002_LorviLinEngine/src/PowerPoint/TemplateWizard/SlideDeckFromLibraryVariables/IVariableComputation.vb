' Derives one result string from a dictionary of input values keyed by name.
Namespace PowerPoint.TemplateWizard.SlideDeckFromLibraryVariables
    Public Interface IVariableComputation
        Function GetResult(inputValues As Dictionary(Of String, String)) As String
    End Interface
End Namespace
