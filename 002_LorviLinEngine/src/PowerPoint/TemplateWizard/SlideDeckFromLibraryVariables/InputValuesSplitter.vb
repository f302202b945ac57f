' Expands one InputValues into every combination of the values that contain the separator, and
' leaves other keys unchanged. For example, with ";" and {A:"1;2", B:"x;y"}, A is split first and
' then B. The result is four dictionaries: A1Bx, A2Bx, A1By, A2By. Each combination is a new copy,
' so the input is never modified.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs

Namespace PowerPoint.TemplateWizard.SlideDeckFromLibraryVariables
    Public Class InputValuesSplitter

        Private ReadOnly _separator As String

        Public Sub New(separator As String)
            _separator = separator
        End Sub

        Public Function Split(inputValues As InputValues) As List(Of InputValues)
            Dim start As New List(Of InputValues) From {inputValues}
            Dim splittableValues = inputValues.Where(Function(kvp) kvp.Value IsNot Nothing AndAlso kvp.Value.Contains(_separator))
            Return splittableValues _
                .Aggregate(start, Function(current, iv) Split(current, iv))
        End Function

        Private Function Split(ByVal inputValuesList As List(Of InputValues), ByVal inputValueToSplit As KeyValuePair(Of String, String)) As List(Of InputValues)
            ' RemoveEmptyEntries turns "1;;2" into two values. A value that is only the separator
            ' yields none, which empties the whole resulting list.
            Dim splitValues = inputValueToSplit.Value.Split({_separator}, StringSplitOptions.RemoveEmptyEntries)
            Return splitValues _
                .SelectMany(Function(v) inputValuesList.Select(Function(iv) CreateNewInputValues(iv, inputValueToSplit.Key, v))) _
                .ToList()
        End Function

        Private Shared Function CreateNewInputValues(original As InputValues, key As String, newValue As String) As InputValues
            ' Copying keeps the earlier combinations independent and preserves case-insensitive
            ' keys.
            Dim newInputValues As New InputValues(original)
            newInputValues(key) = newValue
            Return newInputValues
        End Function

    End Class
End Namespace
