' Maps a set of input values to a result string using a list of rows, each a dictionary from
' column name to value. GetResult returns the "Result" column of the first row in which every
' input column holds either the input's value or the "*" wildcard. An empty table or a missing
' match logs an error and returns Nothing. A row that lacks a column being checked throws
' TemplateWizardException.
Imports LorviLin.Common
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.TemplateWizard.SlideDeckFromLibraryVariables
Public Class CorrespondanceTable
    Implements IVariableComputation
    Private Property CorrespondanceTableRows As List(Of Dictionary(Of String, String))
    Public Const ResultKey As String = "Result"
    Public Const AnyValue As String = "*"
    Private ReadOnly _owner As String

    Public Sub New(tableRows As List(Of Dictionary(Of String, String)), owner As String)
        CorrespondanceTableRows = tableRows.Select(Function(dict) dict.ToCaseInsensitiveDictionary()).ToList()
        _owner = owner
    End Sub

    Public Function GetResult(inputValuesById As Dictionary(Of String, String)) As String Implements IVariableComputation.GetResult
        If CorrespondanceTableRows.Any() = False Then
            Logging.Log.Error($"Template Wizard correspondance table is empty for {_owner}.")
            Return Nothing
        End If

        ' Row order decides the result. With inputs {Lang: FR}, a row {Lang: *, Result: a} listed
        ' before {Lang: FR, Result: b} returns "a", so wildcard rows belong last. With no inputs,
        ' All is true and the first row matches. All stops at the first mismatch, so a row lacking
        ' a later column throws only if its earlier columns matched.
        Dim matchingRow = CorrespondanceTableRows.FirstOrDefault(Function(row) inputValuesById.All(Function(input) DoesRowMatchInput(row, input)))
        If matchingRow Is Nothing Then
            ' Aggregate has no seed, but this is only reached with at least one input because an
            ' empty input set always matches.
            Logging.Log.Error($"Template Wizard correspondance table for {_owner}: no matching row found for inputs " & inputValuesById.Select(Function(input) input.Key & ": " & input.Value).Aggregate(Function(i, j) i & ", " & j))
            Return Nothing
        End If

        CheckIfKeyIsInRow(matchingRow, ResultKey)
        Return matchingRow(ResultKey)
    End Function

    Private Function DoesRowMatchInput(row As Dictionary(Of String, String), input As KeyValuePair(Of String, String)) As Boolean
        CheckIfKeyIsInRow(row, input.Key)
        ' The wildcard applies only to the row's cell; an input value of "*" matches only a cell
        ' that is "*".
        Return row(input.Key) = input.Value OrElse row(input.Key) = AnyValue
    End Function

    Private Sub CheckIfKeyIsInRow(row As Dictionary(Of String, String), key As String)
        If row.ContainsKey(key) = False Then
            Throw New TemplateWizardException($"Template Wizard correspondance table for {_owner}: key {key} not found in keys {String.Join(", ", row.Keys)}. Please check the wizard configuration file.")
        End If
    End Sub
End Class
End Namespace
