' Extracts the dynamic parts found in a text.
Namespace PowerPoint.DynamicParts
    Public Interface IDynamicPartsFinder
        Function GetDynamicParts(text As String) As List(Of String)
    End Interface
End Namespace
