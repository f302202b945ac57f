Namespace ImportExcel.ExportedData
    Partial Public Class ExportedWordField

        ''' <summary>
        ''' The document variable that the DOCVARIABLE fields of exported texts read while they are
        ''' written; created the first time a text is exported to the document.
        ''' </summary>
        Private Shared Function GetDummyVariable(document As MsWord.Document) As MsWord.Variable
            For Each variable As MsWord.Variable In document.Variables
                If variable.Name = DummyVariableName Then Return variable
            Next
            Return document.Variables.Add(DummyVariableName)
        End Function
    End Class
End Namespace
